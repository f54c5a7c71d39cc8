' Saves and loads wall records in SQLite, spreading each wall across three tables: WWWHAI for the
' wall itself, WWWPOINT for its points keyed by GID, and WWKHAI for its openings. WriteWWWHAI
' inserts each wall row through the shared _command and calls WritePoints for that wall right
' after. Only when every wall and point succeeded does it gather all openings into one batch for
' SaveWwkHaiRecords and then call UpdateJobInfo. ReadWWWHAI runs a caller-given query and maps
' columns by name into 1-based structures, then loads points for walls with Corner above 1 and
' openings for every wall. Both public methods return 0 on success, or an SQLite error code or
' 10000 on failure, and set _succeeded to False when they fail; with AutoAccess set they open and
' close the connection themselves.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Returns 0 only when all walls, points and openings are written; the first nonzero code stops
    ''' the work. For example, with UBound(wdata) = 3, if wall 2's insert affects no rows the result
    ''' is 10000, wall 3 and its points are never written, and no openings are saved.
    ''' </summary>
    Public Function WriteWWWHAI(ByVal wdata() As FileFormat.WWWHAIxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer

        Dim i, ix As Integer
        Dim sql As String

        WriteWWWHAI = 0
        If AutoAccess Then Open()
        ' The table-creation calls run before the empty-input check, so they happen even when
        ' there is nothing to write.
        CreateWwwHaiTable()
        CreateWwwPointTable()

        ' Index 0 is never written, so UBound below 1 means no walls; the connection is closed
        ' again and 0 is returned.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Exit Function
        End If

        'Insert文(DB書き込み文)生成
        sql = "INSERT INTO WWWHAI("
        ' The column names and the @ placeholders below must stay in the same order and count, and
        ' the tail of both lists depends on the same WallSideOutIn flag.
        sql = sql & "GID,"
        sql = sql & "BHID,"
        sql = sql & "THID,"
        sql = sql & "WFugo,"
        sql = sql & "Corner,"
        sql = sql & "Slit_Sflag,"
        sql = sql & "Slit_Eflag,"
        sql = sql & "Slit_Bflag,"
        sql = sql & "Slit_SodeSflag,"
        sql = sql & "Slit_SodeEflag,"
        sql = sql & "Slit_OpenSflag,"
        sql = sql & "Slit_OpenEflag,"
        sql = sql & "Fks_LW,"
        sql = sql & "Fks_RW,"
        sql = sql & "FugoPos_FuseU_Flag,"
        sql = sql & "FugoPos_FuseU_Xpos,"
        sql = sql & "FugoPos_FuseU_Ypos,"
        sql = sql & "FugoPos_FuseD_Flag,"
        sql = sql & "FugoPos_FuseD_Xpos,"
        sql = sql & "FugoPos_FuseD_Ypos,"
        sql = sql & "FugoPos_JikuX_Flag,"
        sql = sql & "FugoPos_JikuX_Xpos,"
        sql = sql & "FugoPos_JikuX_Ypos,"
        sql = sql & "FugoPos_JikuY_Flag,"
        sql = sql & "FugoPos_JikuY_Xpos,"
        sql = sql & "FugoPos_JikuY_Ypos,"
        sql = sql & "GUID,"
        sql = sql & "ATT_Flag,"
        sql = sql & "ATT_HVID,"
        ' With WallSideOutIn on, the two side-type columns follow Bui; with it off, Bui closes the
        ' column list.
        If BasicTool.DevelopmentFlag.WallSideOutIn Then
            sql = sql & "Bui,"
            sql = sql & "SideType_Left,"
            sql = sql & "SideType_Right)"
        Else
            sql = sql & "Bui)"
        End If

        sql = sql & " VALUES (  "

        sql = sql & "@GID,"
        sql = sql & "@BHID,"
        sql = sql & "@THID,"
        sql = sql & "@WFugo,"
        sql = sql & "@Corner,"
        sql = sql & "@Slit_Sflag,"
        sql = sql & "@Slit_Eflag,"
        sql = sql & "@Slit_Bflag,"
        sql = sql & "@Slit_SodeSflag,"
        sql = sql & "@Slit_SodeEflag,"
        sql = sql & "@Slit_OpenSflag,"
        sql = sql & "@Slit_OpenEflag,"
        sql = sql & "@Fks_LW,"
        sql = sql & "@Fks_RW,"
        sql = sql & "@FugoPos_FuseU_Flag,"
        sql = sql & "@FugoPos_FuseU_Xpos,"
        sql = sql & "@FugoPos_FuseU_Ypos,"
        sql = sql & "@FugoPos_FuseD_Flag,"
        sql = sql & "@FugoPos_FuseD_Xpos,"
        sql = sql & "@FugoPos_FuseD_Ypos,"
        sql = sql & "@FugoPos_JikuX_Flag,"
        sql = sql & "@FugoPos_JikuX_Xpos,"
        sql = sql & "@FugoPos_JikuX_Ypos,"
        sql = sql & "@FugoPos_JikuY_Flag,"
        sql = sql & "@FugoPos_JikuY_Xpos,"
        sql = sql & "@FugoPos_JikuY_Ypos,"
        sql = sql & "@GUID,"
        sql = sql & "@ATT_Flag,"
        sql = sql & "@ATT_HVID,"
        ' Mirrors the column list above so the placeholder count matches it under either flag
        ' value.
        If BasicTool.DevelopmentFlag.WallSideOutIn Then
            sql = sql & "@Bui,"
            sql = sql & "@SideType_Left,"
            sql = sql & "@SideType_Right)"
        Else
            sql = sql & "@Bui)"
        End If
        Try
            ' Each wall reuses the shared _command: its parameters are cleared and rebuilt for
            ' every row, and the same SQL text is assigned again.
            For i = 1 To UBound(wdata)


                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", DbType.Int32).Value = wdata(i).GroupId
                _command.Parameters.Add("@BHID", DbType.Int32).Value = wdata(i).BHID
                _command.Parameters.Add("@THID", DbType.Int32).Value = wdata(i).THID
                _command.Parameters.Add("@WFugo", DbType.String).Value = wdata(i).WFugo
                _command.Parameters.Add("@Corner", DbType.Int16).Value = wdata(i).Corner
                _command.Parameters.Add("@Slit_Sflag", DbType.Int16).Value = wdata(i).Slit.Sflag
                _command.Parameters.Add("@Slit_Eflag", DbType.Int16).Value = wdata(i).Slit.Eflag
                _command.Parameters.Add("@Slit_Bflag", DbType.Int16).Value = wdata(i).Slit.Bflag
                _command.Parameters.Add("@Slit_SodeSflag", DbType.Int16).Value = wdata(i).Slit.SodeSflag
                _command.Parameters.Add("@Slit_SodeEflag", DbType.Int16).Value = wdata(i).Slit.SodeEflag
                _command.Parameters.Add("@Slit_OpenSflag", DbType.Int16).Value = wdata(i).Slit.OpenSflag
                _command.Parameters.Add("@Slit_OpenEflag", DbType.Int16).Value = wdata(i).Slit.OpenEflag
                _command.Parameters.Add("@Fks_LW", DbType.Double).Value = wdata(i).Thickness.LW
                _command.Parameters.Add("@Fks_RW", DbType.Double).Value = wdata(i).Thickness.RW
                _command.Parameters.Add("@FugoPos_FuseU_Flag", DbType.String).Value = wdata(i).FugoPos.FuseU.Flag
                _command.Parameters.Add("@FugoPos_FuseU_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Xpos
                _command.Parameters.Add("@FugoPos_FuseU_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Ypos
                _command.Parameters.Add("@FugoPos_FuseD_Flag", DbType.String).Value = wdata(i).FugoPos.FuseD.Flag
                _command.Parameters.Add("@FugoPos_FuseD_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Xpos
                _command.Parameters.Add("@FugoPos_FuseD_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Ypos
                _command.Parameters.Add("@FugoPos_JikuX_Flag", DbType.String).Value = wdata(i).FugoPos.JikuX.Flag
                _command.Parameters.Add("@FugoPos_JikuX_Xpos", DbType.Double).Value = wdata(i).FugoPos.JikuX.Xpos
                _command.Parameters.Add("@FugoPos_JikuX_Ypos", DbType.Double).Value = wdata(i).FugoPos.JikuX.Ypos
                _command.Parameters.Add("@FugoPos_JikuY_Flag", DbType.String).Value = wdata(i).FugoPos.JikuY.Flag
                _command.Parameters.Add("@FugoPos_JikuY_Xpos", DbType.Double).Value = wdata(i).FugoPos.JikuY.Xpos
                _command.Parameters.Add("@FugoPos_JikuY_Ypos", DbType.Double).Value = wdata(i).FugoPos.JikuY.Ypos
                _command.Parameters.Add("@GUID", DbType.String).Value = wdata(i).GUID
                _command.Parameters.Add("@ATT_Flag", DbType.Int16).Value = wdata(i).Attribute.Flag
                _command.Parameters.Add("@ATT_HVID", DbType.Int32).Value = wdata(i).Attribute.HVID
                ' @Bui is always added, while the two side-type parameters are added only under
                ' the same flag that put their placeholders into sql, so the parameter set matches
                ' the statement.
                _command.Parameters.Add("@Bui", DbType.Int32).Value = wdata(i).BuildingId

                If BasicTool.DevelopmentFlag.WallSideOutIn Then
                    _command.Parameters.Add("@SideType_Left", DbType.Int32).Value = wdata(i).SideType.Left
                    _command.Parameters.Add("@SideType_Right", DbType.Int32).Value = wdata(i).SideType.Right
                End If

                _command.CommandText = sql
                ' ExecuteNonQuery returns the affected row count; one inserted row is turned into
                ' 0 (success), while 0 rows becomes 10000 and stops the loop before this wall's
                ' points are written.
                WriteWWWHAI = _command.ExecuteNonQuery()
                If WriteWWWHAI > 0 Then
                    WriteWWWHAI = 0
                Else
                    WriteWWWHAI = 10000
                    Exit For
                End If


                ' Points are stored under this wall's GroupId, which ReadWWWHAI later uses to
                ' load them back.
                WriteWWWHAI = WritePoints(wdata(i).GroupId, wdata(i).Point)
                ' A point failure also ends the loop, leaving later walls unwritten and skipping
                ' the opening save below.
                If Not WriteWWWHAI = 0 Then Exit For

            Next

        Catch SQLEx As System.Data.SQLite.SQLiteException
            ' SQLite failures return the provider's error code; other exceptions record their
            ' message in _lastErrorMessage and return 10000.
            WriteWWWHAI = SQLEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WriteWWWHAI = 10000
        End Try

        ' The connection is closed here, before openings are saved and job info is updated, so
        ' with AutoAccess set those calls run after Close.
        If Not WriteWWWHAI = 0 Then _succeeded = False
        If AutoAccess Then Close()

        '開口データを書き込む
        If WriteWWWHAI = 0 Then
            ' Openings of every wall are gathered into one 1-based array with openings(0) left unused.
            ' For example, walls with 2 and 3 openings give openings(1) to openings(5). Walls whose Open is
            ' Nothing or holds only element 0 add nothing.
            Dim osum As Integer = 0
            Dim openings() As FileFormat.WWKHAIxStructure
            ReDim openings(0)
            For i = 1 To UBound(wdata)
                If wdata(i).Open Is Nothing OrElse UBound(wdata(i).Open) = 0 Then Continue For
                For ix = 1 To UBound(wdata(i).Open)
                    osum += 1
                    ReDim Preserve openings(osum)
                    openings(osum) = wdata(i).Open(ix).Clone
                Next
            Next
            ' The opening save's code becomes this method's result; it runs even when osum is 0,
            ' passing an array that holds only element 0.
            WriteWWWHAI = SaveWwkHaiRecords(openings)
        End If

        If WriteWWWHAI = 0 Then
            ' UpdateJobInfo runs only after walls, points and openings all returned 0.
            UpdateJobInfo()
        End If

    End Function


    ''' <summary>
    ''' Inserts one WWWPOINT row per point of a single wall. It neither opens nor closes the
    ''' connection, so it depends on the connection state WriteWWWHAI set up and on the shared
    ''' _command. Returns 0, an SQLite error code or 10000.
    ''' </summary>
    Private Function WritePoints(ByVal pGID As Integer, ByVal pData() As FileFormat.WWWHAIxStructure.WWWPOINTxStructure) As Integer
        Dim i As Integer
        Dim sql As String
        WritePoints = 0

        ' An absent array, or one holding only element 0, writes nothing and returns 0.
        If pData Is Nothing OrElse UBound(pData) < 1 Then Exit Function

        'Insert文(DB書き込み文)生成
        sql = "INSERT INTO WWWPOINT("
        sql = sql & "GID,"
        sql = sql & "Sno,"
        sql = sql & "NodeID,"
        sql = sql & "Offset_X,"
        sql = sql & "Offset_Y,"
        sql = sql & "Offset_Z,"
        sql = sql & "AutoFlag)"

        sql = sql & " VALUES (  "

        sql = sql & "@GID,"
        sql = sql & "@Sno,"
        sql = sql & "@NodeID,"
        sql = sql & "@Offset_X,"
        sql = sql & "@Offset_Y,"
        sql = sql & "@Offset_Z,"
        sql = sql & "@AutoFlag)"
        Try
            For i = 1 To UBound(pData)

                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", DbType.Int32).Value = pGID
                ' Sno is the 1-based array position, so points keep their order; for pData with
                ' UBound 4 the rows get Sno 1 to 4.
                _command.Parameters.Add("@Sno", DbType.Int16).Value = i
                _command.Parameters.Add("@NodeID", DbType.Int32).Value = pData(i).NodeID
                _command.Parameters.Add("@Offset_X", DbType.Double).Value = pData(i).Offset.X
                _command.Parameters.Add("@Offset_Y", DbType.Double).Value = pData(i).Offset.Y
                _command.Parameters.Add("@Offset_Z", DbType.Double).Value = pData(i).Offset.Z
                _command.Parameters.Add("@AutoFlag", DbType.Int16).Value = pData(i).AutoFlag

                _command.CommandText = sql
                WritePoints = _command.ExecuteNonQuery()
                ' A positive row count becomes 0; only an exception ends the loop early.
                If WritePoints > 0 Then WritePoints = 0
            Next
        Catch SQLEx As System.Data.SQLite.SQLiteException
            WritePoints = SQLEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            WritePoints = 10000
        End Try
    End Function


    ''' <summary>
    ''' Fills rdatas from the statement in whereinfo, which is a complete SELECT rather than a WHERE
    ''' clause, then attaches points and openings to each wall. Returns 0 on success, 10000 when no
    ''' row was read or a point load fails, and an SQLite error code on SQLite exceptions.
    ''' </summary>
    Public Function ReadWWWHAI(ByRef rdatas() As FileFormat.WWWHAIxStructure, Optional ByVal whereinfo As String = "SELECT * FROM WWWHAI") As Integer
        Dim sql As String
        Dim reader As SQLiteDataReader
        Dim ret As Integer
        Dim celename As String
        Dim i As Integer
        Dim count As Integer
        ReadWWWHAI = 0
        ' rdatas is reset to element 0 only, which is what callers get back, with result 0, when
        ' the table has no rows.
        ReDim rdatas(0)

        If AutoAccess Then Open()

        ' The array is sized from the row count of the whole WWWHAI table, given an empty
        ' condition, not from whereinfo; each slot is then filled with a new structure so NULL
        ' columns keep its default values.
        count = GetRecordNumber("WWWHAI", "")
        If count < 1 Then
            If AutoAccess Then Close()
            Exit Function
        End If

        ReDim rdatas(count)
        For i = 1 To count
            rdatas(i) = New FileFormat.WWWHAIxStructure
        Next


        sql = whereinfo

        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader()

            'データを読み込み、読み込んだデータをデータセットに格納
            count = 1
            ' count is reused as the write position: it starts at 1 and grows after each row, so
            ' after reading 3 rows it is 4 and walls 1 to 3 are filled.
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do
                For i = 0 To reader.FieldCount - 1
                    ' NULL columns are skipped, leaving the defaults; columns are matched by name,
                    ' so their order in the query does not matter and names not listed below are
                    ' ignored.
                    If Not reader.IsDBNull(i) Then
                        celename = reader.GetName(i)
                        Select Case celename
                            Case "GID"
                                ' GID becomes GroupId, the key that ties a wall to its WWWPOINT
                                ' rows and, as WallID, to its WWKHAI rows.
                                rdatas(count).GroupId = CInt(reader("GID"))

                            Case "BHID"
                                rdatas(count).BHID = CInt(reader("BHID"))

                            Case "THID"
                                rdatas(count).THID = CInt(reader("THID"))

                            Case "WFugo"
                                rdatas(count).WFugo = CStr(reader("WFugo"))

                            Case "Corner"
                                rdatas(count).Corner = CInt(reader("Corner"))

                            Case "Slit_Sflag"
                                rdatas(count).Slit.Sflag = CInt(reader("Slit_Sflag"))

                            Case "Slit_Eflag"
                                rdatas(count).Slit.Eflag = CInt(reader("Slit_Eflag"))

                            Case "Slit_Bflag"
                                rdatas(count).Slit.Bflag = CInt(reader("Slit_Bflag"))

                            Case "Slit_SodeSflag"
                                rdatas(count).Slit.SodeSflag = CInt(reader("Slit_SodeSflag"))

                            Case "Slit_SodeEflag"
                                rdatas(count).Slit.SodeEflag = CInt(reader("Slit_SodeEflag"))

                            Case "Slit_OpenSflag"
                                rdatas(count).Slit.OpenSflag = CInt(reader("Slit_OpenSflag"))

                            Case "Slit_OpenEflag"
                                rdatas(count).Slit.OpenEflag = CInt(reader("Slit_OpenEflag"))

                            Case "Fks_LW"
                                rdatas(count).Thickness.LW = CDbl(reader("Fks_LW"))

                            Case "Fks_RW"
                                rdatas(count).Thickness.RW = CDbl(reader("Fks_RW"))

                            Case "FugoPos_FuseU_Flag"
                                rdatas(count).FugoPos.FuseU.Flag = CStr(reader("FugoPos_FuseU_Flag"))

                            Case "FugoPos_FuseU_Xpos"
                                rdatas(count).FugoPos.FuseU.Xpos = CDbl(reader("FugoPos_FuseU_Xpos"))

                            Case "FugoPos_FuseU_Ypos"
                                rdatas(count).FugoPos.FuseU.Ypos = CDbl(reader("FugoPos_FuseU_Ypos"))

                            Case "FugoPos_FuseD_Flag"
                                rdatas(count).FugoPos.FuseD.Flag = CStr(reader("FugoPos_FuseD_Flag"))

                            Case "FugoPos_FuseD_Xpos"
                                rdatas(count).FugoPos.FuseD.Xpos = CDbl(reader("FugoPos_FuseD_Xpos"))

                            Case "FugoPos_FuseD_Ypos"
                                rdatas(count).FugoPos.FuseD.Ypos = CDbl(reader("FugoPos_FuseD_Ypos"))

                            Case "FugoPos_JikuX_Flag"
                                rdatas(count).FugoPos.JikuX.Flag = CStr(reader("FugoPos_JikuX_Flag"))

                            Case "FugoPos_JikuX_Xpos"
                                rdatas(count).FugoPos.JikuX.Xpos = CDbl(reader("FugoPos_JikuX_Xpos"))

                            Case "FugoPos_JikuX_Ypos"
                                rdatas(count).FugoPos.JikuX.Ypos = CDbl(reader("FugoPos_JikuX_Ypos"))

                            Case "FugoPos_JikuY_Flag"
                                rdatas(count).FugoPos.JikuY.Flag = CStr(reader("FugoPos_JikuY_Flag"))

                            Case "FugoPos_JikuY_Xpos"
                                rdatas(count).FugoPos.JikuY.Xpos = CDbl(reader("FugoPos_JikuY_Xpos"))

                            Case "FugoPos_JikuY_Ypos"
                                rdatas(count).FugoPos.JikuY.Ypos = CDbl(reader("FugoPos_JikuY_Ypos"))

                            Case "GUID"
                                rdatas(count).GUID = CStr(reader("GUID"))

                            Case "ATT_Flag"
                                rdatas(count).Attribute.Flag = CInt(reader("ATT_Flag"))

                            Case "ATT_HVID"
                                rdatas(count).Attribute.HVID = CInt(reader("ATT_HVID"))

                            Case "Bui"
                                rdatas(count).BuildingId = CInt(reader("Bui"))

                            ' The side-type columns are read whenever the result contains them,
                            ' regardless of the WallSideOutIn flag.
                            Case "SideType_Left"
                                rdatas(count).SideType.Left = CInt(reader("SideType_Left"))

                            Case "SideType_Right"
                                rdatas(count).SideType.Right = CInt(reader("SideType_Right"))

                        End Select
                    End If
                Next
                count += 1
            Loop

            ' The reader is closed before any per-wall point or opening load is issued.
            reader.Close()

            ' count below 2 means the query returned no row even though the table count was
            ' positive, which is reported as 10000.
            If count < 2 Then
                ReadWWWHAI = 10000
            Else
                For i = 1 To count - 1
                    ' Points are loaded only for walls whose Corner is above 1; other walls keep
                    ' the Point of their new structure.
                    If rdatas(i).Corner > 1 Then
                        ret = LoadPointsByGid(rdatas(i).GroupId, rdatas(i).Point)
                        ' A point load failure returns 10000 and stops here, so later walls get
                        ' neither points nor openings.
                        If Not ret = 0 Then
                            ReadWWWHAI = 10000
                            Exit For
                        End If
                    End If
                    'WWKHAI読み込み
                    sql = "SELECT * FROM WWKHAI WHERE WallID=" & rdatas(i).GroupId
                    LoadWwkHaiRecords(rdatas(i).Open, sql)
                Next

            End If

        Catch SQLEx As System.Data.SQLite.SQLiteException
            ' Same error mapping as in WriteWWWHAI: SQLite exceptions return their error code,
            ' others store their message and return 10000.
            ReadWWWHAI = SQLEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ReadWWWHAI = 10000
        End Try

        ' Any nonzero result sets _succeeded to False; the connection is closed only under
        ' AutoAccess.
        If Not ReadWWWHAI = 0 Then _succeeded = False
        If AutoAccess Then Close()

    End Function


End Class
End Namespace
