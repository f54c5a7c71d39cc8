' Wraps a SQLite database file and a companion history file behind methods that return integer
' result codes or Boolean success instead of throwing. Open creates the main connection, binds one
' shared SQLiteCommand to it and starts a transaction. The main-database helpers reuse that
' command, so their work stays in that transaction until Close commits or rolls back according to
' _succeeded. Error codes are SQLite result codes taken from SQLiteException, or 10000 for any
' other exception, whose text is kept in _lastErrorMessage; GetErrorMsg turns a code into Japanese
' text. The history database path is derived from DBname by swapping its ending, and it has its
' own connection and command, opened by OpenHistory and released by CloseHistory.
Imports SCLib4
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database
#Region "定義"

#Region "フィールド"

#Region "外から参照できるもの（Public）"
    ''' <summary>データベースファイル名</summary>
    Public DBname As String
    ''' <summary>自動アクセス（Open/Close）フラグ</summary>
    Public AutoAccess As Boolean

    Public ArrangeFrame As String   'このファイルの配置枠
    Public ArrangeFrameNo As Integer    'このファイルの枠No.
    Public ArrangeLook As Integer   'このファイルの配置枠レーン
    Public ArrangeFlag As Boolean   '配置の有無
#End Region

#Region "外から参照できないもの（Private）"
    ''' <summary>データベースのパスワード</summary>
    Private Password As String
    ''' <summary>データソースを表す定数</summary>
    Private ConnectionStringFormat As String
    ''' <summary>接続ストリング</summary>
    Private ConnectionString As String

    ''' <summary>コネクション（SQLite）</summary>
    Private MainConnection As SQLiteConnection
    ''' <summary>コマンド（SQLite）</summary>
    Private _command As SQLiteCommand

    ''' <summary>エラーメッセージ</summary>
    Private _lastErrorMessage As String    'エラーメッセージ

    Private HistoryDbName As String   '履歴DBのフルパス
    Private HistoryConnectionString As String   '接続ストリング
    Private HistoryConnection As SQLiteConnection   'コネクション（SQLite）
    Private HistoryCommand As SQLiteCommand      'コマンド（SQLite）
    Private _succeeded As Boolean   '現在データベースが開いているかどうかのフラグ
    ''' <summary>
    ''' Filled by InitializeDefaults with one entry per item from
    ''' BasicTool.GetRebarDiameters(False); TableCount holds that number, and stays 0 with
    ''' TableNames left Nothing when there are no items.
    ''' </summary>
    Private TableNames() As String
    Private TableCount As Integer
#End Region

#End Region

#Region "定数"
    Private Const MaxIdentifierLength As Integer = 58
#End Region


#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' An empty DBfileName falls back to BasicTool.JobFile. InitializeDefaults must run before
    ''' Open, because it supplies the connection string format and the password.
    ''' </summary>
    Public Sub New(Optional ByVal DBfileName As String = "", Optional ByVal HistoryDBFilename As String = "")
        DBname = DBfileName
        If DBname = "" Then
            DBname = BasicTool.JobFile
        End If
        InitializeDefaults()
    End Sub
#End Region

#Region "GetErrorMsg"
    ''' <summary>エラーコードからエラーメッセージを返す</summary>
    Public Function GetErrorMsg(ByVal ErrCode As Integer) As String
        ' Codes 0 to 26, 100 and 101 follow the SQLite primary result codes, and 10000 is this
        ' class's own code for non-SQLite exceptions. Any code without a case keeps the default
        ' text.
        Dim msg As String = "予想せぬエラー"
        Select Case ErrCode
            Case 0
                msg = "正常"
            Case 1
                msg = "SQLエラーまたはデータベースが喪失されました"
            Case 2
                msg = "SQLite内の内部ロジックエラーです"
            Case 3
                msg = "アクセス許可の否定です"
            Case 4
                msg = "コールバック関数が中止を要求しました"
            Case 5
                msg = "データベースファイルがロックされています"
            Case 6
                msg = "データベースのテーブルがロックされています"
            Case 7
                msg = "メモリ確保（malloc()） が失敗しました"
            Case 8
                msg = "読み取り専用データベースに書き込みを試行しました"
            Case 9
                msg = "sqlite_interrupt()による操作が終了しました"
            Case 10
                msg = "ディスクI/Oエラーの発生しました"
            Case 11
                msg = "不正なデータベースのディスクイメージです"
            Case 12
                msg = "sqlite_file_control()内のオペコードが不明です"
            Case 13
                msg = "データベースがいっぱいのため挿入に失敗しました"
            Case 14
                msg = "データベースファイルが開けません"
            Case 15
                msg = "データベースロックプロトコルエラーです"
            Case 16
                msg = "データベースが空です"
            Case 17
                msg = "データベースのスキーマが変更されています"
            Case 18
                msg = "文字列またはBLOBのサイズが制限を超えています"
            Case 19
                msg = "違反のため強制終了しました"
            Case 20
                msg = "データ型の不一致です"
            Case 21
                msg = "不正確なライブラリの使用法です"
            Case 22
                msg = "ホストがサポートしていないOS機能の使用です"
            Case 23
                msg = "不許可です"
            Case 24
                msg = "補助データベースのフォーマットエラーです"
            Case 25
                msg = "sqlite_bindの第2引数が範囲外です"
            Case 26
                msg = "データベースファイルではないファイルを開きました"
            Case 100
                msg = "Sqlite_step()は別の行を準備しています"
            Case 101
                msg = "sqlite_step()は実行済みです"
            Case 10000
                ' _lastErrorMessage is overwritten by each failing call and is not cleared on
                ' success, so this shows the most recent non-SQLite failure, which may not be the
                ' one that produced the code being looked up.
                If _lastErrorMessage = String.Empty Then
                    msg = "Sqlite以外のエラー（関数の引数が不適当など）"
                Else
                    msg = _lastErrorMessage
                End If
        End Select
        Return msg
    End Function
#End Region

#Region "OpenHistory"
    ''' <summary>履歴DBを開く</summary>
    Public Function OpenHistory() As Integer
        Dim result As Integer = 0
        Try
            ' When DBname has six characters or fewer, BuildHistoryFilename leaves HistoryDbName
            ' as it was, so the connection is built from whatever path it held before.
            BuildHistoryFilename()
            HistoryConnectionString = String.Format(ConnectionStringFormat, HistoryDbName, Password)
            HistoryConnection = New SQLiteConnection(HistoryConnectionString)
            HistoryConnection.Open()
            HistoryCommand = New SQLiteCommand(HistoryConnection)
            ' The flag is shared with the main connection, so a successful history open also makes
            ' Close commit rather than roll back.
            _succeeded = True
        Catch ex As SQLiteException
            ' ErrorCode is the SQLite result code, which GetErrorMsg can turn into text.
            result = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            result = 10000
        End Try
        Return result
    End Function
#End Region

#Region "CloseHistory"
    ''' <summary>履歴DBを閉じる</summary>
    Public Function CloseHistory() As Integer
        Dim result As Integer = 0
        Try
            ' If OpenHistory never created a connection, this throws a NullReferenceException, and
            ' the failure is reported as 10000.
            If HistoryConnection.State = ConnectionState.Open Then
                HistoryConnection.Close()
            End If
        Catch ex As SQLiteException
            result = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            result = 10000
        End Try
        ' Disposal sits in its own Try with an empty Catch, so it is attempted even when closing
        ' failed, and any error from it is ignored.
        Try
            HistoryCommand.Dispose()
        Catch ex3 As Exception
        End Try
        Return result
    End Function
#End Region

#Region "Open"
    ''' <summary>データベースを開き、トランザクションを開始する</summary>
    Public Function Open() As Integer
        Dim result As Integer = 0
        Try
            ' Returns at once when the connection is already open, so nested calls keep the
            ' current connection and transaction instead of starting another.
            If MainConnection IsNot Nothing AndAlso MainConnection.State = ConnectionState.Open Then
                Return 0
            End If
            ConnectionString = String.Format(ConnectionStringFormat, DBname, Password)
            MainConnection = New SQLiteConnection(ConnectionString)
            MainConnection.Open()
            _command = New SQLiteCommand() With {.Connection = MainConnection}
            ' Every command run through _command after this belongs to this transaction. Nothing
            ' reaches the file until Close commits it, or until VACUUM commits it early.
            _command.Transaction = MainConnection.BeginTransaction()
            _succeeded = True
        Catch ex As SQLiteException
            result = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            result = 10000
        End Try
        Return result
    End Function
#End Region

#Region "Close"
    ''' <summary>トランザクションを終了し、データベースを閉じる</summary>
    Public Function Close() As Integer
        Dim result As Integer = 0
        Try
            ' Needs Open to have run; while MainConnection is still Nothing, the failure is
            ' reported as 10000.
            If MainConnection.State = ConnectionState.Open Then
                ' _succeeded picks commit or rollback; Open and OpenHistory set it to True.
                If _succeeded Then
                    _command.Transaction.Commit()
                Else
                    _command.Transaction.Rollback()
                End If
                MainConnection.Close()
            End If
        Catch ex As SQLiteException
            result = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            result = 10000
        End Try
        Try
            _command.Dispose()
        Catch ex3 As Exception
        End Try
        Return result
    End Function
#End Region

#Region "VACUUM"
    ''' <summary>データベースを最適化する</summary>
    Public Function VACUUM() As Integer
        Dim result As Integer = 0
        ' This is set outside the Try, so calling VACUUM before Open throws to the caller instead
        ' of returning a code.
        _command.CommandText = "VACUUM"
        Try
            ' SQLite refuses VACUUM inside a transaction, so pending work is committed first and
            ' the command is detached from it. This makes earlier changes permanent and out of
            ' reach of any later rollback.
            _command.Transaction.Commit()
            _command.Transaction = Nothing
            _command.ExecuteNonQuery()
        Catch ex As SQLiteException
            result = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            result = 10000
        End Try
        ' A new transaction is begun only when the commit succeeded and the transaction was
        ' cleared; if the commit threw, Transaction still holds the old object.
        If _command.Transaction Is Nothing Then BeginTransaction()
        Return result
    End Function
#End Region

#Region "InitializeDefaults"
    ''' <summary>初期値を設定する</summary>
    Private Sub InitializeDefaults()
        Password = "<password>"
        ' {0} takes the file path and {1} the password. Open fills it with DBname and OpenHistory
        ' with HistoryDbName, so both databases use the same password.
        ConnectionStringFormat = "data source={0};password={1}"
        AutoAccess = True
        _lastErrorMessage = String.Empty
        ' idx starts at -1 so the first item lands at index 0 and TableCount ends as the number of
        ' items.
        Dim idx As Integer = -1
        For Each item As String In BasicTool.GetRebarDiameters(False)
            idx = idx + 1
            ' ReDim Preserve copies the array for each item, growing it one slot at a time.
            ReDim Preserve TableNames(idx)
            TableNames(idx) = item
        Next
        TableCount = idx + 1
    End Sub
#End Region

#Region "プロパティ"
#Region "BuildHistoryFilename"
    'DBname（フルパス）から<履歴DB>のフルパスを設定するPrivate関数
    Private Sub BuildHistoryFilename()
        ' Drops the last six characters and appends the history ending; for example, job.sirDB
        ' becomes job.sirHS.
        Dim prmLenTmp As Integer = DBname.Length - 6
        ' The second test holds whenever the first does, so in effect only names longer than six
        ' characters are handled; shorter names leave HistoryDbName unchanged.
        If prmLenTmp > 0 And prmLenTmp <= DBname.Length Then
            Dim TmpStr As String = Left(DBname, prmLenTmp)
            HistoryDbName = TmpStr & ".sirHS"
        End If
    End Sub
#End Region
#Region "BuildSystemFilename"
    '指定されたDBnameから<システムDB>のフルパスを返すPrivate関数
    Private Function BuildSystemFilename(ByVal prmDBname As String) As String
        ' Returns an empty string when prmDBname has six characters or fewer. Otherwise the last
        ' six characters are replaced; for example, job.sirDB becomes job.sirSys.
        BuildSystemFilename = ""
        Dim prmLenTmp As Integer = prmDBname.Length - 6
        If prmLenTmp > 0 And prmLenTmp <= prmDBname.Length Then
            Dim TmpStr As String = Left(prmDBname, prmLenTmp)
            BuildSystemFilename = TmpStr & ".sirSys"
        End If
    End Function
#End Region

#Region "BuildDataFilename"
    '指定されたDBnameから<作業用DB>のフルパスを返すPrivate関数
    Private Function BuildDataFilename(ByVal prmDBname As String) As String
        BuildDataFilename = ""
        ' Seven characters are cut here, matching a seven-character ending such as .sirSys, so
        ' job.sirSys becomes job.sirDB. Names of seven characters or fewer give an empty string.
        Dim prmLenTmp As Integer = prmDBname.Length - 7
        If prmLenTmp > 0 And prmLenTmp <= prmDBname.Length Then
            Dim TmpStr As String = Left(prmDBname, prmLenTmp)
            BuildDataFilename = TmpStr & ".sirDB"
        End If
    End Function
#End Region

#Region "BeginTransaction"
    ''' <summary>トランザクションを開始する</summary>
    Private Function BeginTransaction() As Integer
        BeginTransaction = 0
        Try
            ' Needs an open MainConnection; otherwise the failure comes back as 10000. VACUUM uses
            ' this to resume transactional work after its commit.
            _command.Transaction = MainConnection.BeginTransaction()
        Catch ex As SQLiteException
            BeginTransaction = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            BeginTransaction = 10000
        End Try
    End Function
#End Region


#Region "CommitTransaction"
    ''' <summary>トランザクションをコミットする</summary>
    Private Function CommitTransaction() As Integer
        CommitTransaction = 0
        Try
            ' Returns 0, the SQLite result code or 10000, under the same convention as Open.
            _command.Transaction.Commit()
        Catch ex As SQLiteException
            CommitTransaction = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            CommitTransaction = 10000
        End Try
    End Function
#End Region


#Region "RollbackTransaction"
    Private Function RollbackTransaction() As Integer
        ''' <summary>トランザクションをロールバックする</summary>
        RollbackTransaction = 0
        Try
            _command.Transaction.Rollback()
        Catch ex As SQLiteException
            RollbackTransaction = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            RollbackTransaction = 10000
        End Try
    End Function
#End Region

#Region "DisposeConnection"
    Private Sub DisposeConnection()
        ' Throws when Open has never created a connection, since no check for Nothing is made.
        MainConnection.Dispose()
    End Sub
#End Region

#Region "DropTable"
    Friend Function DropTable(ByVal tmpTBLname As String) As Boolean
        Dim bRet As Boolean = True
        ' The result of Open is ignored; if it fails, the command use below throws and the method
        ' returns False. When the connection was already open, Open returns early, but the Close
        ' below still commits and closes it.
        If AutoAccess Then Open()
        Dim tmpQuerySQL As String
        ' The table name is joined in unquoted, so it must already be a valid SQLite identifier.
        tmpQuerySQL = "DROP TABLE " & tmpTBLname
        Try
            _command.CommandText = tmpQuerySQL
            ' A row count other than 0 is treated as failure.
            If Not _command.ExecuteNonQuery() = 0 Then bRet = False
            ' VACUUM commits the current transaction, so the drop and any earlier pending changes
            ' become permanent here, even when AutoAccess is False.
            If VACUUM() <> 0 Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try
        If AutoAccess Then Close()
        Return bRet
    End Function
#End Region

#Region "ClearTable"
    Private Function ClearTable(ByVal tmpTBLname As String) As Boolean
        Dim bRet As Boolean = True
        Dim tmpQuerySQL As String
        ' Runs inside the transaction started by Open; unlike DropTable, it does not open or close
        ' the database itself.
        tmpQuerySQL = "DELETE FROM  " & tmpTBLname
        Try
            _command.CommandText = tmpQuerySQL
            ' The result counts deleted rows, so clearing a table that is already empty returns
            ' False even though the statement succeeded.
            If _command.ExecuteNonQuery <= 0 Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
#End Region
#Region "RenameTable"
    Private Function RenameTable(ByVal tmpTBLname As String, ByVal NewTblName As String) As Boolean
        Dim bRet As Boolean = True
        Dim tmpQuerySQL As String
        tmpQuerySQL = "ALTER TABLE " & tmpTBLname & " RENAME TO " & NewTblName
        Try
            _command.CommandText = tmpQuerySQL
            ' Success means ExecuteNonQuery reported 0 changed rows; an exception, such as a
            ' missing table or a name already in use, gives False.
            If Not _command.ExecuteNonQuery() = 0 Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
#End Region
#Region "DeleteRows"
    Private Function DeleteRows(ByVal tmpTBLname As String, ByVal whereTerms As String) As Boolean
        Dim bRet As Boolean = True
        Dim tmpQuerySQL As String
        ' whereTerms is inserted as raw SQL after WHERE, for example id = 3, so quoting any values
        ' is the caller's job.
        tmpQuerySQL = "DELETE FROM  " & tmpTBLname & " WHERE " & whereTerms
        Try
            _command.CommandText = tmpQuerySQL
            ' Returns False when no row matched, as well as on error.
            If _command.ExecuteNonQuery <= 0 Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
#End Region

#Region "UpdateRows"
    Private Function UpdateRows(ByVal tmpTBLname As String, ByVal setInfo As String, ByVal wheretermsInfo As String) As Boolean
        Dim bRet As Boolean = True
        Dim tmpQuerySQL As String
        ' setInfo and wheretermsInfo are raw SQL fragments, for example qty = 2 and id = 5. A
        ' match count of 0 returns False.
        tmpQuerySQL = "UPDATE  " & tmpTBLname & " SET " & setInfo & " WHERE " & wheretermsInfo
        Try
            _command.CommandText = tmpQuerySQL
            If _command.ExecuteNonQuery <= 0 Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
#End Region
#Region "AddColumn"
    Private Function AddColumn(ByVal tmpTBLname As String, ByVal ColumnName As String, ByVal dataTpye As String) As Boolean
        Dim bRet As Boolean = True
        Dim tmpQuerySQL As String
        ' dataTpye is appended as the column type text, for example INTEGER.
        tmpQuerySQL = "ALTER TABLE " & tmpTBLname & " ADD " & ColumnName & "  " & dataTpye
        Try
            _command.CommandText = tmpQuerySQL
            If _command.ExecuteNonQuery <> 0 Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
#End Region

#Region "ExecuteCommand"
    Private Function ExecuteCommand(ByVal SQL As String) As Boolean
        Dim bRet As Boolean = True
        Try
            _command.CommandText = SQL
            ' Returns True only when ExecuteNonQuery returns 0. A statement that changes rows,
            ' such as an INSERT of one row that returns 1, reports False.
            If _command.ExecuteNonQuery <> 0 Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
#End Region

#Region "RenameColumn"
    Private Function RenameColumn(ByVal tmpTBLname As String, ByVal OldColumnName As String, ByVal NewColumnName As String) As Boolean
        'カラム名の変更
        Dim bRet As Boolean = True
        ' ALTER TABLE テーブル名 RENAME COLUMN 旧カラム名 TO 新カラム名;
        Dim tmpQuerySQL As String
        tmpQuerySQL = "ALTER TABLE " & tmpTBLname & " RENAME COLUMN " & OldColumnName & " TO  " & NewColumnName
        Try
            _command.CommandText = tmpQuerySQL
            ' As with the other schema helpers, 0 changed rows means success.
            If _command.ExecuteNonQuery <> 0 Then bRet = False
        Catch ex As Exception
            bRet = False
        End Try
        Return bRet
    End Function
#End Region
#Region "ColumnExists - テーブルにカラムが存在するかどうか返す関数"
    Private Function ColumnExists(ByVal tmpTBLname As String, ByVal ColumnName As String) As Boolean
        Dim bRet As Boolean = False
        Dim tmpQuerySQL As String
        tmpQuerySQL = "PRAGMA table_info('" & tmpTBLname & "');"
        ' Any error is swallowed and reported as False, the same answer as a missing column.
        Try
            _command.CommandText = tmpQuerySQL
            Dim rr As SQLiteDataReader = _command.ExecuteReader()
            Do
                If Not rr.Read() Then Exit Do
                ' Each field of the row is visited, and only the field headed name is compared
                ' against ColumnName.
                For cn As Integer = 0 To rr.FieldCount - 1
                    If Not rr.IsDBNull(cn) Then
                        Dim tmpName As String = rr.GetName(cn)
                        If tmpName = "name" Then
                            If CStr(rr("name")) = ColumnName Then
                                bRet = True
                                ' Exit Do leaves both loops at the first match; the reader is
                                ' still closed below.
                                Exit Do
                            End If
                        End If
                    End If
                Next
            Loop
            rr.Close()
        Catch ex As Exception
        End Try
        Return bRet
    End Function
#End Region
#Region "ExecuteReader"
    Private Function ExecuteReader(ByVal tmpQuerySQL As String) As SQLiteDataReader
        Try
            _command.CommandText = tmpQuerySQL
            ' On failure Nothing is returned, so callers must check for it before reading.
            ExecuteReader = _command.ExecuteReader()
        Catch ex As Exception
            ExecuteReader = Nothing
        End Try
    End Function
#End Region

#Region "GetRecordNumber"
    ''' <summary>レコード数を返す関数</summary>
    ''' <param name="tblName">テーブル名</param>
    ''' <param name="whereinfo">（オプション）Where句</param>
    ''' <returns>レコード数</returns>
    Public Function GetRecordNumber(ByVal tblName As String, Optional ByVal whereinfo As String = "") As Integer
        Dim tmpQuerySQL As String
        ' whereinfo is appended directly after the table name with no space or WHERE added, so it
        ' must carry its own, for example " WHERE id > 3".
        If whereinfo = "" Then
            tmpQuerySQL = "SELECT COUNT(*) FROM " & tblName
        Else
            tmpQuerySQL = "SELECT COUNT(*) FROM " & tblName & whereinfo
        End If
        Dim RCountInTbl As Integer
        Try
            ' It uses _command without calling Open, so Open must have run. Checking sqlite_master
            ' first makes a missing table give 0 rather than an SQL error; a 0 from this check is
            ' returned as it is.
            _command.CommandText = "SELECT COUNT(*) FROM sqlite_master WHERE TYPE='table' AND name='" & tblName & "'"

            RCountInTbl = CType(_command.ExecuteScalar, Integer)

            If RCountInTbl > 0 Then
                _command.CommandText = tmpQuerySQL
                RCountInTbl = CType(_command.ExecuteScalar, Integer)
            End If
            GetRecordNumber = RCountInTbl

        Catch ex As Exception
            ' Any error, including a WHERE fragment that does not parse, also gives 0, so 0 cannot
            ' tell an empty table from a failure.
            GetRecordNumber = 0
        End Try
    End Function
#End Region

#Region "GetHistoryRecordNumber"
    Private Function GetHistoryRecordNumber(ByVal TmpTBLname As String, Optional ByVal whereinfo As String = "") As Integer
        GetHistoryRecordNumber = 0
        ' The existence check runs outside the Try, so if OpenHistory has not run or this query
        ' fails, the exception reaches the caller; only the count below is guarded.
        Dim tmpQuerySQL As String = "SELECT COUNT(*) FROM sqlite_master where type='table' AND  name='" & TmpTBLname & "'"
        HistoryCommand.CommandText = tmpQuerySQL
        Dim RCountInTbl As Integer = CType(HistoryCommand.ExecuteScalar, Integer)
        If RCountInTbl <= 0 Then
            GetHistoryRecordNumber = 0
            Exit Function
        End If
        ' whereinfo follows the same rule as in GetRecordNumber: it needs its own leading space
        ' and WHERE.
        If whereinfo = "" Then
            tmpQuerySQL = "SELECT COUNT(*) FROM " & TmpTBLname
        Else
            tmpQuerySQL = "SELECT COUNT(*) FROM " & TmpTBLname & whereinfo
        End If
        Try
            HistoryCommand.CommandText = tmpQuerySQL
            RCountInTbl = CType(HistoryCommand.ExecuteScalar, Integer)
        Catch ex As Exception
            RCountInTbl = 0
        End Try
        GetHistoryRecordNumber = RCountInTbl
    End Function
#End Region
#End Region

End Class
End Namespace
