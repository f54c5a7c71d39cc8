' Stores and reads two SQLite tables through the shared `_command` object: HAIGID, which keeps a
' single integer counter value, and FFFHAI, which keeps one row per support fitting record. Each
' public method follows the same sequence. It opens the connection when AutoAccess is set, then
' runs its SQL, then maps the outcome to 0 for success or an error code, clears `_succeeded` on
' error, and closes again under AutoAccess. The write methods first run the matching CREATE TABLE
' IF NOT EXISTS helper, which expects the connection to be open already. Arrays of
' FileFormat.FFFHAIxStructure are used from index 1, and element 0 is left unused.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "HAIGID"
    ' 構造体 HAIxGID 用の Command文を作成　と　SELECT文の取得 , 及び出力変換用
    ' to & from ID

    ' ******************** INPUT ***************************************************************
    ''' <summary>
    ''' テーブル[HAIxGID]に1レコードを追加する
    ''' </summary>
    ''' -------------------------------------------------------------------------------
    '''  wdata       : 追加するデータ(Integer)
    '''  retu        : 0      (正常終了)
    ''' 　　　　　   : 0以外　(エラーコード)
    ''' -------------------------------------------------------------------------------
    Public Function WriteHAIGID(ByVal wdata As Integer) As Integer
        ' Appends one row to HAIGID holding `wdata` and returns 0, an SQLite error code, or 10000.
        ' It always inserts and never updates, so repeated calls add rows rather than replacing
        ' the stored value.
        Dim strSQL As String
        Dim retu As Integer

        ' オートアクセスの場合、データベースを開く
        If AutoAccess Then Open()

        ' Negative or zero input is stored as 0, so a call with -5 writes 0.
        If wdata <= 0 Then wdata = 0

        ' Runs on the connection opened above, so under manual access the caller must already have
        ' called Open. The Boolean result is discarded here, so a failed CREATE only shows up when
        ' the INSERT below fails.
        CreateHaigTable()

        ' SQL文(INSERT)の準備
        strSQL = "INSERT INTO HAIGID("
        strSQL = strSQL + "GIDMAX)"
        strSQL = strSQL + " VALUES (  "
        strSQL = strSQL + "@GIDMAX)"

        ' INSERT実行
        Try
            ' `_command` is shared by every method in the class, so parameters left from an
            ' earlier call are removed before this statement's single parameter is bound.
            _command.Parameters.Clear()
            _command.Parameters.Add("@GIDMAX", System.Data.DbType.Int32).Value = wdata

            _command.CommandText = strSQL
            ' ExecuteNonQuery gives the number of rows affected; a normal insert gives 1, which
            ' becomes 0 (success), while 0 rows becomes 10000.
            retu = _command.ExecuteNonQuery

            '更新対象が検出されない場合、retu == 0
            '更新が1つの時、retu == 1
            If retu > 0 Then
                retu = 0
            ElseIf retu = 0 Then
                retu = 10000
            End If

        Catch ex As SQLiteException
            ' The SQLite error code itself is returned, and `_lastErrorMessage` is not updated on
            ' this path, unlike the general exception branch below.
            retu = ex.ErrorCode
        Catch ex As Exception
            '例外が発せられた時の処理
            _lastErrorMessage = ex.Message
            retu = 10000
        End Try

        ' エラーチェック
        If retu <> 0 Then _succeeded = False

        ' オートアクセスの場合、データベースを閉じる
        If AutoAccess Then Close()

        WriteHAIGID = retu

    End Function
    ' ******************** INPUT ***************************************************************

    ' ******************** OUTPUT ***************************************************************
    ''' <summary>
    ''' テーブル[HAIGID]の0番目のデータを読み出す(IDカウンタの最大値を取得)
    ''' </summary>
    ''' -------------------------------------------------------------------------------
    ''' rdata   : 最大値（Integer)
    ''' retu    : 0      (正常終了)
    ''' 　　　　: 0以外　(エラーコード)
    ''' -------------------------------------------------------------------------------
    Public Function ReadHAIGID(ByRef rdata As Integer) As Integer
        ' Puts the GIDMAX value into `rdata` and returns 0 on success. When the table reports no
        ' records, it seeds the table with a 0 row and returns 0 with `rdata` = 0, so a first read
        ' on a new database starts the counter at zero.
        Dim retu As Integer = 0
        Dim strSQL As String
        Dim dr As SQLiteDataReader
        Dim num As Integer, iDB As Integer

        ' オートアクセスの場合、データベースを開く
        If AutoAccess Then Open()

        ' The value is compared against 1 to decide whether the table holds any record; this
        ' method does not create the table itself before asking.
        iDB = GetRecordNumber("HAIGID", "")
        If iDB < 1 Then
            rdata = 0
            ' AutoAccess is switched off around the nested write so that WriteHAIGID does not open
            ' or close the connection this method opened. The saved value is then restored before
            ' the close below.
            Dim savedAutoAccess As Boolean = AutoAccess
            AutoAccess = False
            WriteHAIGID(rdata)
            AutoAccess = savedAutoAccess

            ' オートアクセスの場合、データベースを閉じる
            If AutoAccess Then Close()

            ' Returns 0 whatever the seeding write returned; a failed write still clears
            ' `_succeeded` inside WriteHAIGID.
            Return 0
        End If

        'レコードの値を返す
        strSQL = "SELECT * FROM HAIGID"
        Try
            _command.CommandText = strSQL
            dr = _command.ExecuteReader
            ' `num` starts at 1 and is incremented once per pass that reaches a row, so it stays
            ' at 1 when no row was processed.
            num = 1
            Do
                dr.Read()  '1行読み込む
                If dr.HasRows = False Then
                    Exit Do
                End If

                ' Columns are matched by name, so column order does not matter and unknown columns
                ' are ignored. If HAIGID holds several rows, each row overwrites `rdata`, and the
                ' last row the reader returns wins.
                For i = 0 To (dr.FieldCount - 1)
                    'DB NULLでないなら
                    If dr.IsDBNull(i) = False Then
                        Select Case dr.GetName(i)
                            Case "GIDMAX"
                                rdata = dr.Item("GIDMAX")
                        End Select

                    End If

                Next i
                num = num + 1

            Loop

            ' No row was reached even though records were reported, so the read is treated as a
            ' failure with code 10000.
            If num < 2 Then
                retu = 10000
            End If

            dr.Close()

        Catch ex As SQLiteException
            retu = ex.ErrorCode
        Catch ex As Exception
            '例外が発せられた時の処理
            _lastErrorMessage = ex.Message
            retu = 10000
        End Try

        ' エラーチェック
        If retu <> 0 Then _succeeded = False

        ' オートアクセスの場合、データベースを閉じる
        If AutoAccess Then Close()

        ReadHAIGID = retu

    End Function
    ' ******************** OUTPUT ***************************************************************

    ''' <summary>
    ''' テーブル[HAIxGID]を作成する
    ''' </summary>
    ''' -------------------------------------------------------------------------------
    Private Function CreateHaigTable() As Boolean

        ' Creates HAIGID with one INTEGER column when it does not exist, and returns False only if
        ' the statement throws. Exceptions are swallowed without touching `_lastErrorMessage` or
        ' `_succeeded`.
        Dim retu As Boolean = True
        Dim strSQL As String

        ' SQL文の準備
        strSQL = "CREATE TABLE  IF NOT EXISTS HAIGID( "
        strSQL = strSQL + "GIDMAX INTEGER )"

        ' SQL文の実行
        Try
            _command.CommandText = strSQL
            ' ClearTable is called only when ExecuteNonQuery reports a negative count; an existing
            ' table is otherwise left as it is.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("HAIGID")
            End If
        Catch ex As Exception
            '例外が発せられた時の処理
            retu = False
        End Try

        CreateHaigTable = retu

    End Function

#End Region

#Region "HAI支持金具情報書き込み"

    ''' <summary>
    ''' テーブル[HAI支持金具情報]にデータを追加する
    ''' </summary>
    ''' <param name="wdata">[I]書き込むデータ</param>
    ''' <returns>0:正常終了, 0以外:エラーコード</returns>
    Public Function WriteFFFHAI(ByVal wdata() As FileFormat.FFFHAIxStructure) As Integer

        ' Inserts elements 1 to UBound of `wdata` into FFFHAI, one INSERT per element, and returns
        ' 0, an SQLite error code, or 10000. Only a fully successful run reaches UpdateJobInfo.
        Dim retu As Integer = 0
        Dim strSQL As String

        ' オートアクセスの場合、データベースを開く
        If AutoAccess Then Open()

        ' The table is created even when there is nothing to write, so an empty call still leaves
        ' FFFHAI in place.
        CreateFffhaiTable()

        '書き込むデータが未設定なら何もしない
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then

            If AutoAccess Then Close()

            ' Nothing, an empty array, or an array whose only element is index 0 counts as nothing
            ' to write. The call returns 0 without calling UpdateJobInfo.
            Return retu


        End If

        ' SQL文(INSERT)の準備
        strSQL = "INSERT INTO FFFHAI("
        ' The column list, the placeholder list below, the parameter bindings, CreateFffhaiTable
        ' and the Select Case in ReadFFFHAI all name the same 26 columns. A new field has to be
        ' added in all of them.
        strSQL = strSQL + "GID,"
        strSQL = strSQL + "NodeID,"
        strSQL = strSQL + "Fugo,"
        strSQL = strSQL + "Angle,"
        strSQL = strSQL + "Offset_X,"
        strSQL = strSQL + "Offset_Y,"
        strSQL = strSQL + "Offset_Z,"
        strSQL = strSQL + "Fks_LW,"
        strSQL = strSQL + "Fks_DW,"
        strSQL = strSQL + "Fks_RW,"
        strSQL = strSQL + "Fks_UW,"
        strSQL = strSQL + "Kbr_Com,"
        strSQL = strSQL + "Kbr_Top,"
        strSQL = strSQL + "Kbr_Btm,"
        strSQL = strSQL + "FugoPos_FuseU_Flag,"
        strSQL = strSQL + "FugoPos_FuseU_Xpos,"
        strSQL = strSQL + "FugoPos_FuseU_Ypos,"
        strSQL = strSQL + "FugoPos_FuseD_Flag,"
        strSQL = strSQL + "FugoPos_FuseD_Xpos,"
        strSQL = strSQL + "FugoPos_FuseD_Ypos,"
        strSQL = strSQL + "FugoPos_JikuX_Flag,"
        strSQL = strSQL + "FugoPos_JikuX_Xpos,"
        strSQL = strSQL + "FugoPos_JikuX_Ypos,"
        strSQL = strSQL + "FugoPos_JikuY_Flag,"
        strSQL = strSQL + "FugoPos_JikuY_Xpos,"
        strSQL = strSQL + "FugoPos_JikuY_Ypos,"
        strSQL = strSQL + "GUID)"
        strSQL = strSQL + " VALUES (  "
        strSQL = strSQL + "@GID,"
        strSQL = strSQL + "@NodeID,"
        strSQL = strSQL + "@Fugo,"
        strSQL = strSQL + "@Angle,"
        strSQL = strSQL + "@Offset_X,"
        strSQL = strSQL + "@Offset_Y,"
        strSQL = strSQL + "@Offset_Z,"
        strSQL = strSQL + "@Fks_LW,"
        strSQL = strSQL + "@Fks_DW,"
        strSQL = strSQL + "@Fks_RW,"
        strSQL = strSQL + "@Fks_UW,"
        strSQL = strSQL + "@Kbr_Com,"
        strSQL = strSQL + "@Kbr_Top,"
        strSQL = strSQL + "@Kbr_Btm,"
        strSQL = strSQL + "@FugoPos_FuseU_Flag,"
        strSQL = strSQL + "@FugoPos_FuseU_Xpos,"
        strSQL = strSQL + "@FugoPos_FuseU_Ypos,"
        strSQL = strSQL + "@FugoPos_FuseD_Flag,"
        strSQL = strSQL + "@FugoPos_FuseD_Xpos,"
        strSQL = strSQL + "@FugoPos_FuseD_Ypos,"
        strSQL = strSQL + "@FugoPos_JikuX_Flag,"
        strSQL = strSQL + "@FugoPos_JikuX_Xpos,"
        strSQL = strSQL + "@FugoPos_JikuX_Ypos,"
        strSQL = strSQL + "@FugoPos_JikuY_Flag,"
        strSQL = strSQL + "@FugoPos_JikuY_Xpos,"
        strSQL = strSQL + "@FugoPos_JikuY_Ypos,"
        strSQL = strSQL + "@GUID)"

        ' INSERT実行
        Try
            ' Index 0 is skipped. For an array declared as `wdata(3)`, elements 1, 2 and 3 are
            ' inserted and element 0 is never written.
            For i = 1 To UBound(wdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@GID", System.Data.DbType.Int32).Value = wdata(i).GID
                _command.Parameters.Add("@NodeID", System.Data.DbType.Int32).Value = wdata(i).NodeID
                _command.Parameters.Add("@Fugo", System.Data.DbType.String).Value = wdata(i).Fugo
                _command.Parameters.Add("@Angle", System.Data.DbType.Double).Value = wdata(i).Angle
                _command.Parameters.Add("@Offset_X", System.Data.DbType.Double).Value = wdata(i).Offset.X
                _command.Parameters.Add("@Offset_Y", System.Data.DbType.Double).Value = wdata(i).Offset.Y
                _command.Parameters.Add("@Offset_Z", System.Data.DbType.Double).Value = wdata(i).Offset.Z
                _command.Parameters.Add("@Fks_LW", System.Data.DbType.Double).Value = wdata(i).Fks.LW
                _command.Parameters.Add("@Fks_DW", System.Data.DbType.Double).Value = wdata(i).Fks.DW
                _command.Parameters.Add("@Fks_RW", System.Data.DbType.Double).Value = wdata(i).Fks.RW
                _command.Parameters.Add("@Fks_UW", System.Data.DbType.Double).Value = wdata(i).Fks.UW
                _command.Parameters.Add("@Kbr_Com", System.Data.DbType.Double).Value = wdata(i).Cover.Com
                _command.Parameters.Add("@Kbr_Top", System.Data.DbType.Double).Value = wdata(i).Cover.Top
                _command.Parameters.Add("@Kbr_Btm", System.Data.DbType.Double).Value = wdata(i).Cover.Btm
                _command.Parameters.Add("@FugoPos_FuseU_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.FuseU.Flag
                _command.Parameters.Add("@FugoPos_FuseU_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseU.Xpos
                _command.Parameters.Add("@FugoPos_FuseU_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseU.Ypos
                _command.Parameters.Add("@FugoPos_FuseD_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.FuseD.Flag
                _command.Parameters.Add("@FugoPos_FuseD_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseD.Xpos
                _command.Parameters.Add("@FugoPos_FuseD_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.FuseD.Ypos
                _command.Parameters.Add("@FugoPos_JikuX_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.JikuX.Flag
                _command.Parameters.Add("@FugoPos_JikuX_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuX.Xpos
                _command.Parameters.Add("@FugoPos_JikuX_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuX.Ypos
                _command.Parameters.Add("@FugoPos_JikuY_Flag", System.Data.DbType.String).Value = wdata(i).FugoPos.JikuY.Flag
                _command.Parameters.Add("@FugoPos_JikuY_Xpos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuY.Xpos
                _command.Parameters.Add("@FugoPos_JikuY_Ypos", System.Data.DbType.Double).Value = wdata(i).FugoPos.JikuY.Ypos
                _command.Parameters.Add("@GUID", System.Data.DbType.String).Value = wdata(i).GUID

                ' The same statement text is reassigned on each pass; only the parameter values
                ' change per element.
                _command.CommandText = strSQL

                retu = _command.ExecuteNonQuery

                '更新対象が検出されない場合、retu == 0
                '更新が1つの時、retu == 1
                '値が2以上の時は、PRIMARY KEY設定がおかしい可能性がある
                If retu > 0 Then
                    ' `retu` is overwritten by each row, so the value after the loop reflects the
                    ' last element inserted when no exception occurs.
                    retu = 0
                ElseIf retu = 0 Then
                    retu = 10000
                End If

            Next i

        Catch ex As SQLiteException
            ' GID is the table's primary key, so an element whose GID already exists raises here.
            ' The loop stops, and elements inserted before it stay in the table because no
            ' transaction is opened in this method.
            retu = ex.ErrorCode
        Catch ex As Exception
            '例外が発せられた時の処理
            _lastErrorMessage = ex.Message
            retu = 10000
        End Try

        ' エラーチェック
        If retu <> 0 Then _succeeded = False

        ' オートアクセスの場合、データベースを閉じる
        If AutoAccess Then Close()

        '処理成功時リビジョンアップ
        If retu = 0 Then
            ' Runs only after a fully successful write, and after the AutoAccess close above.
            UpdateJobInfo()
        End If

        WriteFFFHAI = retu

    End Function

#End Region

#Region "HAI支持金具情報読み込み"

    ''' <summary>
    ''' テーブル[HAI支持金具情報]からデータを読み込む
    ''' </summary>
    ''' <param name="rdatas">[O]読込データ</param>
    ''' <param name="whereinfo">[I]検索条件SQL文</param>
    ''' <returns>0:正常終了, 0以外：エラーコード</returns>
    Public Function ReadFFFHAI(ByRef rdatas() As FileFormat.FFFHAIxStructure, _
                               Optional ByVal whereinfo As String = "SELECT * FROM FFFHAI") As Integer

        ' Fills `rdatas` from the statement in `whereinfo` and returns 0, an SQLite error code, or
        ' 10000. `whereinfo` is executed as a complete SQL statement, not as a WHERE clause, and
        ' the default reads every row of FFFHAI.
        Dim retu As Integer = 0
        Dim dr As SQLiteDataReader
        Dim num As Integer, iDB As Integer

        ' The caller always gets a non-null array, even on the early return, with only the unused
        ' element 0.
        ReDim rdatas(0)

        ' オートアクセスの場合、データベースを開く
        If AutoAccess Then Open()

        ' The total record count of FFFHAI, not the count matched by `whereinfo`, sets the array
        ' size below.
        iDB = GetRecordNumber("FFFHAI", "")
        If iDB < 1 Then

            ' オートアクセスの場合、データベースを閉じる
            If AutoAccess Then Close()

            Return 0

        End If

        '領域確保
        ReDim rdatas(iDB)
        ' The array has iDB + 1 slots, and slots 1 to iDB are pre-filled with new structures. If
        ' FFFHAI holds 5 rows and `whereinfo` matches 2, slots 1 and 2 are filled and slots 3 to 5
        ' keep their default values. A query that returns more rows than the table count runs past
        ' the array and ends in the general exception branch with 10000.
        For i = 1 To iDB
            rdatas(i) = New FileFormat.FFFHAIxStructure
        Next

        'レコードの値を返す
        Try
            _command.CommandText = whereinfo
            dr = _command.ExecuteReader
            num = 1
            Do
                dr.Read()  '1行読み込む
                If dr.HasRows = False Then
                    Exit Do
                End If

                For i = 0 To (dr.FieldCount - 1)
                    'DB NULLでないなら
                    If dr.IsDBNull(i) = False Then
                        ' Columns are matched by name and NULL columns are skipped, so a NULL
                        ' value leaves the field at the default from the New call above.
                        Select Case dr.GetName(i)
                            Case "GID"
                                rdatas(num).GID = dr.Item("GID")
                            Case "NodeID"
                                rdatas(num).NodeID = dr.Item("NodeID")
                            Case "Fugo"
                                rdatas(num).Fugo = dr.Item("Fugo")
                            Case "Angle"
                                rdatas(num).Angle = dr.Item("Angle")
                            Case "Offset_X"
                                rdatas(num).Offset.X = dr.Item("Offset_X")
                                ' Yori is not stored in the table; it is derived on read. Yori.Fx
                                ' is set to "C" and Yori.X copies Offset.X, and the Offset_Y case
                                ' does the same for Y. A NULL Offset_X therefore leaves Yori's X
                                ' part unset.
                                rdatas(num).Yori.Fx = "C"
                                rdatas(num).Yori.X = rdatas(num).Offset.X
                            Case "Offset_Y"
                                rdatas(num).Offset.Y = dr.Item("Offset_Y")
                                rdatas(num).Yori.Fy = "C"
                                rdatas(num).Yori.Y = rdatas(num).Offset.Y
                            ' Offset_Z has no Yori counterpart, so only X and Y are mirrored.
                            Case "Offset_Z"
                                rdatas(num).Offset.Z = dr.Item("Offset_Z")
                            Case "Fks_LW"
                                rdatas(num).Fks.LW = dr.Item("Fks_LW")
                            Case "Fks_DW"
                                rdatas(num).Fks.DW = dr.Item("Fks_DW")
                            Case "Fks_RW"
                                rdatas(num).Fks.RW = dr.Item("Fks_RW")
                            Case "Fks_UW"
                                rdatas(num).Fks.UW = dr.Item("Fks_UW")
                            Case "Kbr_Com"
                                rdatas(num).Cover.Com = dr.Item("Kbr_Com")
                            Case "Kbr_Top"
                                rdatas(num).Cover.Top = dr.Item("Kbr_Top")
                            Case "Kbr_Btm"
                                rdatas(num).Cover.Btm = dr.Item("Kbr_Btm")
                            Case "FugoPos_FuseU_Flag"
                                rdatas(num).FugoPos.FuseU.Flag = dr.Item("FugoPos_FuseU_Flag")
                            Case "FugoPos_FuseU_Xpos"
                                rdatas(num).FugoPos.FuseU.Xpos = dr.Item("FugoPos_FuseU_Xpos")
                            Case "FugoPos_FuseU_Ypos"
                                rdatas(num).FugoPos.FuseU.Ypos = dr.Item("FugoPos_FuseU_Ypos")
                            Case "FugoPos_FuseD_Flag"
                                rdatas(num).FugoPos.FuseD.Flag = dr.Item("FugoPos_FuseD_Flag")
                            Case "FugoPos_FuseD_Xpos"
                                rdatas(num).FugoPos.FuseD.Xpos = dr.Item("FugoPos_FuseD_Xpos")
                            Case "FugoPos_FuseD_Ypos"
                                rdatas(num).FugoPos.FuseD.Ypos = dr.Item("FugoPos_FuseD_Ypos")
                            Case "FugoPos_JikuX_Flag"
                                rdatas(num).FugoPos.JikuX.Flag = dr.Item("FugoPos_JikuX_Flag")
                            Case "FugoPos_JikuX_Xpos"
                                rdatas(num).FugoPos.JikuX.Xpos = dr.Item("FugoPos_JikuX_Xpos")
                            Case "FugoPos_JikuX_Ypos"
                                rdatas(num).FugoPos.JikuX.Ypos = dr.Item("FugoPos_JikuX_Ypos")
                            Case "FugoPos_JikuY_Flag"
                                rdatas(num).FugoPos.JikuY.Flag = dr.Item("FugoPos_JikuY_Flag")
                            Case "FugoPos_JikuY_Xpos"
                                rdatas(num).FugoPos.JikuY.Xpos = dr.Item("FugoPos_JikuY_Xpos")
                            Case "FugoPos_JikuY_Ypos"
                                rdatas(num).FugoPos.JikuY.Ypos = dr.Item("FugoPos_JikuY_Ypos")
                            Case "GUID"
                                rdatas(num).GUID = dr.Item("GUID")
                        End Select

                    End If

                Next i
                num = num + 1

            Loop
            dr.Close()

            ' A table with records but a `whereinfo` that matches none of them reaches this point
            ' with `num` = 1. The result is 10000 even though no exception was raised.
            If num < 2 Then
                retu = 10000
            End If

        Catch ex As SQLiteException
            retu = ex.ErrorCode
        Catch ex As Exception
            '例外が発せられた時の処理
            _lastErrorMessage = ex.Message
            retu = 10000
        End Try

        ' エラーチェック
        If retu <> 0 Then _succeeded = False

        ' オートアクセスの場合、データベースを閉じる
        If AutoAccess Then Close()

        ReadFFFHAI = retu

    End Function

#End Region

#Region "HAI支持金具情報作成"

    ''' <summary>
    ''' テーブル[HAI支持金具情報]を作成する
    ''' </summary>
    ''' -------------------------------------------------------------------------------
    Private Function CreateFffhaiTable() As Boolean

        ' Creates FFFHAI with the 26 columns written by WriteFFFHAI when it does not exist. An
        ' existing table is left unchanged, so editing this column list does not alter tables
        ' already present in a database file.
        Dim retu As Boolean = True
        Dim strSQL As String

        ' SQL文の準備
        strSQL = "CREATE TABLE  IF NOT EXISTS FFFHAI( "
        ' GID is the primary key, which makes duplicate GIDs fail on insert in WriteFFFHAI.
        strSQL = strSQL + "GID INTEGER(8) Primary Key,"
        strSQL = strSQL + "NodeID INTEGER(8) ,"
        ' SQLite does not enforce the lengths in TEXT(32) and TEXT(1), so longer strings are
        ' stored as given.
        strSQL = strSQL + "Fugo TEXT(32) ,"
        strSQL = strSQL + "Angle REAL ,"
        strSQL = strSQL + "Offset_X REAL ,"
        strSQL = strSQL + "Offset_Y REAL ,"
        strSQL = strSQL + "Offset_Z REAL ,"
        strSQL = strSQL + "Fks_LW REAL ,"
        strSQL = strSQL + "Fks_DW REAL ,"
        strSQL = strSQL + "Fks_RW REAL ,"
        strSQL = strSQL + "Fks_UW REAL ,"
        strSQL = strSQL + "Kbr_Com REAL ,"
        strSQL = strSQL + "Kbr_Top REAL ,"
        strSQL = strSQL + "Kbr_Btm REAL ,"
        strSQL = strSQL + "FugoPos_FuseU_Flag TEXT(1) ,"
        strSQL = strSQL + "FugoPos_FuseU_Xpos REAL ,"
        strSQL = strSQL + "FugoPos_FuseU_Ypos REAL ,"
        strSQL = strSQL + "FugoPos_FuseD_Flag TEXT(1) ,"
        strSQL = strSQL + "FugoPos_FuseD_Xpos REAL ,"
        strSQL = strSQL + "FugoPos_FuseD_Ypos REAL ,"
        strSQL = strSQL + "FugoPos_JikuX_Flag TEXT(1) ,"
        strSQL = strSQL + "FugoPos_JikuX_Xpos REAL ,"
        strSQL = strSQL + "FugoPos_JikuX_Ypos REAL ,"
        strSQL = strSQL + "FugoPos_JikuY_Flag TEXT(1) ,"
        strSQL = strSQL + "FugoPos_JikuY_Xpos REAL ,"
        strSQL = strSQL + "FugoPos_JikuY_Ypos REAL ,"
        strSQL = strSQL + "GUID TEXT(32) )"

        ' SQL文の実行
        Try
            _command.CommandText = strSQL
            ' As in CreateHaigTable, ClearTable is called only when ExecuteNonQuery reports a
            ' negative count. An exception makes this method return False, and the Boolean is
            ' discarded by WriteFFFHAI.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("FFFHAI")
            End If
        Catch ex As Exception
            '例外が発せられた時の処理
            retu = False
        End Try

        CreateFffhaiTable = retu

    End Function

#End Region
End Class
End Namespace
