Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "SLBTHAI"
    '***************************************************************************************************
    'SLBTHAI(スラブ端部配筋テーブル)の作成
    'CREATE
    '   概要  : SLBTHAI(スラブ端部配筋テーブル)の テーブル作成
    '   書式  :  CreateSlabTable() As Boolean
    '   戻り値:   True = 正常終了
    '***************************************************************************************************
    Private Function CreateSlabTable() As Boolean
        Dim SQL As String
        ' rc starts True and becomes False only when an exception is raised inside the Try block.
        ' A statement that runs without throwing leaves it True.
        Dim rc As Boolean = True

        ' IF NOT EXISTS lets this run against a database that already holds SLBTHAI. In that case
        ' the column list below is not applied to the existing table, so flagged columns are
        ' checked and added after the statement runs.
        SQL = "CREATE TABLE  If Not EXISTS SLBTHAI( "
        SQL += "GID Integer(8) Primary Key,"
        SQL += "HID Integer(8) ,"
        SQL += "Fugo TEXT(32) ,"
        SQL += "ShuFlag Integer(1) ,"
        SQL += "Corner Integer(2) ,"
        SQL += "Fks_UW REAL(4) ,"
        SQL += "Fks_DW REAL(4) ,"
        SQL += "FugoPos_FuseU_Flag TEXT(1) ,"
        SQL += "FugoPos_FuseU_Xpos REAL ,"
        SQL += "FugoPos_FuseU_Ypos REAL ,"
        SQL += "FugoPos_FuseD_Flag TEXT(1) ,"
        SQL += "FugoPos_FuseD_Xpos REAL ,"
        SQL += "FugoPos_FuseD_Ypos REAL ,"
        ' GUID has no trailing comma, so each optional block below opens with its own " , "
        ' separator. With both flags on, the list ends GUID , CantiEdgeNo_Base1 … CantiEdgeNo_Tip2
        ' , LiveLoadFugo.
        SQL += "GUID TEXT(32)"

        '片持梁スラブ配筋開発対応
        If BasicTool.DevelopmentFlag.SlabCantiBaseTipEdgeNo Then
            ' These four columns exist only while SlabCantiBaseTipEdgeNo is on, and the same flag
            ' guards the matching AddColumn calls further down.
            SQL += " , "
            SQL += "CantiEdgeNo_Base1 Integer(2) ,"
            SQL += "CantiEdgeNo_Base2 Integer(2) ,"
            SQL += "CantiEdgeNo_Tip1 Integer(2) ,"
            SQL += "CantiEdgeNo_Tip2 Integer(2)"
        End If

        '鉄骨合成FLAG 2021.4.25 2年目_鉄骨合成FLAG
        If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag Then
            SQL += " , "
            SQL += "LiveLoadFugo TEXT(32)"
        End If

        ' The closing parenthesis is appended last so that it follows whichever optional columns
        ' were included.
        SQL += " )"

        Try
            _command.CommandText = SQL
            ' The column checks and ClearTable run only when ExecuteNonQuery reports zero or more.
            ' Each flagged column is added with the same type it has in the CREATE list.
            If _command.ExecuteNonQuery() >= 0 Then
                Dim TableName As String
                TableName = "SLBTHAI"

                '1.片持梁スラブ配筋開発対応
                If BasicTool.DevelopmentFlag.SlabCantiBaseTipEdgeNo Then
                    ' Each column is checked on its own, so a table that lacks only some of the
                    ' four gets just those.
                    If ColumnExists(TableName, "CantiEdgeNo_Base1") = False Then AddColumn(TableName, "CantiEdgeNo_Base1", "INTEGER(2)")
                    If ColumnExists(TableName, "CantiEdgeNo_Base2") = False Then AddColumn(TableName, "CantiEdgeNo_Base2", "INTEGER(2)")
                    If ColumnExists(TableName, "CantiEdgeNo_Tip1") = False Then AddColumn(TableName, "CantiEdgeNo_Tip1", "INTEGER(2)")
                    If ColumnExists(TableName, "CantiEdgeNo_Tip2") = False Then AddColumn(TableName, "CantiEdgeNo_Tip2", "INTEGER(2)")
                End If

                '2.鉄骨合成FLAG 2021.4.25 2年目_鉄骨合成FLAG
                If BasicTool.DevelopmentFlag.SecondaryMemberCalculationFlag Then
                    If ColumnExists(TableName, "LiveLoadFugo") = False Then AddColumn(TableName, "LiveLoadFugo", "TEXT(32)")
                End If

                ' ClearTable runs after the column additions, so it sees the table with every
                ' flagged column in place.
                Call ClearTable(TableName)
            End If
        Catch ex As Exception
            ' Any exception inside the Try ends up here. The method reports only False and stores
            ' no message, unlike the read and write methods below, which set _lastErrorMessage.
            rc = False
        End Try
        Return rc
    End Function

    '***************************************************************************************************
    'SLBTPOINT(スラブ・壁スラブ用座標調整テーブル)の作成
    'CREATE
    '   概要  : SLBTPOINT(スラブ・壁スラブ用座標調整テーブル)の テーブル作成
    '   書式  :  CreatePointTable() As Boolean
    '   戻り値:   True = 正常終了
    '***************************************************************************************************
    Private Function CreatePointTable() As Boolean
        Dim SQL As String
        Dim rc As Boolean = True

        SQL = "CREATE TABLE  If Not EXISTS SLBTPOINT( "
        SQL += "GID Integer(8),"
        SQL += "Sno Integer(2),"
        SQL += "NodeID Integer(8) ,"
        SQL += "Offset_X REAL ,"
        SQL += "Offset_Y REAL ,"
        SQL += "Offset_Z REAL ,"
        SQL += "AutoFlag Integer(1),"
        ' The key is the pair (GID, Sno). One GID can hold several Sno rows, but the same pair
        ' cannot be stored twice.
        SQL += "Primary Key(GID,Sno))"

        Try
            _command.CommandText = SQL
            ' This uses the same zero-or-more test as CreateSlabTable, but this table has no
            ' flag-dependent columns to add.
            If _command.ExecuteNonQuery() >= 0 Then
                Call ClearTable("SLBTPOINT")
            End If
        Catch ex As Exception
            rc = False
        End Try
        Return rc
    End Function

#End Region

#Region "SUNHAI"
    '***************************************************************************************************
    'SUNHAI(線配置)の書き込み
    'WRITE
    '   概要  : SUNHAI(線配置)テーブルの新規書き込み
    '   書式  :  WriteSUNHAI(wdata()) As Integer
    '   引数  :  wdata() = 書き込み用構造体(SUNHAIxStructure) データ
    '   戻り値:   0 = 正常終了
    '***************************************************************************************************
    Public Function WriteSUNHAI(ByVal wdata() As FileFormat.SUNHAIxStructure) As Integer
        Dim SQL As String
        Dim idx As Integer
        Dim idxMax As Integer
        ' rc ends as 0 on success. It is 10000 for an insert that reported no change or for a
        ' non-SQLite exception, and otherwise it is the SQLite error code.
        Dim rc As Integer = 0

        If AutoAccess Then Open()
        ' The table is created before the empty-input check, so even an empty call leaves SUNHAI
        ' in place. The Boolean result of CreateSunhaiTable is not checked here.
        Call CreateSunhaiTable()

        ' Arrays are 1-based and element 0 is unused. Nothing, or an array whose UBound is 0,
        ' counts as no data and returns 0 with no insert and no UpdateJobInfo call.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return (rc)
        End If

        SQL = "INSERT INTO SUNHAI("
        SQL += "ID,"
        SQL += "FrameKind,"
        SQL += "FrameID,"
        SQL += "HOU,"
        SQL += "STX,"
        SQL += "STY,"
        SQL += "ENX,"
        SQL += "ENY,"
        SQL += "SUN,"
        SQL += "AttachS_Tbl,"
        SQL += "AttachS_GID,"
        SQL += "AttachE_Tbl,"
        SQL += "AttachE_GID,"
        SQL += "BLOCK_StepFlag,"
        SQL += "BLOCK_OffSet,"
        SQL += "BLOCK_Faki,"
        SQL += "BLOCK_Saki)"

        SQL += " VALUES (  "
        SQL += "@ID,"
        SQL += "@FrameKind,"
        SQL += "@FrameID,"
        SQL += "@HOU,"
        SQL += "@STX,"
        SQL += "@STY,"
        SQL += "@ENX,"
        SQL += "@ENY,"
        SQL += "@SUN,"
        SQL += "@AttachS_Tbl,"
        SQL += "@AttachS_GID,"
        SQL += "@AttachE_Tbl,"
        SQL += "@AttachE_GID,"
        SQL += "@BLOCK_StepFlag,"
        SQL += "@BLOCK_OffSet,"
        SQL += "@BLOCK_Faki,"
        SQL += "@BLOCK_Saki)"

        Try
            idxMax = UBound(wdata)
            ' Each element becomes one row. For wdata with UBound 3, the rows get ID 1, 2 and 3,
            ' taken from the loop index rather than from any field of the structure.
            For idx = 1 To idxMax
                ' The parameters are cleared on every pass because the same _command object is
                ' reused for each row and by the other methods of this class.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int32).Value = idx
                _command.Parameters.Add("@FrameKind", DbType.Int16).Value = wdata(idx).FrameKind
                _command.Parameters.Add("@FrameID", DbType.Int32).Value = wdata(idx).FrameID
                _command.Parameters.Add("@HOU", DbType.Int16).Value = wdata(idx).HOU
                _command.Parameters.Add("@STX", DbType.Double).Value = wdata(idx).STX
                _command.Parameters.Add("@STY", DbType.Double).Value = wdata(idx).STY
                _command.Parameters.Add("@ENX", DbType.Double).Value = wdata(idx).ENX
                _command.Parameters.Add("@ENY", DbType.Double).Value = wdata(idx).ENY
                _command.Parameters.Add("@SUN", DbType.Double).Value = wdata(idx).SUN
                _command.Parameters.Add("@AttachS_Tbl", DbType.String).Value = wdata(idx).AttachS.Tbl
                _command.Parameters.Add("@AttachS_GID", DbType.Int16).Value = wdata(idx).AttachS.GID
                _command.Parameters.Add("@AttachE_Tbl", DbType.String).Value = wdata(idx).AttachE.Tbl
                _command.Parameters.Add("@AttachE_GID", DbType.Int16).Value = wdata(idx).AttachE.GID
                _command.Parameters.Add("@BLOCK_StepFlag", DbType.Int32).Value = wdata(idx).BLOCK.StepFlag
                _command.Parameters.Add("@BLOCK_OffSet", DbType.Double).Value = wdata(idx).BLOCK.OffSet
                _command.Parameters.Add("@BLOCK_Faki", DbType.Double).Value = wdata(idx).BLOCK.Faki
                _command.Parameters.Add("@BLOCK_Saki", DbType.Double).Value = wdata(idx).BLOCK.Saki

                _command.CommandText = SQL
                ' rc is overwritten on each pass, so unless an exception ends the loop, the
                ' returned value describes only the last row inserted.
                rc = _command.ExecuteNonQuery()
                ' A one-row insert reports 1 affected row, which maps to 0. A report of 0 rows
                ' maps to 10000.
                If rc > 0 Then
                    rc = 0
                Else
                    rc = 10000
                End If
            Next
        Catch ex As SQLiteException
            ' The SQLite error code is returned unchanged and _lastErrorMessage is left as it was.
            ' An insert that SQLite rejects, such as one that repeats an existing ID, ends here.
            rc = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try
        ' _succeeded is only ever cleared here, never set back to True, so it keeps a failure from
        ' any earlier call.
        If rc <> 0 Then _succeeded = False
        ' The connection is closed before UpdateJobInfo runs, and only when AutoAccess had this
        ' method open it.
        If AutoAccess Then Call Close()
        If rc = 0 Then
            ' UpdateJobInfo runs only after a write that finished with code 0 and had at least one
            ' element.
            Call UpdateJobInfo()
        End If
        Return (rc)
    End Function

    '***************************************************************************************************
    'SUNHAI(線配置)データの読み込み
    'READ
    '   概要  : SUNHAI(線配置)テーブルの読み込み
    '   書式  :  ReadSUNHAI(rdata()) As Integer
    '   引数  :  rdata() = 読み込み用構造体(SUNHAIxStructure) データ
    '   戻り値:   0 = 正常終了
    '***************************************************************************************************
    Public Function ReadSUNHAI(ByRef rdata() As FileFormat.SUNHAIxStructure) As Integer
        Dim SQL As String
        Dim idx As Integer
        Dim idxMax As Integer
        Dim _reader As SQLiteDataReader
        Dim rc As Integer = 0
        Dim RecNo As Integer

        ' rdata is reset first, so every return path, including the early ones, leaves the caller
        ' an array that holds at least element 0.
        ReDim rdata(0)

        'ArrangeFlagの場合は軸組みした後の配置を読み込む
        If ArrangeFlag Then
            Dim VPData(0) As FileFormat.VerticalPlanexStructure
            Dim HPData(0) As FileFormat.HorizontalPlanexStructure
            ' With ArrangeFlag set, the read is narrowed to one plane. "X" and "Y" look up a
            ' vertical plane with Syu 1 or 2 and Tno equal to ArrangeFrameNo. Any other
            ' ArrangeFrame value is taken as Z and looks up a horizontal plane with Syu 1 and Zno
            ' equal to ArrangeFrameNo.
            If ArrangeFrame = "X" Then
                'ArrangeFrameがXの場合はVTPからVIDを求める
                SQL = " WHERE Syu=1 And Tno=" & ArrangeFrameNo
                ' The plane lookup runs before this method opens the connection, so its early
                ' returns have nothing to close.
                rc = ReadVerticalPlane(VPData, SQL)
                ' Any nonzero code from ReadVerticalPlane becomes 10000, and _succeeded is not
                ' cleared on this early return.
                If rc <> 0 Then Return 10000
                ' No matching plane means there is nothing to read, so the method returns 0 with
                ' only element 0. When several planes match, only VPData(1) is used.
                If UBound(VPData) = 0 Then Return (0)

                'SOU=0 NUM=VID
                SQL = " WHERE SOU=0 And NUM=" & VPData(1).VID & " And (HOU=2" &
                " Or HOU=" & ArrangeLook & ")"

            ElseIf ArrangeFrame = "Y" Then
                'ArrangeFrameがYの場合はVTPからVIDを求める
                SQL = " WHERE Syu=2 And Tno=" & ArrangeFrameNo
                rc = ReadVerticalPlane(VPData, SQL)
                If rc <> 0 Then Return 10000
                If UBound(VPData) = 0 Then Return (0)

                'SOU=0 NUM=VID
                SQL = " WHERE SOU=0 And NUM=" & VPData(1).VID & " And (HOU=2" &
                " Or HOU=" & ArrangeLook & ")"
            Else
                'ArrangeFrameがZの場合
                SQL = " WHERE Syu=1 And Zno=" & ArrangeFrameNo
                ' The horizontal branch follows the same pattern, using HPData(1).HID as NUM with
                ' SOU=1 in place of a VID with SOU=0.
                rc = ReadHorizontalPlane(HPData, SQL)
                If rc <> 0 Then Return 10000
                If UBound(HPData) = 0 Then Return (0)

                'SOU=1 NUM=HID
                SQL = " WHERE SOU=1 And NUM=" & HPData(1).HID & " And (HOU=2" &
                " Or HOU=" & ArrangeLook & ")"
            End If

            If AutoAccess Then Call Open()
            ' The same filter string both counts the rows and, on the next line, selects them, so
            ' the array size matches the rows returned. For example, frame X with VID 12 and
            ' ArrangeLook 1 gives " WHERE SOU=0 And NUM=12 And (HOU=2 Or HOU=1)". HOU=2 is part of
            ' the filter whatever ArrangeLook is.
            RecNo = GetRecordNumber("SUNHAI", SQL)
            ' The filter begins with a space, so the prefix produces "Select * FROM SUNHAI WHERE
            ' ...".
            SQL = "Select * FROM SUNHAI" & SQL

        Else
            If AutoAccess Then Call Open()
            RecNo = GetRecordNumber("SUNHAI", "")
            SQL = "Select * FROM SUNHAI"
        End If

        ' A count below 1 returns rc, which is still 0 on both paths at this point, and leaves
        ' only rdata(0).
        If RecNo < 1 Then
            If AutoAccess Then Call Close()
            Return (rc)
        End If

        ' rdata is sized to the count, and each element is created with New so that null columns
        ' keep the structure's defaults.
        ReDim rdata(RecNo)
        For idx = 1 To RecNo
            rdata(idx) = New FileFormat.SUNHAIxStructure
        Next

        Try
            _command.CommandText = SQL
            _reader = _command.ExecuteReader()
            ' idx walks rdata from 1. A result with more rows than were counted would index past
            ' the end of rdata and be caught below as a general exception, giving 10000.
            idx = 1
            Do
                ' The Boolean from Read is not used. The loop ends when HasRows reports False
                ' after the call.
                _reader.Read()
                If Not _reader.HasRows Then
                    Exit Do
                End If

                idxMax = _reader.FieldCount - 1
                ' RecNo is reused here as the column index, so after the first row it no longer
                ' holds the record count.
                For RecNo = 0 To idxMax
                    If _reader.IsDBNull(RecNo) Then Continue For
                    ' Columns are matched by name, so the column order of SELECT * does not
                    ' matter. ID has no case and is not read back, so records are told apart only
                    ' by their position in rdata.
                    Select Case _reader.GetName(RecNo)
                        Case "FrameKind"
                            rdata(idx).FrameKind = _reader("FrameKind")
                        Case "FrameID"
                            rdata(idx).FrameID = _reader("FrameID")
                        Case "HOU"
                            rdata(idx).HOU = _reader("HOU")
                        Case "STX"
                            rdata(idx).STX = _reader("STX")
                        Case "STY"
                            rdata(idx).STY = _reader("STY")
                        Case "ENX"
                            rdata(idx).ENX = _reader("ENX")
                        Case "ENY"
                            rdata(idx).ENY = _reader("ENY")
                        Case "SUN"
                            rdata(idx).SUN = _reader("SUN")
                        Case "AttachS_Tbl"
                            rdata(idx).AttachS.Tbl = _reader("AttachS_Tbl")
                        Case "AttachS_GID"
                            rdata(idx).AttachS.GID = _reader("AttachS_GID")
                        Case "AttachE_Tbl"
                            rdata(idx).AttachE.Tbl = _reader("AttachE_Tbl")
                        Case "AttachE_GID"
                            rdata(idx).AttachE.GID = _reader("AttachE_GID")
                        Case "BLOCK_StepFlag"
                            rdata(idx).BLOCK.StepFlag = _reader("BLOCK_StepFlag")
                        Case "BLOCK_OffSet"
                            rdata(idx).BLOCK.OffSet = _reader("BLOCK_OffSet")
                        Case "BLOCK_Faki"
                            rdata(idx).BLOCK.Faki = _reader("BLOCK_Faki")
                        Case "BLOCK_Saki"
                            rdata(idx).BLOCK.Saki = _reader("BLOCK_Saki")
                    End Select
                Next
                idx = idx + 1
            Loop
            ' idx below 2 means the count reported rows but none were read, and this is reported
            ' as 10000.
            If idx < 2 Then
                rc = 10000
            End If
            _reader.Close()
        Catch ex As SQLiteException
            ' As in WriteSUNHAI, an SQLite error returns its own code without setting
            ' _lastErrorMessage.
            rc = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try
        If rc <> 0 Then _succeeded = False
        ' The connection is closed only when AutoAccess is set, after _succeeded has already been
        ' updated.
        If AutoAccess Then Call Close()
        Return (rc)
    End Function

    '***************************************************************************************************
    'SUNHAI(線配置)の作成
    'CREATE
    '   概要  : SUNHAI(線配置)テーブルの テーブル作成
    '   書式  :  CreateSunhaiTable() As Boolean
    '   戻り値:   True = 正常終了
    '***************************************************************************************************
    Private Function CreateSunhaiTable() As Boolean
        Dim SQL As String
        Dim rc As Boolean = True

        ' ID is the only key column. WriteSUNHAI fills it from the array index, so rewriting into
        ' a table that still holds rows repeats IDs from 1.
        SQL = "CREATE TABLE  If Not EXISTS SUNHAI( "
        SQL += "ID Integer(8) Primary Key,"
        SQL += "FrameKind Integer(1) ,"
        SQL += "FrameID Integer(8) ,"
        SQL += "HOU Integer(1) ,"
        SQL += "STX REAL ,"
        SQL += "STY REAL ,"
        SQL += "ENX REAL ,"
        SQL += "ENY REAL ,"
        SQL += "SUN REAL ,"
        SQL += "AttachS_Tbl TEXT(4) ,"
        SQL += "AttachS_GID Integer ,"
        SQL += "AttachE_Tbl TEXT(4) ,"
        SQL += "AttachE_GID Integer ,"
        SQL += "BLOCK_StepFlag Integer(8) ,"
        SQL += "BLOCK_OffSet REAL ,"
        SQL += "BLOCK_Faki REAL ,"
        SQL += "BLOCK_Saki REAL )"
        Try
            _command.CommandText = SQL
            ' Unlike CreateSlabTable and CreatePointTable, this method calls ClearTable only when
            ' ExecuteNonQuery reports a negative count.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable("SUNHAI")
            End If
        Catch ex As Exception
            ' Only an exception makes this False. WriteSUNHAI calls it with Call and does not look
            ' at the result.
            rc = False
        End Try
        Return rc
    End Function

#End Region


#Region "SPTHAI"

    '***************************************************************************************************
    'SPTHAI(仮想小梁配置)の書き込み
    'WRITE
    '   概要  : SPTHAI(仮想小梁配置)テーブルの新規書き込み
    '   書式  :  WriteSPTHAI(wdata()) As Integer
    '   引数  :  wdata() = 書き込み用構造体(SPTHAIxStructure) データ
    '   戻り値:   0 = 正常終了
    '***************************************************************************************************
    Public Function WriteSPTHAI(ByVal wdata() As FileFormat.SPTHAIxStructure) As Integer
        Dim SQL As String
        Dim idx As Integer
        Dim idxMax As Integer
        Dim rc As Integer = 0

        If AutoAccess Then Open()
        ' As in WriteSUNHAI, the table is set up before the empty-input check, and the result of
        ' CreateSptHaiTable is not checked.
        Call CreateSptHaiTable()

        ' Nothing, or an array holding only element 0, returns 0 without inserting and without
        ' calling UpdateJobInfo.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            Return (rc)
        End If

        SQL = "INSERT INTO SPTHAI("
        SQL += "HojoNo,"
        SQL += "FrameKind,"
        SQL += "FrameID,"
        SQL += "STX,"
        SQL += "STY,"
        SQL += "ENX,"
        SQL += "ENY,"
        SQL += "DRW)"

        SQL += " VALUES (  "
        SQL += "@HojoNo,"
        SQL += "@FrameKind,"
        SQL += "@FrameID,"
        SQL += "@STX,"
        SQL += "@STY,"
        SQL += "@ENX,"
        SQL += "@ENY,"
        SQL += "@DRW)"

        Try
            idxMax = UBound(wdata)
            For idx = 1 To idxMax
                _command.Parameters.Clear()
                ' HojoNo is the array index sent as Int16. For an array with UBound 5, HojoNo runs
                ' from 1 to 5.
                _command.Parameters.Add("@HojoNo", DbType.Int16).Value = idx
                _command.Parameters.Add("@FrameKind", DbType.Int16).Value = wdata(idx).FrameKind
                _command.Parameters.Add("@FrameID", DbType.Int32).Value = wdata(idx).FrameID
                _command.Parameters.Add("@STX", DbType.Double).Value = wdata(idx).STX
                _command.Parameters.Add("@STY", DbType.Double).Value = wdata(idx).STY
                _command.Parameters.Add("@ENX", DbType.Double).Value = wdata(idx).ENX
                _command.Parameters.Add("@ENY", DbType.Double).Value = wdata(idx).ENY
                _command.Parameters.Add("@DRW", DbType.Int16).Value = wdata(idx).DRW

                _command.CommandText = SQL
                ' As in WriteSUNHAI, each pass overwrites rc, so without an exception only the
                ' last row's outcome is returned.
                rc = _command.ExecuteNonQuery()
                If rc > 0 Then
                    rc = 0
                Else
                    rc = 10000
                End If
            Next
        Catch ex As SQLiteException
            rc = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try
        If rc <> 0 Then _succeeded = False
        If AutoAccess Then Call Close()
        If rc = 0 Then
            ' UpdateJobInfo runs only when the final code is 0, after any AutoAccess close.
            Call UpdateJobInfo()
        End If
        Return (rc)
    End Function

    '***************************************************************************************************
    'SPTHAI(仮想小梁配置)データの読み込み
    'READ
    '   概要  : SPTHAI(仮想小梁配置)テーブルの読み込み
    '   書式  :  ReadSPTHAI(rdata()) As Integer
    '   引数  :  rdata() = 読み込み用構造体(SPTHAIxStructure) データ
    '   戻り値:   0 = 正常終了
    '***************************************************************************************************
    Public Function ReadSPTHAI(ByRef rdata() As FileFormat.SPTHAIxStructure) As Integer
        Dim SQL As String
        Dim idx As Integer
        Dim idxMax As Integer
        Dim _reader As SQLiteDataReader
        Dim rc As Integer = 0
        Dim RecNo As Integer

        ' Unlike ReadSUNHAI, this reader applies no ArrangeFlag filtering and always reads the
        ' whole table.
        ReDim rdata(0)

        If AutoAccess Then Call Open()
        ' The count and the select below both run without a filter, so the array size matches the
        ' rows returned.
        RecNo = GetRecordNumber("SPTHAI", "")
        If RecNo < 1 Then
            If AutoAccess Then Call Close()
            Return (rc)
        End If

        ReDim rdata(RecNo)
        For idx = 1 To RecNo
            rdata(idx) = New FileFormat.SPTHAIxStructure
        Next

        ' HojoNo has no case in the loop and is not read back. Elements are filled in the order
        ' the rows come back.
        SQL = "Select * FROM SPTHAI"
        Try
            _command.CommandText = SQL
            _reader = _command.ExecuteReader()
            idx = 1
            Do
                _reader.Read()
                If Not _reader.HasRows Then
                    Exit Do
                End If

                ' This is the same name-matching column loop as in ReadSUNHAI: null columns are
                ' skipped and RecNo is reused as the column index.
                idxMax = _reader.FieldCount - 1
                For RecNo = 0 To idxMax
                    If _reader.IsDBNull(RecNo) Then Continue For
                    Select Case _reader.GetName(RecNo)
                        Case "FrameKind"
                            rdata(idx).FrameKind = _reader("FrameKind")
                        Case "FrameID"
                            rdata(idx).FrameID = _reader("FrameID")
                        Case "STX"
                            rdata(idx).STX = _reader("STX")
                        Case "STY"
                            rdata(idx).STY = _reader("STY")
                        Case "ENX"
                            rdata(idx).ENX = _reader("ENX")
                        Case "ENY"
                            rdata(idx).ENY = _reader("ENY")
                        Case "DRW"
                            rdata(idx).DRW = _reader("DRW")
                    End Select
                Next
                idx = idx + 1
            Loop
            ' The count reported rows but none were read, so 10000 is returned.
            If idx < 2 Then
                rc = 10000
            End If
            _reader.Close()
        Catch ex As SQLiteException
            rc = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rc = 10000
        End Try
        If rc <> 0 Then _succeeded = False
        ' _succeeded has already been cleared on failure before the optional AutoAccess close.
        If AutoAccess Then Call Close()
        Return (rc)
    End Function


#End Region

End Class
End Namespace
