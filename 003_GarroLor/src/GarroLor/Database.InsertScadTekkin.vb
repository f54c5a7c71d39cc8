' Writes reinforcing-bar and related drawing data from FileFormat structures into SQLite tables,
' one INSERT per structure (or per array element) keyed by a shared TblID. Each method picks a
' Tbl-prefixed table or a plain table from bTblFlag, builds a fixed parameterised INSERT, binds
' values on the class's shared _command and runs it. All four return 0 when there is nothing to
' write or the insert succeeds, the SQLiteException's ErrorCode on a database error, and 10000 on
' any other exception, which also stores its message in _lastErrorMessage. Because every method
' clears and refills the same _command, calls must not overlap on one Database instance.
Namespace GarroLor
Partial Public Class Database

    'ScadTekkinテーブル書き込み
    Private Function InsertScadTekkin(ByVal iTblId As Integer, ByVal iTableNo As Integer, ByVal ScadTekkin As FileFormat.ScadTekkinCtrlxStructure, ByVal bTblFlag As Boolean) As Integer

        ' Inserts one row of bar data for eleven diameters (D10 to D41) plus TblID and TableNo.
        ' The result starts at 0, so the early return for a missing structure reports success
        ' without touching the database.
        InsertScadTekkin = 0

        ' iRet first receives ExecuteNonQuery's row count and is then reused as the status code
        ' that is returned.
        Dim iRet As Integer = 0
        Dim sTblName As String = ""

        '出力鉄筋情報
        Dim strSQL As String = ""

        ' With no structure there is nothing to bind, so the method returns 0 and no SQL is built
        ' or run.
        If ScadTekkin Is Nothing Then
            Return (InsertScadTekkin)
        End If

        '追加・更新処理にてテーブル名を決定
        If bTblFlag = True Then
            ' True selects the Tbl-prefixed table and False the plain one. Both receive the
            ' identical column list, so both tables must define every column named below.
            sTblName = "TblScadTekkin"
        Else
            sTblName = "ScadTekkin"
        End If

        '追加SQL
        strSQL = "INSERT INTO " + sTblName + "("
        ' The column order must match the VALUES placeholders one for one. There are 11 diameters
        ' times 5 fields, which is 55 columns, plus TblID and TableNo, for 57 in all.
        strSQL = strSQL + "TblID ,"                 '共通ID
        strSQL = strSQL + "TableNo ,"               '保存テーブルNo
        strSQL = strSQL + "D10_MarkNo ,"            'D10情報
        strSQL = strSQL + "D10_OutSize ,"
        strSQL = strSQL + "D10_InSize ,"
        strSQL = strSQL + "D10_MoveDist ,"
        strSQL = strSQL + "D10_CircleNum ,"
        strSQL = strSQL + "D13_MarkNo ,"            'D13情報
        strSQL = strSQL + "D13_OutSize ,"
        strSQL = strSQL + "D13_InSize ,"
        strSQL = strSQL + "D13_MoveDist ,"
        strSQL = strSQL + "D13_CircleNum ,"
        strSQL = strSQL + "D16_MarkNo ,"            'D16情報
        strSQL = strSQL + "D16_OutSize ,"
        strSQL = strSQL + "D16_InSize ,"
        strSQL = strSQL + "D16_MoveDist ,"
        strSQL = strSQL + "D16_CircleNum ,"
        strSQL = strSQL + "D19_MarkNo ,"            'D19情報
        strSQL = strSQL + "D19_OutSize ,"
        strSQL = strSQL + "D19_InSize ,"
        strSQL = strSQL + "D19_MoveDist ,"
        strSQL = strSQL + "D19_CircleNum ,"
        strSQL = strSQL + "D22_MarkNo ,"            'D22情報
        strSQL = strSQL + "D22_OutSize ,"
        strSQL = strSQL + "D22_InSize ,"
        strSQL = strSQL + "D22_MoveDist ,"
        strSQL = strSQL + "D22_CircleNum ,"
        strSQL = strSQL + "D25_MarkNo ,"            'D25情報
        strSQL = strSQL + "D25_OutSize ,"
        strSQL = strSQL + "D25_InSize ,"
        strSQL = strSQL + "D25_MoveDist ,"
        strSQL = strSQL + "D25_CircleNum ,"
        strSQL = strSQL + "D29_MarkNo ,"            'D29情報
        strSQL = strSQL + "D29_OutSize ,"
        strSQL = strSQL + "D29_InSize ,"
        strSQL = strSQL + "D29_MoveDist ,"
        strSQL = strSQL + "D29_CircleNum ,"
        strSQL = strSQL + "D32_MarkNo ,"            'D32情報
        strSQL = strSQL + "D32_OutSize ,"
        strSQL = strSQL + "D32_InSize ,"
        strSQL = strSQL + "D32_MoveDist ,"
        strSQL = strSQL + "D32_CircleNum ,"
        strSQL = strSQL + "D35_MarkNo ,"            'D35情報
        strSQL = strSQL + "D35_OutSize ,"
        strSQL = strSQL + "D35_InSize ,"
        strSQL = strSQL + "D35_MoveDist ,"
        strSQL = strSQL + "D35_CircleNum ,"
        strSQL = strSQL + "D38_MarkNo ,"            'D38情報
        strSQL = strSQL + "D38_OutSize ,"
        strSQL = strSQL + "D38_InSize ,"
        strSQL = strSQL + "D38_MoveDist ,"
        strSQL = strSQL + "D38_CircleNum ,"
        strSQL = strSQL + "D41_MarkNo ,"            'D41情報
        strSQL = strSQL + "D41_OutSize ,"
        strSQL = strSQL + "D41_InSize ,"
        strSQL = strSQL + "D41_MoveDist ,"
        ' The last column closes the list with ")" instead of a comma. Adding a diameter means
        ' moving this closing parenthesis and adding a matching placeholder and parameter.
        strSQL = strSQL + "D41_CircleNum )"

        ' The placeholders are named "@..." and are filled by name from the parameters added
        ' below, so their spelling must match the Add calls exactly.
        strSQL = strSQL + " VALUES (  "
        strSQL = strSQL + "@TblID ,"
        strSQL = strSQL + "@TableNo ,"
        strSQL = strSQL + "@D10_MarkNo ,"
        strSQL = strSQL + "@D10_OutSize ,"
        strSQL = strSQL + "@D10_InSize ,"
        strSQL = strSQL + "@D10_MoveDist ,"
        strSQL = strSQL + "@D10_CircleNum ,"
        strSQL = strSQL + "@D13_MarkNo ,"
        strSQL = strSQL + "@D13_OutSize ,"
        strSQL = strSQL + "@D13_InSize ,"
        strSQL = strSQL + "@D13_MoveDist ,"
        strSQL = strSQL + "@D13_CircleNum ,"
        strSQL = strSQL + "@D16_MarkNo ,"
        strSQL = strSQL + "@D16_OutSize ,"
        strSQL = strSQL + "@D16_InSize ,"
        strSQL = strSQL + "@D16_MoveDist ,"
        strSQL = strSQL + "@D16_CircleNum ,"
        strSQL = strSQL + "@D19_MarkNo ,"
        strSQL = strSQL + "@D19_OutSize ,"
        strSQL = strSQL + "@D19_InSize ,"
        strSQL = strSQL + "@D19_MoveDist ,"
        strSQL = strSQL + "@D19_CircleNum ,"
        strSQL = strSQL + "@D22_MarkNo ,"
        strSQL = strSQL + "@D22_OutSize ,"
        strSQL = strSQL + "@D22_InSize ,"
        strSQL = strSQL + "@D22_MoveDist ,"
        strSQL = strSQL + "@D22_CircleNum ,"
        strSQL = strSQL + "@D25_MarkNo ,"
        strSQL = strSQL + "@D25_OutSize ,"
        strSQL = strSQL + "@D25_InSize ,"
        strSQL = strSQL + "@D25_MoveDist ,"
        strSQL = strSQL + "@D25_CircleNum ,"
        strSQL = strSQL + "@D29_MarkNo ,"
        strSQL = strSQL + "@D29_OutSize ,"
        strSQL = strSQL + "@D29_InSize ,"
        strSQL = strSQL + "@D29_MoveDist ,"
        strSQL = strSQL + "@D29_CircleNum ,"
        strSQL = strSQL + "@D32_MarkNo ,"
        strSQL = strSQL + "@D32_OutSize ,"
        strSQL = strSQL + "@D32_InSize ,"
        strSQL = strSQL + "@D32_MoveDist ,"
        strSQL = strSQL + "@D32_CircleNum ,"
        strSQL = strSQL + "@D35_MarkNo ,"
        strSQL = strSQL + "@D35_OutSize ,"
        strSQL = strSQL + "@D35_InSize ,"
        strSQL = strSQL + "@D35_MoveDist ,"
        strSQL = strSQL + "@D35_CircleNum ,"
        strSQL = strSQL + "@D38_MarkNo ,"
        strSQL = strSQL + "@D38_OutSize ,"
        strSQL = strSQL + "@D38_InSize ,"
        strSQL = strSQL + "@D38_MoveDist ,"
        strSQL = strSQL + "@D38_CircleNum ,"
        strSQL = strSQL + "@D41_MarkNo ,"
        strSQL = strSQL + "@D41_OutSize ,"
        strSQL = strSQL + "@D41_InSize ,"
        strSQL = strSQL + "@D41_MoveDist ,"
        strSQL = strSQL + "@D41_CircleNum )"

        ' Only binding and execution are inside the Try. Building the SQL string above cannot
        ' reach the database.
        Try

            ' _command is shared by every insert in this class, so clearing first leaves only this
            ' statement's 57 parameters and none from an earlier call.
            _command.Parameters.Clear()

            ' TblID and TableNo come from the arguments. Every other value is read from the
            ' structure.
            _command.Parameters.Add("@TblID", DbType.Int32).Value = iTblId         '共通ID
            _command.Parameters.Add("@TableNo", DbType.Int32).Value = iTableNo     '保存テーブルNo

            ' For each diameter, MarkNo and CircleNum are bound as Int32 and the three sizes as
            ' Double. If a RebarNN member were Nothing, the exception would fall into the general
            ' Catch and return 10000.
            _command.Parameters.Add("@D10_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar10.MarkNo         'D10鉄筋情報
            _command.Parameters.Add("@D10_OutSize", DbType.Double).Value = ScadTekkin.Rebar10.OutSize
            _command.Parameters.Add("@D10_InSize", DbType.Double).Value = ScadTekkin.Rebar10.InSize
            _command.Parameters.Add("@D10_MoveDist", DbType.Double).Value = ScadTekkin.Rebar10.MoveDist
            _command.Parameters.Add("@D10_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar10.CircleNum

            _command.Parameters.Add("@D13_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar13.MarkNo         'D13鉄筋情報
            _command.Parameters.Add("@D13_OutSize", DbType.Double).Value = ScadTekkin.Rebar13.OutSize
            _command.Parameters.Add("@D13_InSize", DbType.Double).Value = ScadTekkin.Rebar13.InSize
            _command.Parameters.Add("@D13_MoveDist", DbType.Double).Value = ScadTekkin.Rebar13.MoveDist
            _command.Parameters.Add("@D13_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar13.CircleNum

            _command.Parameters.Add("@D16_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar16.MarkNo         'D16鉄筋情報
            _command.Parameters.Add("@D16_OutSize", DbType.Double).Value = ScadTekkin.Rebar16.OutSize
            _command.Parameters.Add("@D16_InSize", DbType.Double).Value = ScadTekkin.Rebar16.InSize
            _command.Parameters.Add("@D16_MoveDist", DbType.Double).Value = ScadTekkin.Rebar16.MoveDist
            _command.Parameters.Add("@D16_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar16.CircleNum

            _command.Parameters.Add("@D19_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar19.MarkNo         'D19鉄筋情報
            _command.Parameters.Add("@D19_OutSize", DbType.Double).Value = ScadTekkin.Rebar19.OutSize
            _command.Parameters.Add("@D19_InSize", DbType.Double).Value = ScadTekkin.Rebar19.InSize
            _command.Parameters.Add("@D19_MoveDist", DbType.Double).Value = ScadTekkin.Rebar19.MoveDist
            _command.Parameters.Add("@D19_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar19.CircleNum

            _command.Parameters.Add("@D22_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar22.MarkNo         'D22鉄筋情報
            _command.Parameters.Add("@D22_OutSize", DbType.Double).Value = ScadTekkin.Rebar22.OutSize
            _command.Parameters.Add("@D22_InSize", DbType.Double).Value = ScadTekkin.Rebar22.InSize
            _command.Parameters.Add("@D22_MoveDist", DbType.Double).Value = ScadTekkin.Rebar22.MoveDist
            _command.Parameters.Add("@D22_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar22.CircleNum

            _command.Parameters.Add("@D25_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar25.MarkNo         'D25鉄筋情報
            _command.Parameters.Add("@D25_OutSize", DbType.Double).Value = ScadTekkin.Rebar25.OutSize
            _command.Parameters.Add("@D25_InSize", DbType.Double).Value = ScadTekkin.Rebar25.InSize
            _command.Parameters.Add("@D25_MoveDist", DbType.Double).Value = ScadTekkin.Rebar25.MoveDist
            _command.Parameters.Add("@D25_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar25.CircleNum

            _command.Parameters.Add("@D29_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar29.MarkNo         'D29鉄筋情報
            _command.Parameters.Add("@D29_OutSize", DbType.Double).Value = ScadTekkin.Rebar29.OutSize
            _command.Parameters.Add("@D29_InSize", DbType.Double).Value = ScadTekkin.Rebar29.InSize
            _command.Parameters.Add("@D29_MoveDist", DbType.Double).Value = ScadTekkin.Rebar29.MoveDist
            _command.Parameters.Add("@D29_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar29.CircleNum

            _command.Parameters.Add("@D32_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar32.MarkNo         'D32鉄筋情報
            _command.Parameters.Add("@D32_OutSize", DbType.Double).Value = ScadTekkin.Rebar32.OutSize
            _command.Parameters.Add("@D32_InSize", DbType.Double).Value = ScadTekkin.Rebar32.InSize
            _command.Parameters.Add("@D32_MoveDist", DbType.Double).Value = ScadTekkin.Rebar32.MoveDist
            _command.Parameters.Add("@D32_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar32.CircleNum

            _command.Parameters.Add("@D35_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar35.MarkNo         'D35鉄筋情報
            _command.Parameters.Add("@D35_OutSize", DbType.Double).Value = ScadTekkin.Rebar35.OutSize
            _command.Parameters.Add("@D35_InSize", DbType.Double).Value = ScadTekkin.Rebar35.InSize
            _command.Parameters.Add("@D35_MoveDist", DbType.Double).Value = ScadTekkin.Rebar35.MoveDist
            _command.Parameters.Add("@D35_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar35.CircleNum

            _command.Parameters.Add("@D38_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar38.MarkNo         'D38鉄筋情報
            _command.Parameters.Add("@D38_OutSize", DbType.Double).Value = ScadTekkin.Rebar38.OutSize
            _command.Parameters.Add("@D38_InSize", DbType.Double).Value = ScadTekkin.Rebar38.InSize
            _command.Parameters.Add("@D38_MoveDist", DbType.Double).Value = ScadTekkin.Rebar38.MoveDist
            _command.Parameters.Add("@D38_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar38.CircleNum

            _command.Parameters.Add("@D41_MarkNo", DbType.Int32).Value = ScadTekkin.Rebar41.MarkNo         'D41鉄筋情報
            _command.Parameters.Add("@D41_OutSize", DbType.Double).Value = ScadTekkin.Rebar41.OutSize
            _command.Parameters.Add("@D41_InSize", DbType.Double).Value = ScadTekkin.Rebar41.InSize
            _command.Parameters.Add("@D41_MoveDist", DbType.Double).Value = ScadTekkin.Rebar41.MoveDist
            _command.Parameters.Add("@D41_CircleNum", DbType.Int32).Value = ScadTekkin.Rebar41.CircleNum

            ' CommandText is assigned last. Its order relative to the parameters does not matter,
            ' as long as both are set before ExecuteNonQuery.
            _command.CommandText = strSQL
            ' For a single-row INSERT the returned count is normally 1.
            iRet = _command.ExecuteNonQuery()

            ' A positive row count is collapsed to 0, so callers can treat any non-zero return as
            ' failure. For example, 1 becomes 0.
            If iRet > 0 Then
                iRet = 0
            End If

        Catch ex As SQLite.SQLiteException
            ' The database's error code is returned as is. _lastErrorMessage is not written on
            ' this path, so it still holds whatever message was stored before.
            iRet = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' 10000 marks a failure that did not come from SQLite, such as a bad cast of a bound
            ' value. Its message is kept for the caller.
            iRet = 10000
        End Try

        ' The function name doubles as the result variable. Assigning it here returns 0, the
        ' SQLite code or 10000.
        InsertScadTekkin = iRet

    End Function

    'ScadTekNameテーブル書き込み
    Private Function InsertScadTekName(ByVal iTblId As Integer, ByVal ScadTekName As FileFormat.ScadTekNamexStructure, ByVal bTblFlag As Boolean) As Integer

        ' Inserts one row of text for the same eleven diameters. Unlike InsertScadTekkin, this row
        ' has no TableNo column.
        InsertScadTekName = 0

        Dim iRet As Integer = 0
        Dim sTblName As String = ""

        '出力鉄筋情報
        Dim strSQL As String = ""

        ' A missing structure is treated as nothing to save and returns 0.
        If ScadTekName Is Nothing Then
            Return (InsertScadTekName)
        End If

        '追加・更新処理にてテーブル名を決定
        If bTblFlag = True Then
            ' Same choice of table as in InsertScadTekkin. The Tbl-prefixed table and the plain
            ' one must share these twelve columns.
            sTblName = "TblScadTekName"
        Else
            sTblName = "ScadTekName"
        End If

        '追加SQL

        strSQL = "INSERT INTO " + sTblName + "("
        ' Each diameter is a single text column here, so the statement has 12 columns: TblID plus
        ' 11.
        strSQL = strSQL + "TblID ,"     '共通ID
        strSQL = strSQL + "D10 ,"       'D10情報
        strSQL = strSQL + "D13 ,"       'D13情報
        strSQL = strSQL + "D16 ,"       'D16情報
        strSQL = strSQL + "D19 ,"       'D19情報
        strSQL = strSQL + "D22 ,"       'D22情報
        strSQL = strSQL + "D25 ,"       'D25情報
        strSQL = strSQL + "D29 ,"       'D29情報
        strSQL = strSQL + "D32 ,"       'D32情報
        strSQL = strSQL + "D35 ,"       'D35情報
        strSQL = strSQL + "D38 ,"       'D38情報
        strSQL = strSQL + "D41 )"       'D41情報

        strSQL = strSQL + " VALUES (  "
        strSQL = strSQL + "@TblID ,"
        ' The placeholder order mirrors the column list above. The binding below is by name, so
        ' only the names, not their order, must agree with the Add calls.
        strSQL = strSQL + "@D10 ,"
        strSQL = strSQL + "@D13 ,"
        strSQL = strSQL + "@D16 ,"
        strSQL = strSQL + "@D19 ,"
        strSQL = strSQL + "@D22 ,"
        strSQL = strSQL + "@D25 ,"
        strSQL = strSQL + "@D29 ,"
        strSQL = strSQL + "@D32 ,"
        strSQL = strSQL + "@D35 ,"
        strSQL = strSQL + "@D38 ,"
        strSQL = strSQL + "@D41 )"

        Try

            ' This clears parameters left on the shared command, for example the 57 left by a
            ' preceding InsertScadTekkin call.
            _command.Parameters.Clear()

            _command.Parameters.Add("@TblID", DbType.Int32).Value = iTblId              '共通ID

            ' Each TextNN string is bound as DbType.String.
            _command.Parameters.Add("@D10", DbType.String).Value = ScadTekName.Text10      'D10鉄筋情報
            _command.Parameters.Add("@D13", DbType.String).Value = ScadTekName.Text13      'D13鉄筋情報
            _command.Parameters.Add("@D16", DbType.String).Value = ScadTekName.Text16      'D16鉄筋情報
            _command.Parameters.Add("@D19", DbType.String).Value = ScadTekName.Text19      'D19鉄筋情報
            _command.Parameters.Add("@D22", DbType.String).Value = ScadTekName.Text22      'D22鉄筋情報
            _command.Parameters.Add("@D25", DbType.String).Value = ScadTekName.Text25      'D25鉄筋情報
            _command.Parameters.Add("@D29", DbType.String).Value = ScadTekName.Text29      'D29鉄筋情報
            _command.Parameters.Add("@D32", DbType.String).Value = ScadTekName.Text32      'D32鉄筋情報
            _command.Parameters.Add("@D35", DbType.String).Value = ScadTekName.Text35      'D35鉄筋情報
            _command.Parameters.Add("@D38", DbType.String).Value = ScadTekName.Text38      'D38鉄筋情報
            _command.Parameters.Add("@D41", DbType.String).Value = ScadTekName.Text41      'D41鉄筋情報

            _command.CommandText = strSQL
            ' A successful insert reports one affected row, and the next check turns that into 0.
            iRet = _command.ExecuteNonQuery()

            ' This normalisation matches the other inserts, giving all four methods one return
            ' convention.
            If iRet > 0 Then
                iRet = 0
            End If

        Catch ex As SQLite.SQLiteException
            ' The SQLite error code is returned, and _lastErrorMessage is left unchanged.
            iRet = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any non-SQLite exception yields 10000, with its message saved.
            iRet = 10000
        End Try

        ' The method returns 0 on success or when there was nothing to insert.
        InsertScadTekName = iRet

    End Function


    ''' <summary>
    ''' Inserts one row per array element, all sharing iTblId. The array is read as 1-based, so
    ''' element 0 is never written.
    ''' </summary>
    Private Function InsertScadSKouzai(ByVal iTblId As Integer, ByVal ScadSKouzai As FileFormat.ScadSKouzaixStructure(), ByVal bTblFlag As Boolean) As Integer

        InsertScadSKouzai = 0

        Dim iRet As Integer = 0
        Dim sTblName As String = ""

        '出力鉄筋情報
        Dim strSQL As String = ""

        ' A missing array returns 0 with no SQL executed.
        If ScadSKouzai Is Nothing Then
            Return (InsertScadSKouzai)
        End If

        ' UBound 0 means the array holds only element 0, which the loop skips, so there is nothing
        ' to insert. An empty array (UBound -1) passes this check, but the loop below then runs
        ' zero times and the method still returns 0.
        If UBound(ScadSKouzai) = 0 Then
            Return (InsertScadSKouzai)
        End If

        '追加・更新処理にてテーブル名を決定
        If bTblFlag = True Then
            ' The table is picked the same way as in the other inserts. Both table variants need
            ' these ten columns.
            sTblName = "TblScadSKouzai"
        Else
            sTblName = "ScadSKouzai"
        End If

        '追加SQL

        strSQL = "INSERT INTO " + sTblName + "("
        ' The statement has ten columns: TblID, two text codes, left and right list kind/text
        ' pairs, drawing kind/text, and a flag.
        strSQL = strSQL + "TblID ,"     '共通ID
        strSQL = strSQL + "SmarkSYM ,"  '符号情報
        strSQL = strSQL + "Kozai ,"     '工材情報
        strSQL = strSQL + "ListKindL ,"  '一覧左表示種類
        strSQL = strSQL + "ListTextL ,"  '一覧左表示文字(長さ等)
        strSQL = strSQL + "ListKindR ,"  '一覧右表示種類
        strSQL = strSQL + "ListTextR ,"  '一覧右表示文字(個数等)
        strSQL = strSQL + "DrawKind ,"  '図面表示種類
        strSQL = strSQL + "DrawText ,"  '図面表示文字
        strSQL = strSQL + "TokkiFlag )"   '特記事項有無

        strSQL = strSQL + " VALUES (  "
        strSQL = strSQL + "@TblID ,"
        strSQL = strSQL + "@SmarkSYM ,"
        strSQL = strSQL + "@Kozai ,"
        strSQL = strSQL + "@ListKindL ,"
        strSQL = strSQL + "@ListTextL ,"
        strSQL = strSQL + "@ListKindR ,"
        strSQL = strSQL + "@ListTextR ,"
        strSQL = strSQL + "@DrawKind ,"
        strSQL = strSQL + "@DrawText ,"
        strSQL = strSQL + "@TokkiFlag )"

        Try
            ' The loop runs from index 1 to UBound. For example, UBound 3 writes elements 1, 2 and
            ' 3, which is three INSERTs. Because the loop sits inside the Try, the first exception
            ' stops it, and rows already inserted by earlier iterations are not removed here.
            For ii As Integer = 1 To UBound(ScadSKouzai)

                ' Parameters are cleared on every pass so each element's values replace the
                ' previous element's rather than being added after them.
                _command.Parameters.Clear()

                _command.Parameters.Add("@TblID", DbType.Int32).Value = iTblId                       '共通ID

                ' SmarkSYM and Kozai are bound as strings and taken from the current element ii.
                _command.Parameters.Add("@SmarkSYM", DbType.String).Value = ScadSKouzai(ii).SmarkSYM '符号情報
                _command.Parameters.Add("@Kozai", DbType.String).Value = ScadSKouzai(ii).Kozai      '工材情報
                ' The kind fields and TokkiFlag are bound as Int32, and the text fields as String.
                _command.Parameters.Add("@ListKindL", DbType.Int32).Value = ScadSKouzai(ii).ListKindL      '一覧左表示種類
                _command.Parameters.Add("@ListTextL", DbType.String).Value = ScadSKouzai(ii).ListTextL      '一覧左表示文字(長さ等)
                _command.Parameters.Add("@ListKindR", DbType.Int32).Value = ScadSKouzai(ii).ListKindR      '一覧右表示種類
                _command.Parameters.Add("@ListTextR", DbType.String).Value = ScadSKouzai(ii).ListTextR      '一覧右表示文字(個数等)
                _command.Parameters.Add("@DrawKind", DbType.Int32).Value = ScadSKouzai(ii).DrawKind      '図面表示種類
                _command.Parameters.Add("@DrawText", DbType.String).Value = ScadSKouzai(ii).DrawText      '図面表示文字
                _command.Parameters.Add("@TokkiFlag", DbType.Int32).Value = ScadSKouzai(ii).TokkiFlag      '特記事項有無

                _command.CommandText = strSQL
                ' CommandText is reassigned on each pass, though it is the same statement each
                ' time. Each ExecuteNonQuery inserts one row.
                iRet = _command.ExecuteNonQuery()

                ' iRet is overwritten on every iteration, so after a full loop it reflects only
                ' the last insert, normalised to 0.
                If iRet > 0 Then
                    iRet = 0
                End If

            Next

        Catch ex As SQLite.SQLiteException
            ' On a database error, the code from the failing element is returned and later
            ' elements are not attempted.
            iRet = ex.ErrorCode
        Catch ex As Exception
            ' Non-SQLite errors, such as an element whose members cannot be read, store the
            ' message and end the loop.
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        ' The method returns 0 when every element from 1 to UBound was inserted.
        InsertScadSKouzai = iRet

    End Function

    ''' <summary>
    ''' Writes one row of 47 numeric values, Mark01 to Mark47, under TblID. The result defaults to 0
    ''' for the early return below.
    ''' </summary>
    Private Function InsertScadTcorner(ByVal iTblId As Integer, ByVal ScadTcorner As FileFormat.ScadTcornerxStructure, ByVal bTblFlag As Boolean) As Integer

        'Tコーナー情報書き込み

        InsertScadTcorner = 0

        Dim iRet As Integer = 0
        Dim sTblName As String = ""

        '出力鉄筋情報
        Dim strSQL As String = ""

        ' A missing structure means there is nothing to write, so the method returns 0.
        If ScadTcorner Is Nothing Then
            Return (InsertScadTcorner)
        End If

        '追加・更新処理にてテーブル名を決定

        If bTblFlag = True Then
            ' The two table variants must both define TblID and all 47 Mark columns.
            sTblName = "TblScadTcorner"
        Else
            sTblName = "ScadTcorner"
        End If

        '追加SQL

        strSQL = "INSERT INTO " + sTblName + "("
        ' There are 48 columns in total: TblID plus Mark01 through Mark47. The two-digit names
        ' keep columns, placeholders and structure fields aligned by number.
        strSQL = strSQL + "TblID ,"
        strSQL = strSQL + "Mark01 ,"
        strSQL = strSQL + "Mark02 ,"
        strSQL = strSQL + "Mark03 ,"
        strSQL = strSQL + "Mark04 ,"
        strSQL = strSQL + "Mark05 ,"
        strSQL = strSQL + "Mark06 ,"
        strSQL = strSQL + "Mark07 ,"
        strSQL = strSQL + "Mark08 ,"
        strSQL = strSQL + "Mark09 ,"
        strSQL = strSQL + "Mark10 ,"
        strSQL = strSQL + "Mark11 ,"
        strSQL = strSQL + "Mark12 ,"
        strSQL = strSQL + "Mark13 ,"
        strSQL = strSQL + "Mark14 ,"
        strSQL = strSQL + "Mark15 ,"
        strSQL = strSQL + "Mark16 ,"
        strSQL = strSQL + "Mark17 ,"
        strSQL = strSQL + "Mark18 ,"
        strSQL = strSQL + "Mark19 ,"
        strSQL = strSQL + "Mark20 ,"
        strSQL = strSQL + "Mark21 ,"
        strSQL = strSQL + "Mark22 ,"
        strSQL = strSQL + "Mark23 ,"
        strSQL = strSQL + "Mark24 ,"
        strSQL = strSQL + "Mark25 ,"
        strSQL = strSQL + "Mark26 ,"
        strSQL = strSQL + "Mark27 ,"
        strSQL = strSQL + "Mark28 ,"
        strSQL = strSQL + "Mark29 ,"
        strSQL = strSQL + "Mark30 ,"
        strSQL = strSQL + "Mark31 ,"
        strSQL = strSQL + "Mark32 ,"
        strSQL = strSQL + "Mark33 ,"
        strSQL = strSQL + "Mark34 ,"
        strSQL = strSQL + "Mark35 ,"
        strSQL = strSQL + "Mark36 ,"
        strSQL = strSQL + "Mark37 ,"
        strSQL = strSQL + "Mark38 ,"
        strSQL = strSQL + "Mark39 ,"
        strSQL = strSQL + "Mark40 ,"
        strSQL = strSQL + "Mark41 ,"
        strSQL = strSQL + "Mark42 ,"
        strSQL = strSQL + "Mark43 ,"
        strSQL = strSQL + "Mark44 ,"
        strSQL = strSQL + "Mark45 ,"
        strSQL = strSQL + "Mark46 ,"
        strSQL = strSQL + "Mark47 )"

        strSQL = strSQL + " VALUES (  "
        strSQL = strSQL + "@TblID ,"
        strSQL = strSQL + "@Mark01 ,"
        strSQL = strSQL + "@Mark02 ,"
        strSQL = strSQL + "@Mark03 ,"
        strSQL = strSQL + "@Mark04 ,"
        strSQL = strSQL + "@Mark05 ,"
        strSQL = strSQL + "@Mark06 ,"
        strSQL = strSQL + "@Mark07 ,"
        strSQL = strSQL + "@Mark08 ,"
        strSQL = strSQL + "@Mark09 ,"
        strSQL = strSQL + "@Mark10 ,"
        strSQL = strSQL + "@Mark11 ,"
        strSQL = strSQL + "@Mark12 ,"
        strSQL = strSQL + "@Mark13 ,"
        strSQL = strSQL + "@Mark14 ,"
        strSQL = strSQL + "@Mark15 ,"
        strSQL = strSQL + "@Mark16 ,"
        strSQL = strSQL + "@Mark17 ,"
        strSQL = strSQL + "@Mark18 ,"
        strSQL = strSQL + "@Mark19 ,"
        strSQL = strSQL + "@Mark20 ,"
        strSQL = strSQL + "@Mark21 ,"
        strSQL = strSQL + "@Mark22 ,"
        strSQL = strSQL + "@Mark23 ,"
        strSQL = strSQL + "@Mark24 ,"
        strSQL = strSQL + "@Mark25 ,"
        strSQL = strSQL + "@Mark26 ,"
        strSQL = strSQL + "@Mark27 ,"
        strSQL = strSQL + "@Mark28 ,"
        strSQL = strSQL + "@Mark29 ,"
        strSQL = strSQL + "@Mark30 ,"
        strSQL = strSQL + "@Mark31 ,"
        strSQL = strSQL + "@Mark32 ,"
        strSQL = strSQL + "@Mark33 ,"
        strSQL = strSQL + "@Mark34 ,"
        strSQL = strSQL + "@Mark35 ,"
        strSQL = strSQL + "@Mark36 ,"
        strSQL = strSQL + "@Mark37 ,"
        strSQL = strSQL + "@Mark38 ,"
        strSQL = strSQL + "@Mark39 ,"
        strSQL = strSQL + "@Mark40 ,"
        strSQL = strSQL + "@Mark41 ,"
        strSQL = strSQL + "@Mark42 ,"
        strSQL = strSQL + "@Mark43 ,"
        strSQL = strSQL + "@Mark44 ,"
        strSQL = strSQL + "@Mark45 ,"
        strSQL = strSQL + "@Mark46 ,"
        strSQL = strSQL + "@Mark47 )"

        Try

            _command.Parameters.Clear()

            ' TblID is the only Int32 value in this statement.
            _command.Parameters.Add("@TblID", DbType.Int32).Value = iTblId
            ' Every MarkNN value is bound as Double, whatever type the field has in the structure.
            _command.Parameters.Add("@Mark01", DbType.Double).Value = ScadTcorner.Mark01
            _command.Parameters.Add("@Mark02", DbType.Double).Value = ScadTcorner.Mark02
            _command.Parameters.Add("@Mark03", DbType.Double).Value = ScadTcorner.Mark03
            _command.Parameters.Add("@Mark04", DbType.Double).Value = ScadTcorner.Mark04
            _command.Parameters.Add("@Mark05", DbType.Double).Value = ScadTcorner.Mark05
            _command.Parameters.Add("@Mark06", DbType.Double).Value = ScadTcorner.Mark06
            _command.Parameters.Add("@Mark07", DbType.Double).Value = ScadTcorner.Mark07
            _command.Parameters.Add("@Mark08", DbType.Double).Value = ScadTcorner.Mark08
            _command.Parameters.Add("@Mark09", DbType.Double).Value = ScadTcorner.Mark09
            _command.Parameters.Add("@Mark10", DbType.Double).Value = ScadTcorner.Mark10
            _command.Parameters.Add("@Mark11", DbType.Double).Value = ScadTcorner.Mark11
            _command.Parameters.Add("@Mark12", DbType.Double).Value = ScadTcorner.Mark12
            _command.Parameters.Add("@Mark13", DbType.Double).Value = ScadTcorner.Mark13
            _command.Parameters.Add("@Mark14", DbType.Double).Value = ScadTcorner.Mark14
            _command.Parameters.Add("@Mark15", DbType.Double).Value = ScadTcorner.Mark15
            _command.Parameters.Add("@Mark16", DbType.Double).Value = ScadTcorner.Mark16
            _command.Parameters.Add("@Mark17", DbType.Double).Value = ScadTcorner.Mark17
            _command.Parameters.Add("@Mark18", DbType.Double).Value = ScadTcorner.Mark18
            _command.Parameters.Add("@Mark19", DbType.Double).Value = ScadTcorner.Mark19
            _command.Parameters.Add("@Mark20", DbType.Double).Value = ScadTcorner.Mark20
            _command.Parameters.Add("@Mark21", DbType.Double).Value = ScadTcorner.Mark21
            _command.Parameters.Add("@Mark22", DbType.Double).Value = ScadTcorner.Mark22
            _command.Parameters.Add("@Mark23", DbType.Double).Value = ScadTcorner.Mark23
            _command.Parameters.Add("@Mark24", DbType.Double).Value = ScadTcorner.Mark24
            _command.Parameters.Add("@Mark25", DbType.Double).Value = ScadTcorner.Mark25
            _command.Parameters.Add("@Mark26", DbType.Double).Value = ScadTcorner.Mark26
            _command.Parameters.Add("@Mark27", DbType.Double).Value = ScadTcorner.Mark27
            _command.Parameters.Add("@Mark28", DbType.Double).Value = ScadTcorner.Mark28
            _command.Parameters.Add("@Mark29", DbType.Double).Value = ScadTcorner.Mark29
            _command.Parameters.Add("@Mark30", DbType.Double).Value = ScadTcorner.Mark30
            _command.Parameters.Add("@Mark31", DbType.Double).Value = ScadTcorner.Mark31
            _command.Parameters.Add("@Mark32", DbType.Double).Value = ScadTcorner.Mark32
            _command.Parameters.Add("@Mark33", DbType.Double).Value = ScadTcorner.Mark33
            _command.Parameters.Add("@Mark34", DbType.Double).Value = ScadTcorner.Mark34
            _command.Parameters.Add("@Mark35", DbType.Double).Value = ScadTcorner.Mark35
            _command.Parameters.Add("@Mark36", DbType.Double).Value = ScadTcorner.Mark36
            _command.Parameters.Add("@Mark37", DbType.Double).Value = ScadTcorner.Mark37
            _command.Parameters.Add("@Mark38", DbType.Double).Value = ScadTcorner.Mark38
            _command.Parameters.Add("@Mark39", DbType.Double).Value = ScadTcorner.Mark39
            _command.Parameters.Add("@Mark40", DbType.Double).Value = ScadTcorner.Mark40
            _command.Parameters.Add("@Mark41", DbType.Double).Value = ScadTcorner.Mark41
            _command.Parameters.Add("@Mark42", DbType.Double).Value = ScadTcorner.Mark42
            _command.Parameters.Add("@Mark43", DbType.Double).Value = ScadTcorner.Mark43
            _command.Parameters.Add("@Mark44", DbType.Double).Value = ScadTcorner.Mark44
            _command.Parameters.Add("@Mark45", DbType.Double).Value = ScadTcorner.Mark45
            _command.Parameters.Add("@Mark46", DbType.Double).Value = ScadTcorner.Mark46
            _command.Parameters.Add("@Mark47", DbType.Double).Value = ScadTcorner.Mark47

            _command.CommandText = strSQL
            ' A successful single-row insert reports 1, which the check below turns into 0.
            iRet = _command.ExecuteNonQuery()

            If iRet > 0 Then
                iRet = 0
            End If

        Catch ex As SQLite.SQLiteException
            ' The SQLite error code is returned, and _lastErrorMessage is not updated on this
            ' path.
            iRet = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any other exception returns 10000 and keeps its message for the caller.
            iRet = 10000
        End Try

        ' The method returns 0 on success, matching the other three inserts.
        InsertScadTcorner = iRet

    End Function

End Class
End Namespace
