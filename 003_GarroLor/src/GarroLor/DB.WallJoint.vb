' Saves and loads wall records in SQLite, each with its list of points and its openings.
' WriteXWWHAI inserts each wall into XWWHAI and then calls SavePoints to write that wall's points
' under the wall's GroupId. It then gathers the openings of every wall into one list for
' SaveXwkHaiRecords, and finally calls UpdateJobInfo. ReadXWWHAI fills wall structures by matching
' column names, and for each wall it loads points through LoadPoints and openings by WallID. All
' four methods share _command, use 1-based arrays with slot 0 unused, and return 0 on success or a
' SQLite error code or 10000 on failure.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

	''----------------------------------------------------------------
	''
	''   壁・開口セット書込み処理（API用）
	''
	''----------------------------------------------------------------

    Public Function WriteXWWHAI(wdata() As FileFormat.XWTHAIxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer
        ' Writes walls 1 to UBound(wdata) in array order, one INSERT per wall followed by its
        ' points. The return value is 0 on success, otherwise a SQLite ErrorCode or 10000. Only a
        ' result of 0 lets the openings pass and UpdateJobInfo run.
        Dim rtn As Integer
        Dim i As Integer
        Dim liSql As String
        rtn = 0

        ' With AutoAccess set, the method opens the connection itself and closes it on each exit
        ' shown, including the early return for empty input.
        If AutoAccess = True Then Me.Open()

        ' Both Create calls run before the empty-input check, so they run even when no wall is
        ' written.
        Call CreateXwwHaiTable()

        Call CreateXwwPointTable()

        '書込む配列数を取得
        Dim ddMax As Integer
        ' Slot 0 is never written, so UBound below 1 means there are no walls. An array declared
        ' as (0) returns 0 at once and skips the openings pass and UpdateJobInfo.
        If (wdata Is Nothing) OrElse _
           (UBound(wdata) < 1) Then
            If AutoAccess Then Me.Close()
            Return rtn
        End If

        ' The column list and the values list must stay in the same order, and both branch on
        ' WallSideOutIn. Adding a column means editing both lists and the parameter block below.
        liSql = ""
        liSql = liSql & "INSERT INTO XWWHAI("

        liSql = liSql & "GID,"                          '  as long, '//11.
        liSql = liSql & "BHID,"                         '  as long, '//11.
        liSql = liSql & "THID,"                         'as long, '//11.
        liSql = liSql & "WFugo,"                        'as string, '//11.
        liSql = liSql & "Corner,"                       'as long, '//11.
        liSql = liSql & "Fks_LW,"                       'as double, '//11.
        liSql = liSql & "Fks_RW,"                       'as double, '//11.
        liSql = liSql & "FugoPos_FuseU_Flag,"           'as string, '//11.
        liSql = liSql & "FugoPos_FuseU_Xpos,"           'as double, '//11.
        liSql = liSql & "FugoPos_FuseU_Ypos,"           'as double, '//11.
        liSql = liSql & "FugoPos_FuseD_Flag,"           'as string, '//11.
        liSql = liSql & "FugoPos_FuseD_Xpos,"           'as double, '//11.
        liSql = liSql & "FugoPos_FuseD_Ypos,"           'as double, '//11.
        liSql = liSql & "FugoPos_JikuX_Flag,"           'as string, '//11.
        liSql = liSql & "FugoPos_JikuX_Xpos,"           'as double, '//11.
        liSql = liSql & "FugoPos_JikuX_Ypos,"           'as double, '//11.
        liSql = liSql & "FugoPos_JikuY_Flag,"           'as string, '//11.
        liSql = liSql & "FugoPos_JikuY_Xpos,"           'as double, '//11.
        liSql = liSql & "FugoPos_JikuY_Ypos,"           'as double, '//11.
        liSql = liSql & "GUID,"                         'as string, '//11.
        ' When WallSideOutIn is set, SideType_Left and SideType_Right become the last two columns
        ' and the closing parenthesis moves after them.
        If BasicTool.DevelopmentFlag.WallSideOutIn Then
            liSql = liSql & "Bui,"                          'as long)'//11.
            liSql = liSql & "SideType_Left,"                'as long)'//11.
            liSql = liSql & "SideType_Right)"               'as long)'//11.
        Else
            liSql = liSql & "Bui)"                          'as long)'//11.
        End If
        liSql = liSql & " VALUES (  "
        liSql = liSql & "@GID,"                     ' as long, '//11.
        liSql = liSql & "@BHID,"                         '  as long, '//11.
        liSql = liSql & "@THID,"                         '  as long, '//11.
        liSql = liSql & "@WFugo,"                        ' as string, '//11.
        liSql = liSql & "@Corner,"                       ' as long, '//11.
        liSql = liSql & "@Fks_LW,"                       ' as double, '//11.
        liSql = liSql & "@Fks_RW,"                       ' as double, '//11.
        liSql = liSql & "@FugoPos_FuseU_Flag,"           ' as string, '//11.
        liSql = liSql & "@FugoPos_FuseU_Xpos,"           ' as double, '//11.
        liSql = liSql & "@FugoPos_FuseU_Ypos,"           ' as double, '//11.
        liSql = liSql & "@FugoPos_FuseD_Flag,"           ' as string, '//11.
        liSql = liSql & "@FugoPos_FuseD_Xpos,"           ' as double, '//11.
        liSql = liSql & "@FugoPos_FuseD_Ypos,"           ' as double, '//11.
        liSql = liSql & "@FugoPos_JikuX_Flag,"           ' as string, '//11.
        liSql = liSql & "@FugoPos_JikuX_Xpos,"           ' as double, '//11.
        liSql = liSql & "@FugoPos_JikuX_Ypos,"           ' as double, '//11.
        liSql = liSql & "@FugoPos_JikuY_Flag,"           ' as string, '//11.
        liSql = liSql & "@FugoPos_JikuY_Xpos,"           ' as double, '//11.
        liSql = liSql & "@FugoPos_JikuY_Ypos,"           ' as double, '//11.
        liSql = liSql & "@GUID,"                         '  as string, '//11.
        If BasicTool.DevelopmentFlag.WallSideOutIn Then
            liSql = liSql & "@Bui,"                          '  as long)'//11.
            liSql = liSql & "@SideType_Left,"                ' as long)'//11.
            liSql = liSql & "@SideType_Right)"               ' as long)'//11.
        Else
            liSql = liSql & "@Bui)"                          '  as long)'//11.
        End If

        Try
            ' ddMax is declared outside the Try because the openings pass after it loops over the
            ' same walls.
            ddMax = UBound(wdata)

            For i = 1 To ddMax
                ' Parameters are cleared on each pass because _command is shared and SavePoints
                ' leaves its own point parameters on it.
                _command.Parameters.Clear()

                ' GroupId is written as GID, and the read side uses the same value to find the
                ' wall's openings through XWKHAI.WallID.
                _command.Parameters.Add("@GID", DbType.Int32).Value = wdata(i).GroupId
                _command.Parameters.Add("@BHID", DbType.Int32).Value = wdata(i).BHID
                _command.Parameters.Add("@THID", DbType.Int32).Value = wdata(i).THID
                _command.Parameters.Add("@WFugo", DbType.String).Value = wdata(i).WFugo
                _command.Parameters.Add("@Corner", DbType.Int16).Value = wdata(i).Corner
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
                ' @Bui is bound in both layouts, but the two SideType parameters are bound only
                ' when the statement names those columns.
                _command.Parameters.Add("@Bui", DbType.Int32).Value = wdata(i).BuildingId
                If BasicTool.DevelopmentFlag.WallSideOutIn Then
                    _command.Parameters.Add("@SideType_Left", DbType.Int32).Value = wdata(i).SideType.Left
                    _command.Parameters.Add("@SideType_Right", DbType.Int32).Value = wdata(i).SideType.Right
                End If

                ' CommandText is set again on every pass because SavePoints replaces it with the
                ' point INSERT.
                _command.CommandText = liSql
                ' ExecuteNonQuery returns the number of affected rows, so one inserted row maps to
                ' 0 and none maps to 10000.
                rtn = _command.ExecuteNonQuery()
                If rtn > 0 Then
                    rtn = 0
                Else
                    rtn = 10000
                End If
                ' The points are keyed by the same GroupId that was written as GID. ReadXWWHAI
                ' later loads them back by that value.
                rtn = SavePoints(wdata(i).GroupId, wdata(i).Point)
            Next

        Catch ex As SQLiteException
            ' The first exception ends the loop, so walls after it are not written. A SQLite error
            ' returns its ErrorCode; any other exception stores its message in _lastErrorMessage
            ' and returns 10000.
            rtn = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtn = 10000
        End Try

        ' _succeeded is only ever cleared here, never set back to True.
        If rtn <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Me.Close()

        ' The openings pass runs only after every wall and its points returned 0.
        If rtn = 0 Then
            Dim i2 As Integer
            Dim j As Integer
            Dim k As Integer
            Dim kai_daysize As Integer
            Dim openings As FileFormat.XWKHAIxStructure()
            j = 0
            openings = New FileFormat.XWKHAIxStructure(0) {}
            For i2 = 1 To ddMax
                ' A wall whose Open array is Nothing or holds only slot 0 adds nothing to the
                ' combined list.
                If (wdata(i2).Open IsNot Nothing) AndAlso UBound(wdata(i2).Open) <> 0 Then
                    kai_daysize = UBound(wdata(i2).Open)

                    For k = 1 To kai_daysize
                        j = j + 1
                        ReDim Preserve openings(j)
                        openings(j) = wdata(i2).Open(k).Clone
                    Next
                End If
            Next
            ' Openings of all walls are collected into one 1-based list: slot 0 stays empty and
            ' the j-th opening goes to slot j. For example, a wall with 2 openings followed by a
            ' wall with 3 fills openings(1) to openings(5).
            rtn = SaveXwkHaiRecords(openings)
        End If

        ' UpdateJobInfo runs only when walls, points and openings all returned 0.
        If rtn = 0 Then
            UpdateJobInfo()
        End If
        Return rtn
    End Function


    ''----------------------------------------------------------------
    ''   壁構成点データ書込み
    ''----------------------------------------------------------------
    Private Function SavePoints(ByVal gid As Integer, ByVal points() As FileFormat.XWTHAIxStructure.XWWPOINTxStructure) As Integer
        ' Inserts one wall's points under gid, with Sno set to each point's 1-based array
        ' position; for example, four points get Sno 1 to 4. It returns 0 when there is nothing to
        ' write. It neither opens the connection nor clears _succeeded; WriteXWWHAI does both
        ' around it.
        Dim rtn As Integer
        Dim i As Integer
        Dim liSql As String
        rtn = 0

        ''書込む配列数を取得
        If (points Is Nothing) OrElse _
           (UBound(points) < 1) Then Return rtn


        liSql = ""
        liSql = liSql & "INSERT INTO XWWPOINT("
        liSql = liSql & "GID,"                          ' as long, '//11.
        liSql = liSql & "Sno,"                          ' as long, '//11.
        liSql = liSql & "NodeID,"                       ' as long, '//11.
        liSql = liSql & "Offset_X,"                     ' as double, '//11.
        liSql = liSql & "Offset_Y,"                     ' as double, '//11.
        liSql = liSql & "Offset_Z,"                     ' as double, '//11.
        liSql = liSql & "AutoFlag)"                     ' as long)'//11.

        liSql = liSql & " VALUES (  "
        liSql = liSql & "@GID,"                     ' as long, '//11.
        liSql = liSql & "@Sno,"                     ' as long, '//11.
        liSql = liSql & "@NodeID,"                  ' as long, '//11.
        liSql = liSql & "@Offset_X,"                ' as double, '//11.
        liSql = liSql & "@Offset_Y,"                ' as double, '//11.
        liSql = liSql & "@Offset_Z,"                ' as double, '//11.
        liSql = liSql & "@AutoFlag)"                ' as long)'//11.


        Try
            For i = 1 To UBound(points)
                _command.Parameters.Clear()

                _command.Parameters.Add("@GID", DbType.Int32).Value = gid
                ' Sno comes from the loop index, bound as Int16, so the array order is kept in the
                ' table.
                _command.Parameters.Add("@Sno", DbType.Int16).Value = i

                _command.Parameters.Add("@NodeID", DbType.Int32).Value = points(i).NodeID
                _command.Parameters.Add("@Offset_X", DbType.Double).Value = points(i).Offset.X
                _command.Parameters.Add("@Offset_Y", DbType.Double).Value = points(i).Offset.Y
                _command.Parameters.Add("@Offset_Z", DbType.Double).Value = points(i).Offset.Z
                _command.Parameters.Add("@AutoFlag", DbType.Int16).Value = points(i).AutoFlag

                _command.CommandText = liSql
                ' A positive row count becomes 0, and any other count is returned unchanged.
                rtn = _command.ExecuteNonQuery()
                If rtn > 0 Then
                    rtn = 0
                End If

            Next
        Catch ex As SQLiteException
            ' An exception stops the loop, so the remaining points of this wall are not written.
            rtn = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtn = 10000
        End Try

        Return rtn
    End Function


    ''----------------------------------------------------------------
    ''
    ''   壁・開口セット読込み
    ''
    ''----------------------------------------------------------------

    ''----------------------------------------------------------------
    '' 壁レコードデータセット
    ''----------------------------------------------------------------
    Public Function ReadXWWHAI(ByRef rdatas() As FileFormat.XWTHAIxStructure, Optional ByVal whereinfo As String = "Select * FROM XWWHAI") As Integer
        ' Fills rdatas as a 1-based array of walls, with their points and openings, from
        ' whereinfo. whereinfo is a complete SELECT statement run as given and reads every XWWHAI
        ' row by default. It returns 0 on success, 10000 when no row was read or a point load
        ' failed, or a SQLite ErrorCode.
        Dim rtnint As Integer
        Dim sqlStr As String
        Dim recMax As Integer
        Dim i As Integer
        Dim j As Integer
        Dim resRed As SQLiteDataReader
        rtnint = 0

        ' rdatas is reset to a single unused slot, so an early return hands back an empty wall
        ' list.
        ReDim rdatas(0)

        If AutoAccess Then Me.Open()

        'レコード数を取得
        recMax = GetRecordNumber("XWWHAI", "")
        ' The count covers the whole XWWHAI table without whereinfo's condition, so the array is
        ' sized for all rows. When whereinfo filters rows out, the trailing entries stay as new
        ' empty structures. An empty table returns 0.
        If recMax < 1 Then
            If AutoAccess Then Me.Close()
            Return rtnint
        End If

        ReDim rdatas(recMax)

        For i = 1 To recMax

            ' Each slot gets a fresh structure, so any column that is not read keeps its default
            ' value.
            rdatas(i) = New FileFormat.XWTHAIxStructure

        Next

        ' whereinfo runs as raw SQL text with no parameters.
        sqlStr = whereinfo

        Try
            'カスタムコマンド設定
            _command.CommandText = sqlStr

            resRed = _command.ExecuteReader()

            ' recMax is now reused as the write cursor, starting at 1 and ending one past the last
            ' row; three rows leave it at 4.
            recMax = 1

            Do While True
                ' The loop ends when HasRows reports False after this Read; the return value of
                ' Read is not checked.
                resRed.Read()


                ''レコードセット
                If resRed.HasRows() = False Then
                    Exit Do

                End If


                ' Columns are matched by name, so their order does not matter. NULL values and
                ' unknown names are skipped and leave defaults. The SideType fields are filled
                ' only when the result has those columns.
                For j = 0 To resRed.FieldCount - 1
                    '                                NULLチェックを行い、NULLであればVB内の初期値で処理を行う
                    If resRed.IsDBNull(j) = False Then
                        Select Case resRed.GetName(j)

                            Case "GID"
                                rdatas(recMax).GroupId = resRed("GID")
                            Case "BHID"
                                rdatas(recMax).BHID = resRed("BHID")
                            Case "THID"
                                rdatas(recMax).THID = resRed("THID")
                            Case "WFugo"
                                rdatas(recMax).WFugo = resRed("WFugo")
                            Case "Corner"
                                rdatas(recMax).Corner = resRed("Corner")
                            Case "Fks_LW"
                                rdatas(recMax).Thickness.LW = resRed("Fks_LW")
                            Case "Fks_RW"
                                rdatas(recMax).Thickness.RW = resRed("Fks_RW")
                            Case "FugoPos_FuseU_Flag"
                                rdatas(recMax).FugoPos.FuseU.Flag = resRed("FugoPos_FuseU_Flag")
                            Case "FugoPos_FuseU_Xpos"
                                rdatas(recMax).FugoPos.FuseU.Xpos = resRed("FugoPos_FuseU_Xpos")
                            Case "FugoPos_FuseU_Ypos"
                                rdatas(recMax).FugoPos.FuseU.Ypos = resRed("FugoPos_FuseU_Ypos")
                            Case "FugoPos_FuseD_Flag"
                                rdatas(recMax).FugoPos.FuseD.Flag = resRed("FugoPos_FuseD_Flag")
                            Case "FugoPos_FuseD_Xpos"
                                rdatas(recMax).FugoPos.FuseD.Xpos = resRed("FugoPos_FuseD_Xpos")
                            Case "FugoPos_FuseD_Ypos"
                                rdatas(recMax).FugoPos.FuseD.Ypos = resRed("FugoPos_FuseD_Ypos")
                            Case "FugoPos_JikuX_Flag"
                                rdatas(recMax).FugoPos.JikuX.Flag = resRed("FugoPos_JikuX_Flag")
                            Case "FugoPos_JikuX_Xpos"
                                rdatas(recMax).FugoPos.JikuX.Xpos = resRed("FugoPos_JikuX_Xpos")
                            Case "FugoPos_JikuX_Ypos"
                                rdatas(recMax).FugoPos.JikuX.Ypos = resRed("FugoPos_JikuX_Ypos")
                            Case "FugoPos_JikuY_Flag"
                                rdatas(recMax).FugoPos.JikuY.Flag = resRed("FugoPos_JikuY_Flag")
                            Case "FugoPos_JikuY_Xpos"
                                rdatas(recMax).FugoPos.JikuY.Xpos = resRed("FugoPos_JikuY_Xpos")
                            Case "FugoPos_JikuY_Ypos"
                                rdatas(recMax).FugoPos.JikuY.Ypos = resRed("FugoPos_JikuY_Ypos")
                            Case "GUID"
                                rdatas(recMax).GUID = resRed("GUID")
                            Case "Bui"
                                rdatas(recMax).BuildingId = resRed("Bui")
                            Case "SideType_Left"
                                rdatas(recMax).SideType.Left = resRed("SideType_Left")
                            Case "SideType_Right"
                                rdatas(recMax).SideType.Right = resRed("SideType_Right")
                        End Select
                    End If
                Next

                recMax = recMax + 1

            Loop
            ' The reader is closed before the per-wall loads because LoadPoints and
            ' LoadXwkHaiRecords reuse _command.
            resRed.Close()

            ' A cursor below 2 means no row was read even though the table count was positive, for
            ' example when whereinfo matched nothing; this returns 10000. With three rows the
            ' cursor is 4, so the loop below covers walls 1 to 3.
            If recMax < 2 Then
                rtnint = 10000
            Else

                For Kai_no As Integer = 1 To recMax - 1

                    ' Points are loaded only for walls whose Corner is above 1; other walls keep
                    ' Point unset. A failed load maps to 10000 and ends the loop, so later walls
                    ' get neither points nor openings.
                    If rdatas(Kai_no).Corner > 1 Then
                        ''' 面構成情報読込書込み 2005/04/22
                        rtnint = LoadPoints(rdatas(Kai_no).GroupId, rdatas(Kai_no).Point)
                        If rtnint <> 0 Then
                            rtnint = 10000
                            Exit For
                        End If
                    End If

                    '開口データ取得 2005/04/22
                    sqlStr = "SELECT * FROM XWKHAI WHERE WallID=" & rdatas(Kai_no).GroupId
                    ' Openings are matched by WallID equal to the wall's GroupId. The return value
                    ' of the call is ignored, so a failed opening load does not change rtnint.
                    Call LoadXwkHaiRecords(rdatas(Kai_no).Open, sqlStr)
                Next

            End If

        Catch ex As SQLiteException
            rtnint = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtnint = 10000
        End Try

        ' As on the write side, any nonzero result clears _succeeded.
        If rtnint <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Me.Close()

        Return rtnint

    End Function


    ''----------------------------------------------------------------
    Private Function LoadPoints(ByVal gid As Integer, ByRef points() As FileFormat.XWTHAIxStructure.XWWPOINTxStructure) As Integer
        ' Replaces points with a 1-based array of the rows whose GID equals gid. It does not open
        ' or close the connection, and ReadXWWHAI handles _succeeded.
        Dim rtnint As Integer
        Dim sqlStr As String
        Dim recMax As Integer
        Dim i As Integer
        Dim j As Integer
        Dim resRed As SQLiteDataReader
        rtnint = 0

        'レコード数を取得
        ReDim points(0)

        ' The count uses the same GID filter as the SELECT below, so the array fits the rows read.
        ' A wall with no points returns 10000 before the Try, which makes ReadXWWHAI fail for a
        ' wall whose Corner is above 1.
        recMax = GetRecordNumber("XWWPOINT", " WHERE GID=" & gid)
        If recMax < 1 Then
            Return 10000
        End If

        ReDim points(recMax)

        ' Each entry and its Offset are created first, so the reader has an object to fill X, Y
        ' and Z into.
        For i = 1 To recMax

            points(i) = New FileFormat.XWTHAIxStructure.XWWPOINTxStructure
            points(i).Offset = New FileFormat.XWTHAIxStructure.XWWPOINTxStructure.OffsetxStructure
        Next

        ' The query has no ORDER BY, so points are placed in the order SQLite returns them; the
        ' stored Sno is not used for ordering.
        sqlStr = "Select * FROM XWWPOINT WHERE GID=" & gid

        Try
            'カスタムコマンド設定
            _command.CommandText = sqlStr

            resRed = _command.ExecuteReader()

            recMax = 1


            Do While True
                resRed.Read()


                ''レコードセット
                If resRed.HasRows() = False Then
                    Exit Do

                End If


                ' GID and Sno match no Case and are not copied into the point.
                For j = 0 To resRed.FieldCount - 1
                    '                                NULLチェックを行い、NULLであればVB内の初期値で処理を行う
                    If resRed.IsDBNull(j) = False Then
                        Select Case resRed.GetName(j)
                            Case "NodeID"
                                points(recMax).NodeID = resRed("NodeID")
                            Case "Offset_X"
                                points(recMax).Offset.X = resRed("Offset_X")
                            Case "Offset_Y"
                                points(recMax).Offset.Y = resRed("Offset_Y")
                            Case "Offset_Z"
                                points(recMax).Offset.Z = resRed("Offset_Z")
                            Case "AutoFlag"
                                points(recMax).AutoFlag = resRed("AutoFlag")
                        End Select
                    End If
                Next

                recMax = recMax + 1

            Loop
            ' A cursor below 2 means the reader returned no row, which is treated as failure with
            ' 10000.
            If recMax < 2 Then
                rtnint = 10000
            End If

            resRed.Close()

        Catch ex As SQLiteException
            rtnint = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtnint = 10000
        End Try
        Return rtnint

    End Function

End Class
End Namespace
