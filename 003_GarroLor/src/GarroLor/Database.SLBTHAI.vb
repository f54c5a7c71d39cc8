' Stores and loads slab records and their points in the SQLite tables SLBTHAI and SLBTPOINT
' through the shared _command, and creates or extends the KOBTHAI table. WriteSLBTHAI inserts each
' slab row and then, through WriteSlbPoints, that slab's points under the same GID. ReadSLBTHAI
' does the reverse: it fills a 1-based array and then calls ReadSlbPoints for slabs whose Corner
' is above 1. The arrays on both sides leave element 0 unused. The public methods open and close
' the connection themselves when AutoAccess is set, and return 0 on success, an SQLite error code,
' or 10000 for other failures.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database

#Region "KOBTHAI"
    ''' <summary>
    ''' Runs CREATE TABLE IF NOT EXISTS with the full current column set, so a new database gets
    ''' every column at once. The result is False only when executing that statement throws;
    ''' failures while adding columns are swallowed.
    ''' </summary>
    Private Function CreateKobthaiTable() As Boolean
        Dim sSql As String
        Dim rc As Boolean
        '''16.04.20 UPDATE
        rc = True
        ' SQLite takes declared types such as Integer(8) and TEXT(32) by type affinity, so the
        ' sizes here are not enforced.
        sSql = "CREATE TABLE  If Not EXISTS KOBTHAI( "
        sSql = sSql & "GID Integer(8) Primary Key,"
        sSql = sSql & "SNodeID Integer(8) ,"
        sSql = sSql & "ENodeID Integer(8) ,"
        sSql = sSql & "Fugo TEXT(32) ,"
        sSql = sSql & "OffsetRC_SX REAL ,"
        sSql = sSql & "OffsetRC_SY REAL ,"
        sSql = sSql & "OffsetRC_SZ REAL ,"
        sSql = sSql & "OffsetRC_EX REAL ,"
        sSql = sSql & "OffsetRC_EY REAL ,"
        sSql = sSql & "OffsetRC_EZ REAL ,"
        sSql = sSql & "Fks_LW REAL ,"
        sSql = sSql & "Fks_DW REAL ,"
        sSql = sSql & "Fks_RW REAL ,"
        sSql = sSql & "Fks_UW REAL ,"
        sSql = sSql & "Sigu_S Integer(1) ,"
        sSql = sSql & "Sigu_E Integer(1) ,"
        sSql = sSql & "Angle REAL ,"
        sSql = sSql & "OsaeS TEXT(1) ,"
        sSql = sSql & "FugoPos_FuseU_Flag TEXT(1) ,"
        sSql = sSql & "FugoPos_FuseU_Xpos REAL ,"
        sSql = sSql & "FugoPos_FuseU_Ypos REAL ,"
        sSql = sSql & "FugoPos_FuseD_Flag TEXT(1) ,"
        sSql = sSql & "FugoPos_FuseD_Xpos REAL ,"
        sSql = sSql & "FugoPos_FuseD_Ypos REAL ,"
        sSql = sSql & "GUID TEXT(32),"
        sSql = sSql & "AutoFlagS Integer(1),"
        sSql = sSql & "AutoFlagE Integer(1),"
        sSql = sSql & "Kbr_L REAL ,"
        sSql = sSql & "Kbr_D REAL ,"
        sSql = sSql & "Kbr_R REAL ,"
        sSql = sSql & "Kbr_U REAL ,"
        sSql = sSql & "Rebar_NigeS_U1 REAL ,"
        sSql = sSql & "Rebar_NigeS_U2 REAL ,"
        sSql = sSql & "Rebar_NigeS_U3 REAL ,"
        sSql = sSql & "Rebar_NigeS_D1 REAL ,"
        sSql = sSql & "Rebar_NigeS_D2 REAL ,"
        sSql = sSql & "Rebar_NigeS_D3 REAL ,"
        sSql = sSql & "Rebar_NigeE_U1 REAL ,"
        sSql = sSql & "Rebar_NigeE_U2 REAL ,"
        sSql = sSql & "Rebar_NigeE_U3 REAL ,"
        sSql = sSql & "Rebar_NigeE_D1 REAL ,"
        sSql = sSql & "Rebar_NigeE_D2 REAL ,"
        sSql = sSql & "Rebar_NigeE_D3 REAL ,"
        sSql = sSql & "Rebar_TopYocho_Tanbu REAL ,"
        sSql = sSql & "Rebar_TopYocho_Chuou REAL ,"
        sSql = sSql & "Rebar_AnchorMinLength REAL ,"
        sSql = sSql & "Rebar_Hara_Yocho REAL ,"
        sSql = sSql & "Rebar_Hara_MinKEI Integer(1) ,"
        sSql = sSql & "Rebar_Hara_Teichaku REAL)"
        ''''---------------
        Try
            _command.CommandText = sSql
            ' A negative result is taken as the case of a table that may lack the newer columns,
            ' so each later column group is added and the table is then passed to ClearTable. Each
            ' group has its own Try, so an exception from one AddColumn skips the rest of that
            ' group but not the following groups; for example a failure on Kbr_L leaves Kbr_D to
            ' Kbr_U unattempted while the Rebar_Nige columns are still tried.
            If _command.ExecuteNonQuery() < 0 Then
                'check new item
                Dim sTbl As String = "KOBTHAI"
                ''20210304
                Try
                    AddColumn(sTbl, "Kbr_L", "REAL")
                    AddColumn(sTbl, "Kbr_D", "REAL")
                    AddColumn(sTbl, "Kbr_R", "REAL")
                    AddColumn(sTbl, "Kbr_U", "REAL")
                Catch ex As Exception
                End Try
                'check new item
                Try
                    AddColumn(sTbl, "Rebar_NigeS_U1", "REAL")
                    AddColumn(sTbl, "Rebar_NigeS_U2", "REAL")
                    AddColumn(sTbl, "Rebar_NigeS_U3", "REAL")
                    AddColumn(sTbl, "Rebar_NigeS_D1", "REAL")
                    AddColumn(sTbl, "Rebar_NigeS_D2", "REAL")
                    AddColumn(sTbl, "Rebar_NigeS_D3", "REAL")
                    AddColumn(sTbl, "Rebar_NigeE_U1", "REAL")
                    AddColumn(sTbl, "Rebar_NigeE_U2", "REAL")
                    AddColumn(sTbl, "Rebar_NigeE_U3", "REAL")
                    AddColumn(sTbl, "Rebar_NigeE_D1", "REAL")
                    AddColumn(sTbl, "Rebar_NigeE_D2", "REAL")
                    AddColumn(sTbl, "Rebar_NigeE_D3", "REAL")
                Catch ex As Exception
                End Try
                'check new item
                Try
                    AddColumn(sTbl, "Rebar_TopYocho_Tanbu", "REAL")
                    AddColumn(sTbl, "Rebar_TopYocho_Chuou", "REAL")
                    AddColumn(sTbl, "Rebar_AnchorMinLength", "REAL")
                Catch ex As Exception
                End Try
                'check new item
                Try
                    AddColumn(sTbl, "Rebar_Hara_Yocho", "REAL")
                    ' This column is added as INTEGER(1), matching its type in the CREATE
                    ' statement, while the others in the group are REAL.
                    AddColumn(sTbl, "Rebar_Hara_MinKEI", "INTEGER(1)")
                    AddColumn(sTbl, "Rebar_Hara_Teichaku", "REAL")
                Catch ex As Exception
                End Try
                ''20210304
                Call ClearTable(sTbl)
            End If
        Catch ex As Exception
            rc = False
        End Try
        Return rc
    End Function


    ''' <summary>
    ''' Inserts every slab from index 1 up to UBound(wdata), each followed by its points, and stops
    ''' at the first failure. The slab and point tables are ensured first.
    ''' </summary>
    Public Function WriteSLBTHAI(ByVal wdata() As FileFormat.SLBTHAIxStructure) As Integer
        Dim ret As Integer = 0
        ' With AutoAccess the method opens the connection itself and closes it on both return
        ' paths below.
        If AutoAccess = True Then Call Open()

        Call CreateSlabTable()
        Call CreatePointTable()

        ' Element 0 is never written, so an array with only that element (UBound 0) counts as
        ' empty and returns 0.
        If ((wdata Is Nothing) OrElse (UBound(wdata) < 1)) Then
            If AutoAccess = True Then Call Close()
            Return (ret) '何もなし
        End If

        '書込み用SQL
        Dim sSql As String
        sSql = "INSERT INTO SLBTHAI("
        sSql = sSql & "GID,"
        sSql = sSql & "HID,"
        sSql = sSql & "Fugo,"
        sSql = sSql & "ShuFlag,"
        sSql = sSql & "Corner,"
        sSql = sSql & "Fks_UW,"
        sSql = sSql & "Fks_DW,"
        sSql = sSql & "FugoPos_FuseU_Flag,"
        sSql = sSql & "FugoPos_FuseU_Xpos,"
        sSql = sSql & "FugoPos_FuseU_Ypos,"
        sSql = sSql & "FugoPos_FuseD_Flag,"
        sSql = sSql & "FugoPos_FuseD_Xpos,"
        sSql = sSql & "FugoPos_FuseD_Ypos,"
        sSql = sSql & "GUID"
        '20220217
        If BasicTool.DevelopmentFlag.SlabCantiBaseTipEdgeNo = True Then
            sSql = sSql & ","
            sSql = sSql & "CantiEdgeNo_Base1,"
            sSql = sSql & "CantiEdgeNo_Base2,"
            sSql = sSql & "CantiEdgeNo_Tip1,"
            sSql = sSql & "CantiEdgeNo_Tip2"
        End If
        '20220822
        If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag = True Then
            sSql = sSql & ","
            sSql = sSql & "LiveLoadFugo"
        End If

        sSql = sSql & ")"
        sSql = sSql & " VALUES (  "
        sSql = sSql & "@GID,"
        sSql = sSql & "@HID,"
        sSql = sSql & "@Fugo,"
        sSql = sSql & "@ShuFlag,"
        sSql = sSql & "@Corner,"
        sSql = sSql & "@Fks_UW,"
        sSql = sSql & "@Fks_DW,"
        sSql = sSql & "@FugoPos_FuseU_Flag,"
        sSql = sSql & "@FugoPos_FuseU_Xpos,"
        sSql = sSql & "@FugoPos_FuseU_Ypos,"
        sSql = sSql & "@FugoPos_FuseD_Flag,"
        sSql = sSql & "@FugoPos_FuseD_Xpos,"
        sSql = sSql & "@FugoPos_FuseD_Ypos,"
        sSql = sSql & "@GUID"
        '20220217
        If BasicTool.DevelopmentFlag.SlabCantiBaseTipEdgeNo = True Then
            sSql = sSql & ","
            sSql = sSql & "@CantiEdgeNo_Base1,"
            sSql = sSql & "@CantiEdgeNo_Base2,"
            sSql = sSql & "@CantiEdgeNo_Tip1,"
            sSql = sSql & "@CantiEdgeNo_Tip2"
        End If
        '20220822
        If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag = True Then
            sSql = sSql & ","
            sSql = sSql & "@LiveLoadFugo"
        End If

        sSql = sSql & ")"


        Dim i As Integer
        Try
            For i = 1 To UBound(wdata)
                ' Parameters are cleared and CommandText is set again on every pass because
                ' WriteSlbPoints reuses the same _command with its own SQL and parameters.
                _command.Parameters.Clear()

                'パラメータを設定
                _command.Parameters.Add("@GID", DbType.Int32).Value = wdata(i).GID
                _command.Parameters.Add("@HID", DbType.Int32).Value = wdata(i).HID
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                _command.Parameters.Add("@ShuFlag", DbType.Int16).Value = wdata(i).ShuFlag
                _command.Parameters.Add("@Corner", DbType.Int16).Value = wdata(i).Corner

                _command.Parameters.Add("@Fks_UW", DbType.Double).Value = wdata(i).Fks.UW
                _command.Parameters.Add("@Fks_DW", DbType.Double).Value = wdata(i).Fks.DW

                _command.Parameters.Add("@FugoPos_FuseU_Flag", DbType.String).Value = wdata(i).FugoPos.FuseU.Flag
                _command.Parameters.Add("@FugoPos_FuseU_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Xpos
                _command.Parameters.Add("@FugoPos_FuseU_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseU.Ypos

                _command.Parameters.Add("@FugoPos_FuseD_Flag", DbType.String).Value = wdata(i).FugoPos.FuseD.Flag
                _command.Parameters.Add("@FugoPos_FuseD_Xpos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Xpos
                _command.Parameters.Add("@FugoPos_FuseD_Ypos", DbType.Double).Value = wdata(i).FugoPos.FuseD.Ypos

                _command.Parameters.Add("@GUID", DbType.String).Value = wdata(i).GUID

                '20220217
                If BasicTool.DevelopmentFlag.SlabCantiBaseTipEdgeNo = True Then
                    _command.Parameters.Add("@CantiEdgeNo_Base1", DbType.Int32).Value = wdata(i).CantiEdgeNo.Base1
                    _command.Parameters.Add("@CantiEdgeNo_Base2", DbType.Int32).Value = wdata(i).CantiEdgeNo.Base2
                    _command.Parameters.Add("@CantiEdgeNo_Tip1", DbType.Int32).Value = wdata(i).CantiEdgeNo.Tip1
                    _command.Parameters.Add("@CantiEdgeNo_Tip2", DbType.Int32).Value = wdata(i).CantiEdgeNo.Tip2
                End If

                '20220822
                If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag = True Then
                    _command.Parameters.Add("@LiveLoadFugo", DbType.String).Value = wdata(i).LiveLoadFugo
                End If

                'SQL実行
                '----------------------------------
                _command.CommandText = sSql
                ret = _command.ExecuteNonQuery()
                ' An insert that reports no changed row becomes failure code 10000 and ends the
                ' loop before that slab's points are written.
                If (ret) > 0 Then
                    ret = 0
                Else
                    ret = 10000
                    Exit For
                End If

                '-----------------------------------------
                'ポイント情報を書き込む
                ret = WriteSlbPoints(wdata(i).GID, wdata(i).Point)
                ' Points go in after their slab row, under the same GID; a nonzero result from
                ' them ends the loop and becomes the method's result.
                If ret <> 0 Then Exit For
                '-----------------------------------------

            Next i


        Catch ex As SQLiteException
            ' SQLite failures return the provider's error code; any other exception keeps its
            ' message in _lastErrorMessage and returns 10000.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        If ret <> 0 Then
            ' _succeeded is only cleared here; this method never sets it back to True.
            _succeeded = False
        End If


        If AutoAccess = True Then Call Close()
        ' UpdateJobInfo runs after Close, and only when the whole write returned 0.
        If ret = 0 Then Call UpdateJobInfo()
        Return (ret)
    End Function

    ''' <summary>
    ''' Inserts one SLBTPOINT row per point at indices 1 to UBound(rdata), with Sno set to the array
    ''' position, so a slab with three points gets Sno 1, 2 and 3. It overwrites the parameters and
    ''' text of the command that WriteSLBTHAI is using.
    ''' </summary>
    Private Function WriteSlbPoints(ByVal GID As Integer, ByVal rdata() As FileFormat.SLBTHAIxStructure.SLBPOINTxStructure) As Integer
        Dim ret As Integer = 0
        '参照情報は書込み不要
        If ((rdata Is Nothing) OrElse (UBound(rdata) < 1)) Then
            Return (ret) '何もなし
        End If


        Dim sSql As String

        sSql = "INSERT INTO SLBTPOINT("
        sSql = sSql & "GID,"
        sSql = sSql & "Sno,"
        sSql = sSql & "NodeID,"
        sSql = sSql & "Offset_X,"
        sSql = sSql & "Offset_Y,"
        sSql = sSql & "Offset_Z,"
        sSql = sSql & "AutoFlag)"
        sSql = sSql & " VALUES (  "
        sSql = sSql & "@GID,"
        sSql = sSql & "@Sno,"
        sSql = sSql & "@NodeID,"
        sSql = sSql & "@Offset_X,"
        sSql = sSql & "@Offset_Y,"
        sSql = sSql & "@Offset_Z,"
        sSql = sSql & "@AutoFlag)"


        Dim i As Integer

        Try

            For i = 1 To UBound(rdata)
                _command.Parameters.Clear()

                'パラメータを設定
                _command.Parameters.Add("@GID", DbType.Int32).Value = GID
                _command.Parameters.Add("@Sno", DbType.Int16).Value = i
                _command.Parameters.Add("@NodeID", DbType.Int32).Value = rdata(i).NodeID

                _command.Parameters.Add("@Offset_X", DbType.Double).Value = rdata(i).Offset.X
                _command.Parameters.Add("@Offset_Y", DbType.Double).Value = rdata(i).Offset.Y
                _command.Parameters.Add("@Offset_Z", DbType.Double).Value = rdata(i).Offset.Z

                _command.Parameters.Add("@AutoFlag", DbType.Int16).Value = rdata(i).AutoFlag

                'SQL実行
                '----------------------------------
                _command.CommandText = sSql
                ret = _command.ExecuteNonQuery()
                ' Unlike the slab insert, a count that is not positive is not turned into an error
                ' code here; ret keeps that count and the loop goes on, so only the last row's
                ' count reaches the caller on this path.
                If (ret) > 0 Then
                    ret = 0
                End If
            Next i

        Catch ex As SQLiteException
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        Return (ret)

    End Function

    ''' <summary>
    ''' Reads the rows returned by whereinfo into rdatas from index 1, then loads points for slabs
    ''' with Corner above 1. whereinfo is a complete SELECT statement, not just a WHERE clause. An
    ''' empty SLBTHAI table returns 0 with rdatas holding only element 0.
    ''' </summary>
    Public Function ReadSLBTHAI(ByRef rdatas() As FileFormat.SLBTHAIxStructure, _
                             Optional ByVal whereinfo As String = "Select * FROM SLBTHAI") As Integer
        Dim ret As Integer = 0
        Dim Datareader As SQLiteDataReader
        ' rdatas is replaced first, so the caller's earlier array is discarded on every return
        ' path.
        rdatas = New FileFormat.SLBTHAIxStructure(0) {}   '要素0は未使用

        If AutoAccess = True Then
            Call Open()

        End If

        Dim no As Integer
        Dim Rcnt As Integer
        ' The array is sized from the row count of the whole table, not from whereinfo. A filtered
        ' query that returns fewer rows leaves the trailing elements as freshly constructed
        ' structures.
        Rcnt = GetRecordNumber("SLBTHAI", "")
        If Rcnt < 1 Then
            If AutoAccess = True Then Call Close()
            Return (0)
        End If
        '構造体に読み込み領域を与える
        ReDim rdatas(Rcnt)
        For no = 1 To Rcnt
            rdatas(no) = New FileFormat.SLBTHAIxStructure
        Next no

        Try
            _command.CommandText = whereinfo
            Datareader = _command.ExecuteReader()

            ' Rcnt now marks the next slot to fill; after n rows it equals n + 1. For example,
            ' three rows leave it at 4, and points are then read for indices 1 to 3.
            Rcnt = 1
            While True
                ' The loop stops when HasRows reports false after Read; the value Read returns is
                ' not used.
                Call Datareader.Read()
                If Not Datareader.HasRows Then Exit While

                For no = 0 To Datareader.FieldCount - 1
                    ' Null columns are skipped, so the field keeps the value of the freshly
                    ' constructed structure. Columns are matched by name, so their order does not
                    ' matter and unlisted columns are ignored.
                    If Not Datareader.IsDBNull(no) Then
                        Select Case Datareader.GetName(no)
                            Case "GID" : rdatas(Rcnt).GID = Datareader.Item("GID")
                            Case "HID" : rdatas(Rcnt).HID = Datareader.Item("HID")
                            Case "Fugo" : rdatas(Rcnt).Fugo = Datareader.Item("Fugo")
                            Case "ShuFlag" : rdatas(Rcnt).ShuFlag = Datareader.Item("ShuFlag")
                            Case "Corner" : rdatas(Rcnt).Corner = Datareader.Item("Corner")

                            Case "Fks_UW" : rdatas(Rcnt).Fks.UW = Datareader.Item("Fks_UW")
                            Case "Fks_DW" : rdatas(Rcnt).Fks.DW = Datareader.Item("Fks_DW")

                            Case "FugoPos_FuseU_Flag" : rdatas(Rcnt).FugoPos.FuseU.Flag = Datareader.Item("FugoPos_FuseU_Flag")
                            Case "FugoPos_FuseU_Xpos" : rdatas(Rcnt).FugoPos.FuseU.Xpos = Datareader.Item("FugoPos_FuseU_Xpos")
                            Case "FugoPos_FuseU_Ypos" : rdatas(Rcnt).FugoPos.FuseU.Ypos = Datareader.Item("FugoPos_FuseU_Ypos")

                            Case "FugoPos_FuseD_Flag" : rdatas(Rcnt).FugoPos.FuseD.Flag = Datareader.Item("FugoPos_FuseD_Flag")
                            Case "FugoPos_FuseD_Xpos" : rdatas(Rcnt).FugoPos.FuseD.Xpos = Datareader.Item("FugoPos_FuseD_Xpos")
                            Case "FugoPos_FuseD_Ypos" : rdatas(Rcnt).FugoPos.FuseD.Ypos = Datareader.Item("FugoPos_FuseD_Ypos")
                            ' FugoPos_JikuX_Flag is matched but its value is discarded.
                            Case "FugoPos_JikuX_Flag"
                            Case "GUID" : rdatas(Rcnt).GUID = Datareader.Item("GUID")

                                '20220217
                            Case "CantiEdgeNo_Base1" : rdatas(Rcnt).CantiEdgeNo.Base1 = Datareader.Item("CantiEdgeNo_Base1")
                            ' The edge-number columns, like LiveLoadFugo, are read whenever the
                            ' query returns them, regardless of the development flags that control
                            ' whether they are written.
                            Case "CantiEdgeNo_Base2" : rdatas(Rcnt).CantiEdgeNo.Base2 = Datareader.Item("CantiEdgeNo_Base2")
                            Case "CantiEdgeNo_Tip1" : rdatas(Rcnt).CantiEdgeNo.Tip1 = Datareader.Item("CantiEdgeNo_Tip1")
                            Case "CantiEdgeNo_Tip2" : rdatas(Rcnt).CantiEdgeNo.Tip2 = Datareader.Item("CantiEdgeNo_Tip2")

                                '20220822
                            Case "LiveLoadFugo" : rdatas(Rcnt).LiveLoadFugo = Datareader.Item("LiveLoadFugo")

                        End Select
                    End If
                Next no
                Rcnt = Rcnt + 1
            End While
            Call Datareader.Close()

            ' No row read means failure with 10000 even though the table count was above zero, as
            ' when whereinfo matches nothing.
            If Rcnt < 2 Then
                ret = 10000
            Else
                '--------------------------------
                'ポイント情報
                For no = 1 To Rcnt - 1
                    ' Only slabs with Corner above 1 have their points loaded; for the others
                    ' Point is left untouched.
                    If rdatas(no).Corner > 1 Then
                        ret = ReadSlbPoints(rdatas(no).GID, rdatas(no).Point)
                        ' Any nonzero result from ReadSlbPoints, including an SQLite error code,
                        ' becomes 10000. A slab with Corner above 1 and no stored points therefore
                        ' fails the whole read.
                        If ret <> 0 Then
                            ret = 10000
                            Exit For
                        End If
                    End If
                Next no

            End If

        Catch ex As SQLiteException
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        If ret <> 0 Then
            _succeeded = False
        End If


        If AutoAccess = True Then Call Close()
        Return (ret)

    End Function


    '----------------------------------------------------------------------------
    'データ読込み処理
    '----------------------------------------------------------------------------
    '   戻値 : 0 - 正常
    '----------------------------------------------------------------------------
    Private Function ReadSlbPoints(ByVal GID As Integer, _
                                            ByRef rdatas() As FileFormat.SLBTHAIxStructure.SLBPOINTxStructure) As Integer
        ' Loads all SLBTPOINT rows for GID into rdatas from index 1, in the order the query
        ' returns them; the stored Sno is not read. Unlike an empty slab table, finding no points
        ' is an error (10000).
        Dim ret As Integer = 0
        Dim sSql As String
        Dim Datareader As SQLiteDataReader

        rdatas = New FileFormat.SLBTHAIxStructure.SLBPOINTxStructure(0) {}

        Dim i As Integer
        Dim Rcnt As Integer
        ' The count sizes the array: four matching rows give indices 1 to 4.
        Rcnt = GetRecordNumber("SLBTPOINT", " WHERE GID=" & GID)
        If Rcnt < 1 Then
            ret = 10000
            Return (ret)
        End If
        '構造体に読み込み領域を与える
        ReDim rdatas(Rcnt)
        For i = 1 To Rcnt
            ' Each point gets its own new Offset before the X, Y and Z assignments below write
            ' into it.
            rdatas(i) = New FileFormat.SLBTHAIxStructure.SLBPOINTxStructure With {.Offset = New FileFormat.SLBTHAIxStructure.SLBPOINTxStructure.OffsetxStructure}
        Next i


        sSql = "Select * FROM SLBTPOINT" & " WHERE GID=" & GID

        Try
            _command.CommandText = sSql
            Datareader = _command.ExecuteReader()

            Rcnt = 1
            While True
                Call Datareader.Read()
                If Not Datareader.HasRows Then Exit While

                '配列に格納
                For i = 0 To Datareader.FieldCount - 1
                    If Not Datareader.IsDBNull(i) Then


                        Select Case Datareader.GetName(i)

                            Case "NodeID" : rdatas(Rcnt).NodeID = Datareader.Item("NodeID")

                            Case "Offset_X" : rdatas(Rcnt).Offset.X = Datareader.Item("Offset_X")
                            Case "Offset_Y" : rdatas(Rcnt).Offset.Y = Datareader.Item("Offset_Y")
                            Case "Offset_Z" : rdatas(Rcnt).Offset.Z = Datareader.Item("Offset_Z")

                            Case "AutoFlag" : rdatas(Rcnt).AutoFlag = Datareader.Item("AutoFlag")


                        End Select
                    End If
                Next i
                Rcnt = Rcnt + 1
            End While
            ' Reading zero rows also gives 10000, matching the empty-count case above.
            If Rcnt < 2 Then
                ret = 10000
            End If

            ' The reader is closed here, before ReadSLBTHAI goes on to the next slab's query on
            ' the same command.
            Call Datareader.Close()

        Catch ex As SQLiteException
            ' Errors map the same way as in ReadSLBTHAI, which then turns any nonzero code from
            ' here into 10000.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        Return (ret)


    End Function
#End Region


End Class
End Namespace
