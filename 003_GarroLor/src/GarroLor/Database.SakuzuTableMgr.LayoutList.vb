' Reads and writes a drawing-management table and a nested layout list in SQLite, all through the
' shared _command of the Database partial class. On the write side, WriteSakuzuTableMgr picks the
' system or project table and calls EnsureTable to create or migrate it. It then inserts one row
' per element of a 1-based array. On the read side, ReadLayoutList loads layouts, LoadZumenList
' loads each layout's drawings, and LoadFugoDataList and LoadKaiData load each drawing's data.
' Each level counts its rows with GetRecordNumber, sizes a 1-based array, fills it, closes its
' reader and only then starts the next level's queries. Every method returns 0 on success, a
' SQLite error code or 10000, and on failure clears _succeeded, opening and closing the connection
' itself when AutoAccess is set.
Option Explicit On

Imports GarroLor.FileFormat
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
    '基本属性------------------------------------------------
    '内部変数

    '-----------------------------------------------------------------------------------------
    '   
    '   見積時図面管理テーブルの書き込み
    '   
    '   SakuzuTableMgr         : 見積時図面管理テーブル
    '   SystemFlag        : True:システムDBに保存
    '
    Public Function WriteSakuzuTableMgr(SakuzuTableMgr() As SakuzuTableMgrxStructure, Optional SystemFlag As Boolean = False) As Integer
        '   テーブルの作成
        '-------------------------------------------------------
        '   見積時図面管理テーブルの作成
        '       システムの図面テンプレート管理テーブルに"TblSakuzuTableMgr", プロジェクトDBに"SakuzuTableMgr"を作成
        '
        Dim SqureStr As String      ' SQLリクエスト文
        Dim ErrorCode As Integer
        Dim UseTableName As String

        ' ErrorCode ends as 0 on success, the SQLite error code when SQLite throws, or 10000 for a
        ' zero-row insert or any other exception.
        ErrorCode = 0
        ' The system DB and the project DB use different table names for the same layout;
        ' EnsureTable repeats this choice, so both places must change together.
        If SystemFlag Then
            UseTableName = "TblSakuzuTableMgr"
        Else
            UseTableName = "SakuzuTableMgr"
        End If
        ' For a system write, DBname is redirected to BasicTool.TableFile when it is empty or not
        ' a .sirSys file; the member keeps this value after the call.
        If SystemFlag AndAlso (DBname = "" Or DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If
        '   データ内容
        '       SakuzuTableMgr              見積時図面管理テーブルデータ
        If AutoAccess Then Open()

        '   ファイルの書き込み
        If SakuzuTableMgr Is Nothing OrElse UBound(SakuzuTableMgr) < 1 Then
            '       SakuzuTableMgr の所有数が0の場合、終了
            If AutoAccess Then Close()
            ' Arrays here are 1-based with slot 0 unused, so UBound < 1 means no data; the method
            ' returns 0 without creating the table or writing system info.
            WriteSakuzuTableMgr = ErrorCode
            Exit Function
        End If

        '   見積時図面管理テーブル
        '       テーブルの作成
        Call EnsureTable(SystemFlag)

        '       データの追加
        SqureStr = "INSERT INTO " & UseTableName & "("
        ' The column list below and the parameter list that follows must stay in the same order
        ' and count, 17 columns in all, matching the CREATE TABLE in EnsureTable.
        SqureStr &= "ID,"
        SqureStr &= "TableVersion,"
        SqureStr &= "MgrTableName,"
        SqureStr &= "Comment,"
        SqureStr &= "UseFlag,"
        'ver.2
        SqureStr &= "UseNameEstMoji,"
        SqureStr &= "UseNameEstTmark,"
        SqureStr &= "UseNameEstDanList,"
        SqureStr &= "UseNameEstMojiList,"
        SqureStr &= "UseNameEstKozo,"
        SqureStr &= "UseNameEstSeko,"
        SqureStr &= "UseNameEstSekoTag,"
        SqureStr &= "UseNameEstOutDxf,"
        SqureStr &= "UseNameEstOutDracad,"
        SqureStr &= "UseNameEstOutJwcad,"
        SqureStr &= "UseNameScadSakuzuTable,"
        SqureStr &= "NewJobSakuzuTableName)"
        SqureStr &= " VALUES (  "
        SqureStr &= "@ID,"
        SqureStr &= "@TableVersion,"
        SqureStr &= "@MgrTableName,"
        SqureStr &= "@Comment,"
        SqureStr &= "@UseFlag,"
        'ver.2
        SqureStr &= "@UseNameEstMoji,"
        SqureStr &= "@UseNameEstTmark,"
        SqureStr &= "@UseNameEstDanList,"
        SqureStr &= "@UseNameEstMojiList,"
        SqureStr &= "@UseNameEstKozo,"
        SqureStr &= "@UseNameEstSeko,"
        SqureStr &= "@UseNameEstSekoTag,"
        SqureStr &= "@UseNameEstOutDxf,"
        SqureStr &= "@UseNameEstOutDracad,"
        SqureStr &= "@UseNameEstOutJwcad,"
        SqureStr &= "@UseNameScadSakuzuTable,"
        SqureStr &= "@NewJobSakuzuTableName)"

        Try
            ' One INSERT per element, and the ID is the array index, so element 1 becomes ID 1.
            ' Because ID is the primary key, an insert whose ID already exists in the table fails,
            ' and the SQLiteException's code is returned.
            For i As Integer = 1 To UBound(SakuzuTableMgr)

                ' The same _command object serves every query in this class, so the previous row's
                ' parameters must be cleared before new ones are added.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                ' TableVersion is always written as 2 whatever the input holds; EnsureTable reads
                ' this value back from an active row to decide whether to migrate.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = 2
                _command.Parameters.Add("@MgrTableName", DbType.String).Value = SakuzuTableMgr(i).MgrTableName
                _command.Parameters.Add("@Comment", DbType.String).Value = SakuzuTableMgr(i).Comment
                ' UseFlag is stored as text; EnsureTable reads the version only from a row whose
                ' UseFlag is '1'.
                _command.Parameters.Add("@UseFlag", DbType.String).Value = SakuzuTableMgr(i).UseFlag
                'ver.2
                _command.Parameters.Add("@UseNameEstMoji", DbType.String).Value = SakuzuTableMgr(i).UseNameEstMoji
                _command.Parameters.Add("@UseNameEstTmark", DbType.String).Value = SakuzuTableMgr(i).UseNameEstTmark
                _command.Parameters.Add("@UseNameEstDanList", DbType.String).Value = SakuzuTableMgr(i).UseNameEstDanList
                _command.Parameters.Add("@UseNameEstMojiList", DbType.String).Value = SakuzuTableMgr(i).UseNameEstMojiList
                _command.Parameters.Add("@UseNameEstKozo", DbType.String).Value = SakuzuTableMgr(i).UseNameEstKozo
                _command.Parameters.Add("@UseNameEstSeko", DbType.String).Value = SakuzuTableMgr(i).UseNameEstSeko
                _command.Parameters.Add("@UseNameEstSekoTag", DbType.String).Value = SakuzuTableMgr(i).UseNameEstSekoTag
                _command.Parameters.Add("@UseNameEstOutDxf", DbType.String).Value = SakuzuTableMgr(i).UseNameEstOutDxf
                _command.Parameters.Add("@UseNameEstOutDracad", DbType.String).Value = SakuzuTableMgr(i).UseNameEstOutDracad
                _command.Parameters.Add("@UseNameEstOutJwcad", DbType.String).Value = SakuzuTableMgr(i).UseNameEstOutJwcad
                _command.Parameters.Add("@UseNameScadSakuzuTable", DbType.String).Value = SakuzuTableMgr(i).UseNameScadSakuzuTable
                _command.Parameters.Add("@NewJobSakuzuTableName", DbType.String).Value = SakuzuTableMgr(i).NewJobSakuzuTableName

                _command.CommandText = SqureStr
                ' ExecuteNonQuery returns the number of affected rows. A result of 1 maps to 0
                ' (success) and 0 maps to 10000; any other value is left as the code.
                ErrorCode = _command.ExecuteNonQuery()
                If ErrorCode > 0 Then
                    ErrorCode = 0
                ElseIf ErrorCode = 0 Then
                    ErrorCode = 10000
                End If
            Next
        Catch ex As SQLiteException
            ' The SQLite error code is passed back unchanged, so callers can tell it apart from
            ' the generic 10000.
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try
        ' _succeeded is only ever set to False by these methods, never back to True.
        If ErrorCode <> 0 Then _succeeded = False

        If AutoAccess Then Close()

        If ErrorCode = 0 Then
            ' System info is written only after a fully successful write, after the connection has
            ' been closed, and with the same SystemFlag.
            WriteSystemInfo(SystemFlag)
        End If

        WriteSakuzuTableMgr = ErrorCode
    End Function
    '-----------------------------------------------------------------------------------------
    '   
    '   データベース内のテーブル作成
    '   
    '   SystemFlag        : True:システムDBに保存
    '
    '   Return  False:エラー
    '
    Private Function EnsureTable(SystemFlag As Boolean) As Boolean
        '   テーブルの作成
        '-------------------------------------------------------
        '   見積時図面管理テーブルの作成
        '       システムの図面テンプレート管理テーブルに"TblSakuzuTableMgr", プロジェクトDBに"SakuzuTableMgr"を作成
        '
        Dim SQstr As String      ' SQLリクエスト文
        Dim UseTableName As String
        Dim ReadVersion As Integer
        Dim SyokiFlag As Boolean

        ' The result is True unless the create or migrate step throws; a failing version probe
        ' does not make it False. WriteSakuzuTableMgr discards the result.
        EnsureTable = True
        If SystemFlag Then
            UseTableName = "TblSakuzuTableMgr"
        Else
            UseTableName = "SakuzuTableMgr"
        End If

        ' IF NOT EXISTS keeps an existing table with its old data and columns, which is why an
        ' older table needs the AddColumn step below.
        SQstr = "CREATE TABLE  If Not EXISTS " & UseTableName & "( "
        SQstr &= "ID Integer(4) Primary Key ,"
        SQstr &= "TableVersion Integer(4) ,"
        SQstr &= "MgrTableName TEXT(50) ,"
        SQstr &= "Comment TEXT(100) ,"
        SQstr &= "UseFlag TEXT(1) ,"
        'ver.2
        SQstr &= "UseNameEstMoji TEXT(50) ,"
        SQstr &= "UseNameEstTmark TEXT(50) ,"
        SQstr &= "UseNameEstDanList TEXT(50) ,"
        SQstr &= "UseNameEstMojiList TEXT(50) ,"
        SQstr &= "UseNameEstKozo TEXT(50) ,"
        SQstr &= "UseNameEstSeko TEXT(50) ,"
        SQstr &= "UseNameEstSekoTag TEXT(50) ,"
        SQstr &= "UseNameEstOutDxf TEXT(50) ,"
        SQstr &= "UseNameEstOutDracad TEXT(50) ,"
        SQstr &= "UseNameEstOutJwcad TEXT(50) ,"
        SQstr &= "UseNameScadSakuzuTable TEXT(50) ,"
        SQstr &= "NewJobSakuzuTableName TEXT(50) )"

        '       テーブルのバージョンを調べる
        ReadVersion = 2
        ' SyokiFlag records whether an active row (UseFlag '1') was found, i.e. whether any
        ' version evidence exists.
        SyokiFlag = False
        Try
            Dim SqlStr As String
            ' This probe runs before the CREATE. On a new database the table does not exist yet,
            ' so the SELECT throws and the catch below handles it.
            SqlStr = "Select * FROM " & UseTableName
            SqlStr &= " WHERE UseFlag='1'"
            _command.CommandText = SqlStr
            Dim reader As SQLiteDataReader = _command.ExecuteReader()
            ReadVersion = 0
            ' Only the first returned row is inspected. If its TableVersion column is null,
            ' ReadVersion stays 0.
            reader.Read()
            If reader.HasRows = True Then
                For kk As Integer = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(kk) Then
                        Dim upperCaseItemname As String = reader.GetName(kk)
                        If upperCaseItemname = "TableVersion" Then
                            ReadVersion = reader.Item("TableVersion")
                            Exit For
                        End If
                    End If
                Next
                SyokiFlag = True
            End If
            reader.Close()
        Catch ex As Exception
            ' A failed probe leaves SyokiFlag False, so the line below resets the version to 2
            ' anyway.
            ReadVersion = 0     '作成のみ
        End Try

        ' With no active row there is no version to compare, so the table is treated as current
        ' and no column is added. For example, an active row holding TableVersion 1 gives
        ' ReadVersion 1 and qualifies for the migration.
        If SyokiFlag = False Then ReadVersion = 2

        Try
            _command.CommandText = SQstr
            ' ClearTable and the migration run only when the CREATE reports a negative count. The
            ' table is emptied before the column is added.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable(UseTableName)
                If ReadVersion < 2 Then
                    ' Only NewJobSakuzuTableName is added for a table older than version 2; no
                    ' other column is added here.
                    Call AddColumn(UseTableName, "NewJobSakuzuTableName", "TEXT(50)")
                End If
            End If
        Catch ex As Exception
            EnsureTable = False
        End Try
    End Function
    '-----------------------------------------------------------------------------------------
    '   新規図面レイアウト一覧表の読み込み
    '   
    '   LayoutListdata()        :   レイアウト一覧表
    '   レイアウト一覧表の読み込み
    '
    '   return      : 0:正常 それ以外:エラーコード
    '
    Public Function ReadLayoutList(ByRef LayoutListdata() As LayoutListxStructure) As Integer
        Dim SelectStr As String
        Dim reader As SQLiteDataReader = Nothing
        Dim ErrorCode As Integer
        ErrorCode = 0

        Dim layoutID() As Integer       'レイアウトのID

        Dim iCount As Integer
        ' On the empty path the caller gets an array holding only the unused slot 0, never
        ' Nothing.
        ReDim LayoutListdata(0)
        If AutoAccess Then Open()

        '   図面テーブルの読み込み
        '-------------------------------------------------------
        '   レイアウト数の取得
        iCount = GetRecordNumber("LayoutList", "")
        ' An empty or missing layout count is treated as success (0), not as an error.
        If iCount < 1 Then
            '読み込みデータなし
            If AutoAccess Then Close()
            ReadLayoutList = 0
            Exit Function
        End If
        ' Example: a count of 3 gives slots 0..3, and the rows fill slots 1..3.
        ReDim LayoutListdata(iCount)
        ' layoutID is a parallel array of each row's ID, kept because it is the key for the
        ' ZumenList rows loaded later; the mapping below does not store ID in
        ' LayoutListxStructure.
        ReDim layoutID(iCount)

        ' Each slot gets a new instance before the reader assigns fields into it.
        For i As Integer = 1 To iCount
            LayoutListdata(i) = New LayoutListxStructure
        Next
        '   レイアウト一覧表の読み込み
        SelectStr = "Select * FROM LayoutList"
        Try
            _command.CommandText = SelectStr
            reader = _command.ExecuteReader()
            ' iCount now serves as the 1-based write position; after n rows have been read it
            ' holds n+1.
            iCount = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do

                For kk As Integer = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(kk) Then
                        Dim i As Integer = 0
                        Dim upperCaseItemname As String = reader.GetName(kk)
                        ' Columns are matched by exact name. Unrecognised columns and null values
                        ' are skipped, so those fields keep the defaults of the new instance.
                        Select Case upperCaseItemname
                        Case "ID"
                            layoutID(iCount) = reader.Item("ID")
                        Case "LayoutName"
                            LayoutListdata(iCount).LayoutName = reader.Item("LayoutName")
                        Case "PaperSizeType"
                            LayoutListdata(iCount).PaperSizeType = reader.Item("PaperSizeType")
                        Case "PaperLandscape"
                            LayoutListdata(iCount).PaperLandscape = reader.Item("PaperLandscape")
                        Case "PaperSizeW"
                            LayoutListdata(iCount).PaperSizeW = reader.Item("PaperSizeW")
                        Case "PaperSizeH"
                            LayoutListdata(iCount).PaperSizeH = reader.Item("PaperSizeH")
                        Case "ZumenCount"
                            ' ZumenCount presizes ZumenList. Its upper bound only decides whether
                            ' drawings are loaded, because LoadZumenList resizes the array from
                            ' the actual row count. Example: ZumenCount 0 gives UBound 0, so no
                            ' drawing load runs.
                            i = reader.Item("ZumenCount")
                            ReDim LayoutListdata(iCount).ZumenList(i)
                        Case "TableVersion"
                            LayoutListdata(iCount).TableVersion = reader.Item("TableVersion")
                        End Select
                    End If
                Next kk
                iCount += 1
            Loop
            ' Reading n rows leaves iCount at n+1, so a value below 2 means no row was read even
            ' though the count was positive; this is reported as 10000.
            If iCount < 2 Then ErrorCode = 10000
            reader.Close()
            ' The loop covers only the filled slots 1..iCount-1, each paired with its ID in
            ' layoutID.
            For i As Integer = 1 To iCount - 1
                If UBound(LayoutListdata(i).ZumenList) > 0 Then
                    ' A failing call sets ErrorCode, and the child loads run only after the
                    ' layout reader is closed.
                    Dim zumenCode As Integer = LoadZumenList(layoutID(i), LayoutListdata(i).ZumenList)
                    ' A later failing layout overwrites an earlier layout's code, so the returned
                    ' code comes from the last failure.
                    If zumenCode <> 0 Then ErrorCode = zumenCode
                End If
            Next
        Catch ex As SQLiteException
            ' When the row count grew after GetRecordNumber, the extra row's index runs past the
            ' arrays, and the exception is reported through the catches here.
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        Finally
            ' This closes the reader only when an exception interrupted the loop; on the normal
            ' path it was closed before the child loads.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        If ErrorCode <> 0 Then _succeeded = False
        ' When AutoAccess is set, the connection opened at the start is closed on both the success
        ' and the error paths.
        If AutoAccess Then Close()

        ReadLayoutList = ErrorCode
    End Function
    '-----------------------------------------------------------------------------------------
    '   新規図面レイアウト一覧表　レイアウト内容テーブルの読み込み
    '   LayoutID        : 指定レイアウト番号
    '   ZumenList       : 一覧データ内容
    '   レイアウト一覧表の読み込み
    '
    '   return      : 0:正常 それ以外:エラーコード
    '
    Private Function LoadZumenList(LayoutID As Integer, ByRef ZumenList() As LayoutListxStructure.ZumenListxStructure) As Integer
        Dim SelectStr As String
        Dim reader As SQLiteDataReader = Nothing
        Dim ErrorCode As Integer
        ErrorCode = 0

        Dim iCount As Integer
        ' The array is passed ByRef and resized here, so the presize from ZumenCount is replaced
        ' by the actual number of rows.
        ReDim ZumenList(0)
        If AutoAccess Then Open()

        '   図面テーブルの読み込み
        '-------------------------------------------------------
        '   図面数の取得
        iCount = GetRecordNumber("ZumenList", " WHERE ID=" & LayoutID)
        ' A layout without drawings returns 0, leaving only slot 0 in the array.
        If iCount <= 0 Then
            ReDim ZumenList(0)
            LoadZumenList = 0
            Exit Function
        End If
        ReDim ZumenList(iCount)
        ' Zno is a parallel array of each drawing's ZumenNo. It is the second key, together with
        ' LayoutID, for the FugoData and KaiData queries.
        Dim Zno(iCount) As Integer
        For i As Integer = 1 To iCount
            ZumenList(i) = New LayoutListxStructure.ZumenListxStructure
        Next
        '   レイアウト一覧表の読み込み
        SelectStr = "Select * FROM ZumenList"
        ' This is the same ID filter as the count query above, so the array size and the rows read
        ' agree unless the table changes in between.
        SelectStr &= " WHERE ID=" & LayoutID
        Try
            _command.CommandText = SelectStr
            reader = _command.ExecuteReader()
            iCount = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do

                For kk As Integer = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(kk) Then
                        Dim i As Integer = 0
                        Dim j As Integer = 0
                        Dim upperCaseItemname As String = reader.GetName(kk)
                        Select Case upperCaseItemname
                        Case "ZumenNo"
                            Zno(iCount) = reader.Item("ZumenNo")
                        Case "ZumenKind"
                            ZumenList(iCount).ZumenKind = reader.Item("ZumenKind")
                        Case "Ztitle"
                            ZumenList(iCount).Ztitle = reader.Item("Ztitle")
                        Case "Zxo"
                            ' The stored column names differ from the field names: Zxo and Zyo map
                            ' to ViewOriginX and ViewOriginY, and Kai1 and Kai2 map to StoryFrom
                            ' and StoryTo.
                            ZumenList(iCount).ViewOriginX = reader.Item("Zxo")
                        Case "Zyo"
                            ZumenList(iCount).ViewOriginY = reader.Item("Zyo")
                        Case "ZWidth"
                            ZumenList(iCount).ZWidth = reader.Item("ZWidth")
                        Case "ZHeight"
                            ZumenList(iCount).ZHeight = reader.Item("ZHeight")
                        Case "Fugo1"
                            ZumenList(iCount).Fugo1 = reader.Item("Fugo1")
                        Case "Fugo2"
                            ZumenList(iCount).Fugo2 = reader.Item("Fugo2")
                        Case "CantiFlag"
                            ZumenList(iCount).CantiFlag = reader.Item("CantiFlag")
                        Case "Kai1"
                            ZumenList(iCount).StoryFrom = reader.Item("Kai1")
                        Case "Kai2"
                            ZumenList(iCount).StoryTo = reader.Item("Kai2")
                        Case "FugoDataCount"
                            ' FugoDataCount and KaiDataCount presize the nested arrays; their
                            ' upper bounds decide whether the nested loads below run.
                            i = reader.Item("FugoDataCount")
                            ReDim ZumenList(iCount).FugoData(i)
                        Case "KaiDataCount"
                            j = reader.Item("KaiDataCount")
                            ReDim ZumenList(iCount).KaiData(j)
                        Case "TableVersion"
                            ZumenList(iCount).TableVersion = reader.Item("TableVersion")
                        End Select
                    End If
                Next kk
                iCount += 1
            Loop
            ' The same rule as in ReadLayoutList applies: n rows read leaves iCount at n+1, and no
            ' rows gives 10000.
            If iCount < 2 Then ErrorCode = 10000
            reader.Close()
            ' The nested loads use _command for new queries, so they run only after this reader is
            ' closed.
            For i As Integer = 1 To iCount - 1
                '   記号データの読み込み
                If UBound(ZumenList(i).FugoData) > 0 Then
                    ' The Kai load below runs after this call; only a failing load sets ErrorCode.
                    Dim fugoCode As Integer = LoadFugoDataList(LayoutID, Zno(i), ZumenList(i).FugoData)
                    If fugoCode <> 0 Then ErrorCode = fugoCode
                End If
                '   加筆データの読み込み
                If UBound(ZumenList(i).KaiData) > 0 Then
                    ' A nonzero code replaces ErrorCode, so when both loads fail, the Kai
                    ' failure's code is the one returned.
                    Dim kaiCode As Integer = LoadKaiData(LayoutID, Zno(i), ZumenList(i).KaiData)
                    If kaiCode <> 0 Then ErrorCode = kaiCode
                End If
            Next
        Catch ex As SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        Finally
            ' This closes the reader when an exception cut the read loop short.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        If ErrorCode <> 0 Then _succeeded = False
        ' ErrorCode is a nonzero code from this method or from a nested load. Either one clears
        ' _succeeded before the return.
        If AutoAccess Then Close()

        LoadZumenList = ErrorCode
    End Function
    '-----------------------------------------------------------------------------------------
    '   図面レイアウトの記号データの読み込み
    '   LayoutID            : 指定レイアウト番号
    '   ZumenNo             : 図面No
    '   FugoData()          : 図面記号データ
    '
    '   return      : 0:正常 それ以外:エラーコード
    '
    Private Function LoadFugoDataList(LayoutID As Integer, ZumenNo As Integer, ByRef FugoData() As LayoutListxStructure.ZumenListxStructure.FugoDataxStructure) As Integer
        Dim SelectStr As String
        Dim reader As SQLiteDataReader = Nothing
        Dim ErrorCode As Integer
        ErrorCode = 0

        Dim iCount As Integer
        ' The caller's array, presized from FugoDataCount, is replaced with one sized by the
        ' actual matching rows.
        ReDim FugoData(0)
        If AutoAccess Then Open()

        '   図面テーブルの読み込み
        '-------------------------------------------------------
        '   記号数の取得
        iCount = GetRecordNumber("FugoData", " WHERE ID=" & LayoutID & " AND ZumenNo=" & ZumenNo)
        ' A drawing without data rows returns 0, leaving the array with only slot 0.
        If iCount <= 0 Then
            ReDim FugoData(0)
            LoadFugoDataList = 0
            Exit Function
        End If
        ReDim FugoData(iCount)
        For i As Integer = 1 To iCount
            FugoData(i) = New LayoutListxStructure.ZumenListxStructure.FugoDataxStructure
        Next
        '   記号データの読み込み
        SelectStr = "Select * FROM FugoData"
        ' Rows are selected by two keys, the layout ID and the drawing number. Both are Integers
        ' concatenated into the SQL, and they match the count query above.
        SelectStr &= " WHERE ID=" & LayoutID & " AND ZumenNo=" & ZumenNo
        Try
            _command.CommandText = SelectStr
            reader = _command.ExecuteReader()
            iCount = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do

                For kk As Integer = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(kk) Then
                        Dim upperCaseItemname As String = reader.GetName(kk)
                        Select upperCaseItemname
                        Case "Fugo"
                            ' Columns are matched by exact name. Null or unlisted columns leave
                            ' the new instance's defaults in place.
                            FugoData(iCount).Fugo = reader.Item("Fugo")
                        Case "WakuWidth"
                            FugoData(iCount).WakuWidth = reader.Item("WakuWidth")
                        Case "isCanti"
                            FugoData(iCount).isCanti = reader.Item("isCanti")
                        Case "TableVersion"
                            FugoData(iCount).TableVersion = reader.Item("TableVersion")
                        End Select
                    End If
                Next kk
                iCount += 1
            Loop
            ' Reading n rows leaves iCount at n+1; when none was read, 10000 is returned even
            ' though the count was positive.
            If iCount < 2 Then ErrorCode = 10000
            reader.Close()
        Catch ex As SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        Finally
            ' This closes the reader when an exception interrupted the loop.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        If ErrorCode <> 0 Then _succeeded = False
        If AutoAccess Then Close()

        ' This is the deepest level of the read cascade: it starts no further loads and hands its
        ' code back to LoadZumenList.
        LoadFugoDataList = ErrorCode
    End Function

End Class
End Namespace
