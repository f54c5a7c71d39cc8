Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class Database

#Region "CCCSTAxテーブル"

    ''' <summary>
    ''' Records how one column section record changed by appending entries to histories, and returns
    ''' 0 or -1. If oldData is Nothing, the record is treated as added. If newData is Nothing, it is
    ''' treated as deleted. If both are present, each field is compared and only differing fields
    ''' are recorded. When oldData is Nothing, newData must not be Nothing: its Bkai is read first,
    ''' and reading a member of Nothing throws NullReferenceException before anything is appended.
    ''' histories and historyCount are passed by reference, so the caller sees the grown array and
    ''' the new count. The location arguments default to 0, and only stz and enz are ever filled in
    ''' here.
    ''' </summary>
    Private Function AppendColumnChanges(ByVal tableName As String, ByVal updateDate As String, ByVal oldData As FileFormat.CCCSTAxStructure, ByVal newData As FileFormat.CCCSTAxStructure, ByRef histories() As FileFormat.HISTORYINFOxStructure, ByRef historyCount As Integer, Optional ByVal gid As Integer = 0, Optional ByVal stx As Integer = 0, Optional ByVal sty As Integer = 0, Optional ByVal stz As Integer = 0, Optional ByVal enx As Integer = 0, Optional ByVal eny As Integer = 0, Optional ByVal enz As Integer = 0) As Integer
        ' Stays -1 unless a branch below sets it to 0. In the compare branch only the Fugo entry
        ' sets it. So for table "CCCHAI" the function returns -1 even when field entries were
        ' appended. historyCount, not this value, tells whether anything was recorded.
        Dim result As Integer = -1
        ' The floor range is used only to default stz and enz. It is read from newData for an
        ' addition and from oldData for a deletion or a compare.
        Dim bottomKai, topKai As Integer

        'データのチェック
        If oldData Is Nothing Then '新規データ
            '-------------------------------------------------------------
            '新規データ 
            '-------------------------------------------------------------
            '最大最小値の設定
            bottomKai = newData.Bkai
            ' An addition has no old record, so the floor span can only come from newData.
            topKai = newData.Tkai
            'IDの設定
            If stz = 0 Then stz = bottomKai
            ' A zero stz or enz from the caller is replaced by the bottom or top floor, and a
            ' nonzero value from the caller is kept as it is. For example, Bkai 2 and Tkai 5 with
            ' stz and enz left at 0 give STZ 2 and ENZ 5. Passing stz 3 with enz 0 gives STZ 3 and
            ' ENZ 5.
            If enz = 0 Then enz = topKai

            ' Grows the array to exactly historyCount + 1 elements and keeps the existing ones, so
            ' the free slot is at index historyCount. With historyCount 3, the array becomes
            ' indices 0 to 3 and the entry goes to index 3. ReDim Preserve also works when
            ' histories is Nothing and creates the array. If the array was longer than
            ' historyCount + 1, the elements past that index are dropped. So historyCount must
            ' equal the number of entries already in use.
            ReDim Preserve histories(historyCount)
            ' Every slot gets a new instance before its fields are set, so no two entries share
            ' one object.
            histories(historyCount) = New FileFormat.HISTORYINFOxStructure
            ' gid and the six location values are copied from the parameters unchanged, except
            ' that stz and enz may already hold the floors set above. stx, sty, enx and eny are
            ' never assigned anywhere in this function, so in every branch an omitted one reaches
            ' the entry as 0. A caller that needs a real location in those four fields has to pass
            ' it.
            histories(historyCount).GID = gid
            histories(historyCount).STX = stx
            histories(historyCount).STY = sty
            ' stz here is the value after the defaulting above, which is not always what the
            ' caller passed. With Bkai 2, Tkai 5, stz passed as 4 and enz omitted, this entry
            ' stores STZ 4 and the ENZ line below stores 5.
            histories(historyCount).STZ = stz
            histories(historyCount).ENX = enx
            histories(historyCount).ENY = eny
            histories(historyCount).ENZ = enz
            ' tableName is written into each entry as given. In the compare branch the same string
            ' decides whether the Fugo entry is written and whether the floors are defaulted. So
            ' for identical records, entries for "CCCHAI" and for other tables can differ in STZ,
            ' in ENZ and in whether a Fugo entry exists.
            histories(historyCount).TableName = tableName
            ' An addition is logged as a single Fugo entry. None of the other fields of newData
            ' are recorded for it.
            histories(historyCount).ColumnName = "Fugo"
            ' ColumnName holds the record member's name and Comment holds a fixed label for it.
            ' The addition, deletion and compare branches all write the same pair for their Fugo
            ' entry, so these two fields are identical across the three kinds of entry.
            histories(historyCount).Comment = "柱符号"
            ' updateDate is stored as the caller passed it, with no parsing and no check. Every
            ' entry appended during one call gets the same string, so the entries of one record
            ' change share it.
            histories(historyCount).UpdateDate = updateDate
            ' Machine and user names are read again at each append from the running process's
            ' environment. All entries of one call normally carry the same values.
            histories(historyCount).PcName = System.Environment.MachineName
            histories(historyCount).NickName = System.Environment.UserName
            ' OldContents is empty for an addition, and NewContents is empty for a deletion. An
            ' update entry can also show an empty side when Fugo itself is empty, so an empty side
            ' alone does not tell which kind of change it was.
            histories(historyCount).OldContents = ""
            ' Under Option Strict Off this assignment compiles whatever type Fugo has, and any
            ' conversion to the type of NewContents happens at run time. The same holds for every
            ' OldContents and NewContents assignment further down.
            histories(historyCount).NewContents = newData.Fugo
            ' historyCount is both the count and the next free index. It must advance after every
            ' append, or the next append would resize to the same length and overwrite this entry.
            historyCount = historyCount + 1

            ' The addition counts as recorded. No other field of newData is compared.
            result = 0

        ElseIf oldData IsNot Nothing And newData Is Nothing Then
            '---------------------------------------------------------
            '削除されたデータ
            '---------------------------------------------------------
            '最大最小値の設定
            bottomKai = oldData.Bkai
            ' For a deletion the floor span comes from oldData, because newData is Nothing.
            topKai = oldData.Tkai
            'IDの設定
            If stz = 0 Then stz = bottomKai
            ' The same defaulting as for an addition: a zero stz or enz takes the old record's
            ' bottom or top floor.
            If enz = 0 Then enz = topKai

            ' Same append pattern. The slot at index historyCount is added, and historyCount is
            ' advanced afterwards.
            ReDim Preserve histories(historyCount)
            ' The deletion branch repeats the addition's steps one for one. Only the source of the
            ' floors and the filled contents side differ. Each entry in this function is built by
            ' its own copy of these lines, so a new history field has to be set in every copy
            ' before it appears on all entries.
            histories(historyCount) = New FileFormat.HISTORYINFOxStructure
            ' In this branch too, gid comes only from the caller. oldData is not read for it, so a
            ' deletion logged with gid omitted is stored with GID 0.
            histories(historyCount).GID = gid
            histories(historyCount).STX = stx
            histories(historyCount).STY = sty
            ' With oldData Bkai 1, Tkai 3 and stz and enz omitted, this entry stores STZ 1 and ENZ
            ' 3, so it spans the floors of the record being removed.
            histories(historyCount).STZ = stz
            histories(historyCount).ENX = enx
            histories(historyCount).ENY = eny
            histories(historyCount).ENZ = enz
            histories(historyCount).TableName = tableName
            ' A deletion appends exactly this one entry. With historyCount 4 on entry, the entry
            ' goes to index 4, historyCount leaves the call as 5, and the result is 0.
            histories(historyCount).ColumnName = "Fugo"
            histories(historyCount).Comment = "柱符号"
            histories(historyCount).UpdateDate = updateDate
            histories(historyCount).PcName = System.Environment.MachineName
            histories(historyCount).NickName = System.Environment.UserName
            ' The old Fugo is kept so the deleted record can still be identified in the history.
            histories(historyCount).OldContents = oldData.Fugo
            ' An empty NewContents marks the Fugo entry of a deletion.
            histories(historyCount).NewContents = ""

            ' Advancing here keeps the count equal to the number of used slots for the caller's
            ' next append.
            historyCount = historyCount + 1

            ' The deletion counts as recorded, and none of the old record's other fields are
            ' logged.
            result = 0

        Else
            '------------------------------------------------------------
            '既存データ
            '------------------------------------------------------------
            If tableName <> "CCCHAI" Then
                '最大最小値の設定
                bottomKai = oldData.Bkai
                ' In the compare branch the floor span is taken from oldData. Bkai and Tkai are
                ' never compared below, so a change to them appears in no field entry.
                topKai = oldData.Tkai
                'IDの設定
                If stz = 0 Then stz = bottomKai
                ' For "CCCHAI" this defaulting is skipped. Its field entries then carry stz and
                ' enz exactly as passed, 0 if omitted.
                If enz = 0 Then enz = topKai

                ' For every table other than "CCCHAI", a Fugo entry is written even when Fugo did
                ' not change. So each compared record leaves at least one entry naming the
                ' section, and old and new may be equal in it.
                ReDim Preserve histories(historyCount)
                ' For a table other than "CCCHAI", this Fugo entry is always the first entry the
                ' call appends. With historyCount 0 on entry it sits at index 0, and the first
                ' field entry, if there is one, goes to index 1.
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                ' Every field entry below reuses the stz and enz stored here, so all entries of
                ' one compare carry one floor range. For "CCCHAI" that shared range is whatever
                ' the caller passed.
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' This entry is written without a condition. So comparing two identical records
                ' still grows histories by one for any table other than "CCCHAI": historyCount 2
                ' going in gives 3 coming out, and the result is 0.
                histories(historyCount).ColumnName = "Fugo"
                histories(historyCount).Comment = "柱符号"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' Both sides are filled, unlike the addition and deletion entries.
                histories(historyCount).OldContents = oldData.Fugo
                ' No field check below looks at Fugo, so this entry is the only place a change of
                ' Fugo appears. When Fugo is unchanged, OldContents and NewContents hold the same
                ' value.
                histories(historyCount).NewContents = newData.Fugo
                ' This increment runs before any field check, so the first differing field takes
                ' the next index. Without it, the ST block would resize to the same length and
                ' write over the Fugo entry.
                historyCount = historyCount + 1

                ' result becomes 0 only here in the compare branch.
                result = 0
            End If

            ' The checks from here on run for every table, including "CCCHAI". Each one appends an
            ' entry only when old and new differ, and they always run in this fixed order, so the
            ' entries of one call follow the order of these checks. Comparing two equal records
            ' appends nothing here.
            If Not oldData.ST = newData.ST Then
                ' Not binds more loosely than =, so the condition above reads as Not (old = new)
                ' and is true only when the two values differ. Every field block from here on
                ' follows the same steps: resize, make a new instance, copy the location and
                ' labels, write both contents sides, and advance the count.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' For a change of structure kind from 1 to 2, this entry holds OldContents 1 and
                ' NewContents 2. The Comment label lists 1, 2 and 3, but the check compares
                ' whatever values the records hold, including values outside that list.
                histories(historyCount).ColumnName = "ST"
                histories(historyCount).Comment = "構造種別(1= RC,2=S,3=SRC)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.ST
                histories(historyCount).NewContents = newData.ST
                ' Trace for a compare of a table other than "CCCHAI" with historyCount 0, where
                ' only ST changes: Fugo goes to index 0 and ST to index 1. Every later check is
                ' false, and the call returns 0 with historyCount 2.
                historyCount = historyCount + 1
            End If

            ' The shape switch is its own entry. DX and DY below are compared on their own, so a
            ' shape change that also alters the sizes yields several entries.
            If Not oldData.KEIJYO = newData.KEIJYO Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' By the Comment label, 1 is a rectangle and 0 a circle. A switch from rectangle
                ' to circle is therefore stored as OldContents 1 and NewContents 0. The value is
                ' compared as stored and is not checked against the label.
                histories(historyCount).ColumnName = "KEIJYO"
                histories(historyCount).Comment = "形状(1=矩形,0=円)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.KEIJYO
                histories(historyCount).NewContents = newData.KEIJYO
                ' For a "CCCHAI" compare where only KEIJYO changes, this is the only entry the
                ' call appends. historyCount grows by one, and the function still returns -1.
                historyCount = historyCount + 1
            End If

            ' DX and DY are compared exactly, so any difference, however small, is recorded. The
            ' steel shape dimensions further down ignore differences of 1 or less.
            If Not oldData.DX = newData.DX Then

                ' DX follows ST and KEIJYO. When all three change in a compare of a table other
                ' than "CCCHAI" starting from historyCount 0, the entries are Fugo at 0, ST at 1,
                ' KEIJYO at 2 and DX at 3.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "DX"
                histories(historyCount).Comment = "断面サイズDX"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' OldContents and NewContents are read from the same member of the two records, so
                ' each entry reads as before and after. Swapping the two lines in any block would
                ' reverse the direction of that field's changes in the history.
                histories(historyCount).OldContents = oldData.DX
                histories(historyCount).NewContents = newData.DX
                historyCount = historyCount + 1

            End If

            ' DY is checked independently of DX. Changing both gives two entries, DX first.
            If Not oldData.DY = newData.DY Then

                ' Trace with table "CCCHAI", historyCount 5 on entry, and DX and DY both going
                ' from 600 to 650: DX goes to index 5 and DY to index 6. The call ends with
                ' historyCount 7 and result -1, since the Fugo block did not run.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' ColumnName has to name the member compared in the If above its block. A block
                ' whose name and compared member disagree would file the change under the wrong
                ' column.
                histories(historyCount).ColumnName = "DY"
                histories(historyCount).Comment = "断面サイズDY"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.DY
                histories(historyCount).NewContents = newData.DY
                historyCount = historyCount + 1

            End If

            ' TypeRC is logged on its own even when ST also changed. Switching the structure kind
            ' and the section type together gives two entries.
            If Not oldData.TypeRC = newData.TypeRC Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TypeRC"
                ' The Comment label gives 1 and A the same meaning, and 2 and T the same meaning.
                ' The comparison works on the raw values, so a change from 1 to A is still
                ' recorded as a change.
                histories(historyCount).Comment = "断面タイプ(1=全断面,2=柱頭／柱脚,A=全断面,T=柱頭／柱脚)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TypeRC
                histories(historyCount).NewContents = newData.TypeRC

                ' The increment must stay after the two contents lines, because those lines reach
                ' the new slot through historyCount itself. Moving it earlier would index one past
                ' the end of the array and throw IndexOutOfRangeException.
                historyCount = historyCount + 1
            End If

            ' The TKIN fields below cover the main bars at the column top. Each one is compared
            ' separately, so one changed value gives one entry, not one per group. The column name
            ' joins group and field with an underscore, as in TKIN_FKEI.
            If Not oldData.TKIN.FKEI = newData.TKIN.FKEI Then
                ' The main bar values are read through oldData.TKIN and newData.TKIN on every
                ' compare, whatever ST holds. If TKIN is a reference type, it must be present in
                ' both records, because nothing here skips these reads.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' The history column name joins group and member with an underscore instead of the
                ' dot used in code. So TKIN_FKEI corresponds to the member path TKIN.FKEI.
                histories(historyCount).ColumnName = "TKIN_FKEI"
                histories(historyCount).Comment = "主筋 柱頭部使用鉄筋 太径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKIN.FKEI
                histories(historyCount).NewContents = newData.TKIN.FKEI
                ' Suppose only the thick bar size changes, in a compare of a table other than
                ' "CCCHAI" starting from historyCount 0. Fugo goes to index 0 and this entry to
                ' index 1, and no other main bar entry appears unless another value also differs.
                historyCount = historyCount + 1
            End If

            ' The thin bar size is independent of the thick bar size. Changing both gives
            ' TKIN_FKEI then TKIN_HKEI.
            If Not oldData.TKIN.HKEI = newData.TKIN.HKEI Then
                ' The thin size is checked even when no thin bars are counted. A size change with
                ' zero thin bars is still recorded as a change.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKIN_HKEI"
                histories(historyCount).Comment = "主筋 柱頭部使用鉄筋 細径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKIN.HKEI
                ' NewContents takes whatever newData holds, including zero or an empty value.
                ' Clearing a bar size therefore shows the cleared value on the new side; the entry
                ' is not left out.
                histories(historyCount).NewContents = newData.TKIN.HKEI
                historyCount = historyCount + 1
            End If

            ' Thick and thin bar counts are separate entries. Moving one bar in the first X layer
            ' from thin to thick changes both counts and gives two entries.
            If Not oldData.TKIN.x1futo = newData.TKIN.x1futo Then
                ' The four X counts are checked thick then thin, first layer then second. Those
                ' that differ appear in the order x1futo, x1hoso, x2futo, x2hoso.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKIN_x1futo"
                histories(historyCount).Comment = "主筋本数 柱頭X方向１断筋 太筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' Counts are compared exactly. Going from 4 thick bars to 5 stores OldContents 4
                ' and NewContents 5. Going from 4 to 4 appends nothing.
                histories(historyCount).OldContents = oldData.TKIN.x1futo
                histories(historyCount).NewContents = newData.TKIN.x1futo
                historyCount = historyCount + 1
            End If

            ' Paired with x1futo: the thin count in the first X layer.
            If Not oldData.TKIN.x1hoso = newData.TKIN.x1hoso Then
                ' Suppose x1futo goes from 4 to 5 and x1hoso from 2 to 1 in one call. These two
                ' blocks then append back to back: x1futo at index n and x1hoso at n+1, where n is
                ' historyCount when the x1futo block ran.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKIN_x1hoso"
                histories(historyCount).Comment = "主筋本数 柱頭X方向１断筋 細筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' A count dropping to 0 is recorded like any other change: 2 to 0 stores
                ' OldContents 2 and NewContents 0.
                histories(historyCount).OldContents = oldData.TKIN.x1hoso
                histories(historyCount).NewContents = newData.TKIN.x1hoso
                historyCount = historyCount + 1
            End If

            ' The second X layer is compared apart from the first. Adding a bar to the second
            ' layer alone gives one entry.
            If Not oldData.TKIN.x2futo = newData.TKIN.x2futo Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' After the underscore, ColumnName keeps the member's own spelling. The
                ' second-layer thick count is stored as TKIN_x2futo, with the lower-case part
                ' unchanged.
                histories(historyCount).ColumnName = "TKIN_x2futo"
                histories(historyCount).Comment = "主筋本数 柱頭X方向２断筋 太筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKIN.x2futo
                histories(historyCount).NewContents = newData.TKIN.x2futo
                ' A second-layer edit from 0 to 2 adds one entry here and nothing in the
                ' first-layer blocks, since each count is compared only with its own counterpart.
                historyCount = historyCount + 1
            End If

            ' The thin count of the second X layer, checked after its thick count, so a layer
            ' change lists thick before thin.
            If Not oldData.TKIN.x2hoso = newData.TKIN.x2hoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKIN_x2hoso"
                histories(historyCount).Comment = "主筋本数 柱頭X方向２断筋 細筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKIN.x2hoso
                histories(historyCount).NewContents = newData.TKIN.x2hoso
                ' After the four X counts, these blocks alone have grown historyCount by 0 to 4,
                ' one for each count that differs.
                historyCount = historyCount + 1
            End If

            ' The Y direction counts follow the X direction ones, so within TKIN the X entries
            ' always come first.
            If Not oldData.TKIN.y1futo = newData.TKIN.y1futo Then
                ' Every check runs on every compare. Reaching this one does not depend on whether
                ' any X count differed, so the Y counts are compared even when nothing else in
                ' TKIN changed.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKIN_y1futo"
                histories(historyCount).Comment = "主筋本数 柱頭Y方向１断筋 太筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' A change of the thick count in the first Y layer from 3 to 4 stores OldContents
                ' 3 and NewContents 4 under TKIN_y1futo.
                histories(historyCount).OldContents = oldData.TKIN.y1futo
                histories(historyCount).NewContents = newData.TKIN.y1futo
                historyCount = historyCount + 1
            End If

            ' The thin count of the first Y layer, compared exactly like the other bar counts.
            If Not oldData.TKIN.y1hoso = newData.TKIN.y1hoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' The Comment for each count states the end, the direction, the layer, and thick
                ' or thin, in Japanese. Only ColumnName carries the member name used in code.
                histories(historyCount).ColumnName = "TKIN_y1hoso"
                histories(historyCount).Comment = "主筋本数 柱頭Y方向１断筋 細筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKIN.y1hoso
                histories(historyCount).NewContents = newData.TKIN.y1hoso
                historyCount = historyCount + 1
            End If

            ' The thick count of the second Y layer. A change made only in Y leaves no X entries.
            If Not oldData.TKIN.y2futo = newData.TKIN.y2futo Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKIN_y2futo"
                histories(historyCount).Comment = "主筋本数 柱頭Y方向２断筋 太筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKIN.y2futo
                histories(historyCount).NewContents = newData.TKIN.y2futo
                ' When both y1futo and y2futo change, y1futo is appended first because its block
                ' comes earlier, whatever the size of either change.
                historyCount = historyCount + 1
            End If

            ' The last TKIN field. Everything before this belongs to the column top, and the BKIN
            ' checks for the column bottom start next.
            If Not oldData.TKIN.y2hoso = newData.TKIN.y2hoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKIN_y2hoso"
                histories(historyCount).Comment = "主筋本数 柱頭Y方向２断筋 細筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKIN.y2hoso
                histories(historyCount).NewContents = newData.TKIN.y2hoso
                ' By this point fifteen fields have been compared: ST, KEIJYO, DX, DY, TypeRC and
                ' the ten TKIN fields. A compare of a table other than "CCCHAI" has appended
                ' between 1 and 16 entries so far.
                historyCount = historyCount + 1
            End If

            ' BKIN repeats the TKIN checks for the column bottom. Top and bottom are compared
            ' independently, so the same edit made at both ends gives two entries, one TKIN_ and
            ' one BKIN_.
            If Not oldData.BKIN.FKEI = newData.BKIN.FKEI Then
                ' The bottom groups are read from the same two records as the top groups, and
                ' nothing here links TKIN to BKIN. An edit that changes only the top leaves every
                ' BKIN check false.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' The Comments of BKIN_FKEI and TKIN_FKEI differ only in the word for top or
                ' bottom. The prefix of ColumnName is the plainest way to tell the two ends apart.
                histories(historyCount).ColumnName = "BKIN_FKEI"
                histories(historyCount).Comment = "主筋 柱脚部使用鉄筋 太径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKIN.FKEI
                histories(historyCount).NewContents = newData.BKIN.FKEI
                historyCount = historyCount + 1
            End If

            ' The bottom thin bar size, independent of the top's TKIN_HKEI.
            If Not oldData.BKIN.HKEI = newData.BKIN.HKEI Then
                ' The bottom sizes are checked after the whole TKIN group. A size changed at both
                ' ends appears first as TKIN_HKEI and later as BKIN_HKEI, with any other differing
                ' top fields between them.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKIN_HKEI"
                histories(historyCount).Comment = "主筋 柱脚部使用鉄筋 細径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKIN.HKEI
                ' The stored values are the raw members of the two records. Nothing here converts
                ' a size to another form beyond what the assignment itself does.
                histories(historyCount).NewContents = newData.BKIN.HKEI
                historyCount = historyCount + 1
            End If

            ' The bottom first-layer thick count. A change copied from the top shows up here as
            ' well as under TKIN_x1futo.
            If Not oldData.BKIN.x1futo = newData.BKIN.x1futo Then
                ' Suppose the same count edit is made at both ends. TKIN_x1futo was appended
                ' earlier, and this entry follows after every other differing top main bar field.
                ' So the pair is adjacent only when nothing in between changed.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKIN_x1futo"
                histories(historyCount).Comment = "主筋本数 柱脚X方向１断筋 太筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKIN.x1futo
                histories(historyCount).NewContents = newData.BKIN.x1futo
                ' A bottom count change from 6 to 8 stores OldContents 6 and NewContents 8,
                ' exactly as at the top.
                historyCount = historyCount + 1
            End If

            ' The bottom first-layer thin count. Moving a bar between thin and thick here gives
            ' two entries, as at the top.
            If Not oldData.BKIN.x1hoso = newData.BKIN.x1hoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKIN_x1hoso"
                histories(historyCount).Comment = "主筋本数 柱脚X方向１断筋 細筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKIN.x1hoso
                ' A thin count change at the bottom from 2 to 4 is stored as 2 and 4 under
                ' BKIN_x1hoso. It has no effect on the x1futo check above.
                histories(historyCount).NewContents = newData.BKIN.x1hoso
                historyCount = historyCount + 1
            End If

            ' The bottom second X layer is compared apart from the first.
            If Not oldData.BKIN.x2futo = newData.BKIN.x2futo Then
                ' The second bottom X layer is checked after both first-layer counts, in the same
                ' order as at the top.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKIN_x2futo"
                histories(historyCount).Comment = "主筋本数 柱脚X方向２断筋 太筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKIN.x2futo
                ' Suppose historyCount is 10 when this block runs and x2futo differs. The entry
                ' goes to index 10, and historyCount is already 11 when the thin-count check below
                ' reads it.
                histories(historyCount).NewContents = newData.BKIN.x2futo
                historyCount = historyCount + 1
            End If

            ' The thin count of the bottom second X layer.
            If Not oldData.BKIN.x2hoso = newData.BKIN.x2hoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKIN_x2hoso"
                histories(historyCount).Comment = "主筋本数 柱脚X方向２断筋 細筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKIN.x2hoso
                histories(historyCount).NewContents = newData.BKIN.x2hoso
                ' After this block, all four bottom X counts have been compared. The bottom Y
                ' counts follow in the same layer order, thick then thin, as in TKIN.
                historyCount = historyCount + 1
            End If

            ' The bottom Y direction counts follow the bottom X counts, in the same order as at
            ' the top.
            If Not oldData.BKIN.y1futo = newData.BKIN.y1futo Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKIN_y1futo"
                histories(historyCount).Comment = "主筋本数 柱脚Y方向１断筋 太筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' Bar counts have no tolerance, so a change of a single bar, 3 to 4, adds an
                ' entry.
                histories(historyCount).OldContents = oldData.BKIN.y1futo
                histories(historyCount).NewContents = newData.BKIN.y1futo
                historyCount = historyCount + 1
            End If

            ' The thin count of the bottom first Y layer.
            If Not oldData.BKIN.y1hoso = newData.BKIN.y1hoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' Both ColumnName and Comment carry the bottom marker: the prefix BKIN_ in one and
                ' the word 柱脚 in the other.
                histories(historyCount).ColumnName = "BKIN_y1hoso"
                histories(historyCount).Comment = "主筋本数 柱脚Y方向１断筋 細筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKIN.y1hoso
                histories(historyCount).NewContents = newData.BKIN.y1hoso
                historyCount = historyCount + 1
            End If

            ' The thick count of the bottom second Y layer.
            If Not oldData.BKIN.y2futo = newData.BKIN.y2futo Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKIN_y2futo"
                histories(historyCount).Comment = "主筋本数 柱脚Y方向２断筋 太筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' A change of the thick count in the second bottom Y layer from 0 to 2 stores
                ' OldContents 0 and NewContents 2.
                histories(historyCount).OldContents = oldData.BKIN.y2futo
                histories(historyCount).NewContents = newData.BKIN.y2futo
                historyCount = historyCount + 1
            End If

            ' The last main bar field. The hoop checks for the column top start next.
            If Not oldData.BKIN.y2hoso = newData.BKIN.y2hoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKIN_y2hoso"
                histories(historyCount).Comment = "主筋本数 柱脚Y方向２断筋 細筋"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKIN.y2hoso
                histories(historyCount).NewContents = newData.BKIN.y2hoso
                ' After the last BKIN field, twenty-five fields have been compared. A compare of a
                ' table other than "CCCHAI" in which all of them differed would stand at 26
                ' entries from this call.
                historyCount = historyCount + 1
            End If

            ' THOOP covers the hoops at the column top, with size, counts, type and pitch each
            ' logged separately.
            If Not oldData.THOOP.KEI = newData.THOOP.KEI Then
                ' Hoops are checked after all main bar fields. In one call, any hoop entry sits at
                ' a higher index than any main bar entry.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "THOOP_KEI"
                histories(historyCount).Comment = "帯筋 柱頭　径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' A hoop size change is recorded with both raw values. A size change that keeps
                ' the same pitch gives this entry and no THOOP_PIT entry.
                histories(historyCount).OldContents = oldData.THOOP.KEI
                histories(historyCount).NewContents = newData.THOOP.KEI
                historyCount = historyCount + 1
            End If

            ' X and Y hoop counts are separate entries. Changing the hoop arrangement in both
            ' directions gives two entries.
            If Not oldData.THOOP.XNUM = newData.THOOP.XNUM Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "THOOP_XNUM"
                histories(historyCount).Comment = "帯筋 柱頭　X方向本数"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' A change from 2 legs to 3 in X stores OldContents 2 and NewContents 3. A 0 on
                ' either side is stored as it is; nothing treats 0 as missing.
                histories(historyCount).OldContents = oldData.THOOP.XNUM
                histories(historyCount).NewContents = newData.THOOP.XNUM
                historyCount = historyCount + 1
            End If

            ' The top Y direction hoop count, compared exactly.
            If Not oldData.THOOP.YNUM = newData.THOOP.YNUM Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                ' THOOP_YNUM is checked after THOOP_XNUM, so when both change the X entry comes
                ' first.
                histories(historyCount).ColumnName = "THOOP_YNUM"
                histories(historyCount).Comment = "帯筋 柱頭　Y方向本数"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.THOOP.YNUM
                histories(historyCount).NewContents = newData.THOOP.YNUM
                historyCount = historyCount + 1
            End If

            ' The hoop type is logged on its own. A type change that also changes the counts adds
            ' further entries above it.
            If Not oldData.THOOP.TYPS = newData.THOOP.TYPS Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "THOOP_TYPS"
                histories(historyCount).Comment = "帯筋 柱頭　タイプ"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.THOOP.TYPS
                ' The type value is stored raw. The history does not show which counts went with
                ' the old or new type unless those counts also changed.
                histories(historyCount).NewContents = newData.THOOP.TYPS
                historyCount = historyCount + 1
            End If

            ' The pitch is compared exactly. A change from 100 to 101 is recorded, unlike the
            ' tolerance used for steel shape dimensions.
            If Not oldData.THOOP.PIT = newData.THOOP.PIT Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "THOOP_PIT"
                histories(historyCount).Comment = "帯筋 柱頭　ピッチ(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' With PIT going from 100 to 150, this entry stores OldContents 100 and
                ' NewContents 150. A change from 100 to 100 appends nothing.
                histories(historyCount).OldContents = oldData.THOOP.PIT
                histories(historyCount).NewContents = newData.THOOP.PIT
                historyCount = historyCount + 1
            End If

            ' BHOOP repeats the THOOP checks for the column bottom. Top and bottom hoops never
            ' share an entry.
            If Not oldData.BHOOP.KEI = newData.BHOOP.KEI Then
                ' The bottom hoop checks follow the whole top hoop group. A size changed at both
                ' ends gives THOOP_KEI earlier and this BHOOP_KEI entry later.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BHOOP_KEI"
                histories(historyCount).Comment = "帯筋 柱脚　径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BHOOP.KEI
                histories(historyCount).NewContents = newData.BHOOP.KEI
                historyCount = historyCount + 1
            End If
            ' The bottom X direction hoop count.
            If Not oldData.BHOOP.XNUM = newData.BHOOP.XNUM Then
                ' BHOOP_XNUM is checked after BHOOP_KEI. If the top and bottom X counts change
                ' together, THOOP_XNUM comes earlier and this entry later, with any other
                ' differing top hoop or bottom size entries between them.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BHOOP_XNUM"
                histories(historyCount).Comment = "帯筋 柱脚　X方向本数"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BHOOP.XNUM
                histories(historyCount).NewContents = newData.BHOOP.XNUM
                historyCount = historyCount + 1
            End If
            ' The bottom Y direction hoop count.
            If Not oldData.BHOOP.YNUM = newData.BHOOP.YNUM Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BHOOP_YNUM"
                histories(historyCount).Comment = "帯筋 柱脚　Y方向本数"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BHOOP.YNUM
                ' The bottom Y hoop count is stored raw: 2 to 4 gives OldContents 2 and
                ' NewContents 4.
                histories(historyCount).NewContents = newData.BHOOP.YNUM
                historyCount = historyCount + 1
            End If
            ' The bottom hoop type, independent of the top's THOOP_TYPS.
            If Not oldData.BHOOP.TYPS = newData.BHOOP.TYPS Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BHOOP_TYPS"
                histories(historyCount).Comment = "帯筋 柱脚　タイプ"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BHOOP.TYPS
                ' The bottom hoop type is compared on its own, even when the top type changed in
                ' the same way, and each end gives its own entry.
                histories(historyCount).NewContents = newData.BHOOP.TYPS
                historyCount = historyCount + 1
            End If
            ' The bottom pitch is compared exactly. A change from 100 to 101 is recorded.
            If Not oldData.BHOOP.PIT = newData.BHOOP.PIT Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BHOOP_PIT"
                histories(historyCount).Comment = "帯筋 柱脚　ピッチ(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BHOOP.PIT
                histories(historyCount).NewContents = newData.BHOOP.PIT
                ' After the bottom pitch, thirty-five fields have been compared: the fifteen
                ' leading ones, ten at the bottom main bars, and ten hoop fields.
                historyCount = historyCount + 1
            End If

            ' TSIN covers the core bars at the column top. Like the main bars, each size and count
            ' is its own entry.
            If Not oldData.TSIN.FKEI = newData.TSIN.FKEI Then
                ' The core bars come after both hoop groups. A core bar change therefore sits at a
                ' higher index than any main bar or hoop entry of the same call.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TSIN_FKEI"
                histories(historyCount).Comment = "芯鉄筋 柱頭　太径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TSIN.FKEI
                histories(historyCount).NewContents = newData.TSIN.FKEI
                historyCount = historyCount + 1
            End If

            ' The thin core bar size, compared apart from the thick one.
            If Not oldData.TSIN.HKEI = newData.TSIN.HKEI Then
                ' The thin core bar size is compared even when both thin counts are 0. A size
                ' change with no thin core bars is still recorded.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TSIN_HKEI"
                histories(historyCount).Comment = "芯鉄筋 柱頭　細径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TSIN.HKEI
                histories(historyCount).NewContents = newData.TSIN.HKEI
                historyCount = historyCount + 1
            End If
            ' Core bar counts have one layer per direction, so there are four count fields here,
            ' not the eight of the main bars.
            If Not oldData.TSIN.xfuto = newData.TSIN.xfuto Then
                ' Unlike the main bars, these counts have no layer number, so the ColumnName is
                ' TSIN_xfuto with no digit after the direction.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TSIN_xfuto"
                histories(historyCount).Comment = "芯鉄筋 柱頭　X方向本数(太)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TSIN.xfuto
                ' A thick X count change from 2 to 3 stores OldContents 2 and NewContents 3 under
                ' TSIN_xfuto.
                histories(historyCount).NewContents = newData.TSIN.xfuto
                historyCount = historyCount + 1
            End If
            ' The thin X count of the top core bars. Moving a bar between thin and thick gives two
            ' entries.
            If Not oldData.TSIN.xhoso = newData.TSIN.xhoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TSIN_xhoso"
                histories(historyCount).Comment = "芯鉄筋 柱頭　X方向本数(細)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TSIN.xhoso
                histories(historyCount).NewContents = newData.TSIN.xhoso
                ' The thin X count can drop to 0 while the thick count stays the same. That gives
                ' only this entry from the X counts.
                historyCount = historyCount + 1
            End If
            ' The thick Y count, checked after both X counts.
            If Not oldData.TSIN.yfuto = newData.TSIN.yfuto Then
                ' The core bar counts are checked in the order xfuto, xhoso, yfuto, yhoso, so
                ' within TSIN the X entries always come before the Y entries.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TSIN_yfuto"
                histories(historyCount).Comment = "芯鉄筋 柱頭　Y方向本数(太)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TSIN.yfuto
                histories(historyCount).NewContents = newData.TSIN.yfuto
                historyCount = historyCount + 1
            End If
            ' The thin Y count of the top core bars.
            If Not oldData.TSIN.yhoso = newData.TSIN.yhoso Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TSIN_yhoso"
                histories(historyCount).Comment = "芯鉄筋 柱頭　Y方向本数(細)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TSIN.yhoso
                histories(historyCount).NewContents = newData.TSIN.yhoso
                historyCount = historyCount + 1
            End If

            ' The core bar cover in X is compared exactly, so a 1 mm change is recorded.
            If Not oldData.TSIN.Dsx = newData.TSIN.Dsx Then
                ' The cover is checked after all four counts. Its entry stores the two covers
                ' themselves, for example 50 and 60, not their difference.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TSIN_Dsx"
                histories(historyCount).Comment = "芯鉄筋 柱頭　X方向かぶり厚"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TSIN.Dsx
                histories(historyCount).NewContents = newData.TSIN.Dsx
                historyCount = historyCount + 1
            End If
            ' The core bar cover in Y, compared exactly and apart from X.
            If Not oldData.TSIN.Dsy = newData.TSIN.Dsy Then
                ' Dsy is compared apart from Dsx. Changing the cover in both directions by the
                ' same amount gives two entries, X first.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TSIN_Dsy"
                histories(historyCount).Comment = "芯鉄筋 柱頭　Y方向かぶり厚"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TSIN.Dsy
                histories(historyCount).NewContents = newData.TSIN.Dsy
                historyCount = historyCount + 1
            End If

            ' BSIN repeats the TSIN checks for the column bottom. A change made at both ends gives
            ' a TSIN_ entry and a BSIN_ entry.
            If Not oldData.BSIN.FKEI = newData.BSIN.FKEI Then
                ' BSIN uses the same eight members as TSIN, in the same order: two sizes, four
                ' counts and two covers.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BSIN_FKEI"
                ' BSIN_FKEI and TSIN_FKEI share the member name after the group, so the prefix is
                ' the only part of ColumnName that tells the core bars at the two ends apart.
                histories(historyCount).Comment = "芯鉄筋 柱脚　太径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BSIN.FKEI
                histories(historyCount).NewContents = newData.BSIN.FKEI
                historyCount = historyCount + 1
            End If
            ' The bottom thin core bar size.
            If Not oldData.BSIN.HKEI = newData.BSIN.HKEI Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BSIN_HKEI"
                histories(historyCount).Comment = "芯鉄筋 柱脚　細径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BSIN.HKEI
                histories(historyCount).NewContents = newData.BSIN.HKEI
                historyCount = historyCount + 1
            End If
            ' The bottom thick X count.
            If Not oldData.BSIN.xfuto = newData.BSIN.xfuto Then
                ' A bottom thick X count change from 2 to 4 stores 2 and 4. The top TSIN_xfuto
                ' entry, if there is one, was appended earlier in the call.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BSIN_xfuto"
                histories(historyCount).Comment = "芯鉄筋 柱脚　X方向本数(太)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BSIN.xfuto
                histories(historyCount).NewContents = newData.BSIN.xfuto
                historyCount = historyCount + 1
            End If
            ' The bottom thin X count.
            If Not oldData.BSIN.xhoso = newData.BSIN.xhoso Then
                ' Moving one core bar at the bottom from thin to thick changes both BSIN_xfuto and
                ' this field. That gives two adjacent entries, because no check sits between them.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BSIN_xhoso"
                histories(historyCount).Comment = "芯鉄筋 柱脚　X方向本数(細)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BSIN.xhoso
                histories(historyCount).NewContents = newData.BSIN.xhoso
                historyCount = historyCount + 1
            End If
            ' The bottom thick Y count.
            If Not oldData.BSIN.yfuto = newData.BSIN.yfuto Then
                ' The bottom Y counts follow both bottom X counts, in the same order as in TSIN.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BSIN_yfuto"
                histories(historyCount).Comment = "芯鉄筋 柱脚　Y方向本数(太)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BSIN.yfuto
                histories(historyCount).NewContents = newData.BSIN.yfuto
                historyCount = historyCount + 1
            End If
            ' The bottom thin Y count.
            If Not oldData.BSIN.yhoso = newData.BSIN.yhoso Then
                ' With yhoso going from 1 to 0, the entry stores 1 and 0. A drop to zero is
                ' handled like any other change.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BSIN_yhoso"
                histories(historyCount).Comment = "芯鉄筋 柱脚　Y方向本数(細)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BSIN.yhoso
                histories(historyCount).NewContents = newData.BSIN.yhoso
                historyCount = historyCount + 1
            End If
            ' The bottom cover in X, compared exactly.
            If Not oldData.BSIN.Dsx = newData.BSIN.Dsx Then
                ' Both contents fields take the raw cover values, so the entry shows the old and
                ' new covers. The size of the change has to be worked out from the two.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BSIN_Dsx"
                histories(historyCount).Comment = "芯鉄筋 柱脚　X方向かぶり厚"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BSIN.Dsx
                histories(historyCount).NewContents = newData.BSIN.Dsx
                historyCount = historyCount + 1
            End If
            ' The bottom cover in Y, compared exactly. This is the last core bar field.
            If Not oldData.BSIN.Dsy = newData.BSIN.Dsy Then
                ' This block completes BSIN. Each end's core bars can add up to eight entries,
                ' sixteen for both ends together.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BSIN_Dsy"
                histories(historyCount).Comment = "芯鉄筋 柱脚　Y方向かぶり厚"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BSIN.Dsy
                histories(historyCount).NewContents = newData.BSIN.Dsy
                ' After the last BSIN field, fifty-one fields have been compared. If every one of
                ' them differed, a compare of a table other than "CCCHAI" would have appended 52
                ' entries by this point.
                historyCount = historyCount + 1
            End If

            ' THABA covers the width ties at the column top: size and pitch only.
            If Not oldData.THABA.KEI = newData.THABA.KEI Then
                ' The width ties have only two members per end, size and pitch, so THABA and BHABA
                ' together add at most four entries.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "THABA_KEI"
                histories(historyCount).Comment = "幅止筋 柱頭 径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.THABA.KEI
                histories(historyCount).NewContents = newData.THABA.KEI
                historyCount = historyCount + 1
            End If

            ' The width tie pitch at the top is compared exactly. Any difference is recorded.
            If Not oldData.THABA.PIT = newData.THABA.PIT Then
                ' A pitch change from 200 to 250 stores OldContents 200 and NewContents 250 under
                ' THABA_PIT.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "THABA_PIT"
                histories(historyCount).Comment = "幅止筋 柱頭 ピッチ(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.THABA.PIT
                histories(historyCount).NewContents = newData.THABA.PIT
                historyCount = historyCount + 1
            End If

            ' BHABA covers the width ties at the column bottom, independent of THABA.
            If Not oldData.BHABA.KEI = newData.BHABA.KEI Then
                ' BHABA is checked after both THABA fields. A size changed at both ends gives
                ' THABA_KEI first, then THABA_PIT if that also differs, and then this entry.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BHABA_KEI"
                histories(historyCount).Comment = "幅止筋 柱脚 径"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BHABA.KEI
                histories(historyCount).NewContents = newData.BHABA.KEI
                historyCount = historyCount + 1
            End If

            ' The width tie pitch at the bottom, compared exactly.
            If Not oldData.BHABA.PIT = newData.BHABA.PIT Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BHABA_PIT"
                histories(historyCount).Comment = "幅止筋 柱脚 ピッチ(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BHABA.PIT
                histories(historyCount).NewContents = newData.BHABA.PIT
                ' After BHABA_PIT, fifty-five fields have been compared. The steel section fields
                ' follow.
                historyCount = historyCount + 1
            End If

            ' The steel section type is compared apart from TypeRC. A record may change one
            ' without the other, and each gives its own entry.
            If Not oldData.TypeS = newData.TypeS Then
                ' The Comment label pairs 1 with A and 2 with T. The comparison is on the raw
                ' value, so a change between a digit and the letter the label pairs with it is
                ' recorded as a change.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TypeS"
                histories(historyCount).Comment = "S断面タイプ(1:A.2:T)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TypeS
                histories(historyCount).NewContents = newData.TypeS
                historyCount = historyCount + 1
            End If

            ' The shape pattern at the column top. A pattern change is logged even if none of the
            ' shape dimensions below change.
            If Not oldData.TPat = newData.TPat Then
                ' TPat is compared exactly. A pattern change from 1 to 2 stores OldContents 1 and
                ' NewContents 2. TCFT and the X shape fields add entries only if they also differ.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TPat"
                histories(historyCount).Comment = "S柱頭　形状パターン"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TPat
                histories(historyCount).NewContents = newData.TPat
                historyCount = historyCount + 1
            End If

            ' The top CFT setting, compared exactly and logged apart from the pattern.
            If Not oldData.TCFT = newData.TCFT Then
                ' TCFT is read from both records like every other field. A changed CFT setting is
                ' stored as the old and new raw values, whatever form they take.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TCFT"
                histories(historyCount).Comment = "S柱頭　CFT"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TCFT
                histories(historyCount).NewContents = newData.TCFT
                historyCount = historyCount + 1
            End If

            ' The steel type code is compared exactly. Only the HH, BB, TW, TF and RR dimensions
            ' that follow use a tolerance.
            If Not oldData.TXShape.KEI = newData.TXShape.KEI Then
                ' The shape groups run in the order TXShape, TYShape, BXShape, BYShape, each as
                ' KEI, HH, BB, TW, TF, RR, MM. KEI and MM are exact checks, and the five
                ' dimensions between them use the tolerance.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TXShape_KEI"
                histories(historyCount).Comment = "S柱頭　X方向　鋼材タイプ"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TXShape.KEI
                histories(historyCount).NewContents = newData.TXShape.KEI
                historyCount = historyCount + 1
            End If

            ' Only a difference greater than 1 is recorded. With whole numbers, 300 to 301 gives
            ' no entry and 300 to 302 gives one. The tolerance is absolute in the field's unit and
            ' the same for every size, and the sign of the change does not matter.
            If Math.Abs(oldData.TXShape.HH - newData.TXShape.HH) > 1 Then
                ' If HH holds fractional values, the tolerance applies to them as well. 300 to
                ' 301.5 differs by 1.5 and is recorded, while 300 to 300.8 differs by 0.8 and is
                ' not.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TXShape_HH"
                histories(historyCount).Comment = "S柱頭　X方向　H(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                ' When the difference is 1 or less, nothing is appended. A later call compares
                ' against the value then stored, so two steps of 1, 300 to 301 and then 301 to
                ' 302, leave no TXShape_HH entry at all.
                histories(historyCount).OldContents = oldData.TXShape.HH
                histories(historyCount).NewContents = newData.TXShape.HH
                historyCount = historyCount + 1
            End If

            ' Same tolerance as HH: a difference of exactly 1 is ignored, and 2 or more is
            ' recorded.
            If Math.Abs(oldData.TXShape.BB - newData.TXShape.BB) > 1 Then
                ' BB is tested apart from HH. With HH 300 to 310 and BB 150 to 151, only the HH
                ' entry is appended.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TXShape_BB"
                histories(historyCount).Comment = "S柱頭　X方向　B(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TXShape.BB
                histories(historyCount).NewContents = newData.TXShape.BB
                historyCount = historyCount + 1
            End If

            ' The web thickness uses the same tolerance of 1. A change from 9 to 10 is not
            ' recorded, and 9 to 12 is.
            If Math.Abs(oldData.TXShape.TW - newData.TXShape.TW) > 1 Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TXShape_TW"
                histories(historyCount).Comment = "S柱頭　X方向　tw(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TXShape.TW
                ' The entry stores the exact old and new thicknesses, not their difference. With
                ' TW 9 to 12, it holds 9 and 12.
                histories(historyCount).NewContents = newData.TXShape.TW
                historyCount = historyCount + 1
            End If
            ' The flange thickness uses the same tolerance of 1. A change from 16 to 17 is not
            ' recorded, and 16 to 19 is.
            If Math.Abs(oldData.TXShape.TF - newData.TXShape.TF) > 1 Then
                ' TF is tested apart from TW. A change that thickens both the web and the flange
                ' by 3 gives TXShape_TW and then TXShape_TF.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TXShape_TF"
                histories(historyCount).Comment = "S柱頭　X方向　tf(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TXShape.TF
                histories(historyCount).NewContents = newData.TXShape.TF
                historyCount = historyCount + 1
            End If
            ' The radius uses the same tolerance of 1. A change from 13 to 14 is not recorded, and
            ' 13 to 18 is.
            If Math.Abs(oldData.TXShape.RR - newData.TXShape.RR) > 1 Then
                ' With RR 0 in both records, the difference is 0 and nothing is appended. A change
                ' from 0 to 2 is recorded.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TXShape_RR"
                histories(historyCount).Comment = "S柱頭　X方向　R(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TXShape.RR
                histories(historyCount).NewContents = newData.TXShape.RR
                historyCount = historyCount + 1
            End If
            ' The material number is compared exactly, unlike the dimensions just above. Any
            ' change is recorded.
            If Not oldData.TXShape.MM = newData.TXShape.MM Then
                ' The material number comes after the five toleranced dimensions. A material
                ' change from 1 to 2 is recorded even if no dimension changed by more than 1.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TXShape_MM"
                histories(historyCount).Comment = "S柱頭　X方向材料番号"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TXShape.MM
                histories(historyCount).NewContents = newData.TXShape.MM
                historyCount = historyCount + 1
            End If

            ' The Y direction steel at the top repeats the X checks: exact type, then toleranced
            ' dimensions, then exact material number.
            If Not oldData.TYShape.KEI = newData.TYShape.KEI Then
                ' TYShape is read from both records on every compare, even when every TXShape
                ' check was false. No group is skipped because of the pattern values above.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TYShape_KEI"
                histories(historyCount).Comment = "S柱頭　Y方向　鋼材タイプ"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TYShape.KEI
                histories(historyCount).NewContents = newData.TYShape.KEI
                historyCount = historyCount + 1
            End If

            ' A difference greater than 1 is required. With whole numbers, 200 to 201 gives no
            ' entry and 200 to 202 gives one.
            If Math.Abs(oldData.TYShape.HH - newData.TYShape.HH) > 1 Then
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TYShape_HH"
                histories(historyCount).Comment = "S柱頭　Y方向　H(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TYShape.HH
                ' With HH 200 to 205, the entry stores 200 and 205. With 200 to 199, it stores
                ' nothing, because the absolute difference is 1.
                histories(historyCount).NewContents = newData.TYShape.HH
                historyCount = historyCount + 1
            End If

            ' Same tolerance of 1 as the other shape dimensions.
            If Math.Abs(oldData.TYShape.BB - newData.TYShape.BB) > 1 Then
                ' Suppose HH goes from 200 to 210 and BB from 200 to 201 in the Y section. The HH
                ' entry is appended and the BB change is dropped.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TYShape_BB"
                histories(historyCount).Comment = "S柱頭　Y方向　B(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TYShape.BB
                histories(historyCount).NewContents = newData.TYShape.BB
                historyCount = historyCount + 1
            End If

            ' Same tolerance of 1. A change of exactly 1 in tw is not recorded.
            If Math.Abs(oldData.TYShape.TW - newData.TYShape.TW) > 1 Then
                ' TYShape_TW follows TYShape_BB. A change of 1 or less is dropped for each of them
                ' independently of the other.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TYShape_TW"
                histories(historyCount).Comment = "S柱頭　Y方向　tw(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TYShape.TW
                histories(historyCount).NewContents = newData.TYShape.TW
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1. A change of exactly 1 in tf is not recorded.
            If Math.Abs(oldData.TYShape.TF - newData.TYShape.TF) > 1 Then
                ' When the Y flange thickness changes by more than 1, its raw old and new values
                ' are stored, for example 12 and 16.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TYShape_TF"
                histories(historyCount).Comment = "S柱頭　Y方向　tf(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TYShape.TF
                histories(historyCount).NewContents = newData.TYShape.TF
                historyCount = historyCount + 1
            End If

            ' Same tolerance of 1. A change of exactly 1 in R is not recorded.
            If Math.Abs(oldData.TYShape.RR - newData.TYShape.RR) > 1 Then
                ' RR is the last toleranced field of the top Y section. The material number after
                ' it is compared exactly.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TYShape_RR"
                histories(historyCount).Comment = "S柱頭　Y方向　R(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TYShape.RR
                histories(historyCount).NewContents = newData.TYShape.RR
                historyCount = historyCount + 1
            End If
            ' The Y direction material number at the top, compared exactly.
            If Not oldData.TYShape.MM = newData.TYShape.MM Then
                ' A material number change is recorded even when every dimension check above fell
                ' within the tolerance.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TYShape_MM"
                histories(historyCount).Comment = "S柱頭　Y方向材料番号"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TYShape.MM
                histories(historyCount).NewContents = newData.TYShape.MM
                ' After TYShape_MM, seventy-two fields have been compared. TXShape and TYShape
                ' contribute fourteen of them.
                historyCount = historyCount + 1
            End If

            ' The shape pattern at the column bottom, independent of TPat. The same pattern change
            ' at both ends gives two entries.
            If Not oldData.BPat = newData.BPat Then
                ' BPat and BCFT follow the whole top shape section. A pattern changed at both ends
                ' gives TPat early and this entry after every differing top shape field.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BPat"
                histories(historyCount).Comment = "S柱脚　形状パターン"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BPat
                histories(historyCount).NewContents = newData.BPat
                historyCount = historyCount + 1
            End If

            ' The bottom CFT setting, independent of TCFT.
            If Not oldData.BCFT = newData.BCFT Then
                ' BCFT is compared against the old BCFT only. A top and bottom CFT switched
                ' together give TCFT earlier and this entry here.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BCFT"
                histories(historyCount).Comment = "S柱脚　CFT"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BCFT
                histories(historyCount).NewContents = newData.BCFT
                historyCount = historyCount + 1
            End If

            ' The bottom X direction steel repeats the top checks: exact type code.
            If Not oldData.BXShape.KEI = newData.BXShape.KEI Then
                ' The bottom shape groups repeat the top ones field for field. If the bottom X
                ' height goes from 400 to 450 and the type is unchanged, only BXShape_HH comes
                ' from this group.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BXShape_KEI"
                histories(historyCount).Comment = "S柱脚　X方向　鋼材タイプ"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BXShape.KEI
                histories(historyCount).NewContents = newData.BXShape.KEI
                historyCount = historyCount + 1
            End If
            ' A difference greater than 1 is required. With whole numbers, 400 to 401 gives no
            ' entry and 400 to 402 gives one.
            If Math.Abs(oldData.BXShape.HH - newData.BXShape.HH) > 1 Then
                ' The bottom height is compared only with the old bottom height. A top height
                ' change of the same size was logged earlier under TXShape_HH, and both entries
                ' appear.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BXShape_HH"
                histories(historyCount).Comment = "S柱脚　X方向　H(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BXShape.HH
                histories(historyCount).NewContents = newData.BXShape.HH
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1 for B.
            If Math.Abs(oldData.BXShape.BB - newData.BXShape.BB) > 1 Then
                ' With BB going from 250 to 252, the difference of 2 is over the tolerance, and
                ' the entry stores 250 and 252.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BXShape_BB"
                histories(historyCount).Comment = "S柱脚　X方向　B(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BXShape.BB
                histories(historyCount).NewContents = newData.BXShape.BB
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1 for tw.
            If Math.Abs(oldData.BXShape.TW - newData.BXShape.TW) > 1 Then
                ' With TW going from 12 to 11 at the bottom, the absolute difference is 1 and the
                ' change is not logged.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BXShape_TW"
                histories(historyCount).Comment = "S柱脚　X方向　tw(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BXShape.TW
                histories(historyCount).NewContents = newData.BXShape.TW
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1 for tf.
            If Math.Abs(oldData.BXShape.TF - newData.BXShape.TF) > 1 Then
                ' The flange thickness check is independent of TW. Either, both or neither of them
                ' may add an entry.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BXShape_TF"
                histories(historyCount).Comment = "S柱脚　X方向　tf(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BXShape.TF
                histories(historyCount).NewContents = newData.BXShape.TF
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1 for R.
            If Math.Abs(oldData.BXShape.RR - newData.BXShape.RR) > 1 Then
                ' For R at the bottom in X, a change from 0 to 1 is within the tolerance and is
                ' not logged.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BXShape_RR"
                histories(historyCount).Comment = "S柱脚　X方向　R(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BXShape.RR
                histories(historyCount).NewContents = newData.BXShape.RR
                historyCount = historyCount + 1
            End If
            ' The bottom X direction material number, compared exactly.
            If Not oldData.BXShape.MM = newData.BXShape.MM Then
                ' With this material number check, eighty-one fields have been compared, and the
                ' bottom X section is complete.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BXShape_MM"
                histories(historyCount).Comment = "S柱脚　X方向材料番号"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BXShape.MM
                histories(historyCount).NewContents = newData.BXShape.MM
                historyCount = historyCount + 1
            End If

            ' The bottom Y direction steel, the last of the four shape groups, checked in the same
            ' order as the other three.
            If Not oldData.BYShape.KEI = newData.BYShape.KEI Then
                ' BYShape is the last shape group. It uses the same seven members in the same
                ' order, so its entries follow any BXShape entries of the call.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BYShape_KEI"
                histories(historyCount).Comment = "S柱脚　Y方向　鋼材タイプ"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BYShape.KEI
                histories(historyCount).NewContents = newData.BYShape.KEI
                historyCount = historyCount + 1
            End If
            ' A difference greater than 1 is required, as for every H, B, tw, tf and R field.
            If Math.Abs(oldData.BYShape.HH - newData.BYShape.HH) > 1 Then
                ' With HH going from 350 to 355 at the bottom in Y, the entry holds 350 and 355.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BYShape_HH"
                histories(historyCount).Comment = "S柱脚　Y方向　H(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BYShape.HH
                histories(historyCount).NewContents = newData.BYShape.HH
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1 for B.
            If Math.Abs(oldData.BYShape.BB - newData.BYShape.BB) > 1 Then
                ' The bottom Y width is dropped when it moves by 1 or less, even if every other
                ' field in the group changed.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BYShape_BB"
                histories(historyCount).Comment = "S柱脚　Y方向　B(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BYShape.BB
                histories(historyCount).NewContents = newData.BYShape.BB
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1 for tw.
            If Math.Abs(oldData.BYShape.TW - newData.BYShape.TW) > 1 Then
                ' A web thickness change from 10 to 14 at the bottom in Y differs by 4 and is
                ' stored as 10 and 14.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BYShape_TW"
                histories(historyCount).Comment = "S柱脚　Y方向　tw(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BYShape.TW
                histories(historyCount).NewContents = newData.BYShape.TW
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1 for tf.
            If Math.Abs(oldData.BYShape.TF - newData.BYShape.TF) > 1 Then
                ' The flange thickness is the fourth toleranced field of this group, and a change
                ' of exactly 1 is not logged.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BYShape_TF"
                histories(historyCount).Comment = "S柱脚　Y方向　tf(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BYShape.TF
                histories(historyCount).NewContents = newData.BYShape.TF
                historyCount = historyCount + 1
            End If
            ' Same tolerance of 1 for R.
            If Math.Abs(oldData.BYShape.RR - newData.BYShape.RR) > 1 Then
                ' R is the last toleranced field in the function. Every dimension after it,
                ' including the covers, is compared with plain equality.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BYShape_RR"
                histories(historyCount).Comment = "S柱脚　Y方向　R(mm)"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BYShape.RR
                histories(historyCount).NewContents = newData.BYShape.RR
                historyCount = historyCount + 1
            End If
            ' The bottom Y direction material number, compared exactly.
            If Not oldData.BYShape.MM = newData.BYShape.MM Then
                ' BYShape_MM is compared exactly, like the other three material numbers.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BYShape_MM"
                histories(historyCount).Comment = "S柱脚　Y方向材料番号"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BYShape.MM
                histories(historyCount).NewContents = newData.BYShape.MM
                ' After BYShape_MM, eighty-eight fields have been compared.
                historyCount = historyCount + 1
            End If

            ' TOSI is compared exactly and logged on its own, after all four shape groups.
            If Not oldData.TOSI = newData.TOSI Then
                ' TOSI's Comment labels it as a direction. It is compared exactly, and its entry,
                ' if any, follows every shape entry of the call.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TOSI"
                histories(historyCount).Comment = "S通し方向"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TOSI
                histories(historyCount).NewContents = newData.TOSI
                historyCount = historyCount + 1
            End If

            ' The cover values in TKbr are compared exactly even though they are dimensions, so a
            ' difference of 1 is recorded here, unlike the shape dimensions above.
            If Not oldData.TKbr.WX = newData.TKbr.WX Then
                ' The cover values are compared with plain equality. A change from 40 to 41 adds
                ' an entry here, while a change of 1 in a TXShape dimension would not.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKbr_WX"
                histories(historyCount).Comment = "S柱頭 かぶり厚 WX"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKbr.WX
                histories(historyCount).NewContents = newData.TKbr.WX
                historyCount = historyCount + 1
            End If
            ' FX at the top, compared exactly and apart from WX.
            If Not oldData.TKbr.FX = newData.TKbr.FX Then
                ' FX follows WX within TKbr. The order in each cover group is WX, FX, WY, FY.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKbr_FX"
                histories(historyCount).Comment = "S柱頭 かぶり厚 FX"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKbr.FX
                histories(historyCount).NewContents = newData.TKbr.FX
                historyCount = historyCount + 1
            End If
            ' WY at the top. The Y cover values follow the X ones.
            If Not oldData.TKbr.WY = newData.TKbr.WY Then
                ' WY at the top is compared on its own. A WY change with WX unchanged gives only
                ' this cover entry.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKbr_WY"
                histories(historyCount).Comment = "S柱頭 かぶり厚 WY"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKbr.WY
                histories(historyCount).NewContents = newData.TKbr.WY
                historyCount = historyCount + 1
            End If
            ' FY at the top, the last top cover value.
            If Not oldData.TKbr.FY = newData.TKbr.FY Then
                ' FY completes the top cover group, so TKbr adds up to four entries in one call.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "TKbr_FY"
                histories(historyCount).Comment = "S柱頭 かぶり厚 FY"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.TKbr.FY
                histories(historyCount).NewContents = newData.TKbr.FY
                ' After TKbr_FY, ninety-three fields have been compared.
                historyCount = historyCount + 1
            End If
            ' BKbr repeats the TKbr checks for the column bottom. Top and bottom cover changes
            ' give separate entries.
            If Not oldData.BKbr.WX = newData.BKbr.WX Then
                ' A WX change at both ends gives TKbr_WX first, then any differing TKbr_FX,
                ' TKbr_WY and TKbr_FY entries, and then this entry.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKbr_WX"
                histories(historyCount).Comment = "S柱脚 かぶり厚 WX"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKbr.WX
                histories(historyCount).NewContents = newData.BKbr.WX
                historyCount = historyCount + 1
            End If
            ' FX at the bottom, compared exactly.
            If Not oldData.BKbr.FX = newData.BKbr.FX Then
                ' BKbr_FX follows BKbr_WX. The bottom cover entries come out in the order WX, FX,
                ' WY, FY, the same as at the top.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKbr_FX"
                histories(historyCount).Comment = "S柱脚 かぶり厚 FX"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKbr.FX
                histories(historyCount).NewContents = newData.BKbr.FX
                historyCount = historyCount + 1
            End If
            ' WY at the bottom, compared exactly.
            If Not oldData.BKbr.WY = newData.BKbr.WY Then
                ' With WY going from 50 to 60 at the bottom, the entry stores 50 and 60.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKbr_WY"
                histories(historyCount).Comment = "S柱脚 かぶり厚 WY"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKbr.WY
                histories(historyCount).NewContents = newData.BKbr.WY
                historyCount = historyCount + 1
            End If
            ' FY at the bottom, the last cover value.
            If Not oldData.BKbr.FY = newData.BKbr.FY Then
                ' BKbr_FY is the last cover check. After it, ninety-seven fields have been
                ' compared and only ActiveFlag remains.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "BKbr_FY"
                histories(historyCount).Comment = "S柱脚 かぶり厚 FY"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.BKbr.FY
                histories(historyCount).NewContents = newData.BKbr.FY
                historyCount = historyCount + 1
            End If

            ' A change in ActiveFlag is logged as an ordinary field change here. Only a Nothing
            ' newData takes the deletion branch, so clearing the flag does not produce a Fugo
            ' entry with an empty NewContents.
            If Not oldData.ActiveFlag = newData.ActiveFlag Then
                ' ActiveFlag is the last of the ninety-eight field checks. When it differs, its
                ' entry has the highest index of any entry appended during the call.
                ReDim Preserve histories(historyCount)
                histories(historyCount) = New FileFormat.HISTORYINFOxStructure
                histories(historyCount).GID = gid
                histories(historyCount).STX = stx
                histories(historyCount).STY = sty
                histories(historyCount).STZ = stz
                histories(historyCount).ENX = enx
                histories(historyCount).ENY = eny
                histories(historyCount).ENZ = enz
                histories(historyCount).TableName = tableName
                histories(historyCount).ColumnName = "ActiveFlag"
                histories(historyCount).Comment = "レコード有効フラグ"
                histories(historyCount).UpdateDate = updateDate
                histories(historyCount).PcName = System.Environment.MachineName
                histories(historyCount).NickName = System.Environment.UserName
                histories(historyCount).OldContents = oldData.ActiveFlag
                ' The raw flag values are stored. With a change from 1 to 0, the entry holds 1 on
                ' the old side and 0 on the new side.
                histories(historyCount).NewContents = newData.ActiveFlag
                ' A compare of a table other than "CCCHAI" therefore appends between 1 and 99
                ' entries: the Fugo entry plus one per differing field. A "CCCHAI" compare appends
                ' between 0 and 98. Each append runs ReDim Preserve, which allocates a new array
                ' and copies the kept elements, so a call that adds 99 entries resizes the array
                ' 99 times.
                historyCount = historyCount + 1
            End If

        End If

        ' Returns 0 after an addition, after a deletion, and after a compare of any table other
        ' than "CCCHAI". A "CCCHAI" compare returns -1 whether or not field entries were added.
        ' The entries themselves come back only through histories and historyCount.
        Return result
    End Function
#End Region

End Class
End Namespace
