Option Strict Off
Option Explicit On

Imports SCDS
Imports System.Data.SQLite
Imports System.Windows.Forms
Imports SCEC

Namespace GarroLor


Partial Public Class Database

#Region "局所変数"
#End Region

#Region "■　GJJSTA用関数"
    ''' <summary>
    ''' DB作成(GJJSTA用)
    ''' </summary>
    ''' <returns>True:作成可 False:作成失敗</returns>
    ''' <remarks></remarks>

    Private Function CreateGjjstaTable() As Boolean
        ' Builds the GJJSTA CREATE TABLE statement by concatenation and runs it on the shared
        ' _command. IF NOT EXISTS leaves an existing table untouched, so a column added to this
        ' list never reaches a database that already has GJJSTA. The Boolean result only reports
        ' whether an exception was thrown.
        Dim strSQL As String
        Dim success As Boolean
        Dim er As Integer

        ' success starts True, and only the Catch below turns it False; a negative count from the
        ' statement still returns True after ClearTable runs.
        success = True

        '基本データ用テーブル作成
        strSQL = "CREATE TABLE  IF NOT EXISTS GJJSTA( "
        ' ID is the only constrained column, so every other column may be NULL in stored rows.
        strSQL = strSQL & "ID INTEGER(4) Primary Key,"
        strSQL = strSQL & "Fugo TEXT(32) ,"											'符号
        strSQL = strSQL & "Shape_KEI TEXT(2) ,"										'形状
        strSQL = strSQL & "Shape_HH REAL ,"											'せい
        strSQL = strSQL & "Shape_BB REAL ,"											'幅
        strSQL = strSQL & "Shape_TW REAL ,"											'腹板厚
        strSQL = strSQL & "Shape_TF REAL ,"											'フランジ厚
        strSQL = strSQL & "Shape_RR REAL ,"											'隅肉サイズ
        strSQL = strSQL & "Shape_MM INTEGER(3) ,"									'メタル
        strSQL = strSQL & "JOIN_FNN INTEGER(2) ,"									'フランジ幅中ボルト群本数
        strSQL = strSQL & "JOIN_FBN INTEGER(2) ,"									'フランジ幅中ボルト組数
        strSQL = strSQL & "JOIN_FBKEI TEXT(3) ,"									'フランジ幅中ボルト径[Kei]
        strSQL = strSQL & "JOIN_FT1 REAL ,"											'フランジ幅中ボルトサイズ1
        strSQL = strSQL & "JOIN_FT2 REAL ,"											'フランジ幅中ボルトサイズ2
        strSQL = strSQL & "JOIN_FlaPN INTEGER(2) ,"									'フランジ接合板_幅中_板本数
        strSQL = strSQL & "JOIN_FlaPP REAL ,"										'フランジ接合板_幅中_幅寸法	
        strSQL = strSQL & "JOIN_FlaPE REAL ,"										'フランジ接合板_幅中_端距離到達
        strSQL = strSQL & "JOIN_FlaPES REAL ,"										'フランジ接合板_幅中_端距離反力	
        strSQL = strSQL & "JOIN_FlaGN INTEGER(2) ,"									'フランジ接合板_幅中_隙間本数
        strSQL = strSQL & "JOIN_FlaGP REAL ,"										'フランジ接合板_幅中_隙間寸法	
        strSQL = strSQL & "JOIN_FlaGE REAL ,"										'フランジ接合板_幅中_隙間端距離到達
        strSQL = strSQL & "JOIN_FlaGES REAL ,"										'フランジ接合板_幅中_隙間端距離反力	
        strSQL = strSQL & "JOIN_FlaBH REAL ,"                                       'フランジ接合板_幅中_引張側
        strSQL = strSQL & "JOIN_WNN INTEGER(2) ,"									'ウェブ幅中高力ボルト本数
        strSQL = strSQL & "JOIN_WBN INTEGER(2) ,"									'ウェブ幅中高力ボルト組数
        strSQL = strSQL & "JOIN_WBKei TEXT(3) ,"									'ウェブ幅中高力ボルト径
        strSQL = strSQL & "JOIN_WP3 REAL ,"									        'ウェブ幅中ピッチ
        strSQL = strSQL & "JOIN_WT3 REAL ,"											'ウェブ幅中高力ボルトサイズ
        strSQL = strSQL & "JOIN_WebPN INTEGER(2) ,"									'ウェブ接合板_幅中_板本数
        strSQL = strSQL & "JOIN_WebPP REAL ,"										'ウェブ接合板_幅中_幅寸法	
        strSQL = strSQL & "JOIN_WebPE REAL ,"										'ウェブ接合板_幅中_端距離到達
        strSQL = strSQL & "JOIN_WebPES REAL ,"										'ウェブ接合板_幅中_端距離反力	
        strSQL = strSQL & "JOIN_WebGN INTEGER(2) ,"									'ウェブ接合板_幅中_隙間本数
        strSQL = strSQL & "JOIN_WebGP REAL ,"										'ウェブ接合板_幅中_隙間寸法	
        strSQL = strSQL & "JOIN_WebGE REAL ,"										'ウェブ接合板_幅中_隙間端距離到達
        strSQL = strSQL & "JOIN_WebGES REAL ,"										'ウェブ接合板_幅中_隙間端距離反力	
        strSQL = strSQL & "JOIN_WebBH REAL ,"                                       'ウェブ接合板_幅中_引張側
        ' The last column carries the closing parenthesis. A column appended after it must take
        ' over the ")" or the statement becomes invalid SQL.
        strSQL = strSQL & "ActiveFlag INTEGER(1) )"
        Try
            '基本データテーブル作成
            _command.CommandText = strSQL
            ' er keeps the count ExecuteNonQuery returns. Only a negative value triggers
            ' ClearTable, and here it is called with an empty table name rather than "GJJSTA".
            er = _command.ExecuteNonQuery
            If er < 0 Then
                ClearTable("")
            End If
        Catch ex As Exception
            ' The exception is swallowed. Unlike the Write and Read methods, nothing is stored in
            ' _lastErrorMessage, so the caller only sees False.
            success = False
        End Try

        Return success
    End Function

#End Region

#Region "■　KOBOLTST用関数"
    ''' <summary>
    ''' DB作成(KOBOLTST)
    ''' </summary>
    ''' <returns>True:作成可 False:作成失敗</returns>
    ''' <remarks></remarks>
    Private Function CreateKobolttstTable() As Boolean
        ' Creates KOBOLTST keyed on the bolt material name, using the same create-then-ClearTable
        ' pattern as the other Create functions. WriteKOBOLTST calls it before every insert so
        ' that the first write into a new database has a table to insert into.
        Dim strSQL As String
        Dim success As Boolean
        Dim er As Integer

        success = True

        '基本データ用テーブル作成

        strSQL = "CREATE TABLE  IF NOT EXISTS KOBOLTST( "
        ' BltMat is the primary key, so each material name can be stored once. A second row with
        ' the same name makes the INSERT in WriteKOBOLTST raise an SQLiteException.
        strSQL = strSQL & "BltMat TEXT(8) Primary Key,"             'ボルト部　材質
        strSQL = strSQL & " ft REAL ,"                              'ボルト部　材料特性値　(引張) ft
        strSQL = strSQL & " fs REAL ,"                              'ボルト部　材料特性値　(せん断) fs
        strSQL = strSQL & "N REAL ,"                                'ボルト部　材料特性値　(支圧) N
        ' Sy is written from YieldStrength and read back into the same field.
        strSQL = strSQL & "Sy REAL ,"
        strSQL = strSQL & "Comment TEXT(100) )"                      'コメント入力欄(50char)

        Try
            '基本データテーブル作成
            _command.CommandText = strSQL
            er = _command.ExecuteNonQuery
            If er < 0 Then
                ' Here the table name is passed explicitly to ClearTable, unlike the GJJSTA
                ' version.
                ClearTable("KOBOLTST")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' KOBOLTSTテーブル書き込み
    ''' </summary>
    ''' <param name="KOBOLTSTdata">KOBOLTSTデータ構造体</param>
    ''' <returns> 0  正常終了
    '''          然の他　エラーコード</returns>
    ''' <remarks></remarks>
    Public Function WriteKOBOLTST(ByVal KOBOLTSTdata() As FileFormat.KOBOLTSTxStructure) As Integer
        ' Inserts each record of a 1-based array as one KOBOLTST row. The return value is 0 on
        ' success, the SQLite error code when the engine rejects a row, or 10000 for any other
        ' exception. Any nonzero result also sets _succeeded to False.
        Dim strSQL As String
        Dim ER As Integer
        ER = 0

        '　オートアクセスモードON(True)の時、DBオープン
        If AutoAccess = True Then
            ' With AutoAccess on, this method owns the connection for the whole call, and each
            ' exit path below calls Close to match this Open.
            Open()
        End If
        'テーブルがない場合、作成
        CreateKobolttstTable()

        ' Element 0 is never written, so an array whose UBound is 0 holds no records. For example,
        ' UBound 3 writes elements 1, 2 and 3. Nothing, or no records, returns 0 without running
        ' any INSERT.
        If KOBOLTSTdata Is Nothing OrElse UBound(KOBOLTSTdata) < 1 Then
            '　オートアクセスモードON(True)の時 DBクローズ
            If AutoAccess = True Then Close()
            WriteKOBOLTST = ER
            Exit Function
        End If

     
#Region "SQL文"

        ' Named parameters carry the values, so quotes inside material names or comments need no
        ' escaping in the SQL text.
        strSQL = "INSERT INTO KOBOLTST("
        strSQL = strSQL & "BltMat,"
        strSQL = strSQL & "ft,"
        strSQL = strSQL & "fs,"
        strSQL = strSQL & "N,"
        strSQL = strSQL & "Sy,"
        strSQL = strSQL & "Comment)"

        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@BltMat,"
        strSQL = strSQL & "@ft,"
        strSQL = strSQL & "@fs,"
        strSQL = strSQL & "@N,"
        strSQL = strSQL & "@Sy,"
        strSQL = strSQL & "@Comment)"
#End Region

        Try

#Region "データの挿入処理"

            Dim i As Integer

            ' The loop ends at the first row that throws. Rows after it are not attempted, and ER
            ' carries the error for that row.
            For i = 1 To UBound(KOBOLTSTdata)
                ' _command is shared by the whole class, so the previous row's parameters must be
                ' removed first. Without Clear, Add would append a second @BltMat, a second @ft,
                ' and so on.
                _command.Parameters.Clear()
                _command.Parameters.Add("@BltMat", DbType.String).Value = KOBOLTSTdata(i).BoltMaterialName
                _command.Parameters.Add("@ft", DbType.Double).Value = KOBOLTSTdata(i).TensileStrength
                _command.Parameters.Add("@fs", DbType.Double).Value = KOBOLTSTdata(i).ShearStrength
                _command.Parameters.Add("@N", DbType.Double).Value = KOBOLTSTdata(i).SafetyFactor
                _command.Parameters.Add("@Sy", DbType.Double).Value = KOBOLTSTdata(i).YieldStrength
                _command.Parameters.Add("@Comment", DbType.String).Value = KOBOLTSTdata(i).Comment

                _command.CommandText = strSQL
                ' A single-row INSERT returns its affected count, normally 1, which is folded to 0
                ' so that ER keeps meaning success. A return of 0 is also left as success.
                ER = _command.ExecuteNonQuery

                If ER > 0 Then
                    ER = 0
                End If

            Next i

#End Region

        Catch exSQLite As SQLiteException

            ' SQLite's own error code is returned unchanged, so callers can tell engine errors,
            ' such as the key conflict from a duplicate BltMat, apart from the generic 10000.
            ER = exSQLite.ErrorCode

        Catch ex As Exception

            ' Failures that are not SQLite errors keep their text in _lastErrorMessage and share
            ' the single code 10000.
            _lastErrorMessage = ex.Message
            ER = 10000

        End Try

        If ER <> 0 Then _succeeded = False
        '　オートアクセスモードON(True)の時、DBオープンされているのでクローズ
        If AutoAccess = True Then Close()

        WriteKOBOLTST = ER

    End Function

    ''' <summary>
    ''' KOBOLTSTテーブル読み込み
    ''' </summary>
    ''' <param name="KOBOLTSTdata">KOBOLTSTデータ構造体</param>
    ''' <returns> 0  正常終了
    '''          然の他　エラーコード</returns>
    ''' <remarks></remarks>
    Public Function ReadKOBOLTST(ByRef KOBOLTSTdata() As FileFormat.KOBOLTSTxStructure) As Integer

        ' Fills a 1-based array with every KOBOLTST row, or with the built-in defaults when the
        ' table has no rows. The return value is 0, the SQLite error code, or 10000. With
        ' AutoAccess on, the connection is opened and closed within this call.
        Dim strSQL As String
        Dim ER As Integer
        Dim count As Integer
        Dim reccnt As Integer
        'テーブルが一つもない場合のデフォルトデータの設定 ↓
        Dim DefData(6) As FileFormat.KOBOLTSTxStructure

        ER = 0

        ' The caller's array is discarded first, so its old contents never survive into the result
        ' on any path.
        ReDim KOBOLTSTdata(0)

        '　オートアクセスモードON(True)の時、DBオープン
        If AutoAccess = True Then
            Open()
        End If

        'テーブルが一つもない場合のデフォルトデータの設定
        DefData = DefaultDataSet.KoboltsTxDefaults()

        'レコード数を調べる
        reccnt = GetRecordNumber("KOBOLTST", "")

        'データがない場合
        If reccnt < 1 Then

            '　オートアクセスモードON(True)の時 DBクローズ
            If AutoAccess = True Then Close()

            'テーブルが一つもない場合のデフォルトデータの設定
            ReDim KOBOLTSTdata(6)
            ' The defaults replace the ReDim result outright, so the array length comes from
            ' KoboltsTxDefaults and not from the size given above. The method still returns 0, so
            ' callers cannot tell defaults from stored data by the return code.
            KOBOLTSTdata = DefData

            'データがない場合、Return(0)
            ReadKOBOLTST = ER
            ' Close has already run just above, so this early exit keeps the Open/Close pairing.
            Exit Function
        End If

        '構造体配列の要素数再設定
        ReDim KOBOLTSTdata(reccnt)

        '構造体の実体化
        For count = 1 To reccnt
            ' The record count sizes the array. With 3 rows, ReDim gives indices 0 to 3, and slots
            ' 1 to 3 get a fresh record here before the column values are copied in.
            KOBOLTSTdata(count) = New FileFormat.KOBOLTSTxStructure
        Next count

#Region "SQL文"
        ' SELECT * works with the name-based Select Case below. Column order in the table does not
        ' matter, and columns the code does not know fall to Case Else and are ignored.
        strSQL = "SELECT * FROM KOBOLTST"
#End Region

        Try

            _command.CommandText = strSQL
            Dim Reader As SQLiteDataReader = _command.ExecuteReader

            Dim COL_No As Integer
            Dim WK_COL As Integer
            Dim COLName As String

            ' reccnt is reused from here on as the next array slot to fill. It starts at 1 to
            ' match the 1-based layout.
            reccnt = 1      '処理済レコードカウンターの初期設定
            Do
                Reader.Read()

                If Not Reader.HasRows Then
                    Exit Do
                End If

                '項目数の設定
                WK_COL = Reader.FieldCount - 1

                For COL_No = 0 To WK_COL

                    ' A NULL column is skipped, so that field keeps whatever the freshly created
                    ' record held.
                    If Not Reader.IsDBNull(COL_No) Then

                        ' 列名の取得
                        COLName = Reader.GetName(COL_No)

                        Select Case COLName

                            Case "BltMat"
                                ' With Option Strict Off, the Object from the reader is converted
                                ' late-bound to the field's type. A value that cannot convert
                                ' throws, and the general Catch turns that into 10000.
                                KOBOLTSTdata(reccnt).BoltMaterialName = Reader("BltMat")

                            Case "ft"
                                KOBOLTSTdata(reccnt).TensileStrength = Reader("ft")

                            Case "fs"
                                KOBOLTSTdata(reccnt).ShearStrength = Reader("fs")

                            Case "N"
                                KOBOLTSTdata(reccnt).SafetyFactor = Reader("N")

                            Case "Sy"
                                KOBOLTSTdata(reccnt).YieldStrength = Reader("Sy")

                            Case "Comment"
                                KOBOLTSTdata(reccnt).Comment = Reader("Comment")

                            Case Else

                        End Select

                    End If
                Next COL_No

                '処理済レコードのカウントアップ
                reccnt = reccnt + 1

            Loop


            ' If reccnt is still 1, no row was stored even though GetRecordNumber reported at
            ' least one, and this is reported as code 10000.
            If reccnt < 2 Then

                ' データがありません。
                ER = 10000

            End If

            ' データリーダー(table)のクリア
            Reader.Close()

        Catch exSQLite As SQLiteException

            ER = exSQLite.ErrorCode

        Catch ex As Exception

            ' The message is kept for the caller, and ER is set to the same generic code as the
            ' empty-read case.
            _lastErrorMessage = ex.Message
            ER = 10000

        End Try

        If ER <> 0 Then _succeeded = False

        '　オートアクセスモードON(True)の時、DBオープンされているのでクローズ
        If AutoAccess = True Then
            Close()
        End If

        ' On error, the array keeps the size reccnt and whatever slots were already filled, and
        ' the nonzero code tells the caller not to rely on it.
        ReadKOBOLTST = ER

    End Function


#End Region

#Region "■　SiguHoop（RDgJG41）用関数"
    ''' <summary>
    ''' DB作成(SiguHoop)
    ''' </summary>
    ''' <returns>True:作成可 False:作成失敗</returns>
    ''' <remarks></remarks>
    Private Function CreateSiguHoopTable() As Boolean
        ' Creates SiguHoop with no primary key, so the table can hold any number of rows. Each
        ' successful WriteSiguHoop call appends one.
        Dim strSQL As String
        Dim success As Boolean
        Dim er As Integer

        success = True

        '基本データ用テーブル作成
        strSQL = "CREATE TABLE  IF NOT EXISTS SiguHoop( "
        strSQL = strSQL & "Rate REAL ,"								'溶接長比率
        strSQL = strSQL & "Bai REAL ,"								'必要溶接長	(隅肉サイズ×ルート長さ)
        strSQL = strSQL & "Pit REAL ,"								'溶接長ピッチ
        strSQL = strSQL & "KeiFlag INTEGER(1) ,"					'名称
        strSQL = strSQL & "Kei TEXT(32) ,"							'溶接長ピッチ
        strSQL = strSQL & "NumX INTEGER(3) ,"									'X方向本数
        strSQL = strSQL & "NumY INTEGER(3) ,"								    'Y方向本数
        strSQL = strSQL & "ThreeFlag INTEGER(1) ,"						'32が2本に見える場合、でピッチをしているのか判定するためのフラグ
        strSQL = strSQL & "ThreePit REAL )"					    		'でピッチ

        Try
            '基本データテーブル作成
            _command.CommandText = strSQL
            er = _command.ExecuteNonQuery
            If er < 0 Then
                ' Follows the same pattern as the other Create functions, with the table name
                ' passed to ClearTable.
                ClearTable("SiguHoop")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' SiguHoopテーブル書き込み
    ''' </summary>
    ''' <param name="SiguHoopdata">SiguHoopデータ構造体</param>
    ''' <returns> 0  正常終了
    '''          然の他　エラーコード</returns>
    ''' <remarks></remarks>
    Public Function WriteSiguHoop(ByVal SiguHoopdata As FileFormat.SiguHoopSetxStructure) As Integer
        ' Appends one settings record as a single SiguHoop row, using the same open, create,
        ' insert and close sequence and the same return codes as WriteKOBOLTST. No earlier row is
        ' deleted here, so repeated calls add rows instead of replacing the stored one.
        Dim strSQL As String
        Dim ER As Integer
        ER = 0

        '　オートアクセスモードON(True)の時、DBオープン
        If AutoAccess = True Then
            Open()
        End If
        'テーブルがない場合、作成
        CreateSiguHoopTable()

        ' Only a Nothing argument is rejected, because a single structure has no record count to
        ' check. That case returns 0 without inserting anything.
        If SiguHoopdata Is Nothing Then
            '　オートアクセスモードON(True)の時 DBクローズ
            If AutoAccess = True Then Close()
            WriteSiguHoop = ER
            Exit Function
        End If

#Region "SQL文"
        strSQL = "INSERT INTO SiguHoop("
        strSQL = strSQL & "Rate,"
        strSQL = strSQL & "Bai,"
        strSQL = strSQL & "Pit,"
        strSQL = strSQL & "KeiFlag,"
        strSQL = strSQL & "Kei,"
        strSQL = strSQL & "NumX,"
        strSQL = strSQL & "NumY,"
        strSQL = strSQL & "ThreeFlag,"
        strSQL = strSQL & "ThreePit)"

        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@Rate,"
        strSQL = strSQL & "@Bai,"
        strSQL = strSQL & "@Pit,"
        strSQL = strSQL & "@KeiFlag,"
        strSQL = strSQL & "@Kei,"
        strSQL = strSQL & "@NumX,"
        strSQL = strSQL & "@NumY,"
        strSQL = strSQL & "@ThreeFlag,"
        strSQL = strSQL & "@ThreePit)"
#End Region

        Try

#Region "データの挿入処理"
            _command.Parameters.Clear()
            _command.Parameters.Add("@Rate", DbType.Double).Value = SiguHoopdata.Rate
            ' The Bai column is filled from Multiplier and the Kei column from Label. ReadSiguHoop
            ' maps them back the same way, so a rename must change both methods together.
            _command.Parameters.Add("@Bai", DbType.Double).Value = SiguHoopdata.Multiplier
            _command.Parameters.Add("@Pit", DbType.Double).Value = SiguHoopdata.Pitch

            ' The flag and count fields are bound as Int16, while Rate, Bai, Pit and ThreePit are
            ' bound as Double.
            _command.Parameters.Add("@KeiFlag", DbType.Int16).Value = SiguHoopdata.KeiFlag
            _command.Parameters.Add("@Kei", DbType.String).Value = SiguHoopdata.Label

            _command.Parameters.Add("@NumX", DbType.Int16).Value = SiguHoopdata.NumX
            _command.Parameters.Add("@NumY", DbType.Int16).Value = SiguHoopdata.NumY
            _command.Parameters.Add("@ThreeFlag", DbType.Int16).Value = SiguHoopdata.ThreeFlag
            _command.Parameters.Add("@ThreePit", DbType.Double).Value = SiguHoopdata.ThreePit

            _command.CommandText = strSQL
            ' The single-row INSERT normally returns 1, which is folded to 0 so that the return
            ' value means success.
            ER = _command.ExecuteNonQuery

            If ER > 0 Then
                ER = 0
            End If
#End Region

        Catch exSQLite As SQLiteException

            ' The SQLite error code is passed through, and _lastErrorMessage is left unchanged in
            ' this branch.
            ER = exSQLite.ErrorCode

        Catch ex As Exception

            _lastErrorMessage = ex.Message
            ER = 10000

        End Try

        If ER <> 0 Then _succeeded = False
        '　オートアクセスモードON(True)の時、DBオープンされているのでクローズ
        If AutoAccess = True Then Close()

        WriteSiguHoop = ER

    End Function

    ''' <summary>
    ''' SiguHoopテーブル読み込み
    ''' </summary>
    ''' <param name="SiguHoopdata">SiguHoopデータ構造体</param>
    ''' <returns> 0  正常終了
    '''          然の他　エラーコード</returns>
    ''' <remarks></remarks>
    Public Function ReadSiguHoop(ByRef SiguHoopdata As FileFormat.SiguHoopSetxStructure) As Integer

        ' Reads SiguHoop into one structure. The argument is first replaced by a new instance, so
        ' an empty table yields that fresh instance with return code 0.
        Dim strSQL As String
        Dim ER As Integer
        Dim reccnt As Integer

        ER = 0

        'テーブルが一つもない場合のデフォルトデータの設定 ↓
        SiguHoopdata = New FileFormat.SiguHoopSetxStructure

        '　オートアクセスモードON(True)の時、DBオープン
        If AutoAccess = True Then
            Open()
        End If

        'レコード数を調べる
        reccnt = GetRecordNumber("SiguHoop", "")

        'データがない場合
        If reccnt < 1 Then

            '　オートアクセスモードON(True)の時 DBクローズ
            If AutoAccess = True Then Close()

            'データがない場合、Return(0)
            ReadSiguHoop = ER
            Exit Function

        End If

        strSQL = "SELECT * FROM SiguHoop"


        Try

            _command.CommandText = strSQL
            Dim Reader As SQLiteDataReader = _command.ExecuteReader

            Dim COL_No As Integer
            Dim WK_COL As Integer
            Dim COLName As String

            ' Here reccnt counts rows read rather than indexing an array, so it starts at 0.
            reccnt = 0      '処理済レコードカウンターの初期設定
            Do
                Reader.Read()

                If Not Reader.HasRows Then
                    Exit Do
                End If

                ' The count is raised before the columns are copied, so any row that reaches this
                ' point counts as read.
                reccnt += 1
                '項目数の設定
                WK_COL = Reader.FieldCount - 1

                For COL_No = 0 To WK_COL

                    If Not Reader.IsDBNull(COL_No) Then

                        ' 列名の取得
                        COLName = Reader.GetName(COL_No)

                        Select Case COLName

                            Case "Rate"
                                ' Every row writes into the same structure. With several rows,
                                ' each field ends up holding the value from the last row that has
                                ' a non-NULL entry in that column.
                                SiguHoopdata.Rate = Reader("Rate")

                            Case "Bai"
                                SiguHoopdata.Multiplier = Reader("Bai")

                            Case "Pit"
                                SiguHoopdata.Pitch = Reader("Pit")

                            Case "KeiFlag"
                                SiguHoopdata.KeiFlag = Reader("KeiFlag")

                            Case "Kei"
                                SiguHoopdata.Label = Reader("Kei")

                            Case "NumX"
                                SiguHoopdata.NumX = Reader("NumX")

                            Case "NumY"
                                SiguHoopdata.NumY = Reader("NumY")

                            Case "ThreeFlag"
                                SiguHoopdata.ThreeFlag = Reader("ThreeFlag")

                            Case "ThreePit"
                                SiguHoopdata.ThreePit = Reader("ThreePit")

                            Case Else

                        End Select

                    End If
                Next COL_No

            Loop
            ' The reader is closed before the result code is chosen.
            Reader.Close()

            ' Zero rows read after a positive record count gives 10000. Otherwise ER is set back
            ' to 0 explicitly.
            If reccnt = 0 Then
                ' データがありません。
                ER = 10000
            Else
                ER = 0
            End If

        Catch exSQLite As SQLiteException
            ER = exSQLite.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ER = 10000
        End Try

        ' Any nonzero code, from SQLite or generic, sets _succeeded to False.
        If ER <> 0 Then
            _succeeded = False
        End If

        '　オートアクセスモードON(True)の時、DBオープンされているのでクローズ
        If AutoAccess = True Then
            Close()
        End If

        ReadSiguHoop = ER

    End Function
#End Region

#Region "■　SCCSIGP（１：端部回転）用関数"
    ''' <summary>
    ''' DB作成(SCCSIGP)
    ''' </summary>
    ''' <returns>True:作成可 False:作成失敗</returns>
    ''' <remarks></remarks>
    Private Function CreateTableSCCSIGP() As Boolean
        ' Creates SCCSIGP keyed on the two-character pattern code Pat. The remaining columns are
        ' small integer settings for each pattern, described beside each column.
        Dim strSQL As String
        Dim success As Boolean
        Dim er As Integer

        success = True

        '基本データ用テーブル作成
        strSQL = "CREATE TABLE  IF NOT EXISTS SCCSIGP( "
        strSQL = strSQL & "Pat TEXT(2) Primary Key,"				'パターン
        strSQL = strSQL & "TOSI INTEGER(1) ,"		'塗装区分	S部のみ:1   SM部まで:2
        strSQL = strSQL & "Ghou INTEGER(1) ,"						    '角度	90,135,180
        strSQL = strSQL & "SJIN INTEGER(1) ,"						    '継手(0)か仕口（１）
        strSQL = strSQL & "SFE INTEGER(1) ,"							        '柱鉄骨の形状
        strSQL = strSQL & "SFTp INTEGER(1) ,"							      '柱鉄骨のタイプ（仕口の位置）＝SECP
        strSQL = strSQL & "TPTp INTEGER(1) )"	    		    '取合梁の取り付く位置　0:上面（デフォルト）　1：中間　2：下面

        Try
            '基本データテーブル作成
            _command.CommandText = strSQL
            er = _command.ExecuteNonQuery
            If er < 0 Then
                ' Follows the same ClearTable pattern as the other Create functions, passing
                ' "SCCSIGP".
                ClearTable("SCCSIGP")
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' SCCSIGPテーブル書き込み
    ''' </summary>
    ''' <param name="SCCSIGPdata">SCCSIGPデータ構造体</param>
    ''' <returns> 0  正常終了
    '''          然の他　エラーコード</returns>
    ''' <remarks></remarks>
    Public Function WriteSCCSIGP(ByVal SCCSIGPdata() As FileFormat.SCCSIGPxStructure) As Integer
        ' Inserts a 1-based array of pattern records in the same way as WriteKOBOLTST. Only when
        ' every row succeeds does it then refresh the job information and call WriteArrays. The
        ' return value is 0, the SQLite error code, or 10000.
        Dim strSQL As String
        Dim ER As Integer
        ER = 0

        '　オートアクセスモードON(True)の時、DBオープン
        If AutoAccess = True Then
            Open()
        End If
        'テーブルがない場合、作成
        CreateTableSCCSIGP()

        ' As in WriteKOBOLTST, slot 0 is ignored, and an array with no slots past 0 returns 0
        ' without inserting anything.
        If SCCSIGPdata Is Nothing OrElse UBound(SCCSIGPdata) < 1 Then
            '　オートアクセスモードON(True)の時 DBクローズ
            If AutoAccess = True Then Close()
            WriteSCCSIGP = ER
            Exit Function
        End If

#Region "SQL文"

        strSQL = "INSERT INTO SCCSIGP("
        strSQL = strSQL & "Pat,"
        strSQL = strSQL & "TOSI,"
        strSQL = strSQL & "Ghou,"
        strSQL = strSQL & "SJIN,"
        strSQL = strSQL & "SFE,"
        strSQL = strSQL & "SFTp,"
        strSQL = strSQL & "TPTp)"

        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@Pat,"
        strSQL = strSQL & "@TOSI,"
        strSQL = strSQL & "@Ghou,"
        strSQL = strSQL & "@SJIN,"
        strSQL = strSQL & "@SFE,"
        strSQL = strSQL & "@SFTp,"
        strSQL = strSQL & "@TPTp)"

#End Region


        Try

#Region "データの挿入処理"

            Dim i As Integer


            ' A repeated Pat value conflicts with the primary key. The loop ends at that row and
            ' returns the SQLite error code.
            For i = 1 To UBound(SCCSIGPdata)

                ' The shared command's parameters are cleared for each row so that each name is
                ' bound only once.
                _command.Parameters.Clear()

                _command.Parameters.Add("@Pat", DbType.String).Value = SCCSIGPdata(i).Pat
                ' All six setting fields are bound as Int16 to match the INTEGER(1) columns.
                _command.Parameters.Add("@TOSI", DbType.Int16).Value = SCCSIGPdata(i).TOSI
                _command.Parameters.Add("@Ghou", DbType.Int16).Value = SCCSIGPdata(i).Ghou
                _command.Parameters.Add("@SJIN", DbType.Int16).Value = SCCSIGPdata(i).SJIN
                _command.Parameters.Add("@SFE", DbType.Int16).Value = SCCSIGPdata(i).SFE
                _command.Parameters.Add("@SFTp", DbType.Int16).Value = SCCSIGPdata(i).SFTp
                _command.Parameters.Add("@TPTp", DbType.Int16).Value = SCCSIGPdata(i).TPTp

                _command.CommandText = strSQL
                ER = _command.ExecuteNonQuery

                If ER > 0 Then
                    ER = 0
                End If

            Next i

#End Region


        Catch exSQLite As SQLiteException

            ER = exSQLite.ErrorCode

        Catch ex As Exception

            _lastErrorMessage = ex.Message
            ER = 10000

        End Try

        ' _succeeded is cleared on any nonzero code before the follow-up step is decided.
        If ER <> 0 Then _succeeded = False
        '　オートアクセスモードON(True)の時、DBオープンされているのでクローズ
        If AutoAccess = True Then Close()

        '------------------------------------------------------------------------
        If ER = 0 Then
            ' The follow-up runs only when ER is 0, and when AutoAccess is on it runs after the
            ' connection has already been closed. A failed write skips it entirely.
            UpdateJobInfo()
            ' WriteArrays receives the inverse of StaChangePolyCalc1: False when the flag is set,
            ' and True otherwise.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If
        '------------------------------------------------------------------------


        WriteSCCSIGP = ER

    End Function

    ''' <summary>
    ''' SCCSIGPテーブル読み込み
    ''' </summary>
    ''' <param name="SCCSIGPdata">SCCSIGPデータ構造体</param>
    ''' <returns> 0  正常終了
    '''          然の他　エラーコード</returns>
    ''' <remarks></remarks>
    Public Function ReadSCCSIGP(ByRef SCCSIGPdata() As FileFormat.SCCSIGPxStructure) As Integer

        ' Reads every SCCSIGP row into a 1-based array. When the table is empty it falls back to
        ' SccSigpDefaults. It uses the same slot layout, NULL handling and return codes as
        ' ReadKOBOLTST.
        Dim strSQL As String
        Dim ER As Integer
        Dim reccnt As Integer
        Dim count As Integer


        'テーブルが一つもない場合のデフォルトデータの設定 ↓
        Dim DefData(8) As FileFormat.SCCSIGPxStructure

        ER = 0

        ' The caller's array is reset before anything else, so no old data can remain in the
        ' result.
        ReDim SCCSIGPdata(0)

        '　オートアクセスモードON(True)の時、DBオープン
        If AutoAccess = True Then
            Open()
        End If

        'テーブルが一つもない場合のデフォルトデータの設定
        DefData = DefaultDataSet.SccSigpDefaults()

        'レコード数を調べる
        reccnt = GetRecordNumber("SCCSIGP", "")

        'データがない場合
        If reccnt < 1 Then

            '　オートアクセスモードON(True)の時 DBクローズ
            If AutoAccess = True Then Close()

            'テーブルが一つもない場合のデフォルトデータの設定
            ReDim SCCSIGPdata(8)
            ' As with KOBOLTST, this assignment replaces the ReDim result, so the length of the
            ' defaults wins and the return code stays 0.
            SCCSIGPdata = DefData

            'データがない場合、Return(0)
            ReadSCCSIGP = ER
            Exit Function

        End If

        '構造体配列の要素数再設定
        ReDim SCCSIGPdata(reccnt)

        '構造体の実体化
        For count = 1 To reccnt
            ' Each slot from 1 to the record count starts as a new record, so columns that are
            ' NULL or unmatched leave that record's initial values.
            SCCSIGPdata(count) = New FileFormat.SCCSIGPxStructure
        Next count


        strSQL = "SELECT * FROM SCCSIGP"

        Try
            _command.CommandText = strSQL
            Dim Reader As SQLiteDataReader = _command.ExecuteReader

            Dim COL_No As Integer
            Dim WK_COL As Integer
            Dim COLName As String

            ' The slot counter starts at 1. After the loop, a value below 2 means no row was
            ' copied.
            reccnt = 1      '処理済レコードカウンターの初期設定
            Do
                Reader.Read()

                If Not Reader.HasRows Then
                    Exit Do
                End If

                '項目数の設定
                WK_COL = Reader.FieldCount - 1

                For COL_No = 0 To WK_COL

                    If Not Reader.IsDBNull(COL_No) Then

                        ' 列名の取得
                        COLName = Reader.GetName(COL_No)

                        Select Case COLName

                            Case "Pat"
                                ' Columns are matched by name, so a renamed column would fall to
                                ' Case Else and leave its field at the new record's initial value.
                                SCCSIGPdata(reccnt).Pat = Reader("Pat")

                            Case "TOSI"
                                SCCSIGPdata(reccnt).TOSI = Reader("TOSI")

                            Case "Ghou"
                                SCCSIGPdata(reccnt).Ghou = Reader("Ghou")

                            Case "SJIN"
                                SCCSIGPdata(reccnt).SJIN = Reader("SJIN")

                            Case "SFE"
                                SCCSIGPdata(reccnt).SFE = Reader("SFE")

                            Case "SFTp"
                                SCCSIGPdata(reccnt).SFTp = Reader("SFTp")

                            Case "TPTp"
                                SCCSIGPdata(reccnt).TPTp = Reader("TPTp")

                            Case Else

                        End Select

                    End If

                Next COL_No

                '処理済レコードのカウントアップ
                reccnt = reccnt + 1

            Loop


            ' Reports 10000 when the loop stored no row, even though the record count was
            ' positive.
            If reccnt < 2 Then

                ' データがありません。
                ER = 10000

            End If

            ' データリーダー(table)のクリア
            Reader.Close()

        Catch exSQLite As SQLiteException

            ' The SQLite code is returned as-is, and the partly filled array stays with the
            ' caller.
            ER = exSQLite.ErrorCode

        Catch ex As Exception

            _lastErrorMessage = ex.Message
            ER = 10000

        End Try

        If ER <> 0 Then _succeeded = False

        '　オートアクセスモードON(True)の時、DBオープンされているのでクローズ
        If AutoAccess = True Then
            Close()
        End If

        ' Returns 0 for a full read or for the defaults. Otherwise the code recorded above is
        ' returned, and _succeeded has already been cleared.
        ReadSCCSIGP = ER

    End Function

#End Region

End Class

End Namespace
