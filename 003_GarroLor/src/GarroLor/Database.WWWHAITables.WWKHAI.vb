' Creates the SQLite tables WWWHAI, WWWPOINT and WWKHAI when they are missing, saves WWKHAI
' records with a parameterised INSERT OR REPLACE, and loads WWKHAI rows and the WWWPOINT rows of
' one GID into arrays whose data starts at index 1. Every method runs its SQL through the shared
' _command object, so each call replaces CommandText (and, when saving, Parameters) left by the
' previous one. The loaders count rows with GetRecordNumber first, size the array from that count,
' and then read the rows. SaveWwkHaiRecords calls CreateWwkHaiTable before it inserts. Results are
' 0 for success, 10000 for a general failure, or the SQLite error code.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Imports SCLib4

Namespace GarroLor
Partial Public Class Database

    '   内部処理用

    ''' <summary>
    ''' 付属の開口情報をロードする
    ''' </summary>
    Private Function LoadPointsByGid(ByVal numGid As Integer, ByRef aryPoint() As FileFormat.WWWHAIxStructure.WWWPOINTxStructure) As Integer
        Dim strSelect As String
        Dim rdData As SQLiteDataReader
        Dim numResult As Integer = 0
        ' The array is reset before anything else, so a GID with no points leaves the caller with
        ' only the unused slot 0.
        ReDim aryPoint(0 To 0)
        Dim intDataNum As Integer
        '   レコード数の取得
        intDataNum = GetRecordNumber("WWWPOINT", " WHERE GID=" & numGid)
        ' A GID with no points returns 10000, the same code used for failures, and the query below
        ' never runs.
        If intDataNum < 1 Then
            Return 10000
        Else
            ' Slots 1..n get new structures and each Offset is created too, so the Offset.X/Y/Z
            ' assignments below have an object to write to. For example, 3 counted rows give
            ' aryPoint(0 To 3).
            ReDim aryPoint(0 To intDataNum)
            For i As Integer = 1 To intDataNum
                aryPoint(i) = New FileFormat.WWWHAIxStructure.WWWPOINTxStructure
                aryPoint(i).Offset = New FileFormat.WWWHAIxStructure.WWWPOINTxStructure.OffsetxStructure
            Next i
        End If

        ' This uses the same GID filter as the count above, so the number of rows read matches the
        ' array size.
        strSelect = "Select * FROM WWWPOINT WHERE GID=" & numGid
        Try
            '   全データの取得
            _command.CommandText = strSelect
            rdData = _command.ExecuteReader
            '   データの格納
            intDataNum = 1
            Do
                rdData.Read()
                ' The loop ends when HasRows reports false after Read. If the query returns more
                ' rows than were counted, the index passes the array bound and the general Catch
                ' returns 10000.
                If rdData.HasRows = False Then Exit Do
                '   フィールド数分（列数分）ループ
                For i As Integer = 0 To rdData.FieldCount - 1
                    ' Null columns are skipped, so those fields keep their defaults. Columns with
                    ' no Case, such as GID and Sno, are ignored.
                    If Not rdData.IsDBNull(i) Then
                        '   各レコードからデータを取得
                        Select Case rdData.GetName(i)
                            Case "NodeID"
                                aryPoint(intDataNum).NodeID = CInt(rdData.Item("NodeID"))
                            Case "Offset_X"
                                aryPoint(intDataNum).Offset.X = CDbl(rdData.Item("Offset_X"))
                            Case "Offset_Y"
                                aryPoint(intDataNum).Offset.Y = CDbl(rdData.Item("Offset_Y"))
                            Case "Offset_Z"
                                aryPoint(intDataNum).Offset.Z = CDbl(rdData.Item("Offset_Z"))
                            Case "AutoFlag"
                                aryPoint(intDataNum).AutoFlag = CInt(rdData.Item("AutoFlag"))
                        End Select
                    End If
                Next
                '   次のデータがある場合
                intDataNum += 1
            Loop
            ' An index still at 1 means no row was stored, for example when rows disappear between
            ' the count and the query. That case also returns 10000.
            If intDataNum < 2 Then
                numResult = 10000
            End If
            rdData.Close()
        Catch ex As SQLiteException
            ' SQLite failures return the provider's error code and leave _lastErrorMessage
            ' unchanged; only the other exceptions below record a message.
            numResult = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            numResult = 10000
        End Try

        Return numResult
    End Function

#Region "親小梁（木造用）"
    ''' <summary>
    ''' Returns True unless an exception is thrown while creating, altering or clearing WWWHAI. GID
    ''' is the single primary key, so the table holds one row per GID.
    ''' </summary>
    Private Function CreateWwwHaiTable() As Boolean
        Dim treeview_str As String
        Dim bFlag As Boolean
        bFlag = True

        treeview_str = "CREATE TABLE " _
            & " If Not EXISTS WWWHAI( "

        treeview_str = treeview_str & "GID INTEGER(8) Primary Key ,"
        treeview_str = treeview_str & "BHID INTEGER(8) ,"
        treeview_str = treeview_str & "THID INTEGER(8) ,"
        treeview_str = treeview_str & "WFugo TEXT(32) ,"
        treeview_str = treeview_str & "Corner INTEGER(2) ,"
        treeview_str = treeview_str & "Slit_Sflag INTEGER(1) ,"
        treeview_str = treeview_str & "Slit_Eflag INTEGER(1) ,"
        treeview_str = treeview_str & "Slit_Bflag INTEGER(1) ,"
        treeview_str = treeview_str & "Slit_SodeSflag INTEGER(1) ,"
        treeview_str = treeview_str & "Slit_SodeEflag INTEGER(1) ,"
        treeview_str = treeview_str & "Slit_OpenSflag INTEGER(1) ,"
        treeview_str = treeview_str & "Slit_OpenEflag INTEGER(1) ,"
        treeview_str = treeview_str & "Fks_LW REAL ,"
        treeview_str = treeview_str & "Fks_RW REAL ,"
        treeview_str = treeview_str & "FugoPos_FuseU_Flag TEXT(1) ,"
        treeview_str = treeview_str & "FugoPos_FuseU_Xpos REAL ,"
        treeview_str = treeview_str & "FugoPos_FuseU_Ypos REAL ,"
        treeview_str = treeview_str & "FugoPos_FuseD_Flag TEXT(1) ,"
        treeview_str = treeview_str & "FugoPos_FuseD_Xpos REAL ,"
        treeview_str = treeview_str & "FugoPos_FuseD_Ypos REAL ,"
        treeview_str = treeview_str & "FugoPos_JikuX_Flag TEXT(1) ,"
        treeview_str = treeview_str & "FugoPos_JikuX_Xpos REAL ,"
        treeview_str = treeview_str & "FugoPos_JikuX_Ypos REAL ,"
        treeview_str = treeview_str & "FugoPos_JikuY_Flag TEXT(1) ,"
        treeview_str = treeview_str & "FugoPos_JikuY_Xpos REAL ,"
        treeview_str = treeview_str & "FugoPos_JikuY_Ypos REAL ,"
        treeview_str = treeview_str & "GUID TEXT(32) ,"
        treeview_str = treeview_str & "ATT_Flag INTEGER(1) ,"
        treeview_str = treeview_str & "ATT_HVID INTEGER(8) ,"
        ' BasicTool.DevelopmentFlag.WallSideOutIn decides whether SideType_Left and SideType_Right
        ' follow Bui. The closing parenthesis moves to whichever column comes last.
        If BasicTool.DevelopmentFlag.WallSideOutIn = True Then
            treeview_str = treeview_str & "Bui INTEGER(1) ,"
            treeview_str = treeview_str & "SideType_Left INTEGER(1) ,"
            treeview_str = treeview_str & "SideType_Right INTEGER(1) )"
        Else
            treeview_str = treeview_str & "Bui INTEGER(1) )"
        End If
        Try
            _command.CommandText = treeview_str
            ' Only a negative result from ExecuteNonQuery leads to adding columns and then
            ' emptying the table. A zero or positive result leaves existing WWWHAI rows untouched.
            If _command.ExecuteNonQuery() < 0 Then
                Dim tableName As String = "WWWHAI"
                ' Exceptions from AddColumn are discarded so that the other additions and
                ' ClearTable still run.
                Try
                    AddColumn(tableName, "Bui", "INTEGER(1)")
                Catch ex As Exception

                End Try
                If BasicTool.DevelopmentFlag.WallSideOutIn = True Then
                    Try
                        AddColumn(tableName, "SideType_Left", "INTEGER(1)")
                        AddColumn(tableName, "SideType_Right", "INTEGER(1)")
                    Catch ex As Exception

                    End Try
                End If
                ' In this branch every WWWHAI row is deleted after the column additions.
                ClearTable(tableName)
            End If
        Catch ex As Exception
            ' No message is stored on failure; the caller only receives False.
            bFlag = False
        End Try

        Return bFlag
    End Function

    Private Function CreateWwwPointTable() As Boolean
        Dim treeview_str As String
        Dim bFlag As Boolean
        bFlag = True

        treeview_str = "CREATE TABLE " _
            & " IF NOT EXISTS WWWPOINT( "

        ' GID is not unique here. The primary key is the pair (GID, Sno), so one group can own
        ' many points, each with a different Sno, and LoadPointsByGid reads all of them by GID.
        treeview_str = treeview_str & "GID INTEGER(8),"
        treeview_str = treeview_str & "Sno INTEGER(2),"
        treeview_str = treeview_str & "NodeID INTEGER(8) ,"
        treeview_str = treeview_str & "Offset_X REAL ,"
        treeview_str = treeview_str & "Offset_Y REAL ,"
        treeview_str = treeview_str & "Offset_Z REAL ,"
        treeview_str = treeview_str & "AutoFlag INTEGER(1) ,"
        treeview_str = treeview_str & "Primary Key(GID,Sno))"
        Try
            _command.CommandText = treeview_str
            ' The same rule as for WWWHAI applies: a negative result empties WWWPOINT.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("WWWPOINT")
            End If
        Catch ex As Exception
            bFlag = False
        End Try

        Return bFlag
    End Function

#End Region

#Region "（木造）矢筈梁(開口付き)"

    Private Function SaveWwkHaiRecords(ByVal aryData() As FileFormat.WWKHAIxStructure) As Integer
        ' Returns 0 on success or when there is nothing to write. Otherwise it returns 10000 or an
        ' SQLite error code.
        Dim numResult As Integer = 0

        ' With AutoAccess set, the method opens the connection itself and closes it on both exit
        ' paths below.
        If AutoAccess = True Then
            Open()
        End If

        ' The table is created first so the INSERT finds WWKHAI. Its Boolean result is not
        ' checked.
        CreateWwkHaiTable()

        ' A null array, or one holding only slot 0, returns 0 after closing, without writing rows
        ' or calling UpdateJobInfo.
        If IsNothing(aryData) = True OrElse UBound(aryData) < 1 Then
            If AutoAccess = True Then
                Call Close()
            End If
            Return numResult
        End If

        Dim treeview_str As String

        ' GID is the primary key of WWKHAI, so saving a record whose GroupId already exists
        ' replaces that row instead of failing.
        treeview_str = "INSERT " _
                        & " OR REPLACE " _
                        & " INTO WWKHAI("
        treeview_str = treeview_str & "GID,"
        treeview_str = treeview_str & "WallID,"
        treeview_str = treeview_str & "Fugo,"
        treeview_str = treeview_str & "SYU,"
        treeview_str = treeview_str & "KTYP,"
        treeview_str = treeview_str & "XLL,"
        treeview_str = treeview_str & "YLL,"
        treeview_str = treeview_str & "XIT,"
        treeview_str = treeview_str & "YIT,"
        treeview_str = treeview_str & "WWW,"
        treeview_str = treeview_str & "HHH,"
        treeview_str = treeview_str & "GUID,"
        treeview_str = treeview_str & "OpenTTEK_NUM,"
        treeview_str = treeview_str & "OpenTTEK_KEI,"
        treeview_str = treeview_str & "OpenTTEK_Length,"
        treeview_str = treeview_str & "OpenYTEK_NUM,"
        treeview_str = treeview_str & "OpenYTEK_KEI,"
        treeview_str = treeview_str & "OpenYTEK_Length,"
        treeview_str = treeview_str & "OpenNTEK_NUM,"
        treeview_str = treeview_str & "OpenNTEK_KEI,"
        treeview_str = treeview_str & "OpenNTEK_Length)"

        treeview_str = treeview_str & " VALUES (  "
        treeview_str = treeview_str & "@GID,"
        treeview_str = treeview_str & "@WallID,"
        treeview_str = treeview_str & "@Fugo,"
        treeview_str = treeview_str & "@SYU,"
        treeview_str = treeview_str & "@KTYP,"
        treeview_str = treeview_str & "@XLL,"
        treeview_str = treeview_str & "@YLL,"
        treeview_str = treeview_str & "@XIT,"
        treeview_str = treeview_str & "@YIT,"
        treeview_str = treeview_str & "@WWW,"
        treeview_str = treeview_str & "@HHH,"
        treeview_str = treeview_str & "@GUID,"
        treeview_str = treeview_str & "@OpenTTEK_NUM,"
        treeview_str = treeview_str & "@OpenTTEK_KEI,"
        treeview_str = treeview_str & "@OpenTTEK_Length,"
        treeview_str = treeview_str & "@OpenYTEK_NUM,"
        treeview_str = treeview_str & "@OpenYTEK_KEI,"
        treeview_str = treeview_str & "@OpenYTEK_Length,"
        treeview_str = treeview_str & "@OpenNTEK_NUM,"
        treeview_str = treeview_str & "@OpenNTEK_KEI,"
        treeview_str = treeview_str & "@OpenNTEK_Length)"

        Try
            For i As Integer = 1 To UBound(aryData)
                ' Slot 0 is never written, and rows whose GroupId is 0 are skipped. If every row
                ' is skipped, numResult stays 0 and UpdateJobInfo still runs.
                If aryData(i).GroupId <> 0 Then
                    ' Parameters are cleared for each row so the previous row's values do not
                    ' remain on the shared command.
                    _command.Parameters.Clear()
                    ' Structure fields map to differently named columns: GroupId→GID, Type→SYU,
                    ' Category→KTYP, StartX/StartY→XLL/YLL, StartXMode/StartYMode→XIT/YIT and
                    ' Width/Height→WWW/HHH. LoadWwkHaiRecords applies the same mapping in reverse.
                    _command.Parameters.Add("@GID", DbType.Int32).Value = aryData(i).GroupId
                    _command.Parameters.Add("@WallID", DbType.Int32).Value = aryData(i).WallID
                    _command.Parameters.Add("@Fugo", DbType.String).Value = aryData(i).Fugo
                    _command.Parameters.Add("@SYU", DbType.String).Value = aryData(i).Type
                    _command.Parameters.Add("@KTYP", DbType.Int16).Value = aryData(i).Category
                    _command.Parameters.Add("@XLL", DbType.Double).Value = aryData(i).StartX
                    _command.Parameters.Add("@YLL", DbType.Double).Value = aryData(i).StartY
                    _command.Parameters.Add("@XIT", DbType.String).Value = aryData(i).StartXMode
                    _command.Parameters.Add("@YIT", DbType.String).Value = aryData(i).StartYMode
                    _command.Parameters.Add("@WWW", DbType.Double).Value = aryData(i).Width
                    _command.Parameters.Add("@HHH", DbType.Double).Value = aryData(i).Height
                    _command.Parameters.Add("@GUID", DbType.String).Value = aryData(i).GUID
                    _command.Parameters.Add("@OpenTTEK_NUM", DbType.Int16).Value = aryData(i).OpenTTEK.NUM
                    _command.Parameters.Add("@OpenTTEK_KEI", DbType.String).Value = aryData(i).OpenTTEK.KEI
                    _command.Parameters.Add("@OpenTTEK_Length", DbType.Double).Value = aryData(i).OpenTTEK.Length
                    _command.Parameters.Add("@OpenYTEK_NUM", DbType.Int16).Value = aryData(i).OpenYTEK.NUM
                    _command.Parameters.Add("@OpenYTEK_KEI", DbType.String).Value = aryData(i).OpenYTEK.KEI
                    _command.Parameters.Add("@OpenYTEK_Length", DbType.Double).Value = aryData(i).OpenYTEK.Length
                    _command.Parameters.Add("@OpenNTEK_NUM", DbType.Int16).Value = aryData(i).OpenNTEK.NUM
                    _command.Parameters.Add("@OpenNTEK_KEI", DbType.String).Value = aryData(i).OpenNTEK.KEI
                    _command.Parameters.Add("@OpenNTEK_Length", DbType.Double).Value = aryData(i).OpenNTEK.Length

                    _command.CommandText = treeview_str
                    ' numResult is overwritten for each written row, so only the last written row
                    ' decides the outcome. For example, results of 0, 10000 and 0 end as 0. A
                    ' positive row count becomes 0, a zero count becomes 10000, and a negative
                    ' count passes through unchanged.
                    numResult = _command.ExecuteNonQuery()
                    If numResult > 0 Then
                        numResult = 0
                    ElseIf numResult = 0 Then
                        numResult = 10000
                    End If
                End If
            Next i
        Catch ex As SQLiteException
            ' An exception ends the loop at the failing row. Rows written before it are not
            ' removed here.
            numResult = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            numResult = 10000
        End Try

        ' _succeeded is only ever set to False here, never back to True.
        If numResult <> 0 Then
            _succeeded = False
        End If

        ' The connection is closed before UpdateJobInfo runs.
        If AutoAccess = True Then
            Call Close()
        End If

        If numResult = 0 Then
            Call UpdateJobInfo()
        End If

        Return numResult
    End Function

    ''' <summary>
    ''' strSelect is run as given. Columns it returns that have no Case below are ignored, and
    ''' columns it leaves out keep their defaults.
    ''' </summary>
    Private Function LoadWwkHaiRecords(ByRef aryData() As FileFormat.WWKHAIxStructure, Optional ByVal strSelect As String = "Select * FROM WWKHAI") As Integer
        Dim rdData As SQLiteDataReader
        Dim numResult As Integer = 0
        '   配列の初期化
        ReDim aryData(0 To 0)
        '   レコード数の取得
        Dim intDataNum As Integer = GetRecordNumber("WWKHAI", "")
        ' An empty table returns 0 with aryData(0 To 0). LoadPointsByGid returns 10000 in the
        ' matching case, so callers here must check the array size.
        If intDataNum < 1 Then
            '   レコードが存在しない場合、エラー(0)
            Return 0
        Else
            ReDim aryData(0 To intDataNum)
            For i As Integer = 1 To intDataNum
                aryData(i) = New FileFormat.WWKHAIxStructure
            Next i
        End If

        Try
            '   全データの取得
            _command.CommandText = strSelect
            rdData = _command.ExecuteReader
            '   データの格納
            intDataNum = 1
            Do
                rdData.Read()
                If rdData.HasRows = False Then Exit Do
                '   フィールド数分（列数分）ループ
                For i As Integer = 0 To rdData.FieldCount - 1
                    If Not rdData.IsDBNull(i) Then
                        '   各レコードからデータを取得
                        Select Case rdData.GetName(i)
                            Case "GID"
                                aryData(intDataNum).GroupId = CInt(rdData.Item("GID"))
                            Case "WallID"
                                aryData(intDataNum).WallID = CInt(rdData.Item("WallID"))
                            Case "Fugo"
                                aryData(intDataNum).Fugo = CStr(rdData.Item("Fugo"))
                            Case "SYU"
                                aryData(intDataNum).Type = CStr(rdData.Item("SYU"))
                            Case "KTYP"
                                aryData(intDataNum).Category = CInt(rdData.Item("KTYP"))
                            Case "XLL"
                                aryData(intDataNum).StartX = CDbl(rdData.Item("XLL"))
                            Case "YLL"
                                aryData(intDataNum).StartY = CDbl(rdData.Item("YLL"))
                            Case "XIT"
                                aryData(intDataNum).StartXMode = CStr(rdData.Item("XIT"))
                            Case "YIT"
                                aryData(intDataNum).StartYMode = CStr(rdData.Item("YIT"))
                            Case "WWW"
                                aryData(intDataNum).Width = CDbl(rdData.Item("WWW"))
                            Case "HHH"
                                aryData(intDataNum).Height = CDbl(rdData.Item("HHH"))
                            Case "GUID"
                                aryData(intDataNum).GUID = CStr(rdData.Item("GUID"))
                            Case "OpenTTEK_NUM"
                                aryData(intDataNum).OpenTTEK.NUM = CInt(rdData.Item("OpenTTEK_NUM"))
                            Case "OpenTTEK_KEI"
                                aryData(intDataNum).OpenTTEK.KEI = CStr(rdData.Item("OpenTTEK_KEI"))
                            Case "OpenTTEK_Length"
                                aryData(intDataNum).OpenTTEK.Length = CDbl(rdData.Item("OpenTTEK_Length"))
                            Case "OpenYTEK_NUM"
                                aryData(intDataNum).OpenYTEK.NUM = CInt(rdData.Item("OpenYTEK_NUM"))
                            Case "OpenYTEK_KEI"
                                aryData(intDataNum).OpenYTEK.KEI = CStr(rdData.Item("OpenYTEK_KEI"))
                            Case "OpenYTEK_Length"
                                aryData(intDataNum).OpenYTEK.Length = CDbl(rdData.Item("OpenYTEK_Length"))
                            Case "OpenNTEK_NUM"
                                aryData(intDataNum).OpenNTEK.NUM = CInt(rdData.Item("OpenNTEK_NUM"))
                            Case "OpenNTEK_KEI"
                                aryData(intDataNum).OpenNTEK.KEI = CStr(rdData.Item("OpenNTEK_KEI"))
                            Case "OpenNTEK_Length"
                                aryData(intDataNum).OpenNTEK.Length = CDbl(rdData.Item("OpenNTEK_Length"))

                        End Select
                    End If
                Next
                '   次のデータがある場合
                intDataNum = intDataNum + 1
            Loop

            '   データ配列をデータ数分の大きさにする
            ReDim Preserve aryData(0 To intDataNum - 1)
            ' Worked example: WWKHAI holds 5 rows and strSelect matches 2. The array is allocated
            ' 0 To 5, the loop stops with intDataNum = 3, and the ReDim Preserve above trims the
            ' array to 0 To 2.
            rdData.Close()

            ' If no rows match, the trim leaves 0 To 0 and the method returns 10000.
            If intDataNum < 2 Then
                numResult = 10000
            End If
        Catch ex As SQLiteException
            numResult = ex.ErrorCode
            ' On either kind of failure the array is cut back to slot 0, so partly filled data is
            ' never returned.
            ReDim aryData(0 To 0)
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            numResult = 10000
            ReDim aryData(0 To 0)
        End Try

        Return numResult
    End Function

    ''' <summary>
    ''' Column names here must match the INSERT in SaveWwkHaiRecords and the Case names in
    ''' LoadWwkHaiRecords.
    ''' </summary>
    Private Function CreateWwkHaiTable() As Boolean
        Dim treeview_str As String
        Dim bFlag As Boolean
        bFlag = True

        treeview_str = "CREATE TABLE " _
            & " IF NOT EXISTS WWKHAI( "

        ' GID is the single primary key, so each GroupId has at most one row. This is what lets
        ' the INSERT OR REPLACE in SaveWwkHaiRecords overwrite earlier saves.
        treeview_str = treeview_str & "GID INTEGER(8) Primary Key,"
        treeview_str = treeview_str & "WallID INTEGER(8) ,"
        treeview_str = treeview_str & "Fugo TEXT(32) ,"
        treeview_str = treeview_str & "SYU TEXT(1) ,"
        treeview_str = treeview_str & "KTYP INTEGER(2) ,"
        treeview_str = treeview_str & "XLL REAL ,"
        treeview_str = treeview_str & "YLL REAL ,"
        treeview_str = treeview_str & "XIT TEXT(1) ,"
        treeview_str = treeview_str & "YIT TEXT(1) ,"
        treeview_str = treeview_str & "WWW REAL ,"
        treeview_str = treeview_str & "HHH REAL ,"
        treeview_str = treeview_str & "GUID TEXT(32) ,"
        treeview_str = treeview_str & "OpenTTEK_NUM INTEGER(3) ,"
        treeview_str = treeview_str & "OpenTTEK_KEI TEXT(3) ,"
        treeview_str = treeview_str & "OpenTTEK_Length REAL ,"
        treeview_str = treeview_str & "OpenYTEK_NUM INTEGER(3) ,"
        treeview_str = treeview_str & "OpenYTEK_KEI TEXT(3) ,"
        treeview_str = treeview_str & "OpenYTEK_Length REAL ,"
        treeview_str = treeview_str & "OpenNTEK_NUM INTEGER(3) ,"
        treeview_str = treeview_str & "OpenNTEK_KEI TEXT(3) ,"
        treeview_str = treeview_str & "OpenNTEK_Length REAL )"
        Try
            _command.CommandText = treeview_str
            ' SaveWwkHaiRecords calls this method before every save, so whenever this branch runs,
            ' all existing WWKHAI rows are deleted before the new ones are inserted.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("WWKHAI")
            End If
        Catch ex As Exception
            ' Any exception makes the method return False, but SaveWwkHaiRecords does not check
            ' that value.
            bFlag = False
        End Try

        Return bFlag
    End Function

#End Region

End Class
End Namespace
