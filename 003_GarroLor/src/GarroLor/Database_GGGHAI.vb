' Builds change-history rows for one beam record of the GGGHAI table by comparing its previous and
' current versions, and appends each difference to a history array owned by the caller.
' RecordBeamChanges handles three cases: the beam is new, the beam is removed, or both versions
' exist and 27 fields are compared one at a time in a fixed order. Every row carries the beam's
' start and end node coordinates from GetXYZByNode, the given update date, and the local machine
' and user names. When the beam mark changes, ReadGGGSTA looks up the old and new marks in GGGSTA
' for the beam's height range, and AppendBeamHistory adds rows for that section change. The caller
' passes the array and its count by reference and must keep them in step, because each append
' resizes the array to exactly count + 1 elements.
Namespace GarroLor
Partial Public Class Database

#Region "Compare Read Function"
    ''' <summary>
    ''' The result starts at -1 and becomes 0 each time a row is appended, so in the compare case -1
    ''' means no field differed. A changed beam mark can leave a ReadGGGSTA or AppendBeamHistory
    ''' code as the result, but any later changed field overwrites it with 0. Example: if only Fugo
    ''' changes and both lookups return 0 or 10000, the result is whatever AppendBeamHistory
    ''' returns; if Cutoff.S also changes, the result is 0.
    ''' </summary>
    Private Function RecordBeamChanges(ByVal pUpdateDate As String, ByVal preData As FileFormat.GGGHAIxStructure, ByVal Gdata As FileFormat.GGGHAIxStructure, ByRef HISTORYINFOxData() As FileFormat.HISTORYINFOxStructure, ByRef HISTORYINFOxCnt As Integer) As Integer

        ' This value survives only in the compare case when no field differs. The add and delete
        ' branches always replace it with 0.
        RecordBeamChanges = -1

        ' All six are Integer because the As clause applies to the whole list. They take the start
        ' and end node coordinates, and every row appended in one call gets the same six values.
        Dim tSTX, tSTY, tSTZ, tENX, tENY, tENZ As Integer

        ' There is no previous version, so the record is logged as an addition. Only the beam mark
        ' is recorded, with empty old contents; none of the other 26 compared fields produces a
        ' row in this case.
        If preData Is Nothing Then
            ' The coordinates come from the new record's nodes because there is no previous record
            ' to read them from.
            Call GetXYZByNode(Gdata.SNodeID, tSTX, tSTY, tSTZ)
            Call GetXYZByNode(Gdata.ENodeID, tENX, tENY, tENZ)
            ' ReDim Preserve sets the upper bound to the current count, so the array holds count +
            ' 1 slots and the new row goes into the last one while earlier rows are kept. Example:
            ' with count 2 the bounds become 0 to 2, row 2 is filled and the count becomes 3. This
            ' depends on the caller's count matching the number of filled slots.
            ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
            ' GID is the group id of the record the row describes. In the compare case it always
            ' comes from the new record.
            HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
            HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
            HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
            HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
            HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
            HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
            HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
            ' TableName and ColumnName are fixed literals and are not derived from the structure's
            ' field path, so renaming a structure field does not change what the history row
            ' records.
            HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
            HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Fugo"
            ' Comment holds a Japanese display label for the column; this one is the beam mark
            ' label.
            HISTORYINFOxData(HISTORYINFOxCnt).Comment = "梁符号"
            HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
            ' PcName and NickName record the machine and account running this process, not
            ' anything stored in the beam data.
            HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
            HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
            ' An empty OldContents marks the row as an addition; the delete branch mirrors this
            ' with an empty NewContents.
            HISTORYINFOxData(HISTORYINFOxCnt).OldContents = ""
            HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Fugo
            ' The count goes up only after the row is filled, so when the next append starts it
            ' points at the next free index.
            HISTORYINFOxCnt = HISTORYINFOxCnt + 1
            ' An addition always reports 0, whatever GetXYZByNode produced.
            RecordBeamChanges = 0
        ElseIf Not preData Is Nothing And Gdata Is Nothing Then
            ' The coordinates come from the old record's nodes, since the new one does not exist.
            Call GetXYZByNode(preData.SNodeID, tSTX, tSTY, tSTZ)
            Call GetXYZByNode(preData.ENodeID, tENX, tENY, tENZ)
            ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
            HISTORYINFOxData(HISTORYINFOxCnt).GID = preData.GroupId
            HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
            HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
            HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
            HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
            HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
            HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
            HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
            HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Fugo"
            HISTORYINFOxData(HISTORYINFOxCnt).Comment = "梁符号"
            HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
            HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
            HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
            ' The removed beam mark goes into the old contents and the new contents stay empty. As
            ' with additions, only the beam mark is logged for a removal.
            HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Fugo
            HISTORYINFOxData(HISTORYINFOxCnt).NewContents = ""
            HISTORYINFOxCnt = HISTORYINFOxCnt + 1
            ' A removal always reports 0.
            RecordBeamChanges = 0
        Else
            ' Both versions exist. The coordinates come from the new record's nodes, so if the
            ' node ids changed, every row shows the new position. The node ids themselves are not
            ' among the compared fields.
            Call GetXYZByNode(Gdata.SNodeID, tSTX, tSTY, tSTZ)
            Call GetXYZByNode(Gdata.ENodeID, tENX, tENY, tENZ)

            ' Beam mark comparison. Besides its own row, a change here runs the GGGSTA lookups for
            ' both marks, and AppendBeamHistory may add section rows right after this one and
            ' before any row from the checks below.
            If preData.Fugo <> Gdata.Fugo Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Fugo"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "梁符号"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Fugo
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Fugo
                ' The beam-mark row is already counted here, before the lookups run, so it stays
                ' in the history even when a lookup returns another code.
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1

                ' Selects GGGSTA rows for the old mark whose Bkai to TKai range contains both the
                ' start Z and the end Z. Doubling single quotes keeps a mark that contains an
                ' apostrophe inside the SQL literal. Example: with start Z 3000 and end Z 3600, a
                ' row with Bkai 0 and TKai 4000 matches, and a row with TKai 3500 does not,
                ' because 3500 < 3600.
                Dim Sql As String = "SELECT * FROM GGGSTA WHERE Fugo='" & preData.Fugo.Replace("'", "''") & "' AND Bkai<=" & tSTZ & " AND TKai>=" & tSTZ & " AND Bkai<=" & tENZ & " AND TKai>=" & tENZ
                ' There are two slots, index 0 and index 1. Only index 1 is read afterwards, and
                ' it is what AppendBeamHistory receives as the old section.
                Dim PreGGGSTAData(1) As FileFormat.GGGSTAxStructure
                ' The lookup's return code becomes the provisional result, and that code decides
                ' whether the second lookup and the section comparison run.
                RecordBeamChanges = ReadGGGSTA(0, PreGGGSTAData, Sql)
                ' On code 10000, slot 1 is cleared, so AppendBeamHistory receives Nothing for the
                ' old section.
                If RecordBeamChanges = 10000 Then PreGGGSTAData(1) = Nothing
                If RecordBeamChanges = 10000 Then PreGGGSTAData(1) = Nothing

                ' This uses the same height filter for the new mark. The Z values match the first
                ' query because both come from the new record's nodes.
                Sql = "SELECT * FROM GGGSTA WHERE Fugo='" & Gdata.Fugo.Replace("'", "''") & "' AND Bkai<=" & tSTZ & " AND TKai>=" & tSTZ & " AND Bkai<=" & tENZ & " AND TKai>=" & tENZ
                ' Holds the new mark's section. It is kept apart from PreGGGSTAData so that both
                ' sides reach AppendBeamHistory in one call.
                Dim ChildGGGSTAData(1) As FileFormat.GGGSTAxStructure
                ' The second lookup runs only when the first returned 0 or 10000; any other code
                ' from the first lookup stays as the result.
                If RecordBeamChanges = 0 Or RecordBeamChanges = 10000 Then RecordBeamChanges = ReadGGGSTA(0, ChildGGGSTAData, Sql)
                ' On code 10000 from the new-mark lookup, slot 1 is cleared, so the new section is
                ' passed as Nothing.
                If RecordBeamChanges = 10000 Then ChildGGGSTAData(1) = Nothing
                If RecordBeamChanges = 10000 Then ChildGGGSTAData(1) = Nothing
                ' The section comparison runs only when both lookups returned 0 or 10000. Any
                ' other code skips it and stays as the result until a later changed field resets
                ' it.
                If RecordBeamChanges = 0 Or RecordBeamChanges = 10000 Then
                    ' The history array and count are passed along together with the same group id
                    ' and coordinates, so section rows line up with the beam-mark row. The return
                    ' code becomes the current result.
                    RecordBeamChanges = AppendBeamHistory("GGGHAI", pUpdateDate, PreGGGSTAData(1), ChildGGGSTAData(1), HISTORYINFOxData, HISTORYINFOxCnt, Gdata.GroupId, tSTX, tSTY, tSTZ, tENX, tENY, tENZ)
                End If

            End If

            ' From here on each check is independent. Every differing field appends one row and
            ' sets the result to 0, in the fixed order below, so the rows from one call always
            ' appear in that order. Fields that are equal produce nothing.
            If preData.RcSlope.S <> Gdata.RcSlope.S Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                ' The column name SUIHEIRC_S does not follow the field path RcSlope.S. Code that
                ' reads the history must match this literal string.
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "SUIHEIRC_S"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "水平ハンチ　始点側"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                ' The old and new contents are the compared values themselves, so a row shows
                ' exactly the pair that failed the equality test.
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.RcSlope.S
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.RcSlope.S
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                ' Setting the result to 0 here also overwrites any lookup or AppendBeamHistory
                ' code left by the beam-mark block.
                RecordBeamChanges = 0
            End If

            ' This is the end-side half of the horizontal haunch pair. It is logged under its own
            ' column name, so changing both ends gives two rows, start first.
            If preData.RcSlope.E <> Gdata.RcSlope.E Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "SUIHEIRC_E"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "水平ハンチ　終点側"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.RcSlope.E
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.RcSlope.E
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' This is the RC cantilever projection length. The S-beam counterpart, DeLengS, is
            ' compared separately further down under its own column name.
            If preData.DeLengRC <> Gdata.DeLengRC Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "DeLengRC"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "片持梁の出の長さL(㎜)(通り軸から)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.DeLengRC
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.DeLengRC
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' Each of the six offset checks from SX to EZ logs one axis on its own, so moving the
            ' start point along three axes produces three rows.
            If preData.OffsetRC.SX <> Gdata.OffsetRC.SX Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "OffsetRC_SX"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "始点オフセット 　相対座標 SX(㎜)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.OffsetRC.SX
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.OffsetRC.SX
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The start-side Y offset follows the same pattern; only the column name and label
            ' change.
            If preData.OffsetRC.SY <> Gdata.OffsetRC.SY Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "OffsetRC_SY"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "始点オフセット 　相対座標 SY(㎜)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.OffsetRC.SY
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.OffsetRC.SY
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The start-side Z offset is the last start-side offset; the end-side EX, EY and EZ
            ' checks follow.
            If preData.OffsetRC.SZ <> Gdata.OffsetRC.SZ Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "OffsetRC_SZ"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "始点オフセット 　相対座標 SZ(㎜)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.OffsetRC.SZ
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.OffsetRC.SZ
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' EX, EY and EZ are the end-side counterparts of SX, SY and SZ and are logged under
            ' OffsetRC_E* column names.
            If preData.OffsetRC.EX <> Gdata.OffsetRC.EX Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "OffsetRC_EX"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "終点オフセット 　相対座標 EX(㎜)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.OffsetRC.EX
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.OffsetRC.EX
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The end-side Y offset comparison appends one row when the old and new values differ.
            If preData.OffsetRC.EY <> Gdata.OffsetRC.EY Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "OffsetRC_EY"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "終点オフセット 　相対座標 EY(㎜)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.OffsetRC.EY
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.OffsetRC.EY
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The end-side Z offset comparison completes the six offset checks.
            If preData.OffsetRC.EZ <> Gdata.OffsetRC.EZ Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "OffsetRC_EZ"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "終点オフセット 　相対座標 EZ(㎜)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.OffsetRC.EZ
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.OffsetRC.EZ
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The cutoff bar lengths are compared per side. Start and end each log under their own
            ' column name.
            If preData.Cutoff.S <> Gdata.Cutoff.S Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Cutoff_S"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "カットオフ筋長さ　始点側長さ(㎜)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Cutoff.S
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Cutoff.S
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' This is the end-side cutoff length; its label gives the unit as millimetres, like
            ' the start side.
            If preData.Cutoff.E <> Gdata.Cutoff.E Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Cutoff_E"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "カットオフ筋長さ　終点側長さ(㎜)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Cutoff.E
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Cutoff.E
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The outer/inner end setting is compared per side, start first.
            If preData.OutIn.S <> Gdata.OutIn.S Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "OutIn_S"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "外端内端指定　始点側"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.OutIn.S
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.OutIn.S
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' This is the end-side outer/inner setting. It is independent of the start side, so
            ' only the side that changed is logged.
            If preData.OutIn.E <> Gdata.OutIn.E Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "OutIn_E"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "外端内端指定　終点側"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.OutIn.E
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.OutIn.E
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The four thickness fields log under Fks_ column names, not Thickness_. In order, the
            ' labels read left, bottom, right and top.
            If preData.Thickness.LW <> Gdata.Thickness.LW Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Fks_LW"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "フカシ厚 左"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Thickness.LW
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Thickness.LW
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The bottom thickness is logged as Fks_DW.
            If preData.Thickness.DW <> Gdata.Thickness.DW Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Fks_DW"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "フカシ厚 下"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Thickness.DW
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Thickness.DW
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The right thickness is logged as Fks_RW.
            If preData.Thickness.RW <> Gdata.Thickness.RW Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Fks_RW"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "フカシ厚 右"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Thickness.RW
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Thickness.RW
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The top thickness is logged as Fks_UW and is the last of the four thickness checks.
            If preData.Thickness.UW <> Gdata.Thickness.UW Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Fks_UW"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "フカシ厚 上"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Thickness.UW
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Thickness.UW
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The S-beam horizontal haunch is kept apart from the RcSlope pair, which logs under
            ' SUIHEIRC_ names; this pair logs under SUIHEIS_ names.
            If preData.SUIHEIS.S <> Gdata.SUIHEIS.S Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "SUIHEIS_S"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "S梁水平ハンチ　始点側"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.SUIHEIS.S
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.SUIHEIS.S
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' This is the end side of the S-beam haunch pair.
            If preData.SUIHEIS.E <> Gdata.SUIHEIS.E Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "SUIHEIS_E"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "S梁水平ハンチ　終点側"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.SUIHEIS.E
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.SUIHEIS.E
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The S-beam cantilever projection length is the counterpart of DeLengRC and is logged
            ' separately.
            If preData.DeLengS <> Gdata.DeLengS Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "DeLengS"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "S片持梁の出の長さL(㎜)(通り軸から)"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.DeLengS
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.DeLengS
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The joint flag and the joint position are separate fields. Changing both at the
            ' start gives two rows, SF then SL.
            If preData.Joint.SF <> Gdata.Joint.SF Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Joint_SF"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "継手フラグ　始点"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Joint.SF
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Joint.SF
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The start-side joint position; its label gives the unit as millimetres.
            If preData.Joint.SL <> Gdata.Joint.SL Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Joint_SL"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "継手位置(mm)　始点"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Joint.SL
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Joint.SL
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The end-side joint flag, the counterpart of SF.
            If preData.Joint.EF <> Gdata.Joint.EF Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Joint_EF"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "継手フラグ　終点"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Joint.EF
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Joint.EF
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The end-side joint position, the counterpart of SL.
            If preData.Joint.EL <> Gdata.Joint.EL Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Joint_EL"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "継手位置(mm)　終点"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Joint.EL
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Joint.EL
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' The connection setting is compared per side, start first.
            If preData.Sigu.S <> Gdata.Sigu.S Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Sigu_S"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "仕口　始点"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Sigu.S
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Sigu.S
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

            ' This is the last comparison. After it, the result is 0 if any check from RcSlope.S
            ' onward appended a row; otherwise it is whatever the beam-mark block or the initial
            ' -1 left.
            If preData.Sigu.E <> Gdata.Sigu.E Then
                ReDim Preserve HISTORYINFOxData(HISTORYINFOxCnt)
                HISTORYINFOxData(HISTORYINFOxCnt).GID = Gdata.GroupId
                HISTORYINFOxData(HISTORYINFOxCnt).STX = tSTX
                HISTORYINFOxData(HISTORYINFOxCnt).STY = tSTY
                HISTORYINFOxData(HISTORYINFOxCnt).STZ = tSTZ
                HISTORYINFOxData(HISTORYINFOxCnt).ENX = tENX
                HISTORYINFOxData(HISTORYINFOxCnt).ENY = tENY
                HISTORYINFOxData(HISTORYINFOxCnt).ENZ = tENZ
                HISTORYINFOxData(HISTORYINFOxCnt).TableName = "GGGHAI"
                HISTORYINFOxData(HISTORYINFOxCnt).ColumnName = "Sigu_E"
                HISTORYINFOxData(HISTORYINFOxCnt).Comment = "仕口　終点"
                HISTORYINFOxData(HISTORYINFOxCnt).UpdateDate = pUpdateDate
                HISTORYINFOxData(HISTORYINFOxCnt).PcName = System.Environment.MachineName
                HISTORYINFOxData(HISTORYINFOxCnt).NickName = System.Environment.UserName
                HISTORYINFOxData(HISTORYINFOxCnt).OldContents = preData.Sigu.E
                HISTORYINFOxData(HISTORYINFOxCnt).NewContents = Gdata.Sigu.E
                HISTORYINFOxCnt = HISTORYINFOxCnt + 1
                RecordBeamChanges = 0
            End If

        End If
    End Function
#End Region

End Class
End Namespace
