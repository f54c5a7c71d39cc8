' Moves TK plate shape records and JT bolt records between typed arrays and SQLite tables, all
' through the class's shared _command object. Arrays built from table rows are indexed from 1:
' slot 0 is allocated but never filled. Reads therefore size the array with GetRecordNumber before
' filling slots 1 to n, and writes loop from 1 to UBound. The TK plate routines use whatever
' connection _command already has, while the public JT bolt routines resolve DBname and, when
' AutoAccess is set, wrap their work in Open and Close. Failures are returned as an error code,
' either a SQLite error code or 10000, and _lastErrorMessage is set for non-SQLite exceptions.
Option Strict Off
Imports System.Data.SQLite
Imports SCGLib
Imports GarroLor.FileFormat
Namespace GarroLor
Partial Public Class Database

#Region "ＴＫプレート形状データの転送"

    '***********************************************************
    '' <summary>ＴＫプレート形状データの読込む(テーブル指定)</summary>
    '' <param name="tblid">入力値：テーブル番号</param>
    '' <param name="TKPLATEdata">出力値：Ｄ；読込データセット</param>
    '' <returns>エラーコード：正常終了時０</returns>
    '' <remarks>指定されたデータを読込む</remarks>
    '***********************************************************
    Private Function ReadTblTkPlates(ByVal tblid As Integer, ByRef TKPLATEdata() As TkPlatexStructure) As Integer
        Dim strSQL As String
        Dim Where As String
        Dim ErrCode As Integer = 0
        Dim record As Int32
        Dim i As Int32
        Dim reader As SQLiteDataReader
        ' defact is replaced by the set from DefaultDataSet.TkPlatexDefaults, so its declared
        ' bound of 9 does not limit what is returned; this set is what the caller gets when no row
        ' matches or the read fails.
        Dim defact(9) As TkPlatexStructure
        defact = DefaultDataSet.TkPlatexDefaults()

        ' The output is reset first so that nothing the caller passed in survives any exit path.
        ReDim TKPLATEdata(0)

        ' tblid is an Integer, so it is concatenated without quoting; the same clause is used for
        ' the count and for the SELECT, so both cover the same rows.
        Where = " WHERE TblID=" & tblid
        record = GetRecordNumber("TblTkPlate", Where)
        If record < 1 Then
            '初期値を返す
            ReDim TKPLATEdata(9)
            ' Assigning defact replaces the array that was just ReDim'd, so the caller receives
            ' the default set and 0 is returned as for a successful read.
            TKPLATEdata = defact

            ReadTblTkPlates = 0
            Exit Function
        End If
        ' Sized record+1 so that rows land in slots 1 to record; each slot gets a fresh
        ' TkPlatexStructure, so a NULL column keeps that structure's initial value.
        ReDim TKPLATEdata(record)
        For i = 1 To record
            TKPLATEdata(i) = New TkPlatexStructure
        Next
        strSQL = "Select * FROM TblTkPlate" & Where

        Try
            '読込トランザクションの開始
            Me._command.CommandText = strSQL
            reader = Me._command.ExecuteReader()

            '呼び出した１行を読み込む
            record = 1
            ' Each row is written into slot record, which starts at 1 and advances by one per row.
            Do
                reader.Read()
                '次の行がなくなったら抜ける
                If reader.HasRows = False Then
                    Exit Do
                End If

                ' Columns are matched by name rather than position, so column order does not
                ' matter; columns with no Case, such as TblID and ID, are skipped, and NULL values
                ' are never assigned.
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        ' Column names differ from field names here: Kei fills Designation, B
                        ' fills Width and t fills Thickness. Renaming a column leaves its field at
                        ' the initial value without any error.
                        Select Case reader.GetName(i)
                            Case "Kei" : TKPLATEdata(record).Designation = CDbl(reader("Kei"))
                            Case "R1" : TKPLATEdata(record).R1 = CDbl(reader("R1"))
                            Case "B" : TKPLATEdata(record).Width = CDbl(reader("B"))
                            Case "C" : TKPLATEdata(record).C = CDbl(reader("C"))
                            Case "t" : TKPLATEdata(record).Thickness = CDbl(reader("t"))
                            Case "SL" : TKPLATEdata(record).SL = CDbl(reader("SL"))
                            Case "SNL" : TKPLATEdata(record).SNL = CDbl(reader("SNL"))
                            Case "TL" : TKPLATEdata(record).TL = CDbl(reader("TL"))
                            Case "TNL" : TKPLATEdata(record).TNL = CDbl(reader("TNL"))
                        End Select
                    End If
                Next i
                record += 1
            Loop
            ' record ends one past the last filled slot, so a value below 2 means no row was
            ' stored, and the read is treated as failed with code 10000.
            If record < 2 Then ErrCode = 10000
            'データリーダーを閉じる
            reader.Close()

        Catch oExcept As SQLiteException
            ' SQLite failures pass through the provider's error code, while any other exception
            ' becomes 10000 and keeps its message in _lastErrorMessage.
            ErrCode = oExcept.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        ' On any failure the partly filled array is discarded in favour of the default set, and 0
        ' is still returned, so the return value alone does not distinguish a failed read from a
        ' successful one.
        If ErrCode <> 0 Then
            '初期値を返す
            ReDim TKPLATEdata(9)
            TKPLATEdata = defact

            ReadTblTkPlates = 0
            Exit Function
        End If

        ReadTblTkPlates = ErrCode

    End Function

    '***********************************************************
    '' <summary>ＴＫプレート形状データの書込み</summary>
    '' <param name="tblid">入力値：区分（運転内容、タイプ）</param>
    '' <param name="TKPLATEdata">入力値：Ｄ；書込データセット</param>
    '' <returns>エラーコード：正常終了時０</returns>
    '' <remarks>指定されたデータを書込む</remarks>
    '***********************************************************
    Private Function WriteTkPlates(ByVal tblid As Integer, ByVal TKPLATEdata() As TkPlatexStructure) As Integer

        ' Inserts one row per array element into TkPlate, the table ReadTkPlates reads. It uses
        ' _command without opening or closing the connection, so the caller must already have it
        ' open.
        Dim strSQL As String
        Dim ErrCode As Integer = 0
        Dim i As Integer

        'テーブルの最後尾に追加】　INSERTの場合 
        strSQL = "INSERT INTO TkPlate("
        ' The column list and the @-parameter list must stay in the same order; each row's values
        ' are bound by parameter name and never concatenated into the SQL.
        strSQL &= "TblID,"
        strSQL &= "ID,"
        strSQL &= "Kei,"
        strSQL &= "R1,"
        strSQL &= "B,"
        strSQL &= "C,"
        strSQL &= "t,"
        strSQL &= "SL,"
        strSQL &= "SNL,"
        strSQL &= "TL,"
        strSQL &= "TNL)"
        strSQL &= " VALUES (  "
        strSQL &= "@TblID,"
        strSQL &= "@ID,"
        strSQL &= "@Kei,"
        strSQL &= "@R1,"
        strSQL &= "@B,"
        strSQL &= "@C,"
        strSQL &= "@t,"
        strSQL &= "@SL,"
        strSQL &= "@SNL,"
        strSQL &= "@TL,"
        strSQL &= "@TNL)"

        Try
            ' Slot 0 is skipped and element i is stored with ID = i, so IDs follow array
            ' positions; for example, an array with UBound 3 writes IDs 1, 2 and 3 under the same
            ' TblID.
            For i = 1 To UBound(TKPLATEdata)
                ' The same command object is reused for every row, so the previous row's
                ' parameters are cleared before the new ones are added.
                Me._command.Parameters.Clear()
                Me._command.Parameters.Add("@TblID", DbType.Int16).Value = tblid
                Me._command.Parameters.Add("@ID", DbType.Int16).Value = i
                Me._command.Parameters.Add("@Kei", DbType.Double).Value = TKPLATEdata(i).Designation
                Me._command.Parameters.Add("@R1", DbType.Double).Value = TKPLATEdata(i).R1
                Me._command.Parameters.Add("@B", DbType.Double).Value = TKPLATEdata(i).Width
                Me._command.Parameters.Add("@C", DbType.Double).Value = TKPLATEdata(i).C
                Me._command.Parameters.Add("@t", DbType.Double).Value = TKPLATEdata(i).Thickness
                Me._command.Parameters.Add("@SL", DbType.Double).Value = TKPLATEdata(i).SL
                Me._command.Parameters.Add("@SNL", DbType.Double).Value = TKPLATEdata(i).SNL
                Me._command.Parameters.Add("@TL", DbType.Double).Value = TKPLATEdata(i).TL
                Me._command.Parameters.Add("@TNL", DbType.Double).Value = TKPLATEdata(i).TNL

                'データベースのテーブル項目追加
                Me._command.CommandText = strSQL
                'データの格納
                ErrCode = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the affected row count, which is 1 for a successful
                ' insert; a positive count is folded to 0 so that success reads as zero.
                If ErrCode > 0 Then ErrCode = 0
            Next

        Catch oExcept As SQLiteException
            ' An exception ends the loop, and rows inserted before it remain in the table because
            ' this method opens no transaction.
            ErrCode = oExcept.ErrorCode

        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        WriteTkPlates = ErrCode

    End Function

    '***********************************************************
    '' <summary>ＴＫプレート形状データの読込む(指定のテーブルシリアル指定)</summary>
    '' <param name="tblserial">入力値：テーブル番号</param>
    '' <param name="TKPLATEdata">出力値：Ｄ；読込データセット</param>
    '' <returns>エラーコード：正常終了時０</returns>
    '' <remarks>指定されたデータを読込む</remarks>
    '***********************************************************
    Private Function ReadTkPlates(ByVal tblserial As Integer, ByRef TKPLATEdata() As TkPlatexStructure) As Integer
        ' Performs the same read as ReadTblTkPlates, but from TkPlate, the table WriteTkPlates
        ' fills, filtering on TblID with tblserial.
        Dim strSQL As String
        Dim Where As String
        Dim ErrCode As Integer = 0
        Dim record As Int32
        Dim i As Int32
        Dim reader As SQLiteDataReader
        Dim defact(9) As TkPlatexStructure
        defact = DefaultDataSet.TkPlatexDefaults()

        ReDim TKPLATEdata(0)

        Where = " WHERE TblID=" & tblserial
        record = GetRecordNumber("TkPlate", Where)
        If record < 1 Then
            '初期値を返す
            ReDim TKPLATEdata(9)
            TKPLATEdata = defact

            ' Exit Function without setting a result returns the Integer default of 0, with the
            ' default set in the output array.
            Exit Function
        End If
        ReDim TKPLATEdata(record)

        For i = 1 To record
            TKPLATEdata(i) = New TkPlatexStructure
        Next
        strSQL = "Select * FROM TkPlate" & Where

        Try
            '読込トランザクションの開始
            Me._command.CommandText = strSQL
            reader = Me._command.ExecuteReader()

            '呼び出した１行を読み込む
            record = 1
            Do
                reader.Read()
                '次の行がなくなったら抜ける
                If reader.HasRows = False Then
                    Exit Do
                End If

                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        ' Uses the same column-to-field mapping as ReadTblTkPlates, so a schema
                        ' change must be applied to both.
                        Select Case reader.GetName(i)
                            Case "Kei" : TKPLATEdata(record).Designation = CDbl(reader("Kei"))
                            Case "R1" : TKPLATEdata(record).R1 = CDbl(reader("R1"))
                            Case "B" : TKPLATEdata(record).Width = CDbl(reader("B"))
                            Case "C" : TKPLATEdata(record).C = CDbl(reader("C"))
                            Case "t" : TKPLATEdata(record).Thickness = CDbl(reader("t"))
                            Case "SL" : TKPLATEdata(record).SL = CDbl(reader("SL"))
                            Case "SNL" : TKPLATEdata(record).SNL = CDbl(reader("SNL"))
                            Case "TL" : TKPLATEdata(record).TL = CDbl(reader("TL"))
                            Case "TNL" : TKPLATEdata(record).TNL = CDbl(reader("TNL"))
                        End Select
                    End If
                Next i
                record += 1
            Loop
            ' As in ReadTblTkPlates, a value below 2 means no row was stored.
            If record < 2 Then ErrCode = 10000
            'データリーダーを閉じる
            reader.Close()

        Catch oExcept As SQLiteException
            ErrCode = oExcept.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        If ErrCode <> 0 Then
            '初期値を返す
            ReDim TKPLATEdata(9)
            TKPLATEdata = defact

            ' The failure path also returns 0 by leaving the function without a result, after
            ' replacing the output with the default set.
            Exit Function
        End If

        ' Reached only when the read succeeded, so this returns 0.
        Return ErrCode

    End Function
#End Region

#Region "ＪＴ専用ボルトデータの転送"

    '***********************************************************
    '' <summary>ＪＴ専用ボルトデータの書込み</summary>
    '' <param name="JTBOLTdata">入力値：Ｄ；書込データセット</param>
    '' <returns>エラーコード：正常終了時０</returns>
    '' <remarks>指定されたデータを書込む</remarks>
    '***********************************************************
    Public Function WriteTblJtBolt(ByVal JTBOLTdata() As JTBOLTxStructure, Optional ByVal BuzaiType As String = "") As Integer

        Dim strSQL As String
        Dim ErrCode As Integer = 0
        Dim i As Integer

        ''★ファイル名の指定がない場合の処理  2010/6/4
        If DBname = "" Or DBname.Contains(".sirSys") = False Then DBname = BasicTool.TableFile

        ' With AutoAccess set, the method opens the connection itself, and both return paths below
        ' close it again.
        If AutoAccess Then Open()

        ''テーブル作成
        Call CreateTblJtBolt(BuzaiType)

        ' CreateTblJtBolt has already run at this point and may have cleared all rows, or those of
        ' BuzaiType. A call with Nothing, or with an array holding only slot 0, therefore still
        ' removes data, then returns 0.
        If JTBOLTdata Is Nothing OrElse UBound(JTBOLTdata) < 1 Then
            If AutoAccess Then Close()
            Return ErrCode 'データのないばあい
        End If

        'テーブルの最後尾に追加】　INSERTの場合 
        strSQL = "INSERT INTO TblJtBolt("
        strSQL &= "Buzai,"
        strSQL &= "Dtype,"
        strSQL &= "BoltM,"
        strSQL &= "BoltK100,"
        strSQL &= "BoltK125,"
        strSQL &= "BoltK150,"
        strSQL &= "BoltK175,"
        strSQL &= "BoltK200,"
        strSQL &= "BoltK250,"
        strSQL &= "BoltK300,"
        strSQL &= "BoltK350,"
        strSQL &= "BoltK400,"
        strSQL &= "H34KEISAN,"
        strSQL &= "NotHaitiFag)"
        strSQL &= " VALUES (  "
        strSQL &= "@Buzai,"
        strSQL &= "@Dtype,"
        strSQL &= "@BoltM,"
        strSQL &= "@BoltK100,"
        strSQL &= "@BoltK125,"
        strSQL &= "@BoltK150,"
        strSQL &= "@BoltK175,"
        strSQL &= "@BoltK200,"
        strSQL &= "@BoltK250,"
        strSQL &= "@BoltK300,"
        strSQL &= "@BoltK350,"
        strSQL &= "@BoltK400,"
        strSQL &= "@H34KEISAN,"
        strSQL &= "@NotHaitiFag)"

        Try
            ' Buzai is the table's primary key, so every inserted row needs a distinct Buzai; a
            ' duplicate raises a SQLiteException, which ends the loop and returns that error code.
            For i = 1 To UBound(JTBOLTdata)
                Me._command.Parameters.Clear()
                ' A non-empty BuzaiType replaces each element's own Buzai, so every row of the
                ' call gets that same value.
                If BuzaiType = "" Then
                    Me._command.Parameters.Add("@Buzai", DbType.String).Value = JTBOLTdata(i).Buzai
                Else
                    Me._command.Parameters.Add("@Buzai", DbType.String).Value = BuzaiType
                End If
                Me._command.Parameters.Add("@Dtype", DbType.Int16).Value = JTBOLTdata(i).Dtype
                Me._command.Parameters.Add("@BoltM", DbType.String).Value = JTBOLTdata(i).BoltM
                Me._command.Parameters.Add("@BoltK100", DbType.Int16).Value = JTBOLTdata(i).BoltK100
                Me._command.Parameters.Add("@BoltK125", DbType.Int16).Value = JTBOLTdata(i).BoltK125
                Me._command.Parameters.Add("@BoltK150", DbType.Int16).Value = JTBOLTdata(i).BoltK150
                Me._command.Parameters.Add("@BoltK175", DbType.Int16).Value = JTBOLTdata(i).BoltK175
                Me._command.Parameters.Add("@BoltK200", DbType.Int16).Value = JTBOLTdata(i).BoltK200
                Me._command.Parameters.Add("@BoltK250", DbType.Int16).Value = JTBOLTdata(i).BoltK250
                Me._command.Parameters.Add("@BoltK300", DbType.Int16).Value = JTBOLTdata(i).BoltK300
                Me._command.Parameters.Add("@BoltK350", DbType.Int16).Value = JTBOLTdata(i).BoltK350
                Me._command.Parameters.Add("@BoltK400", DbType.Int16).Value = JTBOLTdata(i).BoltK400
                Me._command.Parameters.Add("@H34KEISAN", DbType.Int16).Value = JTBOLTdata(i).H34KEISAN
                Me._command.Parameters.Add("@NotHaitiFag", DbType.Boolean).Value = JTBOLTdata(i).NotHaitiFag

                'データベースのテーブル項目追加
                Me._command.CommandText = strSQL
                'データの格納
                ErrCode = _command.ExecuteNonQuery()
                ' The row count of 1 for a successful insert is folded to 0, leaving zero as the
                ' success code.
                If ErrCode > 0 Then ErrCode = 0
            Next
        Catch oExcept As SQLiteException
            ErrCode = oExcept.ErrorCode

        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        ' This method only clears _succeeded on failure and does not set it on success.
        If ErrCode <> 0 Then Me._succeeded = False

        If AutoAccess Then Close()
        Return ErrCode

    End Function

    '***********************************************************
    '' <summary>ＪＴ専用ボルトデータの読込む(部材種別指定)</summary>
    '' <param name="JTBOLTdata">出力値：Ｄ；読込データセット</param>
    '' <param name="BuzaiType">入力値：部材種別</param>
    '' <returns>エラーコード：正常終了時０</returns>
    '' <remarks>指定されたデータを読込む</remarks>
    '***********************************************************
    Public Function ReadTblJtBolt(ByRef JTBOLTdata() As JTBOLTxStructure, Optional ByVal BuzaiType As String = "") As Integer
        Dim strSQL, Where As String
        Dim ErrCode As Integer = 0
        Dim record As Int32
        Dim i As Int32
        Dim reader As SQLiteDataReader

        ' An empty table or an empty filter result returns an array with only slot 0 and code 0,
        ' unlike the TK plate reads, which hand back a default set.
        ReDim JTBOLTdata(0)

        ''★ファイル名の指定がない場合の処理  2010/6/4
        If DBname = "" Or DBname.Contains(".sirSys") = False Then DBname = BasicTool.TableFile

        If AutoAccess Then Open()

        If BuzaiType <> "" Then
            ' Single quotes in BuzaiType are doubled so the value stays one SQL string literal;
            ' for example, O'B becomes 'O''B'.
            Where = " WHERE Buzai='" & BuzaiType.Replace("'", "''") & "'"
            record = GetRecordNumber("TblJtBolt", Where)
            If record < 1 Then
                If AutoAccess Then Close()
                Return 0
            End If
            ReDim JTBOLTdata(record)
            For i = 1 To record
                JTBOLTdata(i) = New JTBOLTxStructure
            Next
            strSQL = "SELECT * FROM TblJtBolt" & Where
        Else
            ' Without BuzaiType, every row in the table is counted and read.
            record = GetRecordNumber("TblJtBolt", "")
            If record < 1 Then
                If AutoAccess Then Close()
                Return 0
            End If
            ReDim JTBOLTdata(record)
            For i = 1 To record
                JTBOLTdata(i) = New JTBOLTxStructure
            Next
            strSQL = "SELECT * FROM TblJtBolt"
        End If

        Try
            '読込トランザクションの開始
            Me._command.CommandText = strSQL
            reader = Me._command.ExecuteReader()

            '呼び出した１行を読み込む
            record = 1
            Do
                reader.Read()
                '次の行がなくなったら抜ける
                If reader.HasRows = False Then
                    Exit Do
                End If

                ' Columns are matched by name, and NULL columns keep the values of the new
                ' JTBOLTxStructure. A value that CInt or CBool cannot convert throws, and the
                ' generic catch turns it into 10000.
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "Buzai" : JTBOLTdata(record).Buzai = CStr(reader("Buzai"))
                            Case "Dtype" : JTBOLTdata(record).Dtype = CInt(reader("Dtype"))
                            Case "BoltM" : JTBOLTdata(record).BoltM = CStr(reader("BoltM"))
                            Case "BoltK100" : JTBOLTdata(record).BoltK100 = CInt(reader("BoltK100"))
                            Case "BoltK125" : JTBOLTdata(record).BoltK125 = CInt(reader("BoltK125"))
                            Case "BoltK150" : JTBOLTdata(record).BoltK150 = CInt(reader("BoltK150"))
                            Case "BoltK175" : JTBOLTdata(record).BoltK175 = CInt(reader("BoltK175"))
                            Case "BoltK200" : JTBOLTdata(record).BoltK200 = CInt(reader("BoltK200"))
                            Case "BoltK250" : JTBOLTdata(record).BoltK250 = CInt(reader("BoltK250"))
                            Case "BoltK300" : JTBOLTdata(record).BoltK300 = CInt(reader("BoltK300"))
                            Case "BoltK350" : JTBOLTdata(record).BoltK350 = CInt(reader("BoltK350"))
                            Case "BoltK400" : JTBOLTdata(record).BoltK400 = CInt(reader("BoltK400"))
                            Case "H34KEISAN" : JTBOLTdata(record).H34KEISAN = CInt(reader("H34KEISAN"))
                            Case "NotHaitiFag" : JTBOLTdata(record).NotHaitiFag = CBool(reader("NotHaitiFag"))

                        End Select
                    End If
                Next i
                record += 1
            Loop
            ' A value below 2 means no row was stored, reported as 10000; the array keeps whatever
            ' slots were filled before the failure.
            If record < 2 Then ErrCode = 10000
            'データリーダーを閉じる
            reader.Close()

        Catch oExcept As SQLiteException
            ErrCode = oExcept.ErrorCode
        Catch ex As Exception
            Me._lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        If ErrCode <> 0 Then
            ''前行で値を返してないので、初期値を返す必要はない
            Me._succeeded = False
        End If

        If AutoAccess Then Close()
        Return ErrCode

    End Function

    '*********************************************************************
    '		関数名	:CreateTblJtBolt
    '		機能	:Jtボルトデータテーブル作成
    '		返送値	:True  ----- 成功
    '				:False ----- 失敗
    '		引数	:BuzaiType --- 部材種別 ( I)
    '*********************************************************************
    Private Function CreateTblJtBolt(Optional ByVal BuzaiType As String = "") As Boolean

        ' Creates TblJtBolt when it is absent and may then remove existing rows, so that
        ' WriteTblJtBolt's inserts do not collide with older rows on the Buzai key.
        Dim strSQL As String
        Dim ret As Boolean = True

        ' SQLite ignores the lengths in parentheses and applies type affinity, so TEXT(1) does not
        ' limit Buzai to one character, and the Boolean column takes numeric affinity.
        strSQL = "CREATE TABLE  IF NOT EXISTS TblJtBolt("
        strSQL &= "Buzai TEXT(1) Primary Key ,"
        strSQL &= "Dtype INTEGER(1) ,"
        strSQL &= "BoltM TEXT(6) ,"
        strSQL &= "BoltK100 INTEGER(2) ,"
        strSQL &= "BoltK125 INTEGER(2) ,"
        strSQL &= "BoltK150 INTEGER(2) ,"
        strSQL &= "BoltK175 INTEGER(2) ,"
        strSQL &= "BoltK200 INTEGER(2) ,"
        strSQL &= "BoltK250 INTEGER(2) ,"
        strSQL &= "BoltK300 INTEGER(2) ,"
        strSQL &= "BoltK350 INTEGER(2) ,"
        strSQL &= "BoltK400 INTEGER(2) ,"
        strSQL &= "H34KEISAN INTEGER(1) ,"
        strSQL &= "NotHaitiFag Boolean )"
        Try

            'データベースのテーブル項目追加
            _command.CommandText = strSQL
            ' Rows are removed only when ExecuteNonQuery returns a negative value; any other
            ' result leaves existing rows in place. Without BuzaiType the whole table is cleared;
            ' otherwise only rows whose Buzai equals it are deleted.
            Select Case _command.ExecuteNonQuery
                Case Is < 0
                    If BuzaiType = "" Then
                        Call ClearTable("")
                    Else
                        Dim strWHERE As String
                        ' Quotes are doubled here as in ReadTblJtBolt, so the part type stays a
                        ' single string literal in the delete condition.
                        strWHERE = " Buzai = '" & BuzaiType.Replace("'", "''") & "'"
                        Call DeleteRows("", strWHERE)
                    End If
                Case Else
            End Select

        Catch oExcept As Exception
            ' Any exception yields False, but WriteTblJtBolt discards this result and goes on to
            ' insert.
            ret = False
        End Try

        Return ret
    End Function

#End Region

End Class
End Namespace
