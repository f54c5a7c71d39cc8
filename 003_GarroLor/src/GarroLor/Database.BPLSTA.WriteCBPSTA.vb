Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database
    '------------------------------------------------------------------------------------------------

#Region "データベース書式"


#End Region

#Region "テーブル読込み(文字、橋台/橋脚)"

    '***************************************************************************************
    '　機能：データベース(BPLSTA)から構造物一覧表(橋脚)を取得する
    '
    '　返り：読込み結果
    '   引数：[OUT]rdata() - データベースから読み込んだデータ
    '　備考：標準説明図(橋脚)のデータから読み込みを行う
    '***************************************************************************************
    Public Function ReadBPLSTA(ByRef rdata() As FileFormat.BPLSTAxStructure) As Integer
        Dim row As Integer
        Dim Command As String
        Dim Retu As Integer = 0
        ' The array is reset to a single unused slot before anything else, so the caller gets a
        ' non-null array even when the table is empty or the read fails. Records are stored from
        ' index 1.
        ReDim rdata(0)
        '接続オープン
        If AutoAccess Then
            Open()
        End If

        'BPLSTAのレコード数を求める
        Dim nr = GetRecordNumber("BPLSTA", "")
        ' The array is sized from GetRecordNumber on the whole BPLSTA table. With no rows the
        ' connection is closed in AutoAccess mode and 0 is returned, so an empty table counts as
        ' success.
        If nr < 1 Then
            If AutoAccess Then
                Close()
            End If
            Return 0
        End If

        ' Slot 0 stays unused: for nr = 3 the array gets indexes 0 to 3, and records fill 1 to 3.
        ReDim rdata(nr)

        Dim Sdr As SQLiteDataReader
        ' Each slot from 1 to nr gets a new instance first. A column that is null or not named in
        ' the Select Case below then leaves that field at the structure's default.
        For row = 1 To nr
            rdata(row) = New FileFormat.BPLSTAxStructure
        Next

        'BPLSTAテーブルからデータの読み込みを行うコマンドを作成する
        Command = "SELECT * FROM BPLSTA"

        Try
            ' The shared _command object is reused. Only its CommandText is replaced, and this
            ' statement takes no parameters.
            _command.CommandText = Command                '実行するコマンドをセット
            Sdr = _command.ExecuteReader()                '命令の実行
            row = 1
            ' The loop exits on the HasRows check after each Read, not on Read's return value. row
            ' counts stored records starting at 1 to match the array layout.
            Do
                Sdr.Read()                              '読込み行があれば読込む
                If Sdr.HasRows = False Then Exit Do     '読込み行がなくなったら抜ける
                '項目の数だけ繰り返し
                For I = 0 To Sdr.FieldCount - 1
                    '項目の値がヌルでないとき
                    If Not (Sdr.IsDBNull(I)) Then
                        ' Columns are matched by name, so their order in the table does not matter
                        ' and the ID column is never copied.
                        Dim FieldName = Sdr.GetName(I)                      '項目名の取得
                        '項目に対応する変数に読込みデータをセット
                        Select Case FieldName
                            ' Values are assigned late-bound under Option Strict Off. A value that
                            ' cannot convert to the field's type throws and is reported as 10000.
                            Case "Kai" : rdata(row).Kai = Sdr("Kai")
                            Case "Fugo" : rdata(row).Fugo = Sdr("Fugo")
                            Case "Pat" : rdata(row).Pat = Sdr("Pat")
                            ' Two column names differ from their fields: Typ fills Type and Sibori
                            ' fills ANKSB. CreateBplstaTable must keep these column names.
                            Case "Typ" : rdata(row).Type = Sdr("Typ")
                            Case "TT" : rdata(row).TT = Sdr("TT")
                            Case "MM" : rdata(row).MM = Sdr("MM")
                            Case "LV" : rdata(row).LV = Sdr("LV")
                            Case "ANKDD" : rdata(row).ANKDD = Sdr("ANKDD")
                            Case "ANKMM" : rdata(row).ANKMM = Sdr("ANKMM")
                            Case "ANKLL" : rdata(row).ANKLL = Sdr("ANKLL")
                            Case "ANKE1" : rdata(row).ANKE1 = Sdr("ANKE1")
                            Case "ANKE2" : rdata(row).ANKE2 = Sdr("ANKE2")
                            Case "ANKN1" : rdata(row).ANKN1 = Sdr("ANKN1")
                            Case "ANKN2" : rdata(row).ANKN2 = Sdr("ANKN2")
                            Case "ANKL1" : rdata(row).ANKL1 = Sdr("ANKL1")
                            Case "ANKL2" : rdata(row).ANKL2 = Sdr("ANKL2")
                            Case "Sibori" : rdata(row).ANKSB = Sdr("Sibori")
                            Case "ActiveFlag" : rdata(row).ActiveFlag = Sdr("ActiveFlag")
                        End Select
                    End If
                Next
                ' row advances after each record, so after two records it is 3. A value below 2
                ' therefore means no record was stored.
                row += 1
            Loop
            ' When the table count was positive but the query returned nothing, the result is
            ' 10000 rather than 0.
            If row < 2 Then Retu = 10000        'データが存在しない場合、エラーとする
            Sdr.Close()
        Catch ex As SQLiteException
            ' A SQLite error returns the provider's error code and leaves _lastErrorMessage
            ' unchanged. Any other exception keeps its message and returns 10000.
            Retu = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Retu = 10000
        End Try
        ' This method only ever clears _succeeded and never sets it to True, so the flag records
        ' that some call failed.
        If Retu <> 0 Then
            _succeeded = False
        End If
        '接続クローズ
        If AutoAccess Then
            ' The connection is closed after the status is fixed, on both the success and the
            ' error path.
            Close()
        End If

        Return Retu
    End Function

    ''' <summary>
    ''' Creates the BPLSTA table if it does not exist and returns False only when running the
    ''' statement throws. Its column names are the ones ReadBPLSTA's Select Case matches, including
    ''' Typ and Sibori.
    ''' </summary>
    Private Function CreateBplstaTable() As Boolean
        Dim Command As String
        CreateBplstaTable = True

        ' IF NOT EXISTS leaves an existing table and its rows untouched. SQLite treats sizes such
        ' as INTEGER(4) or TEXT(32) as part of the type name and does not enforce them.
        Command = "CREATE TABLE  IF NOT EXISTS BPLSTA( "
        Command = Command & "ID INTEGER(4) Primary Key,"       '項目ID
        Command = Command & "Kai INTEGER(3) ,"          '項目（行番号）
        Command = Command & "Fugo TEXT(32) ,"           '項目（符号）
        Command = Command & "Pat TEXT(2) ,"             '項目（種類１）
        Command = Command & "Typ TEXT(1) ,"             '項目（種類２）
        Command = Command & "TT REAL ,"                 '項目（寸法Ｔ）
        Command = Command & "MM INTEGER(3) ,"           '項目（M文字）
        Command = Command & "LV REAL ,"                 '項目（軸線Ｖ）
        Command = Command & "ANKDD INTEGER(3) ,"        '項目（アンカーDD）
        Command = Command & "ANKMM INTEGER(3) ,"        '項目（アンカーMM）
        Command = Command & "ANKLL INTEGER(4) ,"        '項目（アンカーLL）
        Command = Command & "ANKE1 REAL ,"              '項目（アンカーＥ１）
        Command = Command & "ANKE2 REAL ,"              '項目（アンカーＥ２）
        Command = Command & "ANKN1 INTEGER(4) ,"        '項目（アンカーＮ１）
        Command = Command & "ANKN2 INTEGER(4) ,"        '項目（アンカーＮ２）
        Command = Command & "ANKL1 REAL ,"              '項目（アンカーＬ１）
        Command = Command & "ANKL2 REAL ,"              '項目（アンカーＬ２）
        Command = Command & "Sibori REAL ,"             '項目（しぼり）
        Command = Command & "ActiveFlag INTEGER(1) )"     '項目（アクティブフラグ）
        Try
            _command.CommandText = Command
            ' A negative result from ExecuteNonQuery leads to ClearTable with an empty argument.
            ' Any other result leaves the table as it is.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("")
            End If
        Catch ex As Exception
            CreateBplstaTable = False
        End Try
    End Function
#End Region
#Region "テーブル書込み(文字、柱)"

    '***************************************************************************************
    '　機能：柱付属データをデータベース(CBPSTA)に書き込む
    '
    '　返り：書込み結果
    '   引数：[ IN]wdata() - SBMDATから読み込んだデータ
    '   引数：[ IN]HistoryFlag - 履歴書き込みを行うか？
    '***************************************************************************************
    Public Function WriteCBPSTA(ByVal wdata() As FileFormat.CBPSTAxStructure, Optional ByVal HistoryFlag As Boolean = False) As Integer
        Dim Command As String
        Dim row As Integer
        Dim Retu As Integer = 0
        '接続オープン
        If AutoAccess Then
            Open()
        End If
        ' The CBPSTA table is created before the empty-input check, so it exists after the call
        ' even when nothing is written.
        CreateCbpstaTable()      '柱付属データテーブルの作成

        ' Slot 0 is ignored, so Nothing or an array holding only slot 0 writes nothing. It returns
        ' 0 and skips the job-information update at the end.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then
                Close()
            End If
            Return Retu
        End If

        'CBPSTAテーブルに挿入するコマンドを作成する
        Command = "INSERT INTO CBPSTA("
        ' The column list and the @ parameter list must stay in the same order and count. Each @
        ' name is bound again for every row in the loop below.
        Command = Command & "ID,"              '項目ID
        Command = Command & "Kai,"             '項目（行番号）
        Command = Command & "Fugo,"            '項目（符号）
        Command = Command & "ProductName,"     '項目（製品名）
        Command = Command & "ModelName,"       '項目（型式）
        Command = Command & "LV,"              '項目（寸法V）
        Command = Command & "Pat,"             '項目（パターン）
        Command = Command & "BPLType,"         '項目（適用構造物型式）
        Command = Command & "BPLBx,"           '項目（B上面）
        Command = Command & "BPLBy,"           '項目（B下面）
        Command = Command & "BPLTT,"           '項目（T上面）
        Command = Command & "BPLdx,"           '項目（寸法d上）
        Command = Command & "BPLdy,"           '項目（寸法d下）
        Command = Command & "BPLex,"           '項目（寸法e上）
        Command = Command & "BPLey,"           '項目（寸法e下）
        Command = Command & "BPLMM,"           '項目（MM文字）
        Command = Command & "ANKex1,"          '項目（アンカーe上段上面）
        Command = Command & "ANKex2,"          '項目（アンカーe二段目上面）
        Command = Command & "ANKex3,"          '項目（アンカーe三段目上面）
        Command = Command & "ANKey1,"          '項目（アンカーe上段下面）
        Command = Command & "ANKey2,"          '項目（アンカーe二段目下面）
        Command = Command & "ANKey3,"          '項目（アンカーe三段目下面）
        Command = Command & "ANKAB,"           '項目（アンカータイプAB）
        Command = Command & "ANKLL,"           '項目（アンカーLL）
        Command = Command & "ANKLT,"           '項目（アンカーLT）
        Command = Command & "ANKMM,"           '項目（アンカーMM）
        Command = Command & "ActiveFlag)"     '項目（アクティブフラグ）
        Command = Command & " VALUES (  "
        Command = Command & "@ID,"             '項目ID
        Command = Command & "@Kai,"            '項目（行番号）
        Command = Command & "@Fugo,"           '項目（符号）
        Command = Command & "@ProductName,"    '項目（製品名）
        Command = Command & "@ModelName,"      '項目（型式）
        Command = Command & "@LV,"             '項目（寸法V）
        Command = Command & "@Pat,"            '項目（パターン）
        Command = Command & "@BPLType,"        '項目（適用構造物型式）
        Command = Command & "@BPLBx,"          '項目（B上面）
        Command = Command & "@BPLBy,"          '項目（B下面）
        Command = Command & "@BPLTT,"          '項目（T上面）
        Command = Command & "@BPLdx,"          '項目（寸法d上）
        Command = Command & "@BPLdy,"          '項目（寸法d下）
        Command = Command & "@BPLex,"          '項目（寸法e上）
        Command = Command & "@BPLey,"          '項目（寸法e下）
        Command = Command & "@BPLMM,"          '項目（MM文字）
        Command = Command & "@ANKex1,"         '項目（アンカーe上段上面）
        Command = Command & "@ANKex2,"         '項目（アンカーe二段目上面）
        Command = Command & "@ANKex3,"         '項目（アンカーe三段目上面）
        Command = Command & "@ANKey1,"         '項目（アンカーe上段下面）
        Command = Command & "@ANKey2,"         '項目（アンカーe二段目下面）
        Command = Command & "@ANKey3,"         '項目（アンカーe三段目下面）
        Command = Command & "@ANKAB,"          '項目（アンカータイプAB）
        Command = Command & "@ANKLL,"          '項目（アンカーLL）
        Command = Command & "@ANKLT,"          '項目（アンカーLT）
        Command = Command & "@ANKMM,"          '項目（アンカーMM）
        Command = Command & "@ActiveFlag)"    '項目（アクティブフラグ）

        Try
            ' Each element from 1 to UBound(wdata) becomes one INSERT. @ID takes the loop index,
            ' not a field of the record, so IDs run 1, 2, 3 in array order. Parameters are cleared
            ' first because the shared command still holds the previous row's parameters.
            For row = 1 To UBound(wdata)
                'パラメータをクリア
                _command.Parameters.Clear()
                'パラメータの追加、値の設定
                _command.Parameters.Add("@ID", DbType.Int16).Value = row
                _command.Parameters.Add("@Kai", DbType.Int16).Value = wdata(row).Kai
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(row).Fugo
                _command.Parameters.Add("@ProductName", DbType.String).Value = wdata(row).ProductName
                _command.Parameters.Add("@ModelName", DbType.String).Value = wdata(row).ModelName
                _command.Parameters.Add("@LV", DbType.Double).Value = wdata(row).LV
                _command.Parameters.Add("@Pat", DbType.String).Value = wdata(row).Pat
                ' The nested Plate values are flattened into the BPL-prefixed columns.
                _command.Parameters.Add("@BPLType", DbType.String).Value = wdata(row).Plate.Type
                _command.Parameters.Add("@BPLBx", DbType.Double).Value = wdata(row).Plate.Bx
                _command.Parameters.Add("@BPLBy", DbType.Double).Value = wdata(row).Plate.By
                _command.Parameters.Add("@BPLTT", DbType.Double).Value = wdata(row).Plate.TT
                _command.Parameters.Add("@BPLdx", DbType.Double).Value = wdata(row).Plate.dx
                _command.Parameters.Add("@BPLdy", DbType.Double).Value = wdata(row).Plate.dy
                _command.Parameters.Add("@BPLex", DbType.Double).Value = wdata(row).Plate.ex
                _command.Parameters.Add("@BPLey", DbType.Double).Value = wdata(row).Plate.ey
                _command.Parameters.Add("@BPLMM", DbType.String).Value = wdata(row).Plate.MM
                ' The nested Bolt values are flattened into the ANK-prefixed columns.
                _command.Parameters.Add("@ANKex1", DbType.Double).Value = wdata(row).Bolt.ex1
                _command.Parameters.Add("@ANKex2", DbType.Double).Value = wdata(row).Bolt.ex2
                _command.Parameters.Add("@ANKex3", DbType.Double).Value = wdata(row).Bolt.ex3
                _command.Parameters.Add("@ANKey1", DbType.Double).Value = wdata(row).Bolt.ey1
                _command.Parameters.Add("@ANKey2", DbType.Double).Value = wdata(row).Bolt.ey2
                _command.Parameters.Add("@ANKey3", DbType.Double).Value = wdata(row).Bolt.ey3
                _command.Parameters.Add("@ANKAB", DbType.String).Value = wdata(row).Bolt.AB
                _command.Parameters.Add("@ANKLL", DbType.Double).Value = wdata(row).Bolt.LL
                _command.Parameters.Add("@ANKLT", DbType.Double).Value = wdata(row).Bolt.LT
                _command.Parameters.Add("@ANKMM", DbType.String).Value = wdata(row).Bolt.MM
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(row).ActiveFlag

                'コマンドをセットする
                _command.CommandText = Command

                '命令の実行
                Retu = _command.ExecuteNonQuery()
                ' One INSERT should affect one row. A positive count becomes 0, zero becomes
                ' 10000, and a negative count is kept as a nonzero status. The status is set
                ' afresh for each row, so after the loop it reflects the last row executed.
                If Retu > 0 Then
                    Retu = 0
                ElseIf Retu = 0 Then
                    Retu = 10000         '書き込みエラーの場合
                End If
            Next
        Catch ex As SQLiteException
            ' An exception ends the loop, so records after the failing one are not sent to the
            ' database.
            Retu = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Retu = 10000
        End Try
        ' As in ReadBPLSTA, any nonzero status clears _succeeded, and nothing here sets it back.
        If Retu <> 0 Then
            _succeeded = False
        End If
        '接続クローズ
        If AutoAccess Then
            Close()
        End If
        '保存終了時の処理
        If Retu = 0 Then
            ' Follow-up work runs only on a status of 0. In AutoAccess mode it runs after the
            ' connection has been closed. Job information is updated first, then WriteArrays is
            ' called.
            UpdateJobInfo()
            ' The flag inverts into the argument: when StaChangePolyCalc1 is True, WriteArrays
            ' gets False; otherwise it gets True.
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 = True Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If
        Return Retu
    End Function
#End Region

End Class
End Namespace
