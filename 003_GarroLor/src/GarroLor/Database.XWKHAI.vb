Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "構造躯体(線)"

    ''' <summary>
    ''' 構造躯体(線情報)テーブル作成
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateXwwHaiTable() As Boolean

        ' The whole CREATE statement is built as one string and run once; it receives no
        ' parameters, and every column name and type is fixed text.
        Dim xSQL As String
        Dim xRtn As Boolean

        'コマンドを設定する文字列を作成
        xRtn = True
        ' CREATE TABLE IF NOT EXISTS leaves an existing XWWHAI untouched. Columns defined here
        ' later reach an older file only through the AddColumn calls further down.
        xSQL = "CREATE TABLE  If Not EXISTS XWWHAI( "
        ' SQLite ignores the size written in types such as INTEGER(8) or TEXT(32). The numbers do
        ' not limit what a column stores, and only the type name sets its affinity.
        xSQL = xSQL & "GID INTEGER(8) Primary Key ,"
        xSQL = xSQL & "BHID INTEGER(8) ,"
        xSQL = xSQL & "THID INTEGER(8) ,"
        xSQL = xSQL & "WFugo TEXT(32) ,"
        xSQL = xSQL & "Corner INTEGER(2) ,"
        xSQL = xSQL & "Fks_LW REAL ,"
        xSQL = xSQL & "Fks_RW REAL ,"
        xSQL = xSQL & "FugoPos_FuseU_Flag TEXT(1) ,"
        xSQL = xSQL & "FugoPos_FuseU_Xpos REAL ,"
        xSQL = xSQL & "FugoPos_FuseU_Ypos REAL ,"
        xSQL = xSQL & "FugoPos_FuseD_Flag TEXT(1) ,"
        xSQL = xSQL & "FugoPos_FuseD_Xpos REAL ,"
        xSQL = xSQL & "FugoPos_FuseD_Ypos REAL ,"
        xSQL = xSQL & "FugoPos_JikuX_Flag TEXT(1) ,"
        xSQL = xSQL & "FugoPos_JikuX_Xpos REAL ,"
        xSQL = xSQL & "FugoPos_JikuX_Ypos REAL ,"
        xSQL = xSQL & "FugoPos_JikuY_Flag TEXT(1) ,"
        xSQL = xSQL & "FugoPos_JikuY_Xpos REAL ,"
        xSQL = xSQL & "FugoPos_JikuY_Ypos REAL ,"
        xSQL = xSQL & "GUID TEXT(32) ,"
        ' BasicTool.DevelopmentFlag.WallSideOutIn decides how the statement ends. When it is set,
        ' the last columns are Bui, SideType_Left and SideType_Right; otherwise Bui alone. The
        ' closing parenthesis sits on whichever line comes last, so a new column has to go above
        ' this If or be added to both branches.
        If BasicTool.DevelopmentFlag.WallSideOutIn Then
            xSQL = xSQL & "Bui INTEGER(1) ,"
            xSQL = xSQL & "SideType_Left INTEGER(1) ,"
            xSQL = xSQL & "SideType_Right INTEGER(1) )"
        Else
            xSQL = xSQL & "Bui INTEGER(1) )"
        End If
        '「XWWHAI」テーブルが存在しない場合は作成する
        Try
            ' _command is the class's shared command object. Setting CommandText here replaces
            ' whatever another method left in it.
            _command.CommandText = xSQL
            ' The upgrade branch runs only when ExecuteNonQuery returns a negative value. Each
            ' AddColumn failure is swallowed, so a column that already exists does not stop the
            ' rest.
            If _command.ExecuteNonQuery() < 0 Then
                'テーブル作成失敗？
                Dim xTName As String
                ' The same table name is passed to both AddColumn and ClearTable below.
                xTName = "XWWHAI"
                '追加フィールド
                Try
                    'テーブル定義変更
                    AddColumn(xTName, "Bui", "INTEGER(1)")
                Catch xException As Exception
                End Try

                ' The flag that chose the columns in the CREATE statement also decides whether an
                ' existing table gets the two side columns. With the flag off, an old table never
                ' receives them.
                If BasicTool.DevelopmentFlag.WallSideOutIn Then
                    ' Both columns share one Try, so a failure on SideType_Left skips
                    ' SideType_Right.
                    Try
                        'テーブル定義変更
                        AddColumn(xTName, "SideType_Left", "INTEGER(1)")
                        AddColumn(xTName, "SideType_Right", "INTEGER(1)")
                    Catch xException As Exception
                    End Try
                End If

                ' ClearTable runs after the columns are added, on every pass through this branch.
                ClearTable(xTName)
            End If
        Catch ex As Exception
            ' An exception from the CREATE statement or from ClearTable ends here, and the method
            ' reports False. AddColumn failures never get this far, because the inner Try blocks
            ' swallow them.
            xRtn = False
        End Try

        ' True means only that no exception escaped the steps above. It does not show whether the
        ' table was newly made or already existed.
        Return xRtn
    End Function

    ''' <summary>
    ''' 構造躯体(point情報)テーブル作成
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateXwwPointTable() As Boolean

        Dim xSQL As String
        Dim xRtn As Boolean

        'コマンドを設定する文字列を作成
        xRtn = True
        ' GID and Sno together form the key, so each line holds one row per Sno, and a second row
        ' with the same pair is rejected.
        xSQL = "CREATE TABLE  IF NOT EXISTS XWWPOINT( "
        ' GID has no REFERENCES clause, so SQLite does not check its value against any other
        ' table.
        xSQL = xSQL & "GID INTEGER(8),"
        xSQL = xSQL & "Sno INTEGER(2),"
        xSQL = xSQL & "NodeID INTEGER(8) ,"
        xSQL = xSQL & "Offset_X REAL ,"
        xSQL = xSQL & "Offset_Y REAL ,"
        xSQL = xSQL & "Offset_Z REAL ,"
        ' AutoFlag is declared INTEGER(1), but SQLite ignores the size, so any integer fits.
        xSQL = xSQL & "AutoFlag INTEGER(1) ,"
        xSQL = xSQL & "Primary Key(GID,Sno))"

        '「XWWPOINT」テーブルが存在しない場合は作成する
        Try
            _command.CommandText = xSQL
            ' This follows the XWWHAI pattern, but there are no extra columns to add here, so this
            ' branch only clears the table.
            If _command.ExecuteNonQuery() < 0 Then
                'テーブル作成失敗？
                ClearTable("XWWPOINT")
            End If
        Catch ex As Exception
            ' As with XWWHAI, False means only that an exception was raised while creating or
            ' clearing the table.
            xRtn = False
        End Try

        Return xRtn
    End Function

#End Region

#Region "開口"

    ''' <summary>
    ''' 開口情報をDBに書き込む
    ''' </summary>
    ''' <returns></returns>
    Private Function SaveXwkHaiRecords(ByVal xKHAI() As FileFormat.XWKHAIxStructure) As Integer

        ' Returns 0 on success, 10000 when a row was not written or on a general error, or the
        ' SQLiteException ErrorCode.
        Dim xErr As Integer
        ' xSQL is built once, before the loop, and the same statement text is reused for every
        ' record.
        Dim xSQL As String
        Dim i As Integer

        ' Starting at 0 means the two early returns below, for Nothing or for an array with no
        ' records past index 0, report success without writing anything.
        xErr = 0

        ' With AutoAccess set, this method opens the connection itself and closes it on every
        ' return path. Without it, the caller must already hold an open connection.
        If AutoAccess Then
            Open()
        End If
        'テーブルなければ作る
        CreateXwkHaiTable()

        ' The table is created before this check, and CreateXwkHaiTable's result is not examined,
        ' so even a call with Nothing can leave an empty XWKHAI table behind.
        If xKHAI Is Nothing Then
            If AutoAccess Then
                Close()
            End If
            Return xErr
        End If

        ' Element 0 is never written. Records start at index 1, so UBound 3 writes elements 1 to
        ' 3, and UBound 0 writes nothing.
        If UBound(xKHAI) < 1 Then
            If AutoAccess Then
                Close()
            End If
            Return xErr
        End If

        ' With GID as the primary key, REPLACE overwrites an existing row with the same GID. If
        ' the input repeats a GID, the later element wins.
        xSQL = "INSERT OR REPLACE INTO XWKHAI("

        ' Columns are matched to VALUES by position. The order of this list has to match the order
        ' of the placeholders below, and every name must exist in CreateXwkHaiTable's definition.
        xSQL = xSQL & "GID,"
        xSQL = xSQL & "WallID,"
        xSQL = xSQL & "Fugo,"
        xSQL = xSQL & "SYU,"
        xSQL = xSQL & "KTYP,"
        xSQL = xSQL & "XLL,"
        xSQL = xSQL & "YLL,"
        xSQL = xSQL & "XIT,"
        xSQL = xSQL & "YIT,"
        xSQL = xSQL & "WWW,"
        xSQL = xSQL & "HHH,"
        xSQL = xSQL & "GUID,"
        xSQL = xSQL & "OpenTTEK_NUM,"
        xSQL = xSQL & "OpenTTEK_KEI,"
        xSQL = xSQL & "OpenTTEK_Length,"
        xSQL = xSQL & "OpenYTEK_NUM,"
        xSQL = xSQL & "OpenYTEK_KEI,"
        xSQL = xSQL & "OpenYTEK_Length,"
        xSQL = xSQL & "OpenNTEK_NUM,"
        xSQL = xSQL & "OpenNTEK_KEI,"
        xSQL = xSQL & "OpenNTEK_Length)"
        ' Each placeholder name must match a name given to Parameters.Add in the loop.
        xSQL = xSQL & " VALUES (  "
        xSQL = xSQL & "@GID,"
        xSQL = xSQL & "@WallID,"
        xSQL = xSQL & "@Fugo,"
        xSQL = xSQL & "@SYU,"
        xSQL = xSQL & "@KTYP,"
        xSQL = xSQL & "@XLL,"
        xSQL = xSQL & "@YLL,"
        xSQL = xSQL & "@XIT,"
        xSQL = xSQL & "@YIT,"
        xSQL = xSQL & "@WWW,"
        xSQL = xSQL & "@HHH,"
        xSQL = xSQL & "@GUID,"
        xSQL = xSQL & "@OpenTTEK_NUM,"
        xSQL = xSQL & "@OpenTTEK_KEI,"
        xSQL = xSQL & "@OpenTTEK_Length,"
        xSQL = xSQL & "@OpenYTEK_NUM,"
        xSQL = xSQL & "@OpenYTEK_KEI,"
        xSQL = xSQL & "@OpenYTEK_Length,"
        xSQL = xSQL & "@OpenNTEK_NUM,"
        xSQL = xSQL & "@OpenNTEK_KEI,"
        xSQL = xSQL & "@OpenNTEK_Length)"

        'データをデータベースへ書き込む
        Try
            ' Each pass binds one record and runs the INSERT once. No transaction is opened here,
            ' so each row is committed on its own.
            For i = 1 To UBound(xKHAI)
                ' Parameters.Add appends, so without Clear each pass would pile up a second set of
                ' the same names.
                _command.Parameters.Clear()
                With _command
                    ' The DbType passed to Add is how the value is bound. The stored type then
                    ' follows the column's affinity in XWKHAI.
                    .Parameters.Add("@GID", System.Data.DbType.Int32).Value = xKHAI(i).GroupId
                    .Parameters.Add("@WallID", System.Data.DbType.Int32).Value = xKHAI(i).WallID
                    .Parameters.Add("@Fugo", System.Data.DbType.String).Value = xKHAI(i).Fugo
                    .Parameters.Add("@SYU", System.Data.DbType.String).Value = xKHAI(i).Type
                    .Parameters.Add("@KTYP", System.Data.DbType.Int16).Value = xKHAI(i).Category
                    .Parameters.Add("@XLL", System.Data.DbType.Double).Value = xKHAI(i).StartX
                    .Parameters.Add("@YLL", System.Data.DbType.Double).Value = xKHAI(i).StartY
                    .Parameters.Add("@XIT", System.Data.DbType.String).Value = xKHAI(i).StartXMode
                    .Parameters.Add("@YIT", System.Data.DbType.String).Value = xKHAI(i).StartYMode
                    .Parameters.Add("@WWW", System.Data.DbType.Double).Value = xKHAI(i).Width
                    .Parameters.Add("@HHH", System.Data.DbType.Double).Value = xKHAI(i).Height
                    .Parameters.Add("@GUID", System.Data.DbType.String).Value = xKHAI(i).GUID
                    .Parameters.Add("@OpenTTEK_NUM", System.Data.DbType.Int16).Value = xKHAI(i).OpenTTEK.NUM
                    .Parameters.Add("@OpenTTEK_KEI", System.Data.DbType.String).Value = xKHAI(i).OpenTTEK.KEI
                    .Parameters.Add("@OpenTTEK_Length", System.Data.DbType.Double).Value = xKHAI(i).OpenTTEK.Length
                    .Parameters.Add("@OpenYTEK_NUM", System.Data.DbType.Int16).Value = xKHAI(i).OpenYTEK.NUM
                    .Parameters.Add("@OpenYTEK_KEI", System.Data.DbType.String).Value = xKHAI(i).OpenYTEK.KEI
                    .Parameters.Add("@OpenYTEK_Length", System.Data.DbType.Double).Value = xKHAI(i).OpenYTEK.Length
                    .Parameters.Add("@OpenNTEK_NUM", System.Data.DbType.Int16).Value = xKHAI(i).OpenNTEK.NUM
                    .Parameters.Add("@OpenNTEK_KEI", System.Data.DbType.String).Value = xKHAI(i).OpenNTEK.KEI
                    .Parameters.Add("@OpenNTEK_Length", System.Data.DbType.Double).Value = xKHAI(i).OpenNTEK.Length

                    ' CommandText is set on every pass to the same text built before the loop.
                    .CommandText = xSQL
                    'SQL実行
                    xErr = .ExecuteNonQuery()
                    ' Zero rows changed maps to 10000, and a negative count passes through
                    ' unchanged. The loop still continues, so the next row's result overwrites
                    ' this one. Only an exception stops the loop, and rows written before it
                    ' remain.
                    If xErr > 0 Then
                        xErr = 0
                    ElseIf xErr = 0 Then
                        xErr = 10000
                    End If
                End With
            Next i
        Catch xSQLExcept As SQLiteException
            ' An SQLite error is reported through its ErrorCode, and _lastErrorMessage is not
            ' updated on this path. Only the general catch below records a message.
            xErr = xSQLExcept.ErrorCode
        Catch ex As Exception
            ' Any other exception, such as a conversion failure while binding a value, keeps its
            ' message for the caller and returns 10000.
            _lastErrorMessage = ex.Message
            xErr = 10000
        End Try

        'エラーチェック
        If xErr <> 0 Then
            ' _succeeded is only ever cleared here, never set back to True.
            _succeeded = False
        End If

        ' The connection is closed before UpdateJobInfo runs. With AutoAccess set, UpdateJobInfo
        ' therefore does not use the connection this method opened.
        If AutoAccess Then
            Close()
        End If

        '最終更新時刻をセット
        If xErr = 0 Then
            ' The job info is updated only when the final xErr is 0, meaning the last row written
            ' changed at least one row and no exception occurred.
            UpdateJobInfo()
        End If

        ' The value returned is the result of the last row attempted, not a summary of all rows.
        Return xErr
    End Function

    ''' <summary>
    ''' DBから開口を読む
    ''' </summary>
    ''' <param name="xKHAI"></param>
    ''' <param name="xSQL"></param>
    ''' <returns></returns>
    Private Function LoadXwkHaiRecords(ByRef xKHAI() As FileFormat.XWKHAIxStructure, Optional ByVal xSQL As String = "Select * FROM XWKHAI") As Integer

        ' rd starts as Nothing so that the Finally block can tell whether ExecuteReader ever
        ' returned a reader.
        Dim rd As SQLiteDataReader = Nothing
        Dim xErrCode As Integer
        Dim i As Integer
        Dim xCnt As Integer
        Dim xRecCnt As Integer

        ' The result stays 0 unless no row is read or an exception occurs.
        xErrCode = 0
        '戻り値の初期化
        ReDim xKHAI(0)

        'レコード数を取得
        xRecCnt = GetRecordNumber("XWKHAI", "")

        ' The array is sized from the number of rows in the whole XWKHAI table, not from the rows
        ' xSQL returns. For example, with 5 rows in the table and a query matching 2, slots 1 to 5
        ' are made, 2 are filled, and ReDim Preserve trims the array to 0 to 2. If a query
        ' returned more rows than the table holds, indexing past the end would raise an exception
        ' and the general catch would return 10000.
        If xRecCnt < 1 Then
            ' An empty table returns 0, while a query that matches nothing in a non-empty table
            ' returns 10000.
            Return 0
        End If

        ' Slot 0 is left as ReDim makes it, which matches SaveXwkHaiRecords skipping element 0.
        ReDim xKHAI(xRecCnt)
        ' Every slot gets a fresh object, so fields the query does not return keep their
        ' constructor values.
        For i = 1 To xRecCnt
            xKHAI(i) = New FileFormat.XWKHAIxStructure
        Next i

        'SQLステートメントを発行してデータセットを取得するためのコマンドオブジェクトを作成してコマンドオブジェクトにSQLを設定
        Try
            _command.CommandText = xSQL
            ' ExecuteReader runs whatever xSQL the caller passes. The default reads every column
            ' of every row.
            rd = _command.ExecuteReader()

            ' xCnt is the next slot to fill, so after the loop xCnt - 1 rows have been read.
            xCnt = 1
            While True
                'データ読み込み
                If Not rd.Read() Then
                    Exit While
                End If
                'データは取得できた？（破損データ対応）
                If Not rd.HasRows Then
                    ' If HasRows is False even though Read succeeded, reading stops and the rows
                    ' already filled are kept.
                    Exit While
                End If
                ' Columns are matched by name, so a query that selects fewer columns or orders
                ' them differently still works. A NULL or unknown column leaves the field as
                ' created.
                For i = 0 To rd.FieldCount - 1
                    ' Null columns are skipped before their name is looked up, so CType never sees
                    ' DBNull.
                    If Not rd.IsDBNull(i) Then
                        Dim xCol As String = rd.GetName(i)
                        Select Case xCol
                            Case "GID"
                                ' CType narrows the reader's value to Integer. A stored value
                                ' outside the Integer range raises an exception, which the general
                                ' catch turns into 10000 with the array reset.
                                xKHAI(xCnt).GroupId = CType(rd.Item("GID"), Integer)
                            Case "WallID"
                                xKHAI(xCnt).WallID = CType(rd.Item("WallID"), Integer)
                            Case "Fugo"
                                xKHAI(xCnt).Fugo = CType(rd.Item("Fugo"), String)
                            Case "SYU"
                                xKHAI(xCnt).Type = CType(rd.Item("SYU"), String)
                            Case "KTYP"
                                xKHAI(xCnt).Category = CType(rd.Item("KTYP"), Integer)
                            Case "XLL"
                                xKHAI(xCnt).StartX = CType(rd.Item("XLL"), Double)
                            Case "YLL"
                                xKHAI(xCnt).StartY = CType(rd.Item("YLL"), Double)
                            Case "XIT"
                                xKHAI(xCnt).StartXMode = CType(rd.Item("XIT"), String)
                            Case "YIT"
                                xKHAI(xCnt).StartYMode = CType(rd.Item("YIT"), String)
                            Case "WWW"
                                xKHAI(xCnt).Width = CType(rd.Item("WWW"), Double)
                            Case "HHH"
                                xKHAI(xCnt).Height = CType(rd.Item("HHH"), Double)
                            Case "GUID"
                                xKHAI(xCnt).GUID = CType(rd.Item("GUID"), String)
                            Case "OpenTTEK_NUM"
                                xKHAI(xCnt).OpenTTEK.NUM = CType(rd.Item("OpenTTEK_NUM"), Integer)
                            Case "OpenTTEK_KEI"
                                xKHAI(xCnt).OpenTTEK.KEI = CType(rd.Item("OpenTTEK_KEI"), String)
                            Case "OpenTTEK_Length"
                                xKHAI(xCnt).OpenTTEK.Length = CType(rd.Item("OpenTTEK_Length"), Double)
                            Case "OpenYTEK_NUM"
                                xKHAI(xCnt).OpenYTEK.NUM = CType(rd.Item("OpenYTEK_NUM"), Integer)
                            Case "OpenYTEK_KEI"
                                xKHAI(xCnt).OpenYTEK.KEI = CType(rd.Item("OpenYTEK_KEI"), String)
                            Case "OpenYTEK_Length"
                                xKHAI(xCnt).OpenYTEK.Length = CType(rd.Item("OpenYTEK_Length"), Double)
                            Case "OpenNTEK_NUM"
                                xKHAI(xCnt).OpenNTEK.NUM = CType(rd.Item("OpenNTEK_NUM"), Integer)
                            Case "OpenNTEK_KEI"
                                xKHAI(xCnt).OpenNTEK.KEI = CType(rd.Item("OpenNTEK_KEI"), String)
                            Case "OpenNTEK_Length"
                                xKHAI(xCnt).OpenNTEK.Length = CType(rd.Item("OpenNTEK_Length"), Double)
                        End Select
                    End If
                Next i
                ' The counter advances once per row, even when none of the row's columns matched a
                ' Case.
                xCnt += 1
            End While

            'データセット作成
            ReDim Preserve xKHAI(xCnt - 1)

            'データセットを閉じる
            rd.Close()

            'ヒットしなかった場合にエラーコードを付加する
            If xCnt < 2 Then
                ' xCnt below 2 means Read never returned a row. The array has already been trimmed
                ' to slot 0 alone.
                xErrCode = 10000
            End If

        Catch xSQLExcept As SQLiteException
            ' On any failure the array is reset to a single slot, so a caller never receives rows
            ' that were only partly read.
            xErrCode = xSQLExcept.ErrorCode
            ReDim xKHAI(0)
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            xErrCode = 10000
            ReDim xKHAI(0)
        Finally
            ' If an exception came before the normal rd.Close, the reader is still open and is
            ' closed here. The IsClosed test avoids closing it a second time on the normal path.
            If rd IsNot Nothing AndAlso Not rd.IsClosed Then
                rd.Close()
            End If
        End Try

        '戻り値の設定
        LoadXwkHaiRecords = xErrCode

    End Function

    ''' <summary>
    ''' 開口情報テーブル作成
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateXwkHaiTable() As Boolean

        ' The column list is fixed and has no development flag, unlike XWWHAI, so no AddColumn
        ' upgrade step exists for this table.
        Dim xSQL As String
        Dim xRtn As Boolean

        'コマンドを設定する文字列を作成
        xRtn = True
        ' These column names must match the INSERT in SaveXwkHaiRecords and the Select Case names in
        ' LoadXwkHaiRecords.
        xSQL = "CREATE TABLE  IF NOT EXISTS XWKHAI( "
        ' GID is the primary key, which lets INSERT OR REPLACE in SaveXwkHaiRecords overwrite a
        ' row with the same GID.
        xSQL = xSQL & "GID INTEGER(8) Primary Key,"
        xSQL = xSQL & "WallID INTEGER(8) ,"
        xSQL = xSQL & "Fugo TEXT(32) ,"
        xSQL = xSQL & "SYU TEXT(1) ,"
        xSQL = xSQL & "KTYP INTEGER(2) ,"
        xSQL = xSQL & "XLL REAL ,"
        xSQL = xSQL & "YLL REAL ,"
        xSQL = xSQL & "XIT TEXT(1) ,"
        xSQL = xSQL & "YIT TEXT(1) ,"
        xSQL = xSQL & "WWW REAL ,"
        xSQL = xSQL & "HHH REAL ,"
        xSQL = xSQL & "GUID TEXT(32) ,"
        ' The three TEK groups each have NUM, KEI and Length columns. Save binds NUM as Int16,
        ' while Load reads it back as Integer.
        xSQL = xSQL & "OpenTTEK_NUM INTEGER(3) ,"
        xSQL = xSQL & "OpenTTEK_KEI TEXT(3) ,"
        xSQL = xSQL & "OpenTTEK_Length REAL ,"
        xSQL = xSQL & "OpenYTEK_NUM INTEGER(3) ,"
        xSQL = xSQL & "OpenYTEK_KEI TEXT(3) ,"
        xSQL = xSQL & "OpenYTEK_Length REAL ,"
        xSQL = xSQL & "OpenNTEK_NUM INTEGER(3) ,"
        xSQL = xSQL & "OpenNTEK_KEI TEXT(3) ,"
        xSQL = xSQL & "OpenNTEK_Length REAL )"

        '「XWKHAI」テーブルが存在しない場合は作成する
        Try
            _command.CommandText = xSQL
            ' A negative result clears XWKHAI. SaveXwkHaiRecords calls this method before every
            ' write, so a clear here happens before any rows are written.
            If _command.ExecuteNonQuery() < 0 Then
                'テーブル作成失敗？
                ClearTable("XWKHAI")
            End If
        Catch ex As Exception
            ' Only an exception makes this method return False, and SaveXwkHaiRecords does not
            ' check the result.
            xRtn = False
        End Try

        ' True means the statement and any clearing ran without raising an exception.
        Return xRtn
    End Function
#End Region

End Class
End Namespace
