Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Appends change-history entries for one beam definition to history, growing the array in
    ''' place and advancing count. The three cases depend on which of oldBeam and newBeam is
    ''' Nothing. A creation (oldBeam Nothing) or a deletion (newBeam Nothing) adds one "Fugo" entry.
    ''' An update adds the "Fugo" entry plus one entry for each compared member whose value differs,
    ''' so one update call adds between 1 and 101 entries. The return value is 0 on every path, so
    ''' callers learn how many entries were added only from the change in count. Example: count is 4
    ''' on entry and an update changes only KIND and HARK. Entries land at 4, 5 and 6, and count
    ''' leaves as 7.
    ''' </summary>
    Private Function AppendBeamHistory(tableName As String, updateDate As String, _
                        oldBeam As FileFormat.GGGSTAxStructure, newBeam As FileFormat.GGGSTAxStructure, _
                        ByRef history As FileFormat.HISTORYINFOxStructure(), ByRef count As Integer, _
                        Optional gid As Integer = 0, Optional startX As Integer = 0, Optional startY As Integer = 0, Optional startZ As Integer = 0, _
                        Optional endX As Integer = 0, Optional endY As Integer = 0, Optional endZ As Integer = 0) As Integer

        ' These hold the block and segment numbers of whichever beam is present. They are read
        ' only to fill in startZ and endZ below; they are never stored or compared themselves.
        Dim blockNumber As Integer
        ' segmentNumber feeds only the endZ fallback, as blockNumber feeds only the startZ
        ' fallback. The pairing is fixed in all three cases, so STZ never takes the segment number
        ' and ENZ never takes the block number.
        Dim segmentNumber As Integer

        ' Creation case. newBeam is read here without a check, so a call with both beams Nothing
        ' is not a supported input.
        If oldBeam Is Nothing Then

            ' The location comes from newBeam because there is no old record to take it from.
            blockNumber = newBeam.BlockNumber : segmentNumber = newBeam.SegmentNumber
            ' A zero startZ or endZ means "not given" and is replaced by the block number and
            ' segment number. Example: startZ = 0, endZ = 0, BlockNumber = 3 and SegmentNumber = 7
            ' give STZ = 3 and ENZ = 7. A caller therefore cannot record an explicit 0 here while
            ' the beam's numbers are non-zero. The parameters are ByVal, so the caller's own
            ' variables keep their values.
            If startZ = 0 Then startZ = blockNumber
            ' The two fallbacks are independent of each other. Example: startZ = 5, endZ = 0,
            ' BlockNumber = 3 and SegmentNumber = 7 give STZ = 5 and ENZ = 7, because only the
            ' parameter that is zero gets replaced.
            If endZ = 0 Then endZ = segmentNumber

            ' This grows the array to exactly count + 1 elements, so index count is the new last
            ' slot. It relies on count equalling the number of slots already filled. A smaller
            ' count truncates the array and drops the entries past it. A larger one leaves default
            ' slots in between. A negative count makes the next assignment fail. A Nothing array
            ' with count 0 becomes a one-element array. Each append reallocates and copies the
            ' array, so any other variable still referring to the previous array does not see the
            ' new entry.
            ReDim Preserve history(count)

            ' The slot added by ReDim holds its default value, so it gets a new instance before
            ' any of its fields are set.
            history(count) = New FileFormat.HISTORYINFOxStructure
            ' gid and the X and Y coordinates are stored exactly as passed. Unlike the Z values, a
            ' 0 here stays 0.
            history(count).GID = gid
            ' The start point goes into STX, STY and STZ, and the end point into ENX, ENY and ENZ.
            ' This is the only entry the creation case writes, so GID and the six coordinates are
            ' recorded once for the new beam.
            history(count).STX = startX
            history(count).STY = startY
            ' STZ receives startZ after the fallback above. A creation call with startZ 0 and
            ' BlockNumber 3 therefore stores 3 here, not 0.
            history(count).STZ = startZ
            history(count).ENX = endX
            history(count).ENY = endY
            ' ENZ likewise receives endZ after its fallback. With endZ 0 and SegmentNumber 7 it
            ' stores 7.
            history(count).ENZ = endZ
            ' The same tableName goes into every entry of this call, so entries from one call can
            ' be grouped by it together with the date, machine and user.
            history(count).TableName = tableName
            ' On creation only the beam symbol is recorded. None of the other members of newBeam
            ' produce entries, so the initial values of shape, bars and sections are not in the
            ' history.
            history(count).ColumnName = "Fugo"
            ' The Comment field holds a fixed Japanese label for the column, here 梁符号, the beam
            ' symbol. All three cases use the same label for the symbol entry, so creation,
            ' deletion and update entries for Fugo differ only in their contents.
            history(count).Comment = "梁符号"
            ' The date is whatever string the caller passed; it is not read from the clock here.
            ' Every entry of one call therefore carries the same date text.
            history(count).UpdateDate = updateDate
            ' Machine and user names are read from the process environment each time an entry is
            ' filled, not passed in by the caller.
            history(count).PcName = Environment.MachineName
            ' The user name comes from Environment.UserName, the account the process runs under.
            ' Two users working on one machine are therefore told apart only by this field, since
            ' PcName is the same for both.
            history(count).NickName = Environment.UserName
            ' An empty old value is what marks this entry as a creation.
            history(count).OldContents = ""
            ' The new symbol is copied as it stands. If newBeam.Fugo is empty, both contents of
            ' this entry are empty.
            history(count).NewContents = newBeam.Fugo
            ' count is incremented only after the slot is filled. This keeps count equal to the
            ' array length, which the next ReDim relies on.
            count = count + 1
            ' 0 is the only value this function returns.
            AppendBeamHistory = 0

        ElseIf oldBeam IsNot Nothing And newBeam Is Nothing Then

            ' Deletion case, reached only when oldBeam is set and newBeam is Nothing. The test
            ' before this uses And, which evaluates both sides, but both are plain Nothing checks
            ' with no side effect. The location comes from oldBeam because newBeam is absent.
            blockNumber = oldBeam.BlockNumber : segmentNumber = oldBeam.SegmentNumber
            ' In the deletion case the fallback uses the removed beam's numbers. Example: startZ
            ' 0, endZ 9 and oldBeam.BlockNumber 2 give STZ 2 and ENZ 9, because the explicit
            ' non-zero endZ is kept.
            If startZ = 0 Then startZ = blockNumber
            ' The endZ fallback reads oldBeam.SegmentNumber, which was captured just above.
            ' newBeam is never read in this branch, which matters because it is Nothing here.
            If endZ = 0 Then endZ = segmentNumber

            ' This follows the same growth rule as the creation case: count must match the filled
            ' length of history on entry.
            ReDim Preserve history(count)

            ' The deletion entry is filled field by field the same way as the creation entry: same
            ' GID, coordinates, table name, column, label, date, machine and user. Only
            ' OldContents and NewContents differ.
            history(count) = New FileFormat.HISTORYINFOxStructure
            history(count).GID = gid
            history(count).STX = startX
            history(count).STY = startY
            history(count).STZ = startZ
            history(count).ENX = endX
            history(count).ENY = endY
            history(count).ENZ = endZ
            history(count).TableName = tableName
            ' The column name is "Fugo" again. A history reader therefore finds creations,
            ' deletions and the first entry of every update under one column.
            history(count).ColumnName = "Fugo"
            history(count).Comment = "梁符号"
            history(count).UpdateDate = updateDate
            history(count).PcName = Environment.MachineName
            history(count).NickName = Environment.UserName
            ' The old symbol is kept so the deletion entry still shows what was removed.
            history(count).OldContents = oldBeam.Fugo
            ' An empty new value marks the entry as a deletion. As with creation, no other member
            ' of the removed beam is recorded.
            history(count).NewContents = ""
            ' As in creation, count rises by exactly one. A deletion call entered with count 12
            ' leaves the entry at index 12 and count at 13.
            count = count + 1
            ' The return value gives a deletion no distinct result from a creation. Only the empty
            ' side of the contents tells the two apart.
            AppendBeamHistory = 0

        Else

            ' Update case. Both beams are set here: the first test rules out a Nothing oldBeam and
            ' the second rules out a Nothing newBeam. The location is taken from oldBeam, so a
            ' change of BlockNumber or SegmentNumber does not change where the entries are filed.
            ' Those two members are also not among the compared ones, so changing only them yields
            ' just the symbol entry.
            blockNumber = oldBeam.BlockNumber : segmentNumber = oldBeam.SegmentNumber
            ' The fallback uses the old beam's block number even when newBeam has a different one.
            ' Example: old BlockNumber 3, new BlockNumber 4 and startZ 0 give STZ 3 on every entry
            ' this update writes.
            If startZ = 0 Then startZ = blockNumber
            ' endZ follows the same rule from oldBeam.SegmentNumber. Once set, startZ and endZ
            ' stay fixed for all the entries written below.
            If endZ = 0 Then endZ = segmentNumber

            ' The symbol entry always takes index count. If count is 20 on entry, it lands at 20,
            ' and the first differing member, if any, lands at 21.
            ReDim Preserve history(count)

            ' The symbol entry is written unconditionally, even when Fugo is the same on both
            ' sides. Each update therefore adds at least one entry, and two identical beams still
            ' produce exactly one.
            history(count) = New FileFormat.HISTORYINFOxStructure
            ' GID and the six coordinates are settled before the first entry and never changed
            ' afterwards. All entries of one update therefore carry identical location fields.
            history(count).GID = gid
            history(count).STX = startX
            history(count).STY = startY
            history(count).STZ = startZ
            history(count).ENX = endX
            history(count).ENY = endY
            history(count).ENZ = endZ
            history(count).TableName = tableName
            ' The update's symbol entry uses the same column name and label as creation and
            ' deletion. The three cases are told apart by which contents are empty: neither side
            ' is empty here, unless a symbol itself is empty.
            history(count).ColumnName = "Fugo"
            history(count).Comment = "梁符号"
            history(count).UpdateDate = updateDate
            history(count).PcName = Environment.MachineName
            history(count).NickName = Environment.UserName
            ' Both symbols are stored even when they match, so an unchanged symbol shows the same
            ' text as old and new.
            history(count).OldContents = oldBeam.Fugo
            ' Old and new symbols each come from their own beam. Fugo is not among the members
            ' compared below, so this entry is the only record of a symbol change.
            history(count).NewContents = newBeam.Fugo
            ' count is advanced before any comparison, so each check below writes to the slot just
            ' after the last filled one.
            count = count + 1
            ' The return value is fixed here, before any comparison, and none of the entries below
            ' alter it.
            AppendBeamHistory = 0

            ' From here on, each member is compared on its own and adds an entry only when old and
            ' new differ. Entries follow the order of these checks, after the symbol entry. With
            ' every compared member differing, an update adds 101 entries (the symbol plus 100
            ' comparisons), so a call entered with count 10 leaves with 111. If a compared member
            ' is a String, VB's <> treats Nothing and "" as equal, so that change adds nothing.
            ' String comparison also follows the file's Option Compare setting.
            If oldBeam.StageNumber <> newBeam.StageNumber Then
                ' StageNumber is compared first of the 100 members. Entered with count 0, the
                ' symbol entry sits at 0 and a changed StageNumber lands at 1, leaving the array
                ' with two slots.
                ReDim Preserve history(count)

                ' Each comparison block creates its own instance. No entry shares an object with
                ' another, so a later change to one entry leaves the others as they are.
                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                ' The column recorded is "ST" while the member read is StageNumber. The ColumnName
                ' strings are literals independent of the member names, so renaming a member
                ' leaves the recorded column unchanged.
                history(count).ColumnName = "ST"
                ' The label reads 構造種別 with the list 1=RC, 2=S, 3=SRC. If StageNumber holds those
                ' codes, a change from RC to S is recorded as old 1 and new 2.
                history(count).Comment = "構造種別(1=RC,2=S,3=SRC)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                ' Member values are assigned directly into the contents fields with no explicit
                ' formatting applied here.
                history(count).OldContents = oldBeam.StageNumber
                ' OldContents is always read from oldBeam and NewContents always from newBeam, in
                ' this block and in every block below.
                history(count).NewContents = newBeam.StageNumber
                count = count + 1
            End If

            ' KIND is compared as a whole value, so any difference in it gives one entry.
            If oldBeam.KIND <> newBeam.KIND Then
                ' KIND is the second comparison. With the symbol at index count, a KIND change
                ' lands at count + 1 when StageNumber is unchanged, and at count + 2 when
                ' StageNumber also changed.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "KIND"
                ' The label 種類 means kind. Every entry carries its own label, so the history can
                ' be read without a separate lookup of the column codes.
                history(count).Comment = "種類"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.KIND
                ' When only KIND differs, the update adds two entries in total: the symbol at
                ' count and this one at count + 1.
                history(count).NewContents = newBeam.KIND
                count = count + 1
            End If

            ' Shape dimensions for the left, centre and right are stored under the short column
            ' codes LBB, LDD, CBB, CDD, RBB and RDD, which differ from the member names. Each side
            ' is checked on its own, so a change to one side adds one entry, not three. If these
            ' members are floating-point, the exact <> means a difference as small as 250 against
            ' 250.0000001 still adds an entry.
            If oldBeam.LeftBottomWidth <> newBeam.LeftBottomWidth Then
                ' LBB is comparison 3 of 100. When every earlier comparison also differs and count
                ' was 0 on entry, this entry lands at index 3.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LBB"
                ' The label gives the value in millimetres (㎜) and lists the letters A, E, O and
                ' L. The left depth label below lists the same letters.
                history(count).Comment = "形状(Ａ　or E or O or L)B(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftBottomWidth
                ' For a left width changed from 300 to 350, this entry stores old 300 and new 350
                ' under LBB.
                history(count).NewContents = newBeam.LeftBottomWidth
                count = count + 1
            End If

            If oldBeam.LeftDeckDepth <> newBeam.LeftDeckDepth Then
                ' Width and depth on one side are separate comparisons. Changing the left section
                ' from 300 × 600 to 350 × 650 adds two entries, LBB followed by LDD.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LDD"
                ' The label is the same as the LBB one except for D in place of B, which marks the
                ' depth dimension.
                history(count).Comment = "形状(Ａ　or E or O or L)D(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftDeckDepth
                ' LDD is comparison 4. Its entry follows LBB's directly when both change.
                history(count).NewContents = newBeam.LeftDeckDepth
                count = count + 1
            End If

            ' The centre width and depth are separate members from the left and right ones.
            ' Setting all three sides to the same new width adds three entries.
            If oldBeam.CenterBottomWidth <> newBeam.CenterBottomWidth Then
                ' CBB is comparison 5. With all earlier comparisons differing, it lands at count +
                ' 5.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CBB"
                history(count).Comment = "形状(Ａ　or C)B(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CenterBottomWidth
                history(count).NewContents = newBeam.CenterBottomWidth
                count = count + 1
            End If

            If oldBeam.CenterDeckDepth <> newBeam.CenterDeckDepth Then
                ' CDD is comparison 6. Example: a centre depth changed from 700 to 750 adds one
                ' entry under CDD with old 700 and new 750.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CDD"
                ' The centre depth label mirrors the centre width label, with D for B.
                history(count).Comment = "形状(Ａ　or C)D(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CenterDeckDepth
                history(count).NewContents = newBeam.CenterDeckDepth
                count = count + 1
            End If

            If oldBeam.RightBottomWidth <> newBeam.RightBottomWidth Then
                ' RBB is comparison 7, RDD comparison 8. A fully changed section therefore
                ' occupies count + 3 through count + 8 when StageNumber and KIND also changed.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RBB"
                history(count).Comment = "形状(Ａ　or E or I or R)B(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightBottomWidth
                history(count).NewContents = newBeam.RightBottomWidth
                count = count + 1
            End If

            If oldBeam.RightDeckDepth <> newBeam.RightDeckDepth Then
                ' RDD closes the six shape comparisons. If only the right side changes, width and
                ' depth, the update adds three entries: symbol, RBB, RDD.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RDD"
                ' The right depth label matches the right width label except for D.
                history(count).Comment = "形状(Ａ　or E or I or R)D(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightDeckDepth
                history(count).NewContents = newBeam.RightDeckDepth
                count = count + 1
            End If

            ' These RC haunch lengths go under LLLRC and RLLRC. The steel haunch lengths further
            ' down are separate members under LLLS and RLLS, so each kind is tracked
            ' independently.
            If oldBeam.LeftLengthRc <> newBeam.LeftLengthRc Then
                ' LLLRC is comparison 9. It lands at count + 9 when all earlier comparisons
                ' differ.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LLLRC"
                ' The label reads ハンチ長, haunch length, measured 柱面から, from the column face. It
                ' lists the letters E, O and L.
                history(count).Comment = "形状 ハンチ長(E　or O or L)柱面から"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftLengthRc
                ' NewContents holds the length from newBeam. A haunch length changed from 0 to 400
                ' is recorded as old 0 and new 400.
                history(count).NewContents = newBeam.LeftLengthRc
                count = count + 1
            End If

            If oldBeam.RightLengthRc <> newBeam.RightLengthRc Then
                ' RLLRC is comparison 10 and the last of the RC haunch pair. Left and right
                ' lengths are independent, so changing only the right one adds a single entry.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RLLRC"
                ' The right haunch label lists E, O and R, unlike the left one's E, O and L.
                history(count).Comment = "形状 ハンチ長(E　or O or R)柱面から"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightLengthRc
                history(count).NewContents = newBeam.RightLengthRc
                count = count + 1
            End If

            ' Main-bar data for the left end. The nested members are read on both beams without a
            ' check. If LTEK, CTEK, RTEK or the other grouped members below are reference types,
            ' they must be set on both beams. Each end has 14 compared members: FKEI, HKEI and
            ' twelve bar counts, giving up to 42 entries for the three ends together. Each column
            ' name is the group prefix and the member name joined by an underscore.
            If oldBeam.LTEK.FKEI <> newBeam.LTEK.FKEI Then
                ' LTEK_FKEI is comparison 11. With every earlier comparison differing and count 0
                ' on entry, this entry lands at index 11.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_FKEI"
                ' The label 主筋…使用鉄筋太 names the main bar used, marked 太 (thick). The HKEI label
                ' below is the same with 細 (thin).
                history(count).Comment = "主筋(Ａ or E or O or L)使用鉄筋太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.FKEI
                ' If FKEI changes from one bar size to another, this single entry records both
                ' sizes. HKEI is checked separately, so a change to both adds two entries.
                history(count).NewContents = newBeam.LTEK.FKEI
                count = count + 1
            End If

            If oldBeam.LTEK.HKEI <> newBeam.LTEK.HKEI Then
                ' LTEK_HKEI is comparison 12 and follows LTEK_FKEI when both change.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_HKEI"
                ' The thin-bar label differs from the thick one only in its last character, 細 in
                ' place of 太.
                history(count).Comment = "主筋(Ａ or E or O or L)使用鉄筋細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.HKEI
                history(count).NewContents = newBeam.LTEK.HKEI
                count = count + 1
            End If

            ' The u members are described as upper bars and the d members as lower bars, one
            ' member per layer from 1 to 3. Each layer has a futo and a hoso value, so changing
            ' both in one layer adds two entries.
            If oldBeam.LTEK.u1futo <> newBeam.LTEK.u1futo Then
                ' LTEK_u1futo is comparison 13, the first of the twelve bar-count comparisons for
                ' the left end.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_u1futo"
                ' The label reads 主筋本数, number of main bars, 上段筋１段筋, top bars layer 1, 太. The
                ' digit after u and d in the member name matches the layer digit in the label.
                history(count).Comment = "主筋本数(Ａ or E or O or L)上段筋１段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.u1futo
                ' For a layer-1 top count raised from 3 to 4, this entry stores old 3 and new 4.
                history(count).NewContents = newBeam.LTEK.u1futo
                count = count + 1
            End If

            If oldBeam.LTEK.u1hoso <> newBeam.LTEK.u1hoso Then
                ' LTEK_u1hoso is comparison 14. Its label is the u1futo label with 細 in place of
                ' 太.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_u1hoso"
                ' A layer of the left end with both futo and hoso changed gives two adjacent
                ' entries, first futo, then hoso.
                history(count).Comment = "主筋本数(Ａ or E or O or L)上段筋１段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.u1hoso
                history(count).NewContents = newBeam.LTEK.u1hoso
                count = count + 1
            End If

            If oldBeam.LTEK.u2futo <> newBeam.LTEK.u2futo Then
                ' LTEK_u2futo is comparison 15, for top bars layer 2 (２段筋).
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_u2futo"
                ' Layer numbers in the labels use full-width digits (１, ２, ３), while the column
                ' names use ASCII digits.
                history(count).Comment = "主筋本数(Ａ or E or O or L)上段筋２段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.u2futo
                history(count).NewContents = newBeam.LTEK.u2futo
                count = count + 1
            End If

            If oldBeam.LTEK.u2hoso <> newBeam.LTEK.u2hoso Then
                ' LTEK_u2hoso is comparison 16.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_u2hoso"
                history(count).Comment = "主筋本数(Ａ or E or O or L)上段筋２段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.u2hoso
                history(count).NewContents = newBeam.LTEK.u2hoso
                count = count + 1
            End If

            If oldBeam.LTEK.u3futo <> newBeam.LTEK.u3futo Then
                ' LTEK_u3futo is comparison 17, for top bars layer 3 (３段筋).
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_u3futo"
                history(count).Comment = "主筋本数(Ａ or E or O or L)上段筋３段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.u3futo
                history(count).NewContents = newBeam.LTEK.u3futo
                count = count + 1
            End If

            If oldBeam.LTEK.u3hoso <> newBeam.LTEK.u3hoso Then
                ' LTEK_u3hoso is comparison 18. If all six top-bar counts of the left end change,
                ' they fill offsets 13 to 18 when everything earlier also changed.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_u3hoso"
                history(count).Comment = "主筋本数(Ａ or E or O or L)上段筋３段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.u3hoso
                history(count).NewContents = newBeam.LTEK.u3hoso
                count = count + 1
            End If

            ' The lower-bar checks mirror the upper-bar ones: three layers, each with a futo and a
            ' hoso member.
            If oldBeam.LTEK.d1futo <> newBeam.LTEK.d1futo Then
                ' LTEK_d1futo is comparison 19, the first bottom-bar count. The label switches
                ' from 上段筋 to 下段筋.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_d1futo"
                ' Apart from 下段筋 in place of 上段筋, the bottom-bar labels follow the same pattern as
                ' the top-bar labels.
                history(count).Comment = "主筋本数(Ａ or E or O or L)下段筋１段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.d1futo
                history(count).NewContents = newBeam.LTEK.d1futo
                count = count + 1
            End If

            If oldBeam.LTEK.d1hoso <> newBeam.LTEK.d1hoso Then
                ' LTEK_d1hoso is comparison 20.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_d1hoso"
                history(count).Comment = "主筋本数(Ａ or E or O or L)下段筋１段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.d1hoso
                history(count).NewContents = newBeam.LTEK.d1hoso
                count = count + 1
            End If

            If oldBeam.LTEK.d2futo <> newBeam.LTEK.d2futo Then
                ' LTEK_d2futo is comparison 21.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_d2futo"
                history(count).Comment = "主筋本数(Ａ or E or O or L)下段筋２段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.d2futo
                history(count).NewContents = newBeam.LTEK.d2futo
                count = count + 1
            End If

            If oldBeam.LTEK.d2hoso <> newBeam.LTEK.d2hoso Then
                ' LTEK_d2hoso is comparison 22.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_d2hoso"
                history(count).Comment = "主筋本数(Ａ or E or O or L)下段筋２段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.d2hoso
                history(count).NewContents = newBeam.LTEK.d2hoso
                count = count + 1
            End If

            If oldBeam.LTEK.d3futo <> newBeam.LTEK.d3futo Then
                ' LTEK_d3futo is comparison 23.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_d3futo"
                history(count).Comment = "主筋本数(Ａ or E or O or L)下段筋３段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.d3futo
                history(count).NewContents = newBeam.LTEK.d3futo
                count = count + 1
            End If

            If oldBeam.LTEK.d3hoso <> newBeam.LTEK.d3hoso Then
                ' LTEK_d3hoso is comparison 24, the last of the left main-bar group. A fully
                ' changed left group fills offsets 11 to 24, fourteen entries in a row.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LTEK_d3hoso"
                history(count).Comment = "主筋本数(Ａ or E or O or L)下段筋３段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LTEK.d3hoso
                history(count).NewContents = newBeam.LTEK.d3hoso
                count = count + 1
            End If

            ' Centre main bars use the same 14 members as the left end under the CTEK_ prefix, in
            ' the same order.
            If oldBeam.CTEK.FKEI <> newBeam.CTEK.FKEI Then
                ' CTEK_FKEI is comparison 25 and opens the centre main-bar group. When every
                ' earlier comparison differs and count was 0 on entry, it lands at index 25.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_FKEI"
                ' The centre main-bar labels list only A and C, matching the centre shape labels.
                history(count).Comment = "主筋(Ａ or C)使用鉄筋太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.FKEI
                history(count).NewContents = newBeam.CTEK.FKEI
                count = count + 1
            End If

            If oldBeam.CTEK.HKEI <> newBeam.CTEK.HKEI Then
                ' CTEK_HKEI is comparison 26.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_HKEI"
                history(count).Comment = "主筋(Ａ or C)使用鉄筋細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.HKEI
                history(count).NewContents = newBeam.CTEK.HKEI
                count = count + 1
            End If

            If oldBeam.CTEK.u1futo <> newBeam.CTEK.u1futo Then
                ' CTEK_u1futo is comparison 27.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_u1futo"
                ' The centre count labels repeat the left ones with (Ａ or C) in place of (Ａ or E
                ' or O or L).
                history(count).Comment = "主筋本数(Ａ or C)上段筋１段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.u1futo
                history(count).NewContents = newBeam.CTEK.u1futo
                count = count + 1
            End If

            If oldBeam.CTEK.u1hoso <> newBeam.CTEK.u1hoso Then
                ' CTEK_u1hoso is comparison 28.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_u1hoso"
                history(count).Comment = "主筋本数(Ａ or C)上段筋１段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.u1hoso
                history(count).NewContents = newBeam.CTEK.u1hoso
                count = count + 1
            End If

            If oldBeam.CTEK.u2futo <> newBeam.CTEK.u2futo Then
                ' CTEK_u2futo is comparison 29.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_u2futo"
                history(count).Comment = "主筋本数(Ａ or C)上段筋２段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.u2futo
                history(count).NewContents = newBeam.CTEK.u2futo
                count = count + 1
            End If

            If oldBeam.CTEK.u2hoso <> newBeam.CTEK.u2hoso Then
                ' CTEK_u2hoso is comparison 30.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_u2hoso"
                history(count).Comment = "主筋本数(Ａ or C)上段筋２段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.u2hoso
                history(count).NewContents = newBeam.CTEK.u2hoso
                count = count + 1
            End If

            If oldBeam.CTEK.u3futo <> newBeam.CTEK.u3futo Then
                ' CTEK_u3futo is comparison 31.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_u3futo"
                history(count).Comment = "主筋本数(Ａ or C)上段筋３段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.u3futo
                history(count).NewContents = newBeam.CTEK.u3futo
                count = count + 1
            End If

            If oldBeam.CTEK.u3hoso <> newBeam.CTEK.u3hoso Then
                ' CTEK_u3hoso is comparison 32. A change to only the centre top bars cannot reach
                ' the left or right entries, since each group reads a different member of the
                ' beam.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_u3hoso"
                history(count).Comment = "主筋本数(Ａ or C)上段筋３段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.u3hoso
                history(count).NewContents = newBeam.CTEK.u3hoso
                count = count + 1
            End If

            If oldBeam.CTEK.d1futo <> newBeam.CTEK.d1futo Then
                ' CTEK_d1futo is comparison 33.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_d1futo"
                history(count).Comment = "主筋本数(Ａ or C)下段筋１段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.d1futo
                history(count).NewContents = newBeam.CTEK.d1futo
                count = count + 1
            End If

            If oldBeam.CTEK.d1hoso <> newBeam.CTEK.d1hoso Then
                ' CTEK_d1hoso is comparison 34.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_d1hoso"
                history(count).Comment = "主筋本数(Ａ or C)下段筋１段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.d1hoso
                history(count).NewContents = newBeam.CTEK.d1hoso
                count = count + 1
            End If

            If oldBeam.CTEK.d2futo <> newBeam.CTEK.d2futo Then
                ' CTEK_d2futo is comparison 35.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_d2futo"
                history(count).Comment = "主筋本数(Ａ or C)下段筋２段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.d2futo
                history(count).NewContents = newBeam.CTEK.d2futo
                count = count + 1
            End If

            If oldBeam.CTEK.d2hoso <> newBeam.CTEK.d2hoso Then
                ' CTEK_d2hoso is comparison 36.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_d2hoso"
                history(count).Comment = "主筋本数(Ａ or C)下段筋２段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.d2hoso
                history(count).NewContents = newBeam.CTEK.d2hoso
                count = count + 1
            End If

            If oldBeam.CTEK.d3futo <> newBeam.CTEK.d3futo Then
                ' CTEK_d3futo is comparison 37.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_d3futo"
                history(count).Comment = "主筋本数(Ａ or C)下段筋３段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.d3futo
                history(count).NewContents = newBeam.CTEK.d3futo
                count = count + 1
            End If

            If oldBeam.CTEK.d3hoso <> newBeam.CTEK.d3hoso Then
                ' CTEK_d3hoso is comparison 38, closing the centre group at offsets 25 to 38 when
                ' all of them change.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CTEK_d3hoso"
                history(count).Comment = "主筋本数(Ａ or C)下段筋３段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CTEK.d3hoso
                history(count).NewContents = newBeam.CTEK.d3hoso
                count = count + 1
            End If

            ' Right main bars use the RTEK_ prefix. The member order matches the left and centre
            ' groups, so one end's entries stay contiguous in the array.
            If oldBeam.RTEK.FKEI <> newBeam.RTEK.FKEI Then
                ' RTEK_FKEI is comparison 39 and opens the right main-bar group.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_FKEI"
                history(count).Comment = "主筋(Ａ or E or I or R)使用鉄筋太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.FKEI
                history(count).NewContents = newBeam.RTEK.FKEI
                count = count + 1
            End If

            If oldBeam.RTEK.HKEI <> newBeam.RTEK.HKEI Then
                ' RTEK_HKEI is comparison 40.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_HKEI"
                history(count).Comment = "主筋(Ａ or E or I or R)使用鉄筋細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.HKEI
                history(count).NewContents = newBeam.RTEK.HKEI
                count = count + 1
            End If

            If oldBeam.RTEK.u1futo <> newBeam.RTEK.u1futo Then
                ' RTEK_u1futo is comparison 41.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_u1futo"
                history(count).Comment = "主筋本数(Ａ or E or I or R)上段筋１段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.u1futo
                history(count).NewContents = newBeam.RTEK.u1futo
                count = count + 1
            End If

            If oldBeam.RTEK.u1hoso <> newBeam.RTEK.u1hoso Then
                ' RTEK_u1hoso is comparison 42.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_u1hoso"
                history(count).Comment = "主筋本数(Ａ or E or I or R)上段筋１段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.u1hoso
                history(count).NewContents = newBeam.RTEK.u1hoso
                count = count + 1
            End If

            If oldBeam.RTEK.u2futo <> newBeam.RTEK.u2futo Then
                ' RTEK_u2futo is comparison 43.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_u2futo"
                history(count).Comment = "主筋本数(Ａ or E or I or R)上段筋２段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.u2futo
                history(count).NewContents = newBeam.RTEK.u2futo
                count = count + 1
            End If

            If oldBeam.RTEK.u2hoso <> newBeam.RTEK.u2hoso Then
                ' RTEK_u2hoso is comparison 44.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_u2hoso"
                history(count).Comment = "主筋本数(Ａ or E or I or R)上段筋２段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.u2hoso
                history(count).NewContents = newBeam.RTEK.u2hoso
                count = count + 1
            End If

            If oldBeam.RTEK.u3futo <> newBeam.RTEK.u3futo Then
                ' RTEK_u3futo is comparison 45.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_u3futo"
                history(count).Comment = "主筋本数(Ａ or E or I or R)上段筋３段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.u3futo
                history(count).NewContents = newBeam.RTEK.u3futo
                count = count + 1
            End If

            If oldBeam.RTEK.u3hoso <> newBeam.RTEK.u3hoso Then
                ' RTEK_u3hoso is comparison 46.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_u3hoso"
                history(count).Comment = "主筋本数(Ａ or E or I or R)上段筋３段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.u3hoso
                history(count).NewContents = newBeam.RTEK.u3hoso
                count = count + 1
            End If

            If oldBeam.RTEK.d1futo <> newBeam.RTEK.d1futo Then
                ' RTEK_d1futo is comparison 47.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_d1futo"
                history(count).Comment = "主筋本数(Ａ or E or I or R)下段筋１段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.d1futo
                history(count).NewContents = newBeam.RTEK.d1futo
                count = count + 1
            End If

            If oldBeam.RTEK.d1hoso <> newBeam.RTEK.d1hoso Then
                ' RTEK_d1hoso is comparison 48.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_d1hoso"
                history(count).Comment = "主筋本数(Ａ or E or I or R)下段筋１段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.d1hoso
                history(count).NewContents = newBeam.RTEK.d1hoso
                count = count + 1
            End If

            If oldBeam.RTEK.d2futo <> newBeam.RTEK.d2futo Then
                ' RTEK_d2futo is comparison 49.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_d2futo"
                history(count).Comment = "主筋本数(Ａ or E or I or R)下段筋２段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.d2futo
                history(count).NewContents = newBeam.RTEK.d2futo
                count = count + 1
            End If

            If oldBeam.RTEK.d2hoso <> newBeam.RTEK.d2hoso Then
                ' RTEK_d2hoso is comparison 50.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_d2hoso"
                history(count).Comment = "主筋本数(Ａ or E or I or R)下段筋２段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.d2hoso
                history(count).NewContents = newBeam.RTEK.d2hoso
                count = count + 1
            End If

            If oldBeam.RTEK.d3futo <> newBeam.RTEK.d3futo Then
                ' RTEK_d3futo is comparison 51.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_d3futo"
                history(count).Comment = "主筋本数(Ａ or E or I or R)下段筋３段筋　太"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.d3futo
                history(count).NewContents = newBeam.RTEK.d3futo
                count = count + 1
            End If

            If oldBeam.RTEK.d3hoso <> newBeam.RTEK.d3hoso Then
                ' RTEK_d3hoso is comparison 52. All three main-bar groups together cover offsets
                ' 11 to 52, the 42 entries counted above.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RTEK_d3hoso"
                history(count).Comment = "主筋本数(Ａ or E or I or R)下段筋３段筋　細"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RTEK.d3hoso
                history(count).NewContents = newBeam.RTEK.d3hoso
                count = count + 1
            End If

            ' Stirrup data is read from LeftStiffener, CSTP and RightStiffener but
            ' recorded under the LSTP_, CSTP_ and RSTP_ column names. Four members per end (KEI,
            ' NUM, TYPS, PIT) give up to 12 entries.
            If oldBeam.LeftStiffener.KEI <> newBeam.LeftStiffener.KEI Then
                ' LSTP_KEI is comparison 53, the first stirrup comparison. With all earlier
                ' comparisons differing and count 0 on entry, it lands at index 53 and the array
                ' then has 54 slots.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LSTP_KEI"
                ' The label 肋筋…径 gives the stirrup diameter for the letters A, E, O and L.
                history(count).Comment = "肋筋(Ａ or E or O or L) 径"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftStiffener.KEI
                ' For a stirrup diameter changed from one size to another, this entry records both
                ' values under LSTP_KEI, not under a LeftStiffener column.
                history(count).NewContents = newBeam.LeftStiffener.KEI
                count = count + 1
            End If

            If oldBeam.LeftStiffener.NUM <> newBeam.LeftStiffener.NUM Then
                ' LSTP_NUM is comparison 54.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LSTP_NUM"
                ' The count label 肋筋本数(L) names only L, while the diameter and pitch labels of the
                ' left end list A, E, O and L.
                history(count).Comment = "肋筋本数(L)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftStiffener.NUM
                history(count).NewContents = newBeam.LeftStiffener.NUM
                count = count + 1
            End If

            If oldBeam.LeftStiffener.TYPS <> newBeam.LeftStiffener.TYPS Then
                ' LSTP_TYPS is comparison 55.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LSTP_TYPS"
                ' The type label reads 肋筋タイプ(L) followed by スパイラル, spiral.
                history(count).Comment = "肋筋タイプ(L)スパイラル"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftStiffener.TYPS
                history(count).NewContents = newBeam.LeftStiffener.TYPS
                count = count + 1
            End If

            If oldBeam.LeftStiffener.PIT <> newBeam.LeftStiffener.PIT Then
                ' LSTP_PIT is comparison 56. Example: a left pitch changed from 100 to 150 adds
                ' one entry with old 100 and new 150.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LSTP_PIT"
                ' The pitch label ピッチ lists the same letters as the left diameter label.
                history(count).Comment = "肋筋(Ａ or E or O or L)ピッチ"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftStiffener.PIT
                history(count).NewContents = newBeam.LeftStiffener.PIT
                count = count + 1
            End If

            ' The centre stirrup group uses the same four members as the left, under the CSTP_
            ' prefix.
            If oldBeam.CSTP.KEI <> newBeam.CSTP.KEI Then
                ' CSTP_KEI is comparison 57. For the centre, the member read and the column prefix
                ' share the name CSTP, unlike the left and right groups.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CSTP_KEI"
                ' The centre stirrup labels list A and C, or only C in the count and type labels.
                history(count).Comment = "肋筋(Ａ or C) 径"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CSTP.KEI
                history(count).NewContents = newBeam.CSTP.KEI
                count = count + 1
            End If

            If oldBeam.CSTP.NUM <> newBeam.CSTP.NUM Then
                ' CSTP_NUM is comparison 58.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CSTP_NUM"
                history(count).Comment = "肋筋本数(C)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CSTP.NUM
                history(count).NewContents = newBeam.CSTP.NUM
                count = count + 1
            End If

            If oldBeam.CSTP.TYPS <> newBeam.CSTP.TYPS Then
                ' CSTP_TYPS is comparison 59.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CSTP_TYPS"
                history(count).Comment = "肋筋タイプ(C)スパイラル"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CSTP.TYPS
                history(count).NewContents = newBeam.CSTP.TYPS
                count = count + 1
            End If

            If oldBeam.CSTP.PIT <> newBeam.CSTP.PIT Then
                ' CSTP_PIT is comparison 60.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CSTP_PIT"
                history(count).Comment = "肋筋(Ａ or C)ピッチ"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CSTP.PIT
                history(count).NewContents = newBeam.CSTP.PIT
                count = count + 1
            End If

            ' The right stirrup group uses the same four members under the RSTP_ prefix.
            If oldBeam.RightStiffener.KEI <> newBeam.RightStiffener.KEI Then
                ' RSTP_KEI is comparison 61, the first of the right stirrup group, which ends at
                ' 64.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RSTP_KEI"
                history(count).Comment = "肋筋(Ａ or E or I or R) 径"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightStiffener.KEI
                history(count).NewContents = newBeam.RightStiffener.KEI
                count = count + 1
            End If

            If oldBeam.RightStiffener.NUM <> newBeam.RightStiffener.NUM Then
                ' RSTP_NUM is comparison 62.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RSTP_NUM"
                history(count).Comment = "肋筋本数(R)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightStiffener.NUM
                history(count).NewContents = newBeam.RightStiffener.NUM
                count = count + 1
            End If

            If oldBeam.RightStiffener.TYPS <> newBeam.RightStiffener.TYPS Then
                ' RSTP_TYPS is comparison 63.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RSTP_TYPS"
                history(count).Comment = "肋筋タイプ(R)スパイラル"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightStiffener.TYPS
                history(count).NewContents = newBeam.RightStiffener.TYPS
                count = count + 1
            End If

            If oldBeam.RightStiffener.PIT <> newBeam.RightStiffener.PIT Then
                ' RSTP_PIT is comparison 64. A change to all three pitches adds three entries, at
                ' offsets 56, 60 and 64 when everything between also changed.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RSTP_PIT"
                history(count).Comment = "肋筋(Ａ or E or I or R)ピッチ"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightStiffener.PIT
                history(count).NewContents = newBeam.RightStiffener.PIT
                count = count + 1
            End If

            ' HARD, HARK, StiffenerCount, SCUTOFF, ECUTOFF and TypeS are single members of the
            ' beam itself, each adding at most one entry.
            If oldBeam.HARD <> newBeam.HARD Then
                ' HARD is comparison 65. With every earlier comparison differing and count 0 on
                ' entry, it lands at index 65.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "HARD"
                ' The label 腹筋段数 is the number of rows of web bars.
                history(count).Comment = "腹筋段数"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.HARD
                history(count).NewContents = newBeam.HARD
                count = count + 1
            End If

            If oldBeam.HARK <> newBeam.HARK Then
                ' HARK is comparison 66.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "HARK"
                ' The label 腹筋径 is followed by Dxx, the pattern in which the web-bar diameter is
                ' written.
                history(count).Comment = "腹筋径 Dxx"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.HARK
                history(count).NewContents = newBeam.HARK
                count = count + 1
            End If

            ' StiffenerCount is recorded under the column name "STPS", not under its member name.
            If oldBeam.StiffenerCount <> newBeam.StiffenerCount Then
                ' STPS is comparison 67.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "STPS"
                ' The label STP種類数 means the number of STP kinds.
                history(count).Comment = "STP種類数"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.StiffenerCount
                history(count).NewContents = newBeam.StiffenerCount
                count = count + 1
            End If

            ' SCUTOFF and ECUTOFF are compared separately, so changing both adds two entries.
            If oldBeam.SCUTOFF <> newBeam.SCUTOFF Then
                ' SCUTOFF is comparison 68.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "SCUTOFF"
                ' The label gives the cut-off bar length at the left end side (左端側長さ) in
                ' millimetres. The ECUTOFF label is the same for the right end side (右端側長さ).
                history(count).Comment = "カットオフ筋長さ　左端側長さ(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.SCUTOFF
                history(count).NewContents = newBeam.SCUTOFF
                count = count + 1
            End If

            If oldBeam.ECUTOFF <> newBeam.ECUTOFF Then
                ' ECUTOFF is comparison 69. Changing only this length adds the symbol entry and
                ' this one, two entries in total.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "ECUTOFF"
                history(count).Comment = "カットオフ筋長さ　右端側長さ(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.ECUTOFF
                history(count).NewContents = newBeam.ECUTOFF
                count = count + 1
            End If

            If oldBeam.TypeS <> newBeam.TypeS Then
                ' TypeS is comparison 70, the last of the single members before the steel-section
                ' groups.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "TypeS"
                ' The label S 断面タイプ is the S section type.
                history(count).Comment = "S 断面タイプ"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.TypeS
                history(count).NewContents = newBeam.TypeS
                count = count + 1
            End If

            ' Steel section data for the start, centre and end has seven members each (KEI, HH,
            ' BB, TW, TF, RR, MM), giving up to 21 entries. Here the column prefixes LShape_,
            ' CShape_ and RShape_ match the member names.
            If oldBeam.LShape.KEI <> newBeam.LShape.KEI Then
                ' LShape_KEI is comparison 71 and opens the start steel section group, which runs
                ' to 77.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LShape_KEI"
                ' The start labels begin with S始端, the centre ones with S中央 and the end ones with
                ' S終端. The KEI label 鋼材タイプ is the steel type.
                history(count).Comment = "S始端 鋼材タイプ"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LShape.KEI
                history(count).NewContents = newBeam.LShape.KEI
                count = count + 1
            End If

            If oldBeam.LShape.HH <> newBeam.LShape.HH Then
                ' LShape_HH is comparison 72. Its label gives H in millimetres.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LShape_HH"
                history(count).Comment = "S始端 H(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LShape.HH
                history(count).NewContents = newBeam.LShape.HH
                count = count + 1
            End If

            If oldBeam.LShape.BB <> newBeam.LShape.BB Then
                ' LShape_BB is comparison 73. Its label gives B in millimetres.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LShape_BB"
                history(count).Comment = "S始端 B(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LShape.BB
                ' A flange width changed from 200 to 250 adds one entry with old 200 and new 250
                ' under LShape_BB.
                history(count).NewContents = newBeam.LShape.BB
                count = count + 1
            End If

            If oldBeam.LShape.TW <> newBeam.LShape.TW Then
                ' LShape_TW is comparison 74, the web thickness tw.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LShape_TW"
                history(count).Comment = "S始端 tw(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LShape.TW
                history(count).NewContents = newBeam.LShape.TW
                count = count + 1
            End If

            If oldBeam.LShape.TF <> newBeam.LShape.TF Then
                ' LShape_TF is comparison 75, labelled TF in millimetres.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LShape_TF"
                history(count).Comment = "S始端 TF(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LShape.TF
                history(count).NewContents = newBeam.LShape.TF
                count = count + 1
            End If

            If oldBeam.LShape.RR <> newBeam.LShape.RR Then
                ' LShape_RR is comparison 76, labelled R in millimetres.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LShape_RR"
                history(count).Comment = "S始端 R(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LShape.RR
                history(count).NewContents = newBeam.LShape.RR
                count = count + 1
            End If

            If oldBeam.LShape.MM <> newBeam.LShape.MM Then
                ' LShape_MM is comparison 77.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LShape_MM"
                ' The label 材料番号 is the material number.
                history(count).Comment = "S始端 材料番号"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LShape.MM
                history(count).NewContents = newBeam.LShape.MM
                count = count + 1
            End If

            ' The centre steel section uses the same seven members as the start, under the CShape_
            ' prefix.
            If oldBeam.CShape.KEI <> newBeam.CShape.KEI Then
                ' CShape_KEI is comparison 78 and opens the centre steel section group, which runs
                ' to 84.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CShape_KEI"
                history(count).Comment = "S中央 鋼材タイプ"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CShape.KEI
                history(count).NewContents = newBeam.CShape.KEI
                count = count + 1
            End If

            If oldBeam.CShape.HH <> newBeam.CShape.HH Then
                ' CShape_HH is comparison 79.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CShape_HH"
                history(count).Comment = "S中央 H(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CShape.HH
                history(count).NewContents = newBeam.CShape.HH
                count = count + 1
            End If

            If oldBeam.CShape.BB <> newBeam.CShape.BB Then
                ' CShape_BB is comparison 80.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CShape_BB"
                history(count).Comment = "S中央 B(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CShape.BB
                history(count).NewContents = newBeam.CShape.BB
                count = count + 1
            End If

            If oldBeam.CShape.TW <> newBeam.CShape.TW Then
                ' CShape_TW is comparison 81.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CShape_TW"
                history(count).Comment = "S中央 tw(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CShape.TW
                history(count).NewContents = newBeam.CShape.TW
                count = count + 1
            End If

            If oldBeam.CShape.TF <> newBeam.CShape.TF Then
                ' CShape_TF is comparison 82.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CShape_TF"
                history(count).Comment = "S中央 TF(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CShape.TF
                history(count).NewContents = newBeam.CShape.TF
                count = count + 1
            End If

            If oldBeam.CShape.RR <> newBeam.CShape.RR Then
                ' CShape_RR is comparison 83.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CShape_RR"
                history(count).Comment = "S中央 R(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CShape.RR
                history(count).NewContents = newBeam.CShape.RR
                count = count + 1
            End If

            If oldBeam.CShape.MM <> newBeam.CShape.MM Then
                ' CShape_MM is comparison 84. Changing the same section size at all three
                ' positions adds one entry per position, each in its own group.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CShape_MM"
                history(count).Comment = "S中央 材料番号"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CShape.MM
                history(count).NewContents = newBeam.CShape.MM
                count = count + 1
            End If

            ' The end steel section uses the same seven members under the RShape_ prefix.
            If oldBeam.RShape.KEI <> newBeam.RShape.KEI Then
                ' RShape_KEI is comparison 85 and opens the end steel section group, which runs to
                ' 91.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RShape_KEI"
                history(count).Comment = "S終端 鋼材タイプ"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RShape.KEI
                history(count).NewContents = newBeam.RShape.KEI
                count = count + 1
            End If

            If oldBeam.RShape.HH <> newBeam.RShape.HH Then
                ' RShape_HH is comparison 86.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RShape_HH"
                history(count).Comment = "S終端 H(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RShape.HH
                history(count).NewContents = newBeam.RShape.HH
                count = count + 1
            End If

            If oldBeam.RShape.BB <> newBeam.RShape.BB Then
                ' RShape_BB is comparison 87.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RShape_BB"
                history(count).Comment = "S終端 B(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RShape.BB
                history(count).NewContents = newBeam.RShape.BB
                count = count + 1
            End If

            If oldBeam.RShape.TW <> newBeam.RShape.TW Then
                ' RShape_TW is comparison 88.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RShape_TW"
                history(count).Comment = "S終端 tw(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RShape.TW
                history(count).NewContents = newBeam.RShape.TW
                count = count + 1
            End If

            If oldBeam.RShape.TF <> newBeam.RShape.TF Then
                ' RShape_TF is comparison 89.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RShape_TF"
                history(count).Comment = "S終端 TF(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RShape.TF
                history(count).NewContents = newBeam.RShape.TF
                count = count + 1
            End If

            If oldBeam.RShape.RR <> newBeam.RShape.RR Then
                ' RShape_RR is comparison 90.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RShape_RR"
                history(count).Comment = "S終端 R(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RShape.RR
                history(count).NewContents = newBeam.RShape.RR
                count = count + 1
            End If

            If oldBeam.RShape.MM <> newBeam.RShape.MM Then
                ' RShape_MM is comparison 91. The three steel groups together cover offsets 71 to
                ' 91.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RShape_MM"
                history(count).Comment = "S終端 材料番号"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RShape.MM
                history(count).NewContents = newBeam.RShape.MM
                count = count + 1
            End If

            ' The steel haunch lengths read from LeftLengthS and RightLengthS are recorded as LLLS
            ' and RLLS.
            If oldBeam.LeftLengthS <> newBeam.LeftLengthS Then
                ' LLLS is comparison 92. It is checked well after LLLRC (comparison 9), so an
                ' update that changes both haunch kinds writes their entries far apart in the
                ' array.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LLLS"
                ' The label S始端 ハンチ長(㎜) is the haunch length at the steel start, in millimetres.
                history(count).Comment = "S始端 ハンチ長(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftLengthS
                history(count).NewContents = newBeam.LeftLengthS
                count = count + 1
            End If

            If oldBeam.RightLengthS <> newBeam.RightLengthS Then
                ' RLLS is comparison 93, with the label S終端 for the steel end.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RLLS"
                history(count).Comment = "S終端 ハンチ長(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightLengthS
                history(count).NewContents = newBeam.RightLengthS
                count = count + 1
            End If

            ' Bracing values are read from LeftBracing, CenterBracing and RightBracing and
            ' recorded under the LKbr_, CKbr_ and RKbr_ prefixes, two members per position.
            If oldBeam.LeftBracing.e1 <> newBeam.LeftBracing.e1 Then
                ' LKbr_e1 is comparison 94, the first of six bracing comparisons that run to 99.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LKbr_e1"
                ' The e1 label 鉄骨上端かぶり厚 is the cover thickness above the top of the steel, in
                ' millimetres.
                history(count).Comment = "S始端 鉄骨上端かぶり厚e1(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftBracing.e1
                history(count).NewContents = newBeam.LeftBracing.e1
                count = count + 1
            End If

            If oldBeam.LeftBracing.e2 <> newBeam.LeftBracing.e2 Then
                ' LKbr_e2 is comparison 95. Its label ウェブ芯位置 is the web centre position.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "LKbr_e2"
                history(count).Comment = "S始端 ウェブ芯位置e2(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.LeftBracing.e2
                history(count).NewContents = newBeam.LeftBracing.e2
                count = count + 1
            End If

            If oldBeam.CenterBracing.e1 <> newBeam.CenterBracing.e1 Then
                ' CKbr_e1 is comparison 96.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CKbr_e1"
                history(count).Comment = "S中央 鉄骨上端かぶり厚e1(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CenterBracing.e1
                history(count).NewContents = newBeam.CenterBracing.e1
                count = count + 1
            End If

            If oldBeam.CenterBracing.e2 <> newBeam.CenterBracing.e2 Then
                ' CKbr_e2 is comparison 97.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "CKbr_e2"
                history(count).Comment = "S中央ウェブ芯位置e2(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.CenterBracing.e2
                history(count).NewContents = newBeam.CenterBracing.e2
                count = count + 1
            End If

            If oldBeam.RightBracing.e1 <> newBeam.RightBracing.e1 Then
                ' RKbr_e1 is comparison 98.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RKbr_e1"
                history(count).Comment = "S終端 鉄骨上端かぶり厚e1(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightBracing.e1
                history(count).NewContents = newBeam.RightBracing.e1
                count = count + 1
            End If

            If oldBeam.RightBracing.e2 <> newBeam.RightBracing.e2 Then
                ' RKbr_e2 is comparison 99. Each bracing position has its e1 entry directly before
                ' its e2 entry.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "RKbr_e2"
                history(count).Comment = "S終端 ウェブ芯位置e2(㎜)"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.RightBracing.e2
                history(count).NewContents = newBeam.RightBracing.e2
                count = count + 1
            End If

            ' ActiveFlag is compared last. An update that only toggles the flag yields the symbol
            ' entry followed by this one.
            If oldBeam.ActiveFlag <> newBeam.ActiveFlag Then
                ' ActiveFlag is comparison 100. Every entry reallocates the array, so a full
                ' update entered at count 0 performs 101 ReDims and copies 0 + 1 + … + 100 = 5050
                ' existing elements in total.
                ReDim Preserve history(count)

                history(count) = New FileFormat.HISTORYINFOxStructure
                history(count).GID = gid
                history(count).STX = startX
                history(count).STY = startY
                history(count).STZ = startZ
                history(count).ENX = endX
                history(count).ENY = endY
                history(count).ENZ = endZ
                history(count).TableName = tableName
                history(count).ColumnName = "ActiveFlag"
                ' The label レコード有効フラグ is the record-valid flag.
                history(count).Comment = "レコード有効フラグ"
                history(count).UpdateDate = updateDate
                history(count).PcName = Environment.MachineName
                history(count).NickName = Environment.UserName
                history(count).OldContents = oldBeam.ActiveFlag
                history(count).NewContents = newBeam.ActiveFlag
                ' With every compared member differing and count 0 on entry, count leaves as 101
                ' and ActiveFlag's entry sits at index 100, the last slot.
                count = count + 1
            End If

        End If

    End Function

End Class
End Namespace
