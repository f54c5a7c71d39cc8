' Reads and creates the EstmRebar table of a SQLite database as part of the Database class.
' ReadEstmRebar sizes a 1-based array of EstmRebarxStructure from the table's record count. It
' then runs a caller-supplied statement and copies each row's columns into the matching structure
' fields by column name. CreateEstmRebarTable defines the columns whose names those matches depend
' on, so a column added to one must be added to the other and to the structure. Both share the
' class's _command object, and reading opens and closes the connection itself only when AutoAccess
' is set.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class Database

    'アクセス方法の選択
    '自動アクセスモード:True
    '明示的アクセスモード:False

    Public Function ReadEstmRebar(
                             ByRef rdatas() As FileFormat.EstmRebarxStructure,
                             Optional ByVal whereinfo As String = "SELECT * FROM EstmRebar") As Integer
        'EstmRebarレコードデータ抽出
        'rdatas()      : 取得したデータをセットするデータ郡
        'whereinfo     : Where情報
        '返り値        : 0        : 成功(データ無しを含む)
        '              : 上記以外 : エラーコード 

        ReadEstmRebar = 0
        ' The table name is used only for the record count from GetRecordNumber; the rows actually
        ' read come from whatever statement whereinfo holds.
        Dim keyword As String = "EstmRebar"

        'データセットの初期化
        ReDim rdatas(0)

        '自動アクセスモードなら、開く
        If AutoAccess Then Open()

        'レコードが存在するか
        Dim recNum As Integer = GetRecordNumber(keyword, "")
        ' Index 0 stays unused and rows go into 1..recNum. An empty table skips the query entirely
        ' and returns 0, with rdatas holding just the single element from the earlier ReDim.
        If recNum >= 1 Then
            'データセットの再設定
            ReDim rdatas(recNum)

            '構造体の初期化
            For i As Integer = 1 To recNum
                ' Every slot gets a new instance before reading, so a column that is NULL or
                ' missing from the query leaves that field as the new instance set it.
                rdatas(i) = New FileFormat.EstmRebarxStructure
            Next i

            '情報の取得
            ' whereinfo is the whole statement and runs as given, not just a WHERE clause appended
            ' to a fixed query.


            Try
                ' The statement replaces whatever _command held before. The default "SELECT * FROM
                ' EstmRebar" returns every column, while a narrower column list leaves the other
                ' fields at their initial values.
                _command.CommandText = whereinfo
                Dim reader As SQLite.SQLiteDataReader
                reader = _command.ExecuteReader()
                ' recNum is reused here as the 1-based write index, no longer the count. For
                ' example, with 3 records rdatas spans 0..3 and rows fill 1, 2 and 3; if
                ' whereinfo's filter returns only 2 rows, rdatas(3) stays a default element and
                ' the array is not shrunk.
                recNum = 1
                Do
                    reader.Read()
                    If Not reader.HasRows Then Exit Do

                    ' Columns are matched by name rather than position, so the order of the SELECT
                    ' list does not matter and column names not listed below are ignored.
                    For i As Integer = 0 To reader.FieldCount - 1
                        'データテーブルからデータ取得()
                        If reader.IsDBNull(i) = False Then
                            Select Case reader.GetName(i)
                                ' With Option Strict Off, each reader value is converted
                                ' implicitly to the field's type on assignment.
                                Case "ID" : rdatas(recNum).ID = reader("ID")
                                Case "BuzaiType" : rdatas(recNum).BuzaiType = reader("BuzaiType")
                                Case "FugoR" : rdatas(recNum).FugoR = reader("FugoR")
                                Case "Kai" : rdatas(recNum).Kai = reader("Kai")
                                Case "X1" : rdatas(recNum).X1 = reader("X1")
                                Case "Y1" : rdatas(recNum).Y1 = reader("Y1")
                                Case "X2" : rdatas(recNum).X2 = reader("X2")
                                Case "Y2" : rdatas(recNum).Y2 = reader("Y2")
                                ' Columns prefixed Offset_ and Asetu_ are stored in the nested
                                ' Offset and Asetu members rather than at the top level.
                                Case "Offset_X1" : rdatas(recNum).Offset.X1 = reader("Offset_X1")
                                Case "Offset_Y1" : rdatas(recNum).Offset.Y1 = reader("Offset_Y1")
                                Case "Offset_X2" : rdatas(recNum).Offset.X2 = reader("Offset_X2")
                                Case "Offset_Y2" : rdatas(recNum).Offset.Y2 = reader("Offset_Y2")
                                Case "KEI" : rdatas(recNum).KEI = reader("KEI")
                                Case "LL" : rdatas(recNum).LL = reader("LL")
                                Case "NN" : rdatas(recNum).NN = reader("NN")
                                Case "WeightUnit" : rdatas(recNum).WeightUnit = reader("WeightUnit")
                                Case "WeightHon" : rdatas(recNum).WeightHon = reader("WeightHon")
                                Case "Weight" : rdatas(recNum).Weight = reader("Weight")
                                Case "Pat" : rdatas(recNum).Pat = reader("Pat")
                                Case "BarMate" : rdatas(recNum).BarMate = reader("BarMate")
                                Case "Setuzoku_KEI" : rdatas(recNum).Setuzoku_KEI = reader("Setuzoku_KEI")
                                Case "Setuzoku_BarMate" : rdatas(recNum).Setuzoku_BarMate = reader("Setuzoku_BarMate")
                                Case "Tugi_Num" : rdatas(recNum).Tugi_Num = reader("Tugi_Num")
                                Case "Asetu_MainTan1Num" : rdatas(recNum).Asetu.MainTan1Num = reader("Asetu_MainTan1Num")
                                Case "Asetu_MainNakaNum" : rdatas(recNum).Asetu.MainNakaNum = reader("Asetu_MainNakaNum")
                                Case "Asetu_MainTan2Num" : rdatas(recNum).Asetu.MainTan2Num = reader("Asetu_MainTan2Num")
                                Case "Asetu_ToshiNum" : rdatas(recNum).Asetu.ToshiNum = reader("Asetu_ToshiNum")
                                Case "Asetu_SpanNum" : rdatas(recNum).Asetu.SpanNum = reader("Asetu_SpanNum")
                                Case "Asetu_HariLeng" : rdatas(recNum).Asetu.HariLeng = reader("Asetu_HariLeng")
                                Case "Asetu_KijyunLeng" : rdatas(recNum).Asetu.KijyunLeng = reader("Asetu_KijyunLeng")
                                Case "Asetu_Rate" : rdatas(recNum).Asetu.Rate = reader("Asetu_Rate")
                                Case "Asetu_Keisu1" : rdatas(recNum).Asetu.Keisu1 = reader("Asetu_Keisu1")
                                Case "Asetu_Keisu2" : rdatas(recNum).Asetu.Keisu2 = reader("Asetu_Keisu2")
                                Case "Asetu_Num" : rdatas(recNum).Asetu.Num = reader("Asetu_Num")
                                Case "Asetu_Bikou" : rdatas(recNum).Asetu.Bikou = reader("Asetu_Bikou")
                            End Select
                        End If
                    Next i

                    ' Advances to the next slot only after the whole row has been copied.
                    recNum += 1
                Loop
                reader.Close()

                ' A write index still at 1 means no row was read even though the count was at
                ' least one; this is reported with 10000, the same code used for other errors.
                If recNum < 2 Then ReadEstmRebar = 10000 'EstmRebarテーブルにレコードがありません
            Catch sle As SQLite.SQLiteException
                ' SQLite failures return the library's own error code, and _lastErrorMessage is
                ' set only for other exceptions.
                ReadEstmRebar = sle.ErrorCode
            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ReadEstmRebar = 10000    'その他のエラー
            End Try
        Else
            ' An empty table counts as success, so callers cannot tell it from a read that
            ' returned rows except by the array size.
            ReadEstmRebar = 0        'レコードが存在しない
        End If

        'エラーがあればDurty Flgセット
        If ReadEstmRebar <> 0 Then _succeeded = False

        '自動アクセスモードなら、閉じる
        If AutoAccess Then Close()

    End Function

    ''' <summary>
    ''' Uses CREATE TABLE IF NOT EXISTS, so calling this on a database that already has the table
    ''' leaves the table and its rows unchanged. It returns False only when executing the statement
    ''' throws.
    ''' </summary>
    Private Function CreateEstmRebarTable() As Boolean
        'EstmRebarテーブル生成関数
        'CreateEstmRebarTable : 成功時、True

        CreateEstmRebarTable = True

        Dim keyword As String = "EstmRebar"

        '存在チェックせずに、とりあえず作ってみる
        'SQL文の作成
        Dim sql As String
        ' Each column name here must match a Case label in ReadEstmRebar exactly, since rows are
        ' copied by the name the reader reports.
        sql = "CREATE TABLE  IF NOT EXISTS " & keyword & "( "
        sql = sql & "ID INTEGER(8) Primary Key,"
        sql = sql & "BuzaiType INTEGER(2) ,"        '部材型
        sql = sql & "FugoR TEXT(50) ,"              '符号接頭語
        sql = sql & "Kai INTEGER(3) ,"              '階
        sql = sql & "X1 INTEGER(3) ,"               '通り端部①
        sql = sql & "Y1 INTEGER(3) ,"               '通り端部①
        sql = sql & "X2 INTEGER(3) ,"               '通り端部②
        sql = sql & "Y2 INTEGER(3) ,"               '通り端部②
        ' The Offset_ columns are unsized REAL values that ReadEstmRebar stores in the nested
        ' Offset member.
        sql = sql & "Offset_X1 REAL ,"
        sql = sql & "Offset_Y1 REAL ,"
        sql = sql & "Offset_X2 REAL ,"
        sql = sql & "Offset_Y2 REAL ,"
        sql = sql & "KEI TEXT(10) ,"                '径
        sql = sql & "LL REAL ,"                     '長さ 
        sql = sql & "NN REAL ,"                     '本数
        sql = sql & "WeightUnit REAL ,"             '単位重量
        sql = sql & "WeightHon REAL ,"              '本質量
        sql = sql & "Weight REAL ,"                 '質量
        sql = sql & "Pat TEXT(30) ,"                '鉄筋パターン
        sql = sql & "BarMate TEXT(8) ,"             '受材位置 "RIGHT","LEFT","CENTER","NONE","AUTO"
        sql = sql & "Setuzoku_KEI TEXT(10) ,"       '梁接続継手径
        sql = sql & "Setuzoku_BarMate TEXT(30) ,"   '梁接続受材位置 "RIGHT","LEFT","CENTER","NONE","AUTO"数値
        sql = sql & "Tugi_Num REAL ,"               '継ぎ数
        ' The Asetu_ columns from here on are stored by ReadEstmRebar in the nested Asetu member.
        sql = sql & "Asetu_MainTan1Num INTEGER(8) ,"       '主筋梁貫通本数(余長無し)
        sql = sql & "Asetu_MainNakaNum INTEGER(8) ,"       '主筋梁貫通本数
        sql = sql & "Asetu_MainTan2Num INTEGER(8) ,"       '主筋梁継ぎ本数
        sql = sql & "Asetu_ToshiNum INTEGER(8) ,"    '中間支点本数
        sql = sql & "Asetu_SpanNum INTEGER(8) ,"     'スパン数
        sql = sql & "Asetu_HariLeng REAL ,"     '梁スパン論長
        sql = sql & "Asetu_KijyunLeng REAL ,"     '梁基準梁論長さ(共通長)
        sql = sql & "Asetu_Rate REAL ,"             '掛かり長さ率
        sql = sql & "Asetu_Keisu1 REAL ,"           '係数(部材種別の)
        sql = sql & "Asetu_Keisu2 REAL ,"           '係数(主筋の位置として)
        sql = sql & "Asetu_Num REAL ,"              '算定本数
        sql = sql & "Asetu_Bikou TEXT(20) )"        '備考

        'SQLコマンドに設定する
        Try
            ' The shared _command is overwritten, so any statement it held before is lost.
            _command.CommandText = sql

            'テーブルの作成
            If _command.ExecuteNonQuery < 0 Then
                ' ClearTable runs only when ExecuteNonQuery reports a negative value; an exception
                ' skips it and goes straight to the Catch.
                ClearTable(keyword)
            End If
        Catch ex As Exception     'エラー時
            ' Unlike ReadEstmRebar, the exception message is not kept, so the caller sees only
            ' False.
            CreateEstmRebarTable = False
        End Try

    End Function


End Class
End Namespace
