Option Strict Off
Option Explicit On

Imports SCLib4
Imports System.Data.SQLite

Namespace GarroLor


    Partial Public Class Database

        '--------------------------------------------------------------------------
        'ローカル変数の定義

        '*************************************************************************************************
        '　機能：KUISTAテーブルの読込
        '　引数：rdata           :読込データの格納先
        '　戻値：0:          正常
        '　　　：0以外       :エラーコード
        '*************************************************************************************************
        Public Function ReadKUISTA(ByRef rdata As FileFormat.KUISTAxStructure()) As Integer
            ' ErCode carries the result. It is 0 for success or an empty table, the SQLite error
            ' code on a SQLite error, and 10000 when no row is read or another exception occurs.
            Dim ErCode As Integer
            Dim strSQL As String                        'SQL文格納用
            Dim dtrow As Integer                        'レコード番号格納用
            Dim ct As Integer
            Dim dtcol As Integer                        'フィールド番号格納用
            Dim Sname As String                         'フィールド名格納用
            ' lmax is the whole-table count and serves only to size rdata before reading.
            Dim lmax As Integer                         'レコード数
            ' dr starts as Nothing so the Finally block can tell whether a reader was ever opened.
            Dim dr As SQLiteDataReader = Nothing        'データリーダ
            '
            ErCode = 0
            ' The array is reset first so that an empty table or an early return leaves the caller
            ' with only slot 0, never stale data.
            ReDim rdata(0)                      'データエリアの初期化
            '
            'DBオープン
            If (AutoAccess) Then
                ' This Open is paired with the Close on the empty-table return and the one at the
                ' end, so with AutoAccess the connection is closed on every exit.
                Open()
            End If
            '
            'レコード数の取得
            lmax = GetRecordNumber("KUISTA", "")
            ' An empty table is not an error; the method returns 0 and rdata stays at the single
            ' slot 0.
            If (lmax < 1) Then
                If (AutoAccess) Then
                    Close()
                End If
                Return 0
            End If
            ' The array is sized from the record count and stays 1-based, with slot 0 unused.
            ' Example: 3 records give rdata(0 To 3) with slots 1 to 3 filled.
            ReDim rdata(lmax)                       'データエリアの初期化
            For ct = 1 To lmax
                rdata(ct) = New FileFormat.KUISTAxStructure
            Next ct
            ' No ORDER BY is given, so rdata is filled in the order SQLite returns rows.
            strSQL = "SELECT * FROM KUISTA"
            '
            'データエリアに読込み
            Try
                ' CommandText is overwritten on the shared _command. The SELECT has no
                ' placeholders, so any parameters still attached from an earlier call are not
                ' referenced by it.
                _command.CommandText = strSQL
                dr = _command.ExecuteReader()
                ' From here dtrow is the slot being filled, so after the loop it is one past the
                ' last filled slot.
                dtrow = 1
                Do
                    ' If the query returns more rows than lmax, dtrow passes the array bound. The
                    ' exception becomes 10000 in the general Catch, and the Finally block still
                    ' closes the reader.
                    dr.Read()
                    If dr.HasRows = False Then
                        Exit Do
                    End If
                    For dtcol = 0 To dr.FieldCount - 1
                        ' Null columns are skipped, so those fields keep the values set by New
                        ' KUISTAxStructure.
                        If dr.IsDBNull(dtcol) Then          'データセット
                        Else
                            Sname = dr.GetName(dtcol)
                            ' Columns are matched by name, so their order in the table does not
                            ' matter. Columns not listed here are ignored, and a table without
                            ' KuiFugo leaves that field at its default.
                            Select Case Sname
                                Case "Fugo"
                                    ' With Option Strict Off, dr.Item's Object is converted to the
                                    ' field type at run time. A stored value that cannot convert
                                    ' throws, and the read ends with 10000.
                                    rdata(dtrow).Fugo = dr.Item("Fugo")
                                Case "KEI1"
                                    rdata(dtrow).KEI1 = dr.Item("KEI1")
                                Case "KEI1b"
                                    rdata(dtrow).KEI1b = dr.Item("KEI1b")
                                Case "KEI2"
                                    rdata(dtrow).KEI2 = dr.Item("KEI2")
                                Case "KEI2b"
                                    rdata(dtrow).KEI2b = dr.Item("KEI2b")
                                Case "TKIN_NUM1"
                                    rdata(dtrow).TKIN.NUM1 = dr.Item("TKIN_NUM1")
                                Case "TKIN_KEI1"
                                    rdata(dtrow).TKIN.KEI1 = dr.Item("TKIN_KEI1")
                                Case "TKIN_NUM2"
                                    rdata(dtrow).TKIN.NUM2 = dr.Item("TKIN_NUM2")
                                Case "TKIN_KEI2"
                                    rdata(dtrow).TKIN.KEI2 = dr.Item("TKIN_KEI2")
                                Case "BKIN_NUM1"
                                    rdata(dtrow).BKIN.NUM1 = dr.Item("BKIN_NUM1")
                                Case "BKIN_KEI1"
                                    rdata(dtrow).BKIN.KEI1 = dr.Item("BKIN_KEI1")
                                Case "BKIN_NUM2"
                                    rdata(dtrow).BKIN.NUM2 = dr.Item("BKIN_NUM2")
                                Case "BKIN_KEI2"
                                    rdata(dtrow).BKIN.KEI2 = dr.Item("BKIN_KEI2")
                                Case "THOOP_KEI"
                                    rdata(dtrow).THOOP.KEI = dr.Item("THOOP_KEI")
                                Case "THOOP_PIT"
                                    rdata(dtrow).THOOP.PIT = dr.Item("THOOP_PIT")
                                Case "BHOOP_KEI"
                                    rdata(dtrow).BHOOP.KEI = dr.Item("BHOOP_KEI")
                                Case "BHOOP_PIT"
                                    rdata(dtrow).BHOOP.PIT = dr.Item("BHOOP_PIT")
                                Case "TKINSTD_NUM"
                                    rdata(dtrow).TKINSTD.NUM = dr.Item("TKINSTD_NUM")
                                Case "TKINSTD_KEI"
                                    rdata(dtrow).TKINSTD.KEI = dr.Item("TKINSTD_KEI")
                                Case "BKINSTD_NUM"
                                    rdata(dtrow).BKINSTD.NUM = dr.Item("BKINSTD_NUM")
                                Case "BKINSTD_KEI"
                                    rdata(dtrow).BKINSTD.KEI = dr.Item("BKINSTD_KEI")
                                Case "ActiveFlag"
                                    rdata(dtrow).ActiveFlag = dr.Item("ActiveFlag")
                                Case "KuiFugo"
                                    rdata(dtrow).KuiFugo = dr.Item("KuiFugo")
                            End Select
                        End If
                    Next dtcol
                    ' The slot advances only after every column of the current row has been
                    ' examined.
                    dtrow = dtrow + 1
                Loop
                ' The count said rows exist, but none were read, so this is reported as warning
                ' 10000.
                If dtrow < 2 Then
                    ErCode = 10000                    'ワーニング
                End If
                ' On the normal path the reader is closed here, and the Finally check then sees
                ' IsClosed and does nothing.
                dr.Close()
            Catch ex As SQLiteException
                ' SQLite errors return the library's own code and leave _lastErrorMessage as it
                ' was.
                ErCode = ex.ErrorCode
            Catch ex As Exception
                ' Other exceptions, including an index past the array bound or a failed
                ' conversion, store their message and return 10000.
                _lastErrorMessage = ex.Message
                ErCode = 10000                     'キャッチ例外
            Finally
                ' Finally runs after either Catch, so a reader left open by an exception is closed
                ' before the AutoAccess Close below.
                If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                    dr.Close()
                End If
            End Try
            '
            'データ異常時の処理

            If ErCode <> 0 Then
                ' Failure only clears _succeeded; a later success never sets it back.
                _succeeded = False
            End If
            '
            If (AutoAccess) Then
                Close()
            End If
            Return ErCode
        End Function

        '*************************************************************************************************
        '　機能：KUISTAテーブルの作成
        '　引数：無し
        '　戻値：True:  作成成功
        '　　　：False: 作成失敗
        '*************************************************************************************************
        Private Function CreateKuistaTable() As Boolean
            ' ErCode is a Boolean here. It stays True unless an exception escapes the create
            ' statement or ClearTable.
            Dim ErCode As Boolean
            Dim strSQL As String                        'SQL文格納用
            '
            ErCode = True
            ' IF NOT EXISTS lets this run against a database that already has the table without
            ' raising an error. SQLite does not enforce the lengths in parentheses; they only set
            ' the column affinity.
            strSQL = "CREATE TABLE  IF NOT EXISTS KUISTA( "
            strSQL += "ID INTEGER(4) Primary Key,"
            strSQL += "Fugo TEXT(32) ,"
            strSQL += "KEI1 INTEGER(4) ,"
            strSQL += "KEI1b INTEGER(4) ,"
            strSQL += "KEI2 INTEGER(4) ,"
            strSQL += "KEI2b INTEGER(4) ,"
            strSQL += "TKIN_NUM1 INTEGER(4) ,"
            ' The KEI columns under TKIN, BKIN, THOOP, BHOOP and the STD groups are declared TEXT.
            ' The top-level KEI1 to KEI2b columns are declared INTEGER.
            strSQL += "TKIN_KEI1 TEXT(3) ,"
            strSQL += "TKIN_NUM2 INTEGER(4) ,"
            strSQL += "TKIN_KEI2 TEXT(3) ,"
            strSQL += "BKIN_NUM1 INTEGER(4) ,"
            strSQL += "BKIN_KEI1 TEXT(3) ,"
            strSQL += "BKIN_NUM2 INTEGER(4) ,"
            strSQL += "BKIN_KEI2 TEXT(3) ,"
            strSQL += "THOOP_KEI TEXT(3) ,"
            strSQL += "THOOP_PIT INTEGER(4) ,"
            strSQL += "BHOOP_KEI TEXT(3) ,"
            strSQL += "BHOOP_PIT INTEGER(4) ,"
            strSQL += "TKINSTD_NUM INTEGER(4) ,"
            strSQL += "TKINSTD_KEI TEXT(3) ,"
            strSQL += "BKINSTD_NUM INTEGER(4) ,"
            strSQL += "BKINSTD_KEI TEXT(3) ,"
            strSQL += "ActiveFlag INTEGER(1) ,"
            strSQL += "KuiFugo TEXT(32) )"
            '
            Try
                '
                _command.CommandText = strSQL
                ' The KuiFugo column is added and ClearTable is called only when ExecuteNonQuery
                ' returns a negative value.
                If (_command.ExecuteNonQuery() < 0) Then
                    ' tbl is used only for the AddColumn call; ClearTable is passed the table name
                    ' directly.
                    Dim tbl As String
                    tbl = "KUISTA"
                    ' Any exception from AddColumn is swallowed, so ClearTable still runs.
                    Try
                        Call AddColumn(tbl, "KuiFugo", "TEXT(32)")
                    Catch ex As Exception

                    End Try


                    ' ClearTable runs whether or not AddColumn succeeded.
                    Call ClearTable("KUISTA")
                End If
            Catch ex As Exception
                ' AddColumn's own exceptions never reach here, so False means the create statement
                ' or ClearTable threw.
                ErCode = False
            End Try
            Return ErCode
        End Function

        '*************************************************************************************************
        '　機能：FCCSTAテーブルの書込
        '　引数：wdata       :書込データのアドレス
        '　　　：HistoryFlag :履歴フラグ
        '　戻値：0:          正常
        '　　　：0以外       :エラーコード
        '*************************************************************************************************
        Public Function WriteFCCSTA(ByVal wdata As FileFormat.CCCSTAxStructure(), Optional ByVal HistoryFlag As Boolean = False) As Integer
            ' ErCode ends as 0, 10000, a SQLite error code, or a negative value passed through
            ' from ExecuteNonQuery. Only 0 lets the header update and array rewrite run.
            Dim ErCode As Integer                       'エラーコード
            Dim rno As Integer                          'レコード番号格納用
            Dim strSQL As String                        'SQL文格納用
            '-- 入力データの確認
            ErCode = 0
            ' The connection is opened before CreateFccstaTable runs, so the table check and the
            ' inserts use the same connection. The Boolean that CreateFccstaTable returns is not
            ' checked, so a failed create shows up only as an error from the inserts.
            If (AutoAccess) Then
                Open()                                  'DBオープン
            End If
            '--テーブルの修正（バージョンアップ対応）
            Call CreateFccstaTable()
            ' Data is 1-based and slot 0 is unused. Nothing or an array holding only slot 0
            ' returns 0 without writing, and UpdateJobInfo and WriteArrays are not called.
            ' Example: UBound 5 gives five inserts with IDs 1 to 5.
            If wdata Is Nothing OrElse UBound(wdata) < 1 Then
                ' This early exit still closes an AutoAccess connection and leaves _succeeded
                ' unchanged.
                If (AutoAccess) Then
                    Close()
                End If
                Return ErCode
            End If
            '-- 書込みSQL文の編集
            strSQL = "INSERT INTO FCCSTA ("
            strSQL += "ID,"
            strSQL += "Fugo,"
            strSQL += "KEIJYO,"
            strSQL += "DX,"
            strSQL += "DY,"
            strSQL += "Type,"
            strSQL += "TKIN_FKEI,"
            strSQL += "TKIN_HKEI,"
            strSQL += "TKIN_x1futo,"
            strSQL += "TKIN_x1hoso,"
            strSQL += "TKIN_x2futo,"
            strSQL += "TKIN_x2hoso,"
            strSQL += "TKIN_y1futo,"
            strSQL += "TKIN_y1hoso,"
            strSQL += "TKIN_y2futo,"
            strSQL += "TKIN_y2hoso,"
            strSQL += "BKIN_FKEI,"
            strSQL += "BKIN_HKEI,"
            strSQL += "BKIN_x1futo,"
            strSQL += "BKIN_x1hoso,"
            strSQL += "BKIN_x2futo,"
            strSQL += "BKIN_x2hoso,"
            strSQL += "BKIN_y1futo,"
            strSQL += "BKIN_y1hoso,"
            strSQL += "BKIN_y2futo,"
            strSQL += "BKIN_y2hoso,"
            strSQL += "THOOP_KEI,"
            strSQL += "THOOP_XNUM,"
            strSQL += "THOOP_YNUM,"
            strSQL += "THOOP_TYPS,"
            strSQL += "THOOP_PIT,"
            strSQL += "BHOOP_KEI,"
            strSQL += "BHOOP_XNUM,"
            strSQL += "BHOOP_YNUM,"
            strSQL += "BHOOP_TYPS,"
            strSQL += "BHOOP_PIT,"
            strSQL += "TSIN_FKEI,"
            strSQL += "TSIN_HKEI,"
            strSQL += "TSIN_xfuto,"
            strSQL += "TSIN_xhoso,"
            strSQL += "TSIN_yfuto,"
            strSQL += "TSIN_yhoso,"
            strSQL += "TSIN_Dsx,"
            strSQL += "TSIN_Dsy,"
            strSQL += "BSIN_FKEI,"
            strSQL += "BSIN_HKEI,"
            strSQL += "BSIN_xfuto,"
            strSQL += "BSIN_xhoso,"
            strSQL += "BSIN_yfuto,"
            strSQL += "BSIN_yhoso,"
            strSQL += "BSIN_Dsx,"
            strSQL += "BSIN_Dsy,"
            strSQL += "THABA_KEI,"
            strSQL += "THABA_PIT,"
            strSQL += "BHABA_KEI,"
            strSQL += "BHABA_PIT,"
            ' The column list and the VALUES list must stay the same length and in the same order.
            strSQL += "ActiveFlag)"
            '
            strSQL += " VALUES (  "
            strSQL += "@ID,"
            strSQL += "@Fugo,"
            strSQL += "@KEIJYO,"
            strSQL += "@DX,"
            strSQL += "@DY,"
            strSQL += "@Type,"
            strSQL += "@TKIN_FKEI,"
            strSQL += "@TKIN_HKEI,"
            strSQL += "@TKIN_x1futo,"
            strSQL += "@TKIN_x1hoso,"
            strSQL += "@TKIN_x2futo,"
            strSQL += "@TKIN_x2hoso,"
            strSQL += "@TKIN_y1futo,"
            strSQL += "@TKIN_y1hoso,"
            strSQL += "@TKIN_y2futo,"
            strSQL += "@TKIN_y2hoso,"
            strSQL += "@BKIN_FKEI,"
            strSQL += "@BKIN_HKEI,"
            strSQL += "@BKIN_x1futo,"
            strSQL += "@BKIN_x1hoso,"
            strSQL += "@BKIN_x2futo,"
            strSQL += "@BKIN_x2hoso,"
            strSQL += "@BKIN_y1futo,"
            strSQL += "@BKIN_y1hoso,"
            strSQL += "@BKIN_y2futo,"
            strSQL += "@BKIN_y2hoso,"
            strSQL += "@THOOP_KEI,"
            strSQL += "@THOOP_XNUM,"
            strSQL += "@THOOP_YNUM,"
            strSQL += "@THOOP_TYPS,"
            strSQL += "@THOOP_PIT,"
            strSQL += "@BHOOP_KEI,"
            strSQL += "@BHOOP_XNUM,"
            strSQL += "@BHOOP_YNUM,"
            strSQL += "@BHOOP_TYPS,"
            strSQL += "@BHOOP_PIT,"
            strSQL += "@TSIN_FKEI,"
            strSQL += "@TSIN_HKEI,"
            strSQL += "@TSIN_xfuto,"
            strSQL += "@TSIN_xhoso,"
            strSQL += "@TSIN_yfuto,"
            strSQL += "@TSIN_yhoso,"
            strSQL += "@TSIN_Dsx,"
            strSQL += "@TSIN_Dsy,"
            strSQL += "@BSIN_FKEI,"
            strSQL += "@BSIN_HKEI,"
            strSQL += "@BSIN_xfuto,"
            strSQL += "@BSIN_xhoso,"
            strSQL += "@BSIN_yfuto,"
            strSQL += "@BSIN_yhoso,"
            strSQL += "@BSIN_Dsx,"
            strSQL += "@BSIN_Dsy,"
            strSQL += "@THABA_KEI,"
            strSQL += "@THABA_PIT,"
            strSQL += "@BHABA_KEI,"
            strSQL += "@BHABA_PIT,"
            strSQL += "@ActiveFlag)"

            '-- データの書込み
            Try
                ' Every row reuses _command, so its CommandText and parameters are left set to the
                ' last row's insert when the loop ends.
                With _command
                    '-- データの書込み
                    For rno = 1 To UBound(wdata)
                        'パラメータの定義
                        .Parameters.Clear()
                        ' The same command object is reused for every row, so the parameter list
                        ' is cleared first; otherwise each pass would append a second set of
                        ' parameters with the same names. ID is simply the array index, so the
                        ' rows get IDs 1, 2, 3 and so on in array order, and slot 0 is never
                        ' written.
                        .Parameters.Add("@ID", DbType.Int16).Value = rno
                        ' Fugo and KEIJYO are bound as strings; the dimensions DX and DY below are
                        ' bound as Double.
                        .Parameters.Add("@Fugo", DbType.String).Value = wdata(rno).Fugo
                        .Parameters.Add("@KEIJYO", DbType.String).Value = wdata(rno).KEIJYO
                        .Parameters.Add("@DX", DbType.Double).Value = wdata(rno).DX
                        .Parameters.Add("@DY", DbType.Double).Value = wdata(rno).DY
                        ' The Type column is filled from the TypeRC member.
                        .Parameters.Add("@Type", DbType.String).Value = wdata(rno).TypeRC
                        .Parameters.Add("@TKIN_FKEI", DbType.String).Value = wdata(rno).TKIN.FKEI
                        .Parameters.Add("@TKIN_HKEI", DbType.String).Value = wdata(rno).TKIN.HKEI
                        .Parameters.Add("@TKIN_x1futo", DbType.Int16).Value = wdata(rno).TKIN.x1futo
                        .Parameters.Add("@TKIN_x1hoso", DbType.Int16).Value = wdata(rno).TKIN.x1hoso
                        .Parameters.Add("@TKIN_x2futo", DbType.Int16).Value = wdata(rno).TKIN.x2futo
                        .Parameters.Add("@TKIN_x2hoso", DbType.Int16).Value = wdata(rno).TKIN.x2hoso
                        .Parameters.Add("@TKIN_y1futo", DbType.Int16).Value = wdata(rno).TKIN.y1futo
                        .Parameters.Add("@TKIN_y1hoso", DbType.Int16).Value = wdata(rno).TKIN.y1hoso
                        .Parameters.Add("@TKIN_y2futo", DbType.Int16).Value = wdata(rno).TKIN.y2futo
                        .Parameters.Add("@TKIN_y2hoso", DbType.Int16).Value = wdata(rno).TKIN.y2hoso
                        .Parameters.Add("@BKIN_FKEI", DbType.String).Value = wdata(rno).BKIN.FKEI
                        .Parameters.Add("@BKIN_HKEI", DbType.String).Value = wdata(rno).BKIN.HKEI
                        .Parameters.Add("@BKIN_x1futo", DbType.Int16).Value = wdata(rno).BKIN.x1futo
                        .Parameters.Add("@BKIN_x1hoso", DbType.Int16).Value = wdata(rno).BKIN.x1hoso
                        .Parameters.Add("@BKIN_x2futo", DbType.Int16).Value = wdata(rno).BKIN.x2futo
                        .Parameters.Add("@BKIN_x2hoso", DbType.Int16).Value = wdata(rno).BKIN.x2hoso
                        .Parameters.Add("@BKIN_y1futo", DbType.Int16).Value = wdata(rno).BKIN.y1futo
                        .Parameters.Add("@BKIN_y1hoso", DbType.Int16).Value = wdata(rno).BKIN.y1hoso
                        .Parameters.Add("@BKIN_y2futo", DbType.Int16).Value = wdata(rno).BKIN.y2futo
                        .Parameters.Add("@BKIN_y2hoso", DbType.Int16).Value = wdata(rno).BKIN.y2hoso
                        .Parameters.Add("@THOOP_KEI", DbType.String).Value = wdata(rno).THOOP.KEI
                        .Parameters.Add("@THOOP_XNUM", DbType.Int16).Value = wdata(rno).THOOP.XNUM
                        .Parameters.Add("@THOOP_YNUM", DbType.Int16).Value = wdata(rno).THOOP.YNUM
                        .Parameters.Add("@THOOP_TYPS", DbType.String).Value = wdata(rno).THOOP.TYPS
                        ' The hoop and haba pitches are bound as Double, while the bar counts and
                        ' XNUM/YNUM values are bound as Int16.
                        .Parameters.Add("@THOOP_PIT", DbType.Double).Value = wdata(rno).THOOP.PIT
                        .Parameters.Add("@BHOOP_KEI", DbType.String).Value = wdata(rno).BHOOP.KEI
                        .Parameters.Add("@BHOOP_XNUM", DbType.Int16).Value = wdata(rno).BHOOP.XNUM
                        .Parameters.Add("@BHOOP_YNUM", DbType.Int16).Value = wdata(rno).BHOOP.YNUM
                        .Parameters.Add("@BHOOP_TYPS", DbType.String).Value = wdata(rno).BHOOP.TYPS
                        .Parameters.Add("@BHOOP_PIT", DbType.Double).Value = wdata(rno).BHOOP.PIT
                        .Parameters.Add("@TSIN_FKEI", DbType.String).Value = wdata(rno).TSIN.FKEI
                        .Parameters.Add("@TSIN_HKEI", DbType.String).Value = wdata(rno).TSIN.HKEI
                        .Parameters.Add("@TSIN_xfuto", DbType.Int16).Value = wdata(rno).TSIN.xfuto
                        .Parameters.Add("@TSIN_xhoso", DbType.Int16).Value = wdata(rno).TSIN.xhoso
                        .Parameters.Add("@TSIN_yfuto", DbType.Int16).Value = wdata(rno).TSIN.yfuto
                        .Parameters.Add("@TSIN_yhoso", DbType.Int16).Value = wdata(rno).TSIN.yhoso
                        .Parameters.Add("@TSIN_Dsx", DbType.Double).Value = wdata(rno).TSIN.Dsx
                        .Parameters.Add("@TSIN_Dsy", DbType.Double).Value = wdata(rno).TSIN.Dsy
                        .Parameters.Add("@BSIN_FKEI", DbType.String).Value = wdata(rno).BSIN.FKEI
                        .Parameters.Add("@BSIN_HKEI", DbType.String).Value = wdata(rno).BSIN.HKEI
                        .Parameters.Add("@BSIN_xfuto", DbType.Int16).Value = wdata(rno).BSIN.xfuto
                        .Parameters.Add("@BSIN_xhoso", DbType.Int16).Value = wdata(rno).BSIN.xhoso
                        .Parameters.Add("@BSIN_yfuto", DbType.Int16).Value = wdata(rno).BSIN.yfuto
                        .Parameters.Add("@BSIN_yhoso", DbType.Int16).Value = wdata(rno).BSIN.yhoso
                        .Parameters.Add("@BSIN_Dsx", DbType.Double).Value = wdata(rno).BSIN.Dsx
                        .Parameters.Add("@BSIN_Dsy", DbType.Double).Value = wdata(rno).BSIN.Dsy
                        .Parameters.Add("@THABA_KEI", DbType.String).Value = wdata(rno).THABA.KEI
                        .Parameters.Add("@THABA_PIT", DbType.Double).Value = wdata(rno).THABA.PIT
                        .Parameters.Add("@BHABA_KEI", DbType.String).Value = wdata(rno).BHABA.KEI
                        .Parameters.Add("@BHABA_PIT", DbType.Double).Value = wdata(rno).BHABA.PIT
                        ' ActiveFlag is the last parameter and matches the last column and
                        ' placeholder.
                        .Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(rno).ActiveFlag
                        '
                        .CommandText = strSQL
                        ' ErCode is overwritten on every row, so after the loop it reflects the
                        ' last row executed. A positive affected count becomes 0, and zero rows
                        ' affected becomes warning 10000. A later successful row replaces an
                        ' earlier 10000.
                        ErCode = .ExecuteNonQuery()
                        ' A negative return from ExecuteNonQuery matches neither branch and is
                        ' kept as it is. For example, -1 leaves ErCode at -1, which is nonzero, so
                        ' _succeeded is cleared and the follow-up updates are skipped.
                        If ErCode > 0 Then
                            ErCode = 0
                        ElseIf ErCode = 0 Then
                            ErCode = 10000
                        End If
                    Next rno
                End With

            Catch ex As SQLiteException
                ' An exception stops the loop at the failing row. This method does not roll back
                ' rows already inserted before it.
                ErCode = ex.ErrorCode
            Catch ex As Exception
                ' Any other exception stores its message and returns 10000.
                _lastErrorMessage = ex.Message
                ErCode = 10000
            End Try

            ' As with the read, a nonzero code clears _succeeded before the optional close.
            If ErCode <> 0 Then
                ' A failed write clears _succeeded; a successful one leaves the flag as it was.
                _succeeded = False
            End If
            If (AutoAccess) Then
                ' With AutoAccess the connection is closed here, before UpdateJobInfo and
                ' WriteArrays run.
                Close()
            End If
            ' The header update and array rewrite run only after a zero result and after the
            ' AutoAccess close. A failed write therefore leaves the job header and the
            ' recalculation flags unchanged.
            If ErCode = 0 Then
                'ヘッダ情報テーブルの更新
                Call UpdateJobInfo()
                ' The development flag only chooses the argument passed to WriteArrays; both
                ' branches rewrite the arrays.
                If (BasicTool.DevelopmentFlag.StaChangePolyCalc1) Then
                    'メンバー座標計算の変更
                    Call WriteArrays(False)
                Else
                    ' WriteArrays(True) is used when StaChangePolyCalc1 is off.
                    Call WriteArrays(True)
                End If
            End If

            ' The caller gets 0 only when the last executed insert affected at least one row and
            ' no exception occurred.
            Return ErCode
        End Function

    End Class
End Namespace
