Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class Database
	
    ''' <summary>
    ''' Compares one column's old and new records and appends one history entry per difference to
    ''' histories, growing the array in place and advancing historyCount. Nothing for oldColumn
    ''' means the column was added, and Nothing for newColumn means it was removed. At least one of
    ''' the two must be set, because the added branch reads newColumn's nodes without a check.
    ''' Returns -1 when both records are set and no field differs. Otherwise it returns whatever the
    ''' last step that assigned result left there: 0 from an attribute entry, or the section
    ''' lookup's or the nested comparison's code when the symbol change was the last difference
    ''' found.
    ''' </summary>
    Private Function AppendColumnChanges(ByVal updateDate As String, ByVal oldColumn As FileFormat.CCCHAIxStructure, ByVal newColumn As FileFormat.CCCHAIxStructure, ByRef histories() As FileFormat.HISTORYINFOxStructure, ByRef historyCount As Integer) As Integer
        '追加・削除の変更履歴のX,Yを設定するのに使う
        Dim result As Integer = -1
        ' The six coordinates start at 0, and nothing else in this method assigns them besides the
        ' GetXYZByNode calls at the top of each branch. As a result, every entry one call appends
        ' carries the same pair of end points. bottomZ and topZ are also reused as floor values in
        ' the section lookup's WHERE clause further down.
        Dim bottomX, bottomY, bottomZ, topX, topY, topZ As Integer
        ' An added column is logged as a single symbol entry with empty old contents. Its other
        ' attributes are not listed one by one.
        If oldColumn Is Nothing Then
            '追加部材
            Call GetXYZByNode(newColumn.BNodeID, bottomX, bottomY, bottomZ)
            ' In the added branch, only BNodeID, TNodeID, GroupId and Fugo of newColumn are read.
            ' None of the fields compared in the modify branch are looked at, so an added column's
            ' offsets, widths, covers, angles, joint and Sigu values never reach the history.
            Call GetXYZByNode(newColumn.TNodeID, topX, topY, topZ)
            ' ReDim Preserve sets the upper bound to historyCount, one slot past the last filled
            ' entry, and carries the existing entries into the new array. Slots beyond that bound,
            ' if the array was larger, are dropped. With historyCount 3, the array gets indices 0
            ' to 3, the entry goes to index 3 and the count becomes 4. Every append below follows
            ' the same order: resize, fill at historyCount, then increment.
            ReDim Preserve histories(historyCount)
            ' STX to STZ hold the bottom node's coordinates and ENX to ENZ the top node's.
            ' MachineName and UserName are read as each entry is built and name the machine and
            ' account of the process running this code.
            histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                .GID = newColumn.GroupId,
                .STX = bottomX,
                .STY = bottomY,
                .STZ = bottomZ,
                .ENX = topX,
                .ENY = topY,
                .ENZ = topZ,
                .TableName = "CCCHAI",
                .ColumnName = "Fugo",
                .Comment = "柱符号",
                .UpdateDate = updateDate,
                .PcName = System.Environment.MachineName,
                .NickName = System.Environment.UserName,
                .OldContents = "",
                .NewContents = newColumn.Fugo
            }
            ' Incrementing only after the slot is filled keeps historyCount equal to the number of
            ' filled entries. A throw while building the entry leaves the count unchanged.
            historyCount += 1
            ' Nothing later in this branch reassigns result, so an added column returns 0. With
            ' historyCount 0 on entry, the caller gets back an array of one entry and a count of
            ' 1.
            result = 0
        ElseIf oldColumn IsNot Nothing And newColumn Is Nothing Then
            ' A removed column has no new record, so GroupId and both ends come from the old one.
            ' It is logged as one symbol entry with empty new contents.
            Call GetXYZByNode(oldColumn.BNodeID, bottomX, bottomY, bottomZ)
            ' Both end points come from the old record's nodes, so the removal entry is placed
            ' where the column stood before it was deleted. newColumn is Nothing here and is never
            ' read in this branch.
            Call GetXYZByNode(oldColumn.TNodeID, topX, topY, topZ)
            ' ReDim Preserve also accepts a histories that is Nothing and creates a fresh array of
            ' historyCount + 1 slots. The caller therefore does not need to allocate the array
            ' before the first append, whichever branch makes it.
            ReDim Preserve histories(historyCount)
            ' The old GroupId is the only group id available once the new record is gone.
            ' OldContents keeps the removed symbol, so the entry still shows which column was
            ' taken out.
            histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                .GID = oldColumn.GroupId,
                .STX = bottomX,
                .STY = bottomY,
                .STZ = bottomZ,
                .ENX = topX,
                .ENY = topY,
                .ENZ = topZ,
                .TableName = "CCCHAI",
                .ColumnName = "Fugo",
                .Comment = "柱符号",
                .UpdateDate = updateDate,
                .PcName = System.Environment.MachineName,
                .NickName = System.Environment.UserName,
                .OldContents = oldColumn.Fugo,
                .NewContents = ""
            }
            ' Control then skips the whole Else part, so a removal never runs the section lookups
            ' or any attribute comparison, however the old record's other fields are set.
            historyCount += 1
            ' Removal, like addition, always returns 0 and always adds exactly one entry.
            result = 0
        Else
            '属性変更(削除、追加と削除にはならない)
            Call GetXYZByNode(newColumn.BNodeID, bottomX, bottomY, bottomZ)
            ' Both ends come from the new record's nodes. When a column has moved, every entry
            ' below, including the section lookups, uses its new position.
            Call GetXYZByNode(newColumn.TNodeID, topX, topY, topZ)

            ' In Visual Basic, string <> treats Nothing and "" as equal, so a symbol changing
            ' between the two is not logged. When the symbols do differ, both must be non-Nothing,
            ' since Replace is called on each below.
            If oldColumn.Fugo <> newColumn.Fugo Then
                ' The symbol entry is appended before either section lookup runs. It therefore
                ' stays in histories even when a lookup returns a code that skips the nested
                ' comparison.
                ReDim Preserve histories(historyCount)
                ' Unlike the added and removed entries, both contents are filled here. GID and the
                ' coordinates come from the new record, the same as for the attribute entries
                ' further down.
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fugo",
                    .Comment = "柱符号",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Fugo,
                    .NewContents = newColumn.Fugo
                }
                ' This entry does not set result. For a symbol change, the return value comes from
                ' the section lookup and comparison that follow.
                historyCount += 1
                '階層をみる
                Dim sql As String = "SELECT * FROM CCCSTA WHERE Fugo = '" & oldColumn.Fugo.Replace("'", "''") & "' AND Bkai<=" & bottomZ & " AND TKai>=" & bottomZ & " AND Bkai<=" & topZ & " AND TKai>=" & topZ
                ' Declared with upper bound 0, but index 1 is used afterwards as the section
                ' record. The array must therefore come back from ReadCCCSTA with at least two
                ' slots.
                Dim oldSections(0) As FileFormat.CCCSTAxStructure
                ' The WHERE clause keeps only CCCSTA rows whose Bkai to TKai range contains both
                ' bottomZ and topZ. With bottomZ 2 and topZ 3, a row with Bkai 1 and TKai 5
                ' matches, while a row with Bkai 3 and TKai 5 fails because 3 is above 2. Doubling
                ' single quotes lets a symbol such as A'1 go into the literal as 'A''1'. The floor
                ' values are concatenated as plain integers.
                result = ReadCCCSTA(oldSections, sql)
                '修正で該当する階データが無い場合考えておく
                If result = 10000 Then
                    ' On 10000, slot 1 is cleared so the old side reaches the nested comparison as
                    ' Nothing rather than as whatever the slot held.
                    oldSections(1) = Nothing
                End If
                ' Same lookup for the new symbol, still over the floor range of the new record's
                ' nodes. Both sides are therefore sections at the same floors, and only the symbol
                ' differs.
                sql = "SELECT * FROM CCCSTA WHERE Fugo = '" & newColumn.Fugo.Replace("'", "''") & "' AND Bkai<=" & bottomZ & " AND TKai>=" & bottomZ & " AND Bkai<=" & topZ & " AND TKai>=" & topZ
                ' If the old-side read returned a code other than 0 or 10000, the read below is
                ' skipped and this array keeps its single declared slot. It is never indexed in
                ' that case, because both uses of newSections(1) sit behind the same result
                ' checks.
                Dim newSections(0) As FileFormat.CCCSTAxStructure
                ' This read runs only when the old-side read returned 0 or 10000, so a failure in
                ' either read stops the comparison below and its code stays in result.
                If result = 0 Or result = 10000 Then
                    ' This assignment replaces the old-side code. Suppose the old read returned
                    ' 10000 and this one returns 0. oldSections(1) has already been cleared and
                    ' newSections(1) is kept, so the nested comparison receives Nothing against
                    ' the new section. With the codes swapped, it receives the old section against
                    ' Nothing. When both are 10000, both sides arrive as Nothing.
                    result = ReadCCCSTA(newSections, sql)
                End If
                '修正で該当する階データが無い場合考えておく
                If result = 10000 Then
                    ' Same clearing for the new side, so a symbol with no section at these floors
                    ' is passed on as Nothing.
                    newSections(1) = Nothing
                End If
                ' Codes other than 0 and 10000 skip the section comparison and stay in result.
                ' They are returned only if no later attribute of the column differs, because
                ' every later entry resets result to 0.
                If result = 0 Or result = 10000 Then
                    ' The section entries reuse the column's GroupId and node coordinates, so
                    ' they are located at the column rather than at the section row. They are
                    ' appended through the same histories and historyCount, after the symbol entry
                    ' and before any attribute entries.
                    result = AppendColumnChanges("CCCHAI", updateDate, oldSections(1), newSections(1), histories, historyCount, newColumn.GroupId, bottomX, bottomY, bottomZ, topX, topY, topZ)
                End If

            End If

            ' Each check from here on compares with <> exactly, with no tolerance. Each one adds
            ' its own entry, so an edit touching several fields yields several entries, always in
            ' this order. Option Strict Off lets the non-string values go into the contents fields
            ' without an explicit conversion. Setting result to 0 also replaces any code left by
            ' the symbol block.
            If oldColumn.AngleRC <> newColumn.AngleRC Then
                ' AngleRC is the first field checked after the symbol block. When the symbol and
                ' the angle both change, the angle entry lands after the symbol entry and after
                ' any section entries the nested comparison appended.
                ReDim Preserve histories(historyCount)
                ' Take an AngleRC that goes from 0 to 90 with nothing else changed. The call
                ' appends exactly this one entry, built from 0 and 90, and returns 0.
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "AngleRC",
                    .Comment = "RC部材芯回転角度",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.AngleRC,
                    .NewContents = newColumn.AngleRC
                }
                ' historyCount and histories are passed by reference and only grow. A caller that
                ' passes the same pair for several columns in turn collects all their entries in
                ' one array, in call order.
                historyCount += 1
                ' Suppose the symbol changed and the old-side read returned 3. The new-side read
                ' and the nested comparison are skipped and result holds 3, but this line then
                ' sets it to 0 when AngleRC also differs. The 3 is returned only when every check
                ' from here down finds no difference.
                result = 0
            End If

            ' ColumnName is the name stored in the history, not the property path. OffsetRC.TX is
            ' recorded as OffsetRC_TX, and the Thickness fields further down as Fks_ names.
            If oldColumn.OffsetRC.TX <> newColumn.OffsetRC.TX Then
                ' The TX, TY and TZ fields are checked before BX, BY and BZ. An edit that changes
                ' offsets at both ends therefore logs the three T entries first, in that order.
                ReDim Preserve histories(historyCount)
                ' With OffsetRC.TX going from 0 to 50 and historyCount 7 on entry, this entry is
                ' written at index 7 with ColumnName OffsetRC_TX, and the count becomes 8.
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "OffsetRC_TX",
                    .Comment = "柱頭オフセットTX",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.OffsetRC.TX,
                    .NewContents = newColumn.OffsetRC.TX
                }
                historyCount += 1
                result = 0
            End If

            ' Each axis is its own comparison. Changing TX and TY together writes two entries at
            ' consecutive indices, TX first, and both repeat the same end points.
            If oldColumn.OffsetRC.TY <> newColumn.OffsetRC.TY Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "OffsetRC_TY",
                    .Comment = "柱頭オフセットTY",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.OffsetRC.TY,
                    .NewContents = newColumn.OffsetRC.TY
                }
                historyCount += 1
                result = 0
            End If

            ' TZ closes the first group of three. A change to TZ alone still records both full end
            ' points, not only the Z coordinates.
            If oldColumn.OffsetRC.TZ <> newColumn.OffsetRC.TZ Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "OffsetRC_TZ",
                    .Comment = "柱頭オフセットTZ",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.OffsetRC.TZ,
                    .NewContents = newColumn.OffsetRC.TZ
                }
                historyCount += 1
                ' In every attribute block, result is set only after the count is incremented. A
                ' throw while building an entry therefore leaves result as well as the count as
                ' they were before that block.
                result = 0
            End If

            ' BX opens the second group of three offset checks. These mirror TX to TZ, and only
            ' the field read and the ColumnName suffix change.
            If oldColumn.OffsetRC.BX <> newColumn.OffsetRC.BX Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "OffsetRC_BX",
                    .Comment = "柱脚オフセットBX",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.OffsetRC.BX,
                    .NewContents = newColumn.OffsetRC.BX
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.OffsetRC.BY <> newColumn.OffsetRC.BY Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "OffsetRC_BY",
                    .Comment = "柱脚オフセットBY",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.OffsetRC.BY,
                    .NewContents = newColumn.OffsetRC.BY
                }
                historyCount += 1
                result = 0
            End If

            ' When all six offsets change, six entries are appended, OffsetRC_TX through
            ' OffsetRC_BZ, and result ends at 0 whatever the symbol block left in it.
            If oldColumn.OffsetRC.BZ <> newColumn.OffsetRC.BZ Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "OffsetRC_BZ",
                    .Comment = "柱脚オフセットBZ",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.OffsetRC.BZ,
                    .NewContents = newColumn.OffsetRC.BZ
                }
                historyCount += 1
                result = 0
            End If

            ' The five widths are compared in the order LW, DW, RW, UW, MW. That is also the order
            ' of their entries when one edit changes several of them.
            If oldColumn.Thickness.LW <> newColumn.Thickness.LW Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_LW",
                    .Comment = "フカシ厚(左)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.LW,
                    .NewContents = newColumn.Thickness.LW
                }
                historyCount += 1
                result = 0
            End If

            ' With Thickness.DW going from 0 to 100 and LW unchanged, only this DW entry is
            ' appended for the widths, and OldContents and NewContents are built from 0 and 100.
            If oldColumn.Thickness.DW <> newColumn.Thickness.DW Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_DW",
                    .Comment = "フカシ厚(下)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.DW,
                    .NewContents = newColumn.Thickness.DW
                }
                historyCount += 1
                result = 0
            End If

            ' RW is compared on its own value only. Swapping the values of LW and RW writes two
            ' entries, one per side, even though the set of widths is the same.
            If oldColumn.Thickness.RW <> newColumn.Thickness.RW Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_RW",
                    .Comment = "フカシ厚(右)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.RW,
                    .NewContents = newColumn.Thickness.RW
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Thickness.UW <> newColumn.Thickness.UW Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_UW",
                    .Comment = "フカシ厚(上)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.UW,
                    .NewContents = newColumn.Thickness.UW
                }
                historyCount += 1
                result = 0
            End If

            ' MW comes after the four side widths and is compared alone. A change to it is logged
            ' even when every side width stays the same.
            If oldColumn.Thickness.MW <> newColumn.Thickness.MW Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_MW",
                    .Comment = "フカシ厚(円柱)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.MW,
                    .NewContents = newColumn.Thickness.MW
                }
                historyCount += 1
                result = 0
            End If

            ' Each reinforcement group is checked one field at a time. A group whose diameter,
            ' count and length all change produces three separate entries.
            If oldColumn.Thickness.TekM1.KEI <> newColumn.Thickness.TekM1.KEI Then
                ' TekM1 to TekM3 and TekS1 to TekS2 give five groups of three fields, fifteen
                ' checks in all. They run in group order M1, M2, M3, S1, S2, and each writes its
                ' own entry.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM1_KEI",
                    .Comment = "フカシ補強筋１径",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM1.KEI,
                    .NewContents = newColumn.Thickness.TekM1.KEI
                }
                historyCount += 1
                result = 0
            End If

            ' With TekM1.NUM going from 4 to 6 and KEI and LENG unchanged, the group yields
            ' exactly one entry, Fks_TekM1_NUM, built from 4 and 6.
            If oldColumn.Thickness.TekM1.NUM <> newColumn.Thickness.TekM1.NUM Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM1_NUM",
                    .Comment = "フカシ補強筋１本数",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM1.NUM,
                    .NewContents = newColumn.Thickness.TekM1.NUM
                }
                historyCount += 1
                result = 0
            End If

            ' LENG is checked last in every group, so the entries within one group always come in
            ' the order KEI, NUM, LENG.
            If oldColumn.Thickness.TekM1.LENG <> newColumn.Thickness.TekM1.LENG Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM1_LENG",
                    .Comment = "フカシ補強筋１長さ(mm)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM1.LENG,
                    .NewContents = newColumn.Thickness.TekM1.LENG
                }
                historyCount += 1
                result = 0
            End If

            ' TekM2 repeats the TekM1 checks field for field, with only the group read and the
            ' digit in ColumnName changed. A field added to one group has to be added to each
            ' group the same way to keep the entries parallel.
            If oldColumn.Thickness.TekM2.KEI <> newColumn.Thickness.TekM2.KEI Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM2_KEI",
                    .Comment = "フカシ補強筋２径",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM2.KEI,
                    .NewContents = newColumn.Thickness.TekM2.KEI
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Thickness.TekM2.NUM <> newColumn.Thickness.TekM2.NUM Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM2_NUM",
                    .Comment = "フカシ補強筋２本数",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM2.NUM,
                    .NewContents = newColumn.Thickness.TekM2.NUM
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Thickness.TekM2.LENG <> newColumn.Thickness.TekM2.LENG Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM2_LENG",
                    .Comment = "フカシ補強筋２長さ(mm)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM2.LENG,
                    .NewContents = newColumn.Thickness.TekM2.LENG
                }
                historyCount += 1
                result = 0
            End If

            ' TekM3 is the last of the M groups. With historyCount n before this group, a change
            ' to all three of its fields puts them at n, n + 1 and n + 2.
            If oldColumn.Thickness.TekM3.KEI <> newColumn.Thickness.TekM3.KEI Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM3_KEI",
                    .Comment = "フカシ補強筋３径",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM3.KEI,
                    .NewContents = newColumn.Thickness.TekM3.KEI
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Thickness.TekM3.NUM <> newColumn.Thickness.TekM3.NUM Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM3_NUM",
                    .Comment = "フカシ補強筋３本数",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM3.NUM,
                    .NewContents = newColumn.Thickness.TekM3.NUM
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Thickness.TekM3.LENG <> newColumn.Thickness.TekM3.LENG Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekM3_LENG",
                    .Comment = "フカシ補強筋３長さ(mm)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekM3.LENG,
                    .NewContents = newColumn.Thickness.TekM3.LENG
                }
                historyCount += 1
                result = 0
            End If

            ' The S groups follow all three M groups. A call that changes only TekM3.LENG and
            ' TekS1.KEI writes Fks_TekM3_LENG at index n and Fks_TekS1_KEI at n + 1.
            If oldColumn.Thickness.TekS1.KEI <> newColumn.Thickness.TekS1.KEI Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekS1_KEI",
                    .Comment = "フカシ帯筋１径",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekS1.KEI,
                    .NewContents = newColumn.Thickness.TekS1.KEI
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Thickness.TekS1.NUM <> newColumn.Thickness.TekS1.NUM Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekS1_NUM",
                    .Comment = "フカシ帯筋１本数",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekS1.NUM,
                    .NewContents = newColumn.Thickness.TekS1.NUM
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Thickness.TekS1.LENG <> newColumn.Thickness.TekS1.LENG Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekS1_LENG",
                    .Comment = "フカシ帯筋１長さ(mm)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekS1.LENG,
                    .NewContents = newColumn.Thickness.TekS1.LENG
                }
                historyCount += 1
                result = 0
            End If

            ' TekS2 is the last reinforcement group. From TekM1.KEI through TekS2.LENG,
            ' historyCount can grow by at most fifteen.
            If oldColumn.Thickness.TekS2.KEI <> newColumn.Thickness.TekS2.KEI Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekS2_KEI",
                    .Comment = "フカシ帯筋２径",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekS2.KEI,
                    .NewContents = newColumn.Thickness.TekS2.KEI
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Thickness.TekS2.NUM <> newColumn.Thickness.TekS2.NUM Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekS2_NUM",
                    .Comment = "フカシ帯筋２本数",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekS2.NUM,
                    .NewContents = newColumn.Thickness.TekS2.NUM
                }
                historyCount += 1
                result = 0
            End If

            ' After this check, every reinforcement field has been compared. Any reinforcement
            ' entry appended by this call therefore lies before every cover entry.
            If oldColumn.Thickness.TekS2.LENG <> newColumn.Thickness.TekS2.LENG Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Fks_TekS2_LENG",
                    .Comment = "フカシ帯筋２長さ(mm)",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Thickness.TekS2.LENG,
                    .NewContents = newColumn.Thickness.TekS2.LENG
                }
                historyCount += 1
                result = 0
            End If

            ' The cover entries store ColumnName with a dot, as in Kbr.L, where the other entries
            ' use an underscore. Anything matching history rows on ColumnName must use these exact
            ' strings. The same holds for the Comment texts, some of which end in a space.
            If oldColumn.Kbr.L <> newColumn.Kbr.L Then
                ReDim Preserve histories(historyCount)
                ' With Kbr.L going from 40 to 50, this entry is appended under ColumnName Kbr.L,
                ' built from 40 and 50, and result becomes 0.
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Kbr.L",
                    .Comment = "鉄筋かぶり厚（左）",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Kbr.L,
                    .NewContents = newColumn.Kbr.L
                }
                historyCount += 1
                result = 0
            End If

            ' The five covers are compared in the order L, D, R, U, M, the same side order as the
            ' widths checked above.
            If oldColumn.Kbr.D <> newColumn.Kbr.D Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Kbr.D",
                    .Comment = "鉄筋かぶり厚（下）",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Kbr.D,
                    .NewContents = newColumn.Kbr.D
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Kbr.R <> newColumn.Kbr.R Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Kbr.R",
                    .Comment = "鉄筋かぶり厚（右）",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Kbr.R,
                    .NewContents = newColumn.Kbr.R
                }
                historyCount += 1
                result = 0
            End If

            If oldColumn.Kbr.U <> newColumn.Kbr.U Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Kbr.U",
                    .Comment = "鉄筋かぶり厚（上）",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Kbr.U,
                    .NewContents = newColumn.Kbr.U
                }
                historyCount += 1
                result = 0
            End If

            ' M is the last cover checked. A change to it alone writes one entry without touching
            ' the side covers' entries.
            If oldColumn.Kbr.M <> newColumn.Kbr.M Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Kbr.M",
                    .Comment = "鉄筋かぶり厚（円柱）",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Kbr.M,
                    .NewContents = newColumn.Kbr.M
                }
                historyCount += 1
                result = 0
            End If

            ' AngleS is read as a pair separate from AngleRC. Changing AngleRC alone writes no
            ' AngleS entry, and changing AngleS alone writes no AngleRC entry.
            If oldColumn.AngleS.X <> newColumn.AngleS.X Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "AngleS_X",
                    .Comment = "鉄骨X方向回転角度",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.AngleS.X,
                    .NewContents = newColumn.AngleS.X
                }
                historyCount += 1
                result = 0
            End If
            ' Y follows X. When both angles change, AngleS_X is written at index n and AngleS_Y at
            ' n + 1.
            If oldColumn.AngleS.Y <> newColumn.AngleS.Y Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "AngleS_Y",
                    .Comment = "鉄骨Y方向回転角度",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.AngleS.Y,
                    .NewContents = newColumn.AngleS.Y
                }
                historyCount += 1
                result = 0
            End If

            ' Flag and position are compared independently. A position change is logged even when
            ' the flag is unchanged, and the reverse also holds.
            If oldColumn.Joint.Flag <> newColumn.Joint.Flag Then
                ReDim Preserve histories(historyCount)
                ' GID and the end points are the same for every entry of one call, so the joint
                ' entries are told apart from the others only by ColumnName and Comment.
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Joint_Flag",
                    .Comment = "継手フラグ",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Joint.Flag,
                    .NewContents = newColumn.Joint.Flag
                }
                historyCount += 1
                result = 0
            End If

            '継手位置 
            If oldColumn.Joint.Pos <> newColumn.Joint.Pos Then
                ' The position comparison runs whatever value Flag holds, in either record.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Joint_Pos",
                    .Comment = "継手位置 ",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Joint.Pos,
                    .NewContents = newColumn.Joint.Pos
                }
                historyCount += 1
                result = 0
            End If

            ' Sigu.T and Sigu.B are the last two checks. When they change, their entries are the
            ' last ones the call appends.
            If oldColumn.Sigu.T <> newColumn.Sigu.T Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Sigu_T",
                    .Comment = "仕口（柱頭） ",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Sigu.T,
                    .NewContents = newColumn.Sigu.T
                }
                historyCount += 1
                result = 0
            End If
            ' With historyCount n on entry, the modify branch itself appends at most 39 entries:
            ' the symbol plus 38 attribute checks. Any section entries from the nested comparison
            ' come on top of these.
            If oldColumn.Sigu.B <> newColumn.Sigu.B Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure With {
                    .GID = newColumn.GroupId,
                    .STX = bottomX,
                    .STY = bottomY,
                    .STZ = bottomZ,
                    .ENX = topX,
                    .ENY = topY,
                    .ENZ = topZ,
                    .TableName = "CCCHAI",
                    .ColumnName = "Sigu_B",
                    .Comment = "仕口（柱脚） ",
                    .UpdateDate = updateDate,
                    .PcName = System.Environment.MachineName,
                    .NickName = System.Environment.UserName,
                    .OldContents = oldColumn.Sigu.B,
                    .NewContents = newColumn.Sigu.B
                }
                historyCount += 1
                ' If the symbol check and every attribute check found no difference, result is
                ' still -1. BNodeID, TNodeID and GroupId are not among the compared fields, so a
                ' column whose only change is its nodes or group returns -1 and adds no entry.
                result = 0
            End If

        End If

        ' Whether entries were added is shown by the growth of historyCount, not by this value. A
        ' nonzero code here can follow entries that were already appended.
        Return result
    End Function

End Class
End Namespace
