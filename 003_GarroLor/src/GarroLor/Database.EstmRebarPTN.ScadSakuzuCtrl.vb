' Stores estimate data in a SQLite database through the shared `_command` of the partial Database
' class. It creates the EstmSteel and EstmRebarPTN tables when they are missing, writes and reads
' EstmRebarPTN rows, and loads the drawing control records together with their dependent tables.
' Each public method follows the same sequence: open the connection when AutoAccess is set, do its
' work with `_command`, and on failure clear `_succeeded` and keep `_lastErrorMessage` for
' non-SQLite exceptions. It then closes the connection again when AutoAccess is set. Record arrays
' are 1-based with element 0 unused, and return codes are 0, 10000 or a SQLite error code.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCConstants
Imports SCStructures
Imports SCADtoSBIM.modEum

Namespace GarroLor
Partial Public Class Database

	'SQLite操作用変数

    Private Function CreateEstmSteelTable() As Boolean
        ' Returns True unless building or running the statement throws; the exception is
        ' swallowed, so callers only ever see False.
        Dim suc As Boolean = True
        ' Because the statement uses IF NOT EXISTS, an existing EstmSteel table keeps its current
        ' columns; a column added below only appears in newly created databases.
        Dim tablename As String = "EstmSteel"    '生成する表の名称
        Dim strCreate As String
        '[CREATE TABLE TableName("XX)]
        strCreate = "CREATE TABLE " _
            & " IF NOT EXISTS " & tablename & "( "
        ' Sizes such as INTEGER(8) and TEXT(32) only steer SQLite's type affinity and are not
        ' enforced, so longer text is stored whole.
        strCreate &= "ID INTEGER(8) Primary Key,"   'ID
        strCreate &= "BuzaiType INTEGER(2) ,"    '部材タイプ
        strCreate &= "Fugo TEXT(32) ,"            '記号
        strCreate &= "Kai INTEGER(3) ,"       '階
        strCreate &= "X1 INTEGER(3) ,"          '節点
        strCreate &= "Y1 INTEGER(3) ,"          '節点
        strCreate &= "X2 INTEGER(3) ,"          '節点
        strCreate &= "Y2 INTEGER(3) ,"          '節点
        strCreate &= "Offset_X1 REAL ,"            'ｵﾌｾｯﾄ（mm)ｘ
        strCreate &= "Offset_Y1 REAL ,"            'ｵﾌｾｯﾄ（mm)ｙ
        strCreate &= "Offset_X2 REAL ,"            'ｵﾌｾｯﾄ（mm)ｘ
        strCreate &= "Offset_Y2 REAL ,"            'ｵﾌｾｯﾄ（mm)ｙ
        strCreate &= "Danmen_Keijyo TEXT(2) ,"      '断面情報・形状名称
        strCreate &= "Danmen_Sunpo TEXT(30) ,"     '断面情報・寸法
        strCreate &= "Danmen_Area REAL ,"                  '断面情報・断面積
        strCreate &= "Mate TEXT(20) ,"             '材質
        strCreate &= "Leng REAL ,"                  '長さ
        strCreate &= "LLFlag INTEGER(1) ,"        '長尺フラグ:0 通常　1:700上　2:600切り上げ　3:500上　4:400上
        strCreate &= "NN INTEGER(8) ,"        '数量
        strCreate &= "WeightUnit REAL ,"        '重量単価
        strCreate &= "WeightHon REAL ,"             '重量本
        strCreate &= "Weight REAL ,"        '重量合計

        ' The joint columns repeat in groups: the splice member, then flange-outer, flange-inner,
        ' web and web-H4 plates, then flange, web and web-H4 bolts. Each plate group has `_Sunpo`,
        ' `_t`, `_Mate`, `_WeiPlate`, `_NN` and `_Weight`, and each bolt group has `_Kei`,
        ' `_KubiLen`, `_Mate`, `_Matrix`, `_MatrixFlag` and `_NN`.
        strCreate &= "Sigu_S INTEGER(1) ,"  '継ぎ手(始端)
        strCreate &= "Sigu_E INTEGER(1) ,"  '継ぎ手(終端)
        strCreate &= "TugiteBozai_Hoko INTEGER(1) ,"  '継ぎ手部材・添板方向
        strCreate &= "TugiteBozai_Sunpo TEXT(30) ,"  '継ぎ手部材・添板寸法
        strCreate &= "TugiteBozai_h3 REAL ,"          '継ぎ手部材・H3
        strCreate &= "TugiteBozai_h4 REAL ,"          '継ぎ手部材・H4
        strCreate &= "TugiteBozai_Mate TEXT(20) ,"     '継ぎ手部材・材質

        strCreate &= "TugitePlate_FlanOut_Sunpo TEXT(10) ,"  '継ぎ手プレート・フランジ外側・寸法
        strCreate &= "TugitePlate_FlanOut_t REAL ,"          '継ぎ手プレート・フランジ外側・ｔ
        strCreate &= "TugitePlate_FlanOut_Mate TEXT(20) ,"     '継ぎ手プレート・フランジ外側・材質
        strCreate &= "TugitePlate_FlanOut_WeiPlate REAL ,"          '継ぎ手プレート・フランジ外側・数量と目小
        strCreate &= "TugitePlate_FlanOut_NN INTEGER(8) ,"        '継ぎ手プレート・フランジ外側・目小
        strCreate &= "TugitePlate_FlanOut_Weight REAL ,"          '継ぎ手プレート・フランジ外側・重量

        strCreate &= "TugitePlate_FlanIn_Sunpo TEXT(10) ,"  '継ぎ手プレート・フランジ内側・寸法
        strCreate &= "TugitePlate_FlanIn_t REAL ,"          '継ぎ手プレート・フランジ内側・ｔ
        strCreate &= "TugitePlate_FlanIn_Mate TEXT(20) ,"     '継ぎ手プレート・フランジ内側・材質
        strCreate &= "TugitePlate_FlanIn_WeiPlate REAL ,"          '継ぎ手プレート・フランジ内側・数量と目小
        strCreate &= "TugitePlate_FlanIn_NN INTEGER(8) ,"        '継ぎ手プレート・フランジ内側・目小
        strCreate &= "TugitePlate_FlanIn_Weight REAL ,"          '継ぎ手プレート・フランジ内側・重量

        strCreate &= "TugitePlate_Web_Sunpo TEXT(10) ,"  '継ぎ手プレート・ｳｪﾌﾞ・寸法
        strCreate &= "TugitePlate_Web_t REAL ,"          '継ぎ手プレート・ｳｪﾌﾞ・ｔ
        strCreate &= "TugitePlate_Web_Mate TEXT(20) ,"     '継ぎ手プレート・ｳｪﾌﾞ・材質
        strCreate &= "TugitePlate_Web_WeiPlate REAL ,"          '継ぎ手プレート・ｳｪﾌﾞ・数量と目小
        strCreate &= "TugitePlate_Web_NN INTEGER(8) ,"        '継ぎ手プレート・ｳｪﾌﾞ・目小
        strCreate &= "TugitePlate_Web_Weight REAL ,"          '継ぎ手プレート・ｳｪﾌﾞ・重量

        strCreate &= "TugitePlate_WebH4_Sunpo TEXT(10) ,"  '継ぎ手プレート・ｳｪﾌﾞH4・寸法
        strCreate &= "TugitePlate_WebH4_t REAL ,"          '継ぎ手プレート・ｳｪﾌﾞH4・ｔ
        strCreate &= "TugitePlate_WebH4_Mate TEXT(20) ,"     '継ぎ手プレート・ｳｪﾌﾞH4・材質
        strCreate &= "TugitePlate_WebH4_WeiPlate REAL ,"          '継ぎ手プレート・ｳｪﾌﾞH4・数量と目小
        strCreate &= "TugitePlate_WebH4_NN INTEGER(8) ,"        '継ぎ手プレート・ｳｪﾌﾞH4・目小
        strCreate &= "TugitePlate_WebH4_Weight REAL ,"          '継ぎ手プレート・ｳｪﾌﾞH4・重量
        strCreate &= "TugitePlate_OneSetWeight REAL ,"          '継ぎ手プレート・ボルト1セットの質量

        strCreate &= "TugiteBolt_Flan_Kei TEXT(3) ,"  '継手ボルト・フランジ 種類と寸法
        strCreate &= "TugiteBolt_Flan_KubiLen REAL ,"          '継手ボルト・フランジ 首下長さ
        strCreate &= "TugiteBolt_Flan_Mate TEXT(5) ,"     '継手ボルト・フランジ 材質
        strCreate &= "TugiteBolt_Flan_Matrix TEXT(10) ,"     '継手ボルト・フランジ ボルト本数マトリックス
        strCreate &= "TugiteBolt_Flan_MatrixFlag INTEGER(1) ,"     '継手ボルト・フランジ マトリックスフラグ
        strCreate &= "TugiteBolt_Flan_NN INTEGER(8) ,"        '継手ボルト・フランジ 目小

        strCreate &= "TugiteBolt_Web_Kei TEXT(3) ,"  '継手ボルト・ウェブ 種類と寸法
        strCreate &= "TugiteBolt_Web_KubiLen REAL ,"          '継手ボルト・ウェブ 首下長さ
        strCreate &= "TugiteBolt_Web_Mate TEXT(5) ,"     '継手ボルト・ウェブ 材質
        strCreate &= "TugiteBolt_Web_Matrix TEXT(10) ,"     '継手ボルト・ウェブ ボルト本数マトリックス
        strCreate &= "TugiteBolt_Web_MatrixFlag INTEGER(1) ,"     '継手ボルト・ウェブ マトリックスフラグ
        strCreate &= "TugiteBolt_Web_NN INTEGER(8) ,"        '継手ボルト・ウェブ 目小

        strCreate &= "TugiteBolt_WebH4_Kei TEXT(3) ,"  '継手ボルト・ウェブH4 種類と寸法
        strCreate &= "TugiteBolt_WebH4_KubiLen REAL ,"          '継手ボルト・ウェブH4 首下長さ
        strCreate &= "TugiteBolt_WebH4_Mate TEXT(5) ,"     '継手ボルト・ウェブH4 材質
        strCreate &= "TugiteBolt_WebH4_Matrix TEXT(10) ,"     '継手ボルト・ウェブH4 ボルト本数マトリックス
        strCreate &= "TugiteBolt_WebH4_MatrixFlag INTEGER(1) ,"     '継手ボルト・ウェブH4 マトリックスフラグ
        ' Only this last fragment closes the column list with a parenthesis; a column appended
        ' after it must take over the parenthesis, and every earlier fragment must end with a
        ' comma.
        strCreate &= "TugiteBolt_WebH4_NN INTEGER(8) )"        '継手ボルト・ウェブH4 目小

        Try
            _command.CommandText = strCreate
            ' ClearTable is reached only when ExecuteNonQuery reports a negative count; when the
            ' table already exists the CREATE does nothing and its rows stay.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable(tablename)
            End If
        Catch ex As Exception
            suc = False
        End Try
        Return suc
    End Function
    '*************************************************************************************************
    '   機能：鉄筋注釈情報を書き込む
    '   引数：wdata     鉄筋注釈情報
    '   戻値：0         正常終了
    '         10000     引数エラー
    '         それ以外  SQLiteのエラーコード
    '*************************************************************************************************
    Public Function WriteEstmRebarPTN(ByVal wdata() As FileFormat.EstmRebarPTNxStructure) As Integer
        Dim errcode As Integer = 0
        Dim strSQL As String
        Dim tablename As String = "EstmRebarPTN"

        ' With AutoAccess the method opens the connection itself, so every exit path below, the
        ' early one included, must close it again.
        If AutoAccess Then
            Call Open()
        End If

        '該当テーブルが存在しないとき、テーブルの作成
        Call CreateEstmRebarPTNTable()

        '引数チェック
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            ' Empty input means no array, or an array holding only the unused element 0. Nothing
            ' is inserted, and errcode is still 0, so 0 is returned after the table has already
            ' been created.
            If AutoAccess Then Call Close()
            WriteEstmRebarPTN = errcode
            Exit Function
        End If

        ' The column list and the @-parameter list must stay in the same order and match the
        ' columns created by CreateEstmRebarPTNTable and read back in ReadEstmRebarPTN. Values are
        ' bound as parameters, so text such as Fugo or Bikou never becomes part of the SQL text.
        strSQL = "INSERT INTO " & tablename & "("
        strSQL &= "ID,"                             'ID
        strSQL &= "BuzaiType,"                      '部材タイプ
        strSQL &= "Fugo,"                           '記号
        strSQL &= "Kai,"                            '階
        strSQL &= "X1,"                             '節点
        strSQL &= "Y1,"                             '節点
        strSQL &= "X2,"                             '節点
        strSQL &= "Y2,"                             '節点
        strSQL &= "Offset_X1,"                      'ｵﾌｾｯﾄ（mm)ｘ
        strSQL &= "Offset_Y1,"                      'ｵﾌｾｯﾄ（mm)ｙ
        strSQL &= "Offset_X2,"                      'ｵﾌｾｯﾄ（mm)ｘ
        strSQL &= "Offset_Y2,"                      'ｵﾌｾｯﾄ（mm)ｙ
        strSQL &= "KEI,"                            '径
        strSQL &= "TeichakuType,"                   '定着長さフラグ
        strSQL &= "NN,"                             '目小
        strSQL &= "Bikou)"                          '備考
        strSQL &= " VALUES (  "
        strSQL &= "@ID,"                            'ID
        strSQL &= "@BuzaiType,"                     '部材タイプ
        strSQL &= "@Fugo,"                          '記号
        strSQL &= "@Kai,"                           '階
        strSQL &= "@X1,"                            '節点
        strSQL &= "@Y1,"                            '節点
        strSQL &= "@X2,"                            '節点
        strSQL &= "@Y2,"                            '節点
        strSQL &= "@Offset_X1,"                     'ｵﾌｾｯﾄ（mm)ｘ
        strSQL &= "@Offset_Y1,"                     'ｵﾌｾｯﾄ（mm)ｙ
        strSQL &= "@Offset_X2,"                     'ｵﾌｾｯﾄ（mm)ｘ
        strSQL &= "@Offset_Y2,"                     'ｵﾌｾｯﾄ（mm)ｙ
        strSQL &= "@KEI,"                           '径
        strSQL &= "@TeichakuType,"                  '定着長さフラグ
        strSQL &= "@NN,"                            '目小
        strSQL &= "@Bikou)"                         '備考

        Try
            ' Starts at index 1, so wdata(0) is never written; each pass issues its own INSERT, so
            ' n records mean n statements.
            For i As Integer = 1 To UBound(wdata)
                ' Parameters are cleared and rebuilt on every pass because `_command` is shared,
                ' so nothing bound for an earlier row or an earlier use of the command stays
                ' attached.
                _command.Parameters.Clear()
                ' ID is the table's primary key, so a record whose ID is already stored raises a
                ' SQLiteException, which leaves the loop with the remaining records unwritten.
                _command.Parameters.Add("@ID", DbType.Int32).Value = wdata(i).ID          'ID
                ' With Option Strict Off each structure field goes into Value without casts;
                ' DbType decides how the provider binds it, for example Int16 for floor and node
                ' numbers.
                _command.Parameters.Add("@BuzaiType", DbType.Int16).Value = wdata(i).BuzaiType '部材タイプ
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo     '記号
                _command.Parameters.Add("@Kai", DbType.Int16).Value = wdata(i).Kai        '階
                _command.Parameters.Add("@X1", DbType.Int16).Value = wdata(i).X1          '節点
                _command.Parameters.Add("@Y1", DbType.Int16).Value = wdata(i).Y1          '節点
                _command.Parameters.Add("@X2", DbType.Int16).Value = wdata(i).X2          '節点
                _command.Parameters.Add("@Y2", DbType.Int16).Value = wdata(i).Y2          '節点
                _command.Parameters.Add("@Offset_X1", DbType.Double).Value = wdata(i).Offset.X1   'ｵﾌｾｯﾄ（mm)ｘ
                _command.Parameters.Add("@Offset_Y1", DbType.Double).Value = wdata(i).Offset.Y1   'ｵﾌｾｯﾄ（mm)ｙ
                _command.Parameters.Add("@Offset_X2", DbType.Double).Value = wdata(i).Offset.X2   'ｵﾌｾｯﾄ（mm)ｘ
                _command.Parameters.Add("@Offset_Y2", DbType.Double).Value = wdata(i).Offset.Y2   'ｵﾌｾｯﾄ（mm)ｙ
                _command.Parameters.Add("@KEI", DbType.String).Value = wdata(i).KEI       '径
                _command.Parameters.Add("@TeichakuType", DbType.Int16).Value = wdata(i).TeichakuType '定着長さフラグ
                _command.Parameters.Add("@NN", DbType.Int32).Value = wdata(i).NN          '目小
                _command.Parameters.Add("@Bikou", DbType.String).Value = wdata(i).Bikou   '備考

                _command.CommandText = strSQL

                errcode = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the rows inserted: 1 becomes 0 for success, and 0
                ' becomes 10000.
                If errcode > 0 Then
                    errcode = 0
                Else
                    errcode = 10000
                End If
            Next i
        Catch ex As SQLiteException
            '整合性制約違反の場合（既に登録されています）
            errcode = ex.ErrorCode
        Catch ex As Exception
            ' Non-SQLite exceptions keep their message and return 10000, while SQLite errors above
            ' return the provider's code without storing a message.
            _lastErrorMessage = ex.Message
            errcode = 10000
        End Try

        ' This method only clears `_succeeded`; it never sets it back to True.
        If errcode <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then
            Call Close()
        End If

        ' UpdateJobInfo runs only after a write that ended with code 0 and, under AutoAccess,
        ' after the connection has been closed.
        If errcode = 0 Then
            Call UpdateJobInfo()
        End If

        WriteEstmRebarPTN = errcode

    End Function
	'*************************************************************************************************
	'   機能：鉄筋注釈情報を読み込む
	'   引数：rdatas     読み込み先
	'         whereinfo  抽出条件
	'   戻値：0         正常終了
	'         10000     引数エラー
	'         それ以外  SQLiteのエラーコード
	'*************************************************************************************************
	Public Function ReadEstmRebarPTN(ByRef rdatas() As FileFormat.EstmRebarPTNxStructure _
								   , Optional ByVal whereinfo As String = "SELECT * FROM EstmRebarPTN") As Integer
		Dim errcode As Integer = 0
		Dim tablename As String = "EstmRebarPTN"
		Dim length As Integer
        Dim i, j As Integer
        Dim FieldName As String     'フィールド名
        Dim dr As SQLiteDataReader = Nothing

        ' rdatas is reset to one unused element first, so the caller gets an array with no records
        ' on the early exit.
        ReDim rdatas(0)

        If AutoAccess Then
            Call Open()
        End If

        ' The array is sized from GetRecordNumber(tablename, "") rather than from the query in
        ' whereinfo. Example: if that count is 10 and whereinfo returns 3 rows, records 4 to 10
        ' keep their default values.
        length = GetRecordNumber(tablename, "")

        ' A count below 1 returns 0 with no records, and whereinfo is never run.
        If length < 1 Then
            If AutoAccess Then Call Close()
            ReadEstmRebarPTN = 0
            Exit Function
        End If

        ReDim rdatas(length)

        '最大長さまで配列を初期化する。
        '11/08/09
        For i = 1 To length
            ' Every slot gets a new structure before reading, so fields whose column is NULL or
            ' not selected still hold defaults.
            rdatas(i) = New FileFormat.EstmRebarPTNxStructure
        Next i

        Try
            ' whereinfo is a complete SQL statement run as given, not only a WHERE clause; the
            ' default selects every row of EstmRebarPTN.
            _command.CommandText = whereinfo
            dr = _command.ExecuteReader   'コマンドの実行及びレコードの取得
            i = 1
            Do
                ' The Boolean returned by Read is not used; the loop ends on the HasRows check
                ' that follows.
                dr.Read()
                If dr.HasRows = False Then Exit Do  '読み込みデータが存在しなければ抜ける
                '項目ごとにレコードを読み込む
                For j = 0 To dr.FieldCount - 1
                    ' NULL columns are skipped, leaving that field at the default set above.
                    If dr.IsDBNull(j) = False Then
                        FieldName = dr.GetName(j)
                        ' Fields are matched by column name, so a SELECT may list columns in any
                        ' order or subset; columns with other names are ignored.
                        Select Case FieldName
                            Case "ID"
                                ' With Option Strict Off the value from dr.Item is converted to
                                ' the field's type at run time; a value that cannot convert throws
                                ' and is reported as 10000.
                                rdatas(i).ID = dr.Item("ID")
                            Case "BuzaiType"
                                rdatas(i).BuzaiType = dr.Item("BuzaiType")
                            Case "Fugo"
                                rdatas(i).Fugo = dr.Item("Fugo")
                            Case "Kai"
                                rdatas(i).Kai = dr.Item("Kai")
                            Case "X1"
                                rdatas(i).X1 = dr.Item("X1")            '節点
                            Case "Y1"
                                rdatas(i).Y1 = dr.Item("Y1")            '節点
                            Case "X2"
                                rdatas(i).X2 = dr.Item("X2")            '節点
                            Case "Y2"
                                rdatas(i).Y2 = dr.Item("Y2")            '節点
                            Case "Offset_X1"
                                rdatas(i).Offset.X1 = dr.Item("Offset_X1")      'ｵﾌｾｯﾄ（mm)ｘ
                            Case "Offset_Y1"
                                rdatas(i).Offset.Y1 = dr.Item("Offset_Y1")      'ｵﾌｾｯﾄ（mm)ｙ
                            Case "Offset_X2"
                                rdatas(i).Offset.X2 = dr.Item("Offset_X2")      'ｵﾌｾｯﾄ（mm)ｘ
                            Case "Offset_Y2"
                                rdatas(i).Offset.Y2 = dr.Item("Offset_Y2")      'ｵﾌｾｯﾄ（mm)ｙ
                            Case "KEI"
                                rdatas(i).KEI = dr.Item("KEI")
                            Case "TeichakuType"
                                rdatas(i).TeichakuType = dr.Item("TeichakuType")
                            Case "NN"
                                rdatas(i).NN = dr.Item("NN")
                            Case "Bikou"
                                rdatas(i).Bikou = dr.Item("Bikou")
                        End Select
                    End If
                Next j
                ' i advances once per row. If the query returns more rows than the count above,
                ' the next assignment indexes past the array and the general handler returns
                ' 10000.
                i += 1
            Loop
            dr.Close()
            ' i still at 1 means the query returned no rows, which returns 10000 even though the
            ' table count was positive.
            If i < 2 Then '引数エラーの場合、10000を返す
                errcode = 10000
            End If
        Catch ex As SQLiteException
            '整合性制約違反の場合（既に登録されています）
            errcode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errcode = 10000
        Finally
            ' Closes the reader only when an exception left it open; on the normal path it is
            ' already closed.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try

        If errcode <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then
            Call Close()
        End If

        ReadEstmRebarPTN = errcode

    End Function
	''' <summary>
	''' Creates EstmRebarPTN when it is missing and is called by WriteEstmRebarPTN before every
	''' write. Like CreateEstmSteelTable it returns False on any exception, but WriteEstmRebarPTN
	''' does not look at the result.
	''' </summary>
	Private Function CreateEstmRebarPTNTable() As Boolean
		Dim suc As Boolean = True
		Dim tablename As String = "EstmRebarPTN"	'生成する表の名称
		Dim strCreate As String
		'[CREATE TABLE TableName("XX)]
		strCreate = "CREATE TABLE " _
			& " IF NOT EXISTS " & tablename & "( "
		' These sixteen columns are the ones WriteEstmRebarPTN inserts and ReadEstmRebarPTN maps
		' by name, so a new column must be added in all three places. An existing table keeps its
		' old layout because of IF NOT EXISTS.
		strCreate &= "ID INTEGER(8) Primary Key,"		            'ID
		strCreate &= "BuzaiType INTEGER(2) ,"		                '部材タイプ
		strCreate &= "Fugo TEXT(32) ,"	    		                '記号
		strCreate &= "Kai INTEGER(3) ,"		                        '階
		strCreate &= "X1 INTEGER(3) ,"		                        '節点
		strCreate &= "Y1 INTEGER(3) ,"		                        '節点
		strCreate &= "X2 INTEGER(3) ,"		                        '節点
		strCreate &= "Y2 INTEGER(3) ,"		                        '節点
		strCreate &= "Offset_X1 REAL ,"		                        'ｵﾌｾｯﾄ（mm)ｘ
		strCreate &= "Offset_Y1 REAL ,"		                        'ｵﾌｾｯﾄ（mm)ｙ
		strCreate &= "Offset_X2 REAL ,"		                        'ｵﾌｾｯﾄ（mm)ｘ
		strCreate &= "Offset_Y2 REAL ,"		                        'ｵﾌｾｯﾄ（mm)ｙ
		strCreate &= "KEI TEXT(10) ,"		                        '径
		strCreate &= "TeichakuType INTEGER(1) ,"	                '定着長さフラグ
		strCreate &= "NN INTEGER(8) ,"          	                '目小
		strCreate &= "Bikou TEXT(20) )"		 	                    '備考

		Try
			_command.CommandText = strCreate
			If _command.ExecuteNonQuery() < 0 Then
				ClearTable(tablename)
			End If
		Catch ex As Exception
			suc = False
		End Try

		Return suc

    End Function
    '*************************************************************************************************
    '   機能：SCADと積算連携　作図制御基本情報を読み込む
    '   引数：ScadSakuzuCtrl()  読み込み先
    '         SystemFlag        システムテーブルから読み込むとき True
    '   戻値：0                 正常終了
    '         10000             引数エラー
    '         それ以外          SQLiteのエラーコード
    '*************************************************************************************************
    Public Function ReadScadSakuzuCtrlAll(ByRef ScadSakuzuCtrl() As FileFormat.ScadSakuzuCtrlxStructure, Optional ByVal SystemFlag As Boolean = False) As Integer

        Dim errcode As Integer = 0
        Dim strSQL As String
        Dim length As Integer
        Dim i, j As Integer
        Dim strTable As String
        Dim FieldName As String     'フィールド名
        Dim dr As SQLiteDataReader
        ' defaultData is built first and becomes the result whenever the table count is below 1 or
        ' any error occurs, so callers get either the stored records or the defaults.
        Dim defaultData() As FileFormat.ScadSakuzuCtrlxStructure

        'デフォルト戻り値設定
        defaultData = DefaultDataSet.CreateDefaultScadSakuzu()
        ReDim ScadSakuzuCtrl(0)

        ' SystemFlag chooses TblScadSakuzuCtrl instead of ScadSakuzuCtrl and is also passed to
        ' every dependent load below.
        If SystemFlag Then
            strTable = "TblScadSakuzuCtrl"
        Else
            strTable = "ScadSakuzuCtrl"
        End If

        ' For a system read, DBname is replaced by BasicTool.TableFile before Open unless it
        ' already contains ".sirSys"; nothing here restores the previous name afterwards.
        If SystemFlag AndAlso ((DBname = "") OrElse (DBname.Contains(".sirSys") = False)) Then DBname = BasicTool.TableFile '決め打ちでテーブルファイル名を設定

        If AutoAccess = True Then Call Open()

        length = GetRecordNumber(strTable, "")

        If length < 1 Then
            If AutoAccess = True Then Call Close()

            ' A count below 1 is not treated as an error: the defaults are returned with code 0.
            ScadSakuzuCtrl = defaultData
            ReadScadSakuzuCtrlAll = 0

            Exit Function
        End If

        ReDim ScadSakuzuCtrl(length)

        '最大長さまで配列を初期化する。
        For i = 1 To length
            ScadSakuzuCtrl(i) = New FileFormat.ScadSakuzuCtrlxStructure
        Next i

        ' Unlike ReadEstmRebarPTN, the query here is fixed to all rows of the chosen table.
        strSQL = "Select * FROM " + strTable
        Try
            _command.CommandText = strSQL
            dr = _command.ExecuteReader   'コマンドの実行及びレコードの取得
            ' From here length counts the rows actually read and doubles as the 1-based array
            ' index.
            length = 0
            Do While (True)
                dr.Read()

                If dr.HasRows = False Then Exit Do  '読み込みデータが存在しなければ抜ける
                length = length + 1

                '項目ごとにレコードを読み込む
                For j = 0 To dr.FieldCount - 1
                    If dr.IsDBNull(j) = False Then

                        FieldName = dr.GetName(j)

                        ' Only these eight columns are mapped by name; the other members of each
                        ' record are filled by the dependent loads after the reader is closed.
                        Select Case FieldName
                            Case "TblID"
                                ScadSakuzuCtrl(length).TblID = dr.Item("TblID")

                            Case "St3Title"
                                ScadSakuzuCtrl(length).St3Title = dr.Item("St3Title")

                            Case "St3Comment"
                                ScadSakuzuCtrl(length).St3Comment = dr.Item("St3Comment")

                            Case "St3FileName"
                                ScadSakuzuCtrl(length).St3FileName = dr.Item("St3FileName")

                            Case "MgrTableName"
                                ScadSakuzuCtrl(length).MgrTableName = dr.Item("MgrTableName")

                            Case "MgrTableComment"
                                ScadSakuzuCtrl(length).MgrTableComment = dr.Item("MgrTableComment")

                            Case "SakuzuTableMgrID"
                                ScadSakuzuCtrl(length).SakuzuTableMgrID = dr.Item("SakuzuTableMgrID")

                            Case "UseFlag"
                                ScadSakuzuCtrl(length).UseFlag = dr.Item("UseFlag")

                        End Select
                    End If
                Next j
            Loop
            dr.Close()

            ' A positive count followed by no rows read returns 10000, which swaps in the defaults
            ' below.
            If length = 0 Then
                errcode = 10000
            Else
                errcode = 0
                ' Each record's TblID keys its dependent data: every load receives that TblID, one
                ' member of the same record and SystemFlag. If the TblID column was NULL, the
                ' lookups use the structure's default value.
                For i = 1 To length
                    ' These calls run only after dr.Close, so this method's reader is no longer
                    ' open while they execute.
                    errcode = LoadDwMsize(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).DwMsize, SystemFlag)
                    errcode = LoadFontRecord(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).DwMfont, SystemFlag)
                    errcode = LoadMichi(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).DwMichi, SystemFlag)
                    errcode = LoadMslt(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).DwMslt, SystemFlag)
                    errcode = LoadMrot(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).DwMrot, SystemFlag)
                    errcode = LoadParameterRow(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).KakoPar, SystemFlag)
                    errcode = LoadScadMListW(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).MListW, SystemFlag)
                    errcode = LoadZuDimRecords(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).ZuDim, SystemFlag)
                    errcode = LoadTagStCtrlRecords(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).TagStCtrl, SystemFlag)
                    errcode = LoadParamCsv(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).TagDef, SystemFlag)
                    errcode = LoadRecords(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).DwJyoken, SystemFlag)
                    errcode = LoadControlTables(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).TekkinCtrl, SystemFlag)
                    errcode = LoadTekName(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).TekName, SystemFlag)
                    errcode = LoadKouzaiList(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).SKouzai, SystemFlag)
                    errcode = LoadTcorner(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).Tcorner, SystemFlag)
                    errcode = LoadLayerControls(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).LayerCtrl, SystemFlag)
                    errcode = LoadScadLayZoku(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).LayZoku, SystemFlag)
                    errcode = LoadScadLineKind(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).LineKind, SystemFlag)
                    errcode = LoadScadSakuzuEdit(ScadSakuzuCtrl(i).TblID, ScadSakuzuCtrl(i).SakuzuEdit, SystemFlag)
                Next i
                ' Each dependent load's return code overwrites the previous one and all are
                ' discarded here, so a failing load still yields 0 and keeps the records already
                ' read.
                errcode = 0
            End If

        Catch ex As SQLiteException
            '整合性制約違反の場合（既に登録されています）
            errcode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errcode = 10000
        End Try


        ' On any error the partly filled array is replaced by the defaults, discarding records
        ' read before the failure.
        If errcode <> 0 Then
            ScadSakuzuCtrl = defaultData
            _succeeded = False
        End If

        If AutoAccess = True Then Call Close()

        ReadScadSakuzuCtrlAll = errcode

    End Function

End Class
End Namespace
