' Reads and writes heading selection list data and slab cover rows between SQLite tables and
' 1-based arrays of FileFormat structures, inside the partial Database class. Each public method
' picks a table name, may redirect DBname to the system table file, opens the connection when
' AutoAccess is set, then queries or inserts rows, moving values between columns and structure
' fields by column name, and closes before returning 0 or an error code. A control row holds a
' TableId, and 13 sub-lists are stored under that id. ReadEstMojiListAll and ReadEstMojiList load
' those sub-lists through LoadEstMojiListItems, and WriteEstMojiListAll writes them back with
' matching Insert calls keyed by row position. Failures set _succeeded to False, and failed
' heading list reads fall back to DefaultDataSet defaults.
Imports System.Data.SQLite
Imports SCData
Imports SCLib

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' EstDanGListSlabKaburiテーブル（スラブかぶり）をメモリに読み込む
    ''' </summary>
    ''' <param name="Flag">読み込み条件1-8(KIND)</param>
    ''' <param name="rdata">読み込んだデータ(EstDanGListSlabKaburix型）</param>
    ''' <returns>エラーコード(0-正常終了)</returns>
    Public Function ReadDanGListSlab(Flag As Integer, ByRef rdata() As FileFormat.EstDanGListSlabKaburixStructure) As Integer

        Dim myState As Integer
        Dim sql As String, where As String = ""
        Dim sql_where As String = ""
        Dim I As Integer, ii As Integer
        Dim myreader As SQLiteDataReader = Nothing
        Dim args As String
        Dim TableName As String = "EstDanGListSlabKaburi"
        ' The array is 1-based: rows are stored from index 1 upward and index 0 stays unused, so
        ' an empty result leaves a single-element array.
        ReDim rdata(0)

        ' Open and Close happen here only when AutoAccess is set; otherwise the connection is used
        ' as the caller left it.
        If AutoAccess Then Open()

        sql = "SELECT * FROM " & TableName

        ' Flag 1-8 selects one KIND code. Any other value leaves where empty, so no WHERE clause
        ' is added and every row of the table is read. For example, Flag = 3 gives " WHERE
        ' KIND='FGG'".
        Select Case Flag
            Case 1
                where = "GGG"
            Case 2
                where = "CGG"
            Case 3
                where = "FGG"
            Case 4
                where = "CFG"
            Case 5
                where = "BBB"
            Case 6
                where = "CBB"
            Case 7
                where = "FBB"
            Case 8
                where = "CFB"
        End Select
        If where <> "" Then
            sql_where = " WHERE KIND='" & where & "'"
        End If

        'レコード数取得
        I = GetRecordNumber(TableName, sql_where)
        ' The count sizes the array before reading. With no matching rows the function exits with
        ' its default return value 0, so an empty table counts as success and _succeeded is left
        ' alone.
        If I < 1 Then
            myState = 0
            If AutoAccess Then Close()
            Exit Function
        Else
            ReDim rdata(I)
            ' Each slot gets a fresh structure, so fields whose column is NULL keep the
            ' structure's default values.
            For ii = 1 To I : rdata(ii) = New FileFormat.EstDanGListSlabKaburixStructure : Next
        End If

        If where <> "" Then
            ' The same filter used for the count is appended, so the read targets the rows that
            ' were counted.
            sql &= sql_where
        End If
        'SQL文の設定
        With _command
            Try
                .CommandText = sql
                myreader = .ExecuteReader()
                'データのセット
                I = 1
                Do
                    Call myreader.Read()
                    If Not myreader.HasRows Then Exit Do
                    ' Columns are matched by name rather than position, so column order does not
                    ' matter, unlisted columns are ignored and NULL columns are skipped.
                    For ii = 0 To myreader.FieldCount - 1
                        If Not myreader.IsDBNull(ii) Then
                            args = myreader.GetName(ii)
                            Select Case args
                                Case "KIND"
                                    rdata(I).KIND = CStr(myreader("KIND"))
                                Case "OrderNo"
                                    rdata(I).OrderNo = CInt(myreader("OrderNo"))
                                Case "Fugo"
                                    rdata(I).Fugo = CStr(myreader("Fugo"))
                                Case "Kai"
                                    rdata(I).Kai = CInt(myreader("Kai"))
                                Case "SlabAtuL"
                                    rdata(I).SlabAtuL = CDbl(myreader("SlabAtuL"))
                                Case "SlabAtuR"
                                    rdata(I).SlabAtuR = CDbl(myreader("SlabAtuR"))
                                Case "SlabLevelL"
                                    rdata(I).SlabLevelL = CDbl(myreader("SlabLevelL"))
                                Case "SlabLevelR"
                                    rdata(I).SlabLevelR = CDbl(myreader("SlabLevelR"))
                                Case "TeibanAtuL"
                                    rdata(I).TeibanAtuL = CDbl(myreader("TeibanAtuL"))
                                Case "TeibanAtuR"
                                    rdata(I).TeibanAtuR = CDbl(myreader("TeibanAtuR"))
                                Case "TeibanLevelL"
                                    rdata(I).TeibanLevelL = CDbl(myreader("TeibanLevelL"))
                                Case "TeibanLevelR"
                                    rdata(I).TeibanLevelR = CDbl(myreader("TeibanLevelR"))
                                Case "StpKaburiU"
                                    rdata(I).StpKaburiU = CDbl(myreader("StpKaburiU"))
                                Case "StpKaburiD"
                                    rdata(I).StpKaburiD = CDbl(myreader("StpKaburiD"))
                                Case "StpKaburiL"
                                    rdata(I).StpKaburiL = CDbl(myreader("StpKaburiL"))
                                Case "StpKaburiR"
                                    rdata(I).StpKaburiR = CDbl(myreader("StpKaburiR"))

                            End Select

                        End If

                    Next
                    I += 1
                Loop
                If I < 2 Then
                    myState = 10000
                End If
                'Close
                myreader.Close()

            Catch myException As SQLiteException
                'Set error
                myState = myException.ErrorCode

            Catch ex As Exception
                ' Non-SQLite errors keep their message in _lastErrorMessage and map to the general
                ' code 10000, while SQLite errors return the exception's ErrorCode.
                _lastErrorMessage = ex.Message
                myState = 10000
                'Set error
            Finally
                ' Closes the reader when an exception skipped the close inside Try.
                If myreader IsNot Nothing AndAlso Not myreader.IsClosed Then myreader.Close()
            End Try

        End With

        ' Only failure changes _succeeded; success here does not reset it to True.
        If myState <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()
        Return myState
    End Function

    ''' <summary>
    ''' 見出し選択リスト作成テーブル
    ''' </summary>
    ''' <param name="EstMojiListCtrl">EstMojiListCtrlxStructure型 </param>
    ''' <param name="SystemFlag">True=SystemRDBから読み込む</param>
    ''' <returns>エラーコード(0-正常終了)</returns>
    Public Function ReadEstMojiListAll(ByRef EstMojiListCtrl() As FileFormat.EstMojiListCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer
        Dim I As Integer, ii As Integer
        Dim myState As Integer
        Dim sql As String
        Dim myreader As SQLiteDataReader = Nothing
        Dim args As String
        Dim TableName As String
        ' Defaults are built up front because both the empty-table path and the failure path
        ' return them in place of database data.
        Dim DefData() As FileFormat.EstMojiListCtrlxStructure = DefaultDataSet.SetDefaultEstMojiList()


        ReDim EstMojiListCtrl(0)
        ' SystemFlag chooses between the system table TblEstMojiListCtrl and the per-file table
        ' EstMojiListCtrl, which are read with the same column names.
        If SystemFlag = True Then
            TableName = "TblEstMojiListCtrl"
        Else
            TableName = "EstMojiListCtrl"
        End If
        'テーブル存在チェックはしない

        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            ' For system reads, a DBname that is empty or lacks .sirSys is replaced by
            ' BasicTool.TableFile. This must happen before Open so the connection targets that
            ' file, and the new DBname stays set after the call.
            DBname = BasicTool.TableFile
        End If

        'Open
        If AutoAccess Then Open()

        'レコード数取得
        I = GetRecordNumber(TableName, "")
        If I < 1 Then
            'Close
            If AutoAccess Then Close()

            ' An empty control table is not an error: the defaults are returned with code 0.
            EstMojiListCtrl = DefData
            Return 0
        Else
            ReDim EstMojiListCtrl(I)
            For ii = 1 To I
                EstMojiListCtrl(ii) = New FileFormat.EstMojiListCtrlxStructure
            Next
        End If

        sql = "Select * FROM " & TableName
        'SQL文の設定
        With _command
            Try
                .CommandText = sql
                myreader = .ExecuteReader()
                'DBからの読込み
                I = 0
                Do
                    Call myreader.Read()
                    If Not myreader.HasRows Then Exit Do
                    I += 1
                    For ii = 0 To myreader.FieldCount - 1
                        If Not myreader.IsDBNull(ii) Then
                            args = myreader.GetName(ii)
                            Select Case args
                                Case "TblID"
                                    ' The TblID column feeds TableId, which later selects the
                                    ' sub-lists for this entry.
                                    EstMojiListCtrl(I).TableId = CInt(myreader("TblID"))
                                Case "TableName"
                                    EstMojiListCtrl(I).TableName = CStr(myreader("TableName"))
                                Case "UseFlag"
                                    EstMojiListCtrl(I).UseFlag = CStr(myreader("UseFlag"))
                                Case "TableVersion"
                                    EstMojiListCtrl(I).TableVersion = CInt(myreader("TableVersion"))
                                Case Else
                            End Select
                        End If
                    Next
                Loop
                'Close
                myreader.Close()

                ' No row read despite a positive count is treated as failure.
                If I = 0 Then
                    myState = 10000
                Else
                    'レコード数だけ繰り返し
                    myState = 0
                    ' Sub-lists load entry by entry. Once one returns nonzero, the guard skips all
                    ' later entries and that code becomes the result.
                    For ii = 1 To I
                        If myState = 0 Then myState = LoadEstMojiListItems(EstMojiListCtrl(ii).TableId, EstMojiListCtrl(ii), SystemFlag)

                    Next
                End If

            Catch myException As SQLiteException
                'Set error
                myState = myException.ErrorCode

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                myState = 10000
                'Set error
            Finally
                If myreader IsNot Nothing AndAlso Not myreader.IsClosed Then myreader.Close()
            End Try
        End With

        If myState <> 0 Then
            ' On failure the whole array, including entries that loaded fine, is replaced by the
            ' defaults.
            EstMojiListCtrl = DefData
            _succeeded = False
        End If

        'Close
        If AutoAccess Then Close()
        Return myState

    End Function

    ''' <summary>
    ''' 見出し選択リストデータをメモリに読こみ
    ''' </summary>
    ''' <param name="EstMojiList">EstMojiList構造体</param>
    ''' <returns>エラーコード(0:正常終了)</returns>
    Public Function ReadEstMojiList(ByRef EstMojiList As FileFormat.EstMojiListCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer
        Dim ii As Integer
        Dim myState As Integer
        Dim sql As String
        Dim myreader As SQLiteDataReader = Nothing
        Dim args As String
        Dim TableName As String
        Dim tblID As Integer = 0
        Dim tblVersion As Integer = 0
        Dim ExistFlag As Boolean = False
        ' Only DefData(1), the first default entry, is used, and only on failure.
        Dim DefData() As FileFormat.EstMojiListCtrlxStructure = DefaultDataSet.SetDefaultEstMojiList()

        If SystemFlag = True Then
            TableName = "TblEstMojiListCtrl"
        Else
            TableName = "EstMojiListCtrl"
        End If
        'テーブル存在チェックはしない

        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            ' This is the same redirect as in ReadEstMojiListAll: system reads use
            ' BasicTool.TableFile unless DBname already names a .sirSys file.
            DBname = BasicTool.TableFile
        End If
        'Open
        If AutoAccess Then Open()

        sql = "Select * FROM " & TableName
        ' Only rows with UseFlag='1' qualify, and only the first of them is read; further active
        ' rows are ignored.
        sql += " WHERE UseFlag='1'"

        'SQL文の設定
        With _command
            Try
                .CommandText = sql
                myreader = .ExecuteReader()
                'DBからの読込み
                myreader.Read()
                If myreader.HasRows Then
                    For ii = 0 To myreader.FieldCount - 1
                        If Not myreader.IsDBNull(ii) Then
                            args = myreader.GetName(ii)
                            Select Case args
                                Case "TblID"
                                    tblID = CInt(myreader("TblID"))
                                Case "TableVersion"
                                    tblVersion = CInt(myreader("TableVersion"))
                                Case Else
                            End Select
                        End If
                    Next
                    ' TableId and TableVersion come from that row; a NULL TblID leaves tblID at 0.
                    EstMojiList.TableId = tblID
                    EstMojiList.TableVersion = tblVersion
                    ExistFlag = True
                End If
                myreader.Close()

                ' No active row, or an id of 0, gives 10000, so sub-lists are loaded only for a
                ' nonzero id.
                If Not ExistFlag Or tblID = 0 Then
                    myState = 10000
                Else
                    myState = LoadEstMojiListItems(tblID, EstMojiList, SystemFlag)
                End If

            Catch myException As SQLiteException
                'Set error
                myState = myException.ErrorCode

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                myState = 10000
                'Set error
            Finally
                If myreader IsNot Nothing AndAlso Not myreader.IsClosed Then myreader.Close()
            End Try
        End With

        If myState <> 0 Then
            ' On failure the caller's entry is overwritten with the first default entry, so a
            ' partly loaded entry is discarded.
            EstMojiList = DefData(1)
            _succeeded = False
        End If

        'Close
        If AutoAccess Then Close()
        Return myState

    End Function

    ''' <summary>
    ''' Loads the 13 lists of one control entry stored under TableId. It stops at the first
    ''' failing load and returns its code.
    ''' </summary>
    Private Function LoadEstMojiListItems(TableId As Integer, EstMojiList As FileFormat.EstMojiListCtrlxStructure, SystemFlag As Boolean) As Integer
        Dim myState As Integer
        ' The 13 loads run in the same order as the Insert calls in WriteEstMojiListAll, all under
        ' the same TableId.
        myState = LoadEstMojiListCommon(TableId, EstMojiList.Common, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListHariPosName(TableId, EstMojiList.HariPosName, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListTekkinName(TableId, EstMojiList.TekName, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListCCC(TableId, EstMojiList.ListCCC, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListGGG(TableId, EstMojiList.ListGGG, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListBRA(TableId, EstMojiList.ListBRA, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListWWW(TableId, EstMojiList.ListWWW, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListBWW(TableId, EstMojiList.ListBWW, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListSSS(TableId, EstMojiList.ListSSS, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListKUI(TableId, EstMojiList.ListKUI, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListKUS(TableId, EstMojiList.ListKUS, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListCJJ(TableId, EstMojiList.ListCJJ, SystemFlag)
        If myState = 0 Then myState = LoadEstMojiListGJJ(TableId, EstMojiList.ListGJJ, SystemFlag)
        Return myState
    End Function

    ''' <summary>
    ''' 見出し選択リスト作成データを書く(ALL)
    ''' </summary>
    ''' <param name="EstMojiListCtrl">見出し選択リスト作成リスト</param>
    ''' <param name="SystemFlag">True=Systemファイル書き込み</param>
    ''' <returns>エラーコード(0-正常終了)</returns>
    Public Function WriteEstMojiListAll(ByRef EstMojiListCtrl() As FileFormat.EstMojiListCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer
        Dim i As Integer
        Dim myState As Integer = 0
        Dim sql As String
        Dim TableName As String
        If SystemFlag = True Then
            TableName = "TblEstMojiListCtrl"
        Else
            TableName = "EstMojiListCtrl"
        End If
        If SystemFlag = True AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            ' As in the read methods, system writes go to BasicTool.TableFile unless DBname
            ' already names a .sirSys file, and this is set before Open.
            DBname = BasicTool.TableFile
        End If

        'Open
        If AutoAccess Then Open()

        ' Nothing, or an array holding only index 0, means there is nothing to write. The method
        ' returns 0 without ensuring tables or calling WriteSystemInfo.
        If EstMojiListCtrl Is Nothing = True OrElse UBound(EstMojiListCtrl) < 1 Then
            'Close
            If AutoAccess Then Close()

            Return myState
        End If

        ' Tables are ensured before inserting. This method itself only inserts and issues no
        ' DELETE.
        Call EnsureTables(SystemFlag)

        'インサート処理
        sql = "INSERT INTO " & TableName & "("
        ' Named parameters carry the values, so text goes in without quoting and one command text
        ' serves every row.
        sql &= "TblID,"
        sql &= "TableName,"
        sql &= "UseFlag,"
        sql &= "TableVersion)"

        sql &= " VALUES (  "

        sql &= "@TblID,"
        sql &= "@TableName,"
        sql &= "@UseFlag,"
        sql &= "@TableVersion)"

        'SQL文の設定
        With _command
            Try
                For i = 1 To UBound(EstMojiListCtrl)
                    .Parameters.Clear()
                    ' TblID is written as the array position i, not the entry's TableId, so ids
                    ' are renumbered 1..n on each write. For example, entries holding TableId 4
                    ' and 7 are stored as 1 and 2.
                    .Parameters.Add("@TblID", DbType.Int16).Value = i
                    .Parameters.Add("@TableName", DbType.String).Value = EstMojiListCtrl(i).TableName
                    .Parameters.Add("@UseFlag", DbType.String).Value = EstMojiListCtrl(i).UseFlag
                    ' TableVersion is always written as 2, whatever the entry holds.
                    .Parameters.Add("@TableVersion", DbType.Int16).Value = 2
                    .CommandText = sql
                    myState = .ExecuteNonQuery()
                    ' ExecuteNonQuery returns the affected row count, and a positive count becomes
                    ' success code 0.
                    If myState > 0 Then myState = 0

                    ' Each sub-list is stored under the same i as its control row, which is the id
                    ' LoadEstMojiListItems later reads by TableId.
                    If myState = 0 Then myState = InsertEstMojiListCommon(i, EstMojiListCtrl(i).Common, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListHariPosName(i, EstMojiListCtrl(i).HariPosName, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListTekkinName(i, EstMojiListCtrl(i).TekName, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListCCC(i, EstMojiListCtrl(i).ListCCC, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListGGG(i, EstMojiListCtrl(i).ListGGG, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListBRA(i, EstMojiListCtrl(i).ListBRA, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListWWW(i, EstMojiListCtrl(i).ListWWW, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListBWW(i, EstMojiListCtrl(i).ListBWW, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListSSS(i, EstMojiListCtrl(i).ListSSS, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListKUI(i, EstMojiListCtrl(i).ListKUI, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListKUS(i, EstMojiListCtrl(i).ListKUS, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListCJJ(i, EstMojiListCtrl(i).ListCJJ, SystemFlag)
                    If myState = 0 Then myState = InsertEstMojiListGJJ(i, EstMojiListCtrl(i).ListGJJ, SystemFlag)
                    ' The first failing insert ends the loop, and its code is returned.
                    If myState <> 0 Then Exit For

                Next

            Catch myException As SQLiteException
                'Set error
                myState = myException.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                myState = 10000
                'Set error
            End Try
        End With

        If myState <> 0 Then
            _succeeded = False
        End If

        'Close
        If AutoAccess Then Close()

        ' WriteSystemInfo runs after the close whether or not the inserts succeeded, but it is not
        ' reached on the early return for an empty array.
        Call WriteSystemInfo(SystemFlag)


        Return myState

    End Function

End Class
End Namespace
