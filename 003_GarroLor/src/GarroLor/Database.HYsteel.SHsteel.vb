' Stores and loads H-section and SH-section steel shape rows in SQLite tables, each row being KEI
' text plus five REAL dimensions (HH, BB, TW, TF, RR). It also reads estimate-breakdown edit
' masters, whose per-table text is loaded through ReadEstMoji2. When AutoAccess is set, each
' public method opens the connection first and closes it before returning; otherwise it relies on
' an already open connection and the shared _command. Arrays are 1-based: slot 0 is allocated but
' never written or read. Each method returns an Integer code: 0 for success, a SQLiteException's
' ErrorCode, or 10000 for other failures or an empty result, and any nonzero code also sets
' _succeeded to False.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    'H断面鋼材形鋼DB
    Public Function WriteHYsteel(HYsteeldata() As FileFormat.HYsteelxStructure) As Integer
        ' Inserts elements 1 to UBound of the array into HYsteel, numbering ID from 1 in array
        ' order. On success it calls UpdateJobInfo and WriteArrays(True) after the connection is
        ' closed. It returns 0 when the array is Nothing or holds only slot 0; the table is still
        ' created in that case, but nothing is written.
        Dim idx As Integer

        Dim sSQl As String
        ' ErrCode starts at 0 and, after the loop, holds the last row's result; 0 means every row
        ' went in.
        Dim ErrCode As Integer = 0

        ' With AutoAccess False the caller must already have opened the connection, and this
        ' method then neither opens nor closes it.
        If Me.AutoAccess Then Me.Open()

        ' Runs before the empty-input check, so the table is created even when nothing is
        ' inserted. Its Boolean result is not checked, so a failed CREATE surfaces only as a later
        ' INSERT error.
        Call CreateHYsteelTable()

        ' UBound < 1 means the array has at most slot 0, which by the 1-based convention holds no
        ' data. OrElse keeps UBound from being called on Nothing. Neither UpdateJobInfo nor
        ' WriteArrays runs on this path.
        If HYsteeldata Is Nothing OrElse UBound(HYsteeldata) < 1 Then
            If Me.AutoAccess Then
                Me.Close()
            End If
            Return ErrCode
        End If

        ' One parameterized statement serves every row, and values are bound per row through
        ' @-named parameters, so KEI text is never spliced into the SQL.
        sSQl = "INSERT INTO HYsteel("
        sSQl = sSQl & "ID,"
        sSQl = sSQl & "KEI,"
        sSQl = sSQl & "HH,"
        sSQl = sSQl & "BB,"
        sSQl = sSQl & "TW,"
        sSQl = sSQl & "TF,"
        sSQl = sSQl & "RR)"
        sSQl = sSQl & " VALUES (  "
        sSQl = sSQl & "@ID,"
        sSQl = sSQl & "@KEI,"
        sSQl = sSQl & "@HH,"
        sSQl = sSQl & "@BB,"
        sSQl = sSQl & "@TW,"
        sSQl = sSQl & "@TF,"
        sSQl = sSQl & "@RR)"


        Try
            ' Index 0 is skipped. ID is the loop index, so an array with UBound 3 gets IDs 1, 2
            ' and 3. Because ID is the primary key, an ID already present in the table makes the
            ' INSERT throw, which ends the loop; rows inserted before it stay, as no transaction
            ' is opened here.
            For idx = 1 To UBound(HYsteeldata)
                ' Parameters from the previous row, or from any earlier use of the shared
                ' _command, must be cleared, or Add would append duplicate names.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int16).Value = idx
                _command.Parameters.Add("@KEI", DbType.String).Value = HYsteeldata(idx).KEI    'character・・・本体には無いもの
                _command.Parameters.Add("@HH", DbType.Double).Value = HYsteeldata(idx).HH   ' ・・・本体
                _command.Parameters.Add("@BB", DbType.Double).Value = HYsteeldata(idx).BB       ' ・・・本体
                _command.Parameters.Add("@TW", DbType.Double).Value = HYsteeldata(idx).TW    '・・・本体
                _command.Parameters.Add("@TF", DbType.Double).Value = HYsteeldata(idx).TF    '・・・本体
                _command.Parameters.Add("@RR", DbType.Double).Value = HYsteeldata(idx).RR    '・・・本体


                _command.CommandText = sSQl
                ' ExecuteNonQuery returns the number of rows inserted, 1 per row here; any
                ' positive count is folded into 0 so ErrCode ends as a success code.
                ErrCode = _command.ExecuteNonQuery
                If ErrCode > 0 Then
                    ErrCode = 0 '正常に書き込みが行われた
                End If
            Next
        Catch er As SQLiteException
            ' Either handler ends the whole loop at the failing row. Only the general handler
            ' records _lastErrorMessage, and its 10000 is the same code the readers use for an
            ' empty result.
            ErrCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        If Not ErrCode = 0 Then
            _succeeded = False
        End If

        If Me.AutoAccess Then
            Me.Close()
        End If

        ' UpdateJobInfo and WriteArrays run only after a fully successful write, and only after
        ' the AutoAccess close has already happened.
        If ErrCode = 0 Then
            '書込み成功
            Call UpdateJobInfo()
            WriteArrays(True)
        End If

        Return ErrCode

    End Function

    'H断面鋼材形鋼DB
    Public Function ReadHYsteel(ByRef HYsteeldata() As FileFormat.HYsteelxStructure) As Integer
        ' Builds a new array sized from the table's record count and returns it through ByRef,
        ' replacing whatever the caller passed. Rows land in slots 1..n in the order SELECT *
        ' returns them, and the stored ID column is not read back.
        Dim idx As Integer

        Dim sSQl As String
        Dim ErrCode As Integer = 0
        Dim i As Integer
        Dim objRecord As SQLiteDataReader = Nothing
        Dim FieldName As String

        '配列の初期化
        ReDim HYsteeldata(0)

        '読込
        If Me.AutoAccess Then Me.Open()

        'レコード数を取得する
        i = Me.GetRecordNumber("HYsteel", "")

        ' A count below 1 is not an error: the caller gets a one-element array (slot 0 only) and
        ' 0. The connection is closed here because this return bypasses the close at the end.
        If i < 1 Then 'データが1件も無い場合
            If Me.AutoAccess Then
                Me.Close()
            End If
            Return 0
        End If
        ' ReDim(i) gives i+1 elements. Slots 1..i each get a fresh structure so the assignments
        ' below have an object to fill, and a column that is NULL keeps that structure's default.
        ReDim HYsteeldata(i)

        For idx = 1 To i
            HYsteeldata(idx) = New FileFormat.HYsteelxStructure()
        Next

        'HYsteelを読込む
        sSQl = "SELECT * FROM HYsteel"

        Try
            _command.CommandText = sSQl
            objRecord = _command.ExecuteReader()

            ' i is the next slot to fill, starting at 1; with 3 rows read, i ends at 4.
            i = 1
            ' The loop leaves only through the HasRows check, and the Boolean returned by Read is
            ' not used. A row beyond the counted number would index past the array and be reported
            ' as 10000 by the general handler.
            While True
                objRecord.Read()

                '全てのレコードが読み込まれた
                If Not objRecord.HasRows Then Exit While

                ' Columns are matched by name, so their order in the table does not matter. ID and
                ' any other unlisted column are ignored, and NULL values are skipped.
                For idx = 0 To objRecord.FieldCount - 1
                    If Not objRecord.IsDBNull(idx) Then
                        FieldName = objRecord.GetName(idx)

                        Select Case FieldName
                            Case "KEI"
                                HYsteeldata(i).KEI = CType(objRecord("KEI"), String)
                            Case "HH"
                                HYsteeldata(i).HH = CType(objRecord("HH"), Double)
                            Case "BB"
                                HYsteeldata(i).BB = CType(objRecord("BB"), Double)
                            Case "TW"
                                HYsteeldata(i).TW = CType(objRecord("TW"), Double)
                            Case "TF"
                                HYsteeldata(i).TF = CType(objRecord("TF"), Double)
                            Case "RR"
                                HYsteeldata(i).RR = CType(objRecord("RR"), Double)
                        End Select
                    End If
                Next idx
                i = i + 1

            End While

            ' i < 2 means no row was read even though the count was at least 1. This is reported
            ' as 10000, while the array keeps its fresh, unfilled entries.
            If i < 2 Then
                ErrCode = 10000  'レコードが１件も無かった場合
            End If

            objRecord.Close()

        Catch er As SQLiteException
            ErrCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        Finally
            ' Closes the reader when an exception skipped the Close above; the IsClosed check
            ' avoids a second close on the normal path.
            If objRecord IsNot Nothing AndAlso Not objRecord.IsClosed Then objRecord.Close()
        End Try

        If Not ErrCode = 0 Then
            _succeeded = False
        End If

        If Me.AutoAccess Then
            Me.Close()
        End If

        Return ErrCode

    End Function

    'ブランクのTblHYsteel形鋼テーブルを作成する
    ' 用途：H断面鋼材デフォルトデータ形鋼コード
    ' 関数名: CreateTblHYsteelTable
    ' 戻り値: True/False

    '--------------------------------------------------------------------------------
    Private Function CreateTblHYsteelTable() As Boolean
        ' Creates TblHYsteel with the same columns as HYsteel. IF NOT EXISTS leaves an existing
        ' table and its rows untouched, and ClearTable empties it only when ExecuteNonQuery
        ' reports a negative count. Any exception is swallowed and reported only as False.
        Dim sSQl As String
        Dim success As Boolean = True

        sSQl = "CREATE TABLE  IF NOT EXISTS TblHYsteel( "
        sSQl = sSQl & "ID INTEGER(4) Primary Key,"   '行識別ID
        sSQl = sSQl & "KEI TEXT(2) ,"   'character・・・本体には無いもの
        sSQl = sSQl & "HH REAL ,"  ' number・・・本体
        sSQl = sSQl & "BB REAL ,"  ' number・・・本体
        sSQl = sSQl & "TW REAL ,"  'number・・・本体
        sSQl = sSQl & "TF REAL ,"  'number・・・本体
        sSQl = sSQl & "RR REAL )"  'number・・・本体

        Try
            _command.CommandText = sSQl
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("TblHYsteel")
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    'ブランクのHYsteel形鋼テーブルを作成する
    ' 用途：H断面鋼材形鋼CODE
    ' 関数名: CreateHYsteelTable
    ' 戻り値: True/False

    '--------------------------------------------------------------------------------
    Private Function CreateHYsteelTable() As Boolean
        ' Same schema and behaviour as CreateTblHYsteelTable, but for HYsteel, the table
        ' WriteHYsteel inserts into and ReadHYsteel reads. The column names here must match that
        ' INSERT and the Select Case names in ReadHYsteel.
        Dim sSQl As String
        Dim success As Boolean = True

        sSQl = "CREATE TABLE  IF NOT EXISTS HYsteel( "
        sSQl = sSQl & "ID INTEGER(4) Primary Key,"   '行識別ID
        sSQl = sSQl & "KEI TEXT(2) ,"   'character・・・本体には無いもの
        sSQl = sSQl & "HH REAL ,"  ' number・・・本体
        sSQl = sSQl & "BB REAL ,"  ' number・・・本体
        sSQl = sSQl & "TW REAL ,"  'number・・・本体
        sSQl = sSQl & "TF REAL ,"  'number・・・本体
        sSQl = sSQl & "RR REAL )"  'number・・・本体

        Try
            _command.CommandText = sSQl
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("HYsteel")
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    'SH断面鋼材形鋼DB
    Public Function WriteTblSHsteel(TblSHsteeldata() As FileFormat.SHsteelxStructure) As Integer
        ' Writes SH-section rows to TblSHsteel the same way WriteHYsteel writes HYsteel. It first
        ' points DBname at BasicTool.TableFile when needed, and it does not call UpdateJobInfo or
        ' WriteArrays on success.
        Dim idx As Integer

        Dim sSQl As String
        Dim ErrCode As Integer = 0

        ' When DBname is empty or does not contain .sirSys, it is replaced by BasicTool.TableFile
        ' before opening. The assignment persists on the instance, so later calls on this Database
        ' also use that file until DBname is changed again.
        If DBname = "" Or Not DBname.Contains(".sirSys") Then
            DBname = BasicTool.TableFile
        End If

        If Me.AutoAccess Then Me.Open()

        Call CreateTblSHsteelTable()

        If TblSHsteeldata Is Nothing OrElse UBound(TblSHsteeldata) < 1 Then
            If Me.AutoAccess Then
                Me.Close()
            End If
            Return ErrCode
        End If

        sSQl = "INSERT INTO TblSHsteel("
        sSQl = sSQl & "ID,"
        sSQl = sSQl & "KEI,"
        sSQl = sSQl & "HH,"
        sSQl = sSQl & "BB,"
        sSQl = sSQl & "TW,"
        sSQl = sSQl & "TF,"
        sSQl = sSQl & "RR)"
        sSQl = sSQl & " VALUES (  "
        sSQl = sSQl & "@ID,"
        sSQl = sSQl & "@KEI,"
        sSQl = sSQl & "@HH,"
        sSQl = sSQl & "@BB,"
        sSQl = sSQl & "@TW,"
        sSQl = sSQl & "@TF,"
        sSQl = sSQl & "@RR)"


        Try
            ' Same numbering rule as WriteHYsteel: IDs run 1..UBound, slot 0 is skipped, and a
            ' failing row ends the loop with earlier rows kept.
            For idx = 1 To UBound(TblSHsteeldata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int16).Value = idx
                _command.Parameters.Add("@KEI", DbType.String).Value = TblSHsteeldata(idx).KEI    'character・・・本体には無いもの
                _command.Parameters.Add("@HH", DbType.Double).Value = TblSHsteeldata(idx).HH   ' ・・・本体
                _command.Parameters.Add("@BB", DbType.Double).Value = TblSHsteeldata(idx).BB       ' ・・・本体
                _command.Parameters.Add("@TW", DbType.Double).Value = TblSHsteeldata(idx).TW    '・・・本体
                _command.Parameters.Add("@TF", DbType.Double).Value = TblSHsteeldata(idx).TF    '・・・本体
                _command.Parameters.Add("@RR", DbType.Double).Value = TblSHsteeldata(idx).RR    '・・・本体


                _command.CommandText = sSQl
                ErrCode = _command.ExecuteNonQuery
                If ErrCode > 0 Then
                    ErrCode = 0 '正常に書き込みが行われた
                End If
            Next
        Catch er As SQLiteException
            ErrCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        If Not ErrCode = 0 Then
            _succeeded = False
        End If

        If Me.AutoAccess Then
            Me.Close()
        End If

        Return ErrCode

    End Function

    'SH断面鋼材形鋼DB
    Public Function ReadTblSHsteel(ByRef TblSHsteeldata() As FileFormat.SHsteelxStructure) As Integer
        ' Reads TblSHsteel into a 1-based array exactly as ReadHYsteel does, with the same DBname
        ' redirection as WriteTblSHsteel. The caller's array is reset to slot 0 before anything
        ' else runs.
        Dim idx As Integer

        Dim sSQl As String
        Dim ErrCode As Integer = 0
        Dim i As Integer
        Dim objRecord As SQLiteDataReader = Nothing
        Dim FieldName As String

        '配列の初期化
        ReDim TblSHsteeldata(0)
        ' Same redirection as WriteTblSHsteel, and it also persists on the instance after this
        ' read.
        If DBname = "" Or Not DBname.Contains(".sirSys") Then
            DBname = BasicTool.TableFile
        End If


        '読込
        If Me.AutoAccess Then Me.Open()

        'レコード数を取得する
        i = Me.GetRecordNumber("TblSHsteel", "")

        If i < 1 Then 'データが1件も無い場合
            If Me.AutoAccess Then
                Me.Close()
            End If
            Return 0
        End If
        ReDim TblSHsteeldata(i)

        For idx = 1 To i
            TblSHsteeldata(idx) = New FileFormat.SHsteelxStructure()
        Next

        'TblSHsteelを読込む
        sSQl = "SELECT * FROM TblSHsteel"

        Try
            _command.CommandText = sSQl
            objRecord = _command.ExecuteReader()

            i = 1
            While True
                objRecord.Read()

                '全てのレコードが読み込まれた
                If Not objRecord.HasRows Then Exit While

                For idx = 0 To objRecord.FieldCount - 1
                    If Not objRecord.IsDBNull(idx) Then
                        FieldName = objRecord.GetName(idx)

                        Select Case FieldName
                            Case "KEI"
                                TblSHsteeldata(i).KEI = CType(objRecord("KEI"), String)
                            Case "HH"
                                TblSHsteeldata(i).HH = CType(objRecord("HH"), Double)
                            Case "BB"
                                TblSHsteeldata(i).BB = CType(objRecord("BB"), Double)
                            Case "TW"
                                TblSHsteeldata(i).TW = CType(objRecord("TW"), Double)
                            Case "TF"
                                TblSHsteeldata(i).TF = CType(objRecord("TF"), Double)
                            Case "RR"
                                TblSHsteeldata(i).RR = CType(objRecord("RR"), Double)
                        End Select
                    End If
                Next idx
                i = i + 1

            End While

            ' Same no-rows rule as ReadHYsteel: the counter starts at 1, so a value below 2 means
            ' no row came back.
            If i < 2 Then
                ErrCode = 10000  'レコードが１件も無かった場合
            End If

            objRecord.Close()

        Catch er As SQLiteException
            ErrCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        Finally
            If objRecord IsNot Nothing AndAlso Not objRecord.IsClosed Then objRecord.Close()
        End Try

        If Not ErrCode = 0 Then
            _succeeded = False
        End If

        If Me.AutoAccess Then
            Me.Close()
        End If

        Return ErrCode

    End Function

    'SH断面鋼材形鋼DB
    Public Function WriteSHsteel(SHsteeldata() As FileFormat.SHsteelxStructure) As Integer
        ' Same flow as WriteHYsteel, but against the SHsteel table, with no DBname redirection. A
        ' fully successful write is followed by UpdateJobInfo and WriteArrays(True).
        Dim idx As Integer

        Dim sSQl As String
        Dim ErrCode As Integer = 0

        If Me.AutoAccess Then Me.Open()

        Call CreateSHsteelTable()

        ' Empty input returns 0 after the table has been created, without calling UpdateJobInfo or
        ' WriteArrays.
        If SHsteeldata Is Nothing OrElse UBound(SHsteeldata) < 1 Then
            If Me.AutoAccess Then
                Me.Close()
            End If
            Return ErrCode
        End If

        sSQl = "INSERT INTO SHsteel("
        sSQl = sSQl & "ID,"
        sSQl = sSQl & "KEI,"
        sSQl = sSQl & "HH,"
        sSQl = sSQl & "BB,"
        sSQl = sSQl & "TW,"
        sSQl = sSQl & "TF,"
        sSQl = sSQl & "RR)"
        sSQl = sSQl & " VALUES (  "
        sSQl = sSQl & "@ID,"
        sSQl = sSQl & "@KEI,"
        sSQl = sSQl & "@HH,"
        sSQl = sSQl & "@BB,"
        sSQl = sSQl & "@TW,"
        sSQl = sSQl & "@TF,"
        sSQl = sSQl & "@RR)"


        Try
            For idx = 1 To UBound(SHsteeldata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int16).Value = idx
                _command.Parameters.Add("@KEI", DbType.String).Value = SHsteeldata(idx).KEI    'character・・・本体には無いもの
                _command.Parameters.Add("@HH", DbType.Double).Value = SHsteeldata(idx).HH   ' ・・・本体
                _command.Parameters.Add("@BB", DbType.Double).Value = SHsteeldata(idx).BB       ' ・・・本体
                _command.Parameters.Add("@TW", DbType.Double).Value = SHsteeldata(idx).TW    '・・・本体
                _command.Parameters.Add("@TF", DbType.Double).Value = SHsteeldata(idx).TF    '・・・本体
                _command.Parameters.Add("@RR", DbType.Double).Value = SHsteeldata(idx).RR    '・・・本体


                _command.CommandText = sSQl
                ErrCode = _command.ExecuteNonQuery
                If ErrCode > 0 Then
                    ErrCode = 0 '正常に書き込みが行われた
                End If
            Next
        Catch er As SQLiteException
            ErrCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        If Not ErrCode = 0 Then
            _succeeded = False
        End If

        If Me.AutoAccess Then
            Me.Close()
        End If

        If ErrCode = 0 Then
            '書込み成功
            Call UpdateJobInfo()
            WriteArrays(True)
        End If

        Return ErrCode

    End Function

    'SH断面鋼材形鋼DB
    Public Function ReadSHsteel(ByRef SHsteeldata() As FileFormat.SHsteelxStructure) As Integer
        ' Reads SHsteel by the same steps as ReadHYsteel, with no DBname redirection. It uses
        ' whatever file DBname currently names, which ReadTblSHsteel may already have switched to
        ' BasicTool.TableFile.
        Dim idx As Integer

        Dim sSQl As String
        Dim ErrCode As Integer = 0
        Dim i As Integer
        Dim objRecord As SQLiteDataReader = Nothing
        Dim FieldName As String

        '配列の初期化
        ReDim SHsteeldata(0)

        '読込
        If Me.AutoAccess Then Me.Open()

        'レコード数を取得する
        i = Me.GetRecordNumber("SHsteel", "")

        If i < 1 Then 'データが1件も無い場合
            If Me.AutoAccess Then
                Me.Close()
            End If
            Return 0
        End If
        ReDim SHsteeldata(i)

        For idx = 1 To i
            SHsteeldata(idx) = New FileFormat.SHsteelxStructure()
        Next

        'SHsteelを読込む
        sSQl = "SELECT * FROM SHsteel"

        Try
            _command.CommandText = sSQl
            objRecord = _command.ExecuteReader()

            i = 1
            While True
                objRecord.Read()

                '全てのレコードが読み込まれた
                If Not objRecord.HasRows Then Exit While

                ' Name-based matching keeps this reader in step with CreateSHsteelTable's columns;
                ' a column renamed in one place but not the other is left at its default without
                ' any error.
                For idx = 0 To objRecord.FieldCount - 1
                    If Not objRecord.IsDBNull(idx) Then
                        FieldName = objRecord.GetName(idx)

                        Select Case FieldName
                            Case "KEI"
                                SHsteeldata(i).KEI = CType(objRecord("KEI"), String)
                            Case "HH"
                                SHsteeldata(i).HH = CType(objRecord("HH"), Double)
                            Case "BB"
                                SHsteeldata(i).BB = CType(objRecord("BB"), Double)
                            Case "TW"
                                SHsteeldata(i).TW = CType(objRecord("TW"), Double)
                            Case "TF"
                                SHsteeldata(i).TF = CType(objRecord("TF"), Double)
                            Case "RR"
                                SHsteeldata(i).RR = CType(objRecord("RR"), Double)
                        End Select
                    End If
                Next idx
                i = i + 1

            End While

            If i < 2 Then
                ErrCode = 10000  'レコードが１件も無かった場合
            End If

            objRecord.Close()

        Catch er As SQLiteException
            ErrCode = er.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        Finally
            If objRecord IsNot Nothing AndAlso Not objRecord.IsClosed Then objRecord.Close()
        End Try

        If Not ErrCode = 0 Then
            _succeeded = False
        End If

        If Me.AutoAccess Then
            Me.Close()
        End If

        Return ErrCode

    End Function

    'ブランクのTblSHsteel形鋼テーブルを作成する
    ' 用途：SH断面鋼材形鋼コード
    ' 関数名: CreateTblSHsteelTable
    ' 戻り値: True/False

    '--------------------------------------------------------------------------------
    Private Function CreateTblSHsteelTable() As Boolean
        Dim sSQl As String
        Dim success As Boolean = True

        sSQl = "CREATE TABLE  IF NOT EXISTS TblSHsteel( "
        sSQl = sSQl & "ID INTEGER(4) Primary Key,"   '行識別ID
        sSQl = sSQl & "KEI TEXT(2) ,"   'character・・・本体には無いもの
        sSQl = sSQl & "HH REAL ,"  ' number・・・本体
        sSQl = sSQl & "BB REAL ,"  ' number・・・本体
        sSQl = sSQl & "TW REAL ,"  'number・・・本体
        sSQl = sSQl & "TF REAL ,"  'number・・・本体
        sSQl = sSQl & "RR REAL )"  'number・・・本体

        Try
            _command.CommandText = sSQl
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("TblSHsteel")
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    'ブランクのSHsteel形鋼テーブルを作成する
    ' 用途：SH断面鋼材形鋼コード
    ' 関数名: CreateSHsteelTable
    ' 戻り値: True/False

    '--------------------------------------------------------------------------------
    Private Function CreateSHsteelTable() As Boolean
        Dim sSQl As String
        Dim success As Boolean = True

        sSQl = "CREATE TABLE  IF NOT EXISTS SHsteel( "
        sSQl = sSQl & "ID INTEGER(4) Primary Key,"   '行識別ID
        sSQl = sSQl & "KEI TEXT(2) ,"   'character・・・本体には無いもの
        sSQl = sSQl & "HH REAL ,"  ' number・・・本体
        sSQl = sSQl & "BB REAL ,"  ' number・・・本体
        sSQl = sSQl & "TW REAL ,"  'number・・・本体
        sSQl = sSQl & "TF REAL ,"  'number・・・本体
        sSQl = sSQl & "RR REAL )"  'number・・・本体

        Try
            _command.CommandText = sSQl
            If _command.ExecuteNonQuery < 0 Then
                ClearTable("SHsteel")
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    '積算内訳編集マスタ
    Public Function ReadEstMojiAll(ByRef EstMojiCtrl() As FileFormat.EstMojiCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer

        ' Loads every row of EstMojiCtrl, or of TblEstMojiCtrl when SystemFlag is True, then calls
        ' ReadEstMoji2 once per row with its TblID and Moji. On an empty table or any failure, the
        ' caller receives the set from DefaultDataSet.SetDefaultEstMoji instead of a partly filled
        ' array.
        Dim RecordCount As Integer
        Dim sSQL As String

        Dim objRecord As SQLiteDataReader = Nothing

        Dim ErrCode As Integer
        Dim FieldName As String = ""

        Dim i As Integer

        Dim OldEstMojiCtrl() As FileFormat.EstMojiCtrlxStructure
        Dim TableName As String

        ' The defaults are built before anything is read, so every failure path below can fall
        ' back to them.
        OldEstMojiCtrl = DefaultDataSet.SetDefaultEstMoji()
        ReDim EstMojiCtrl(0)
        ' SystemFlag selects both the table name and, in the next block, the DBname redirection;
        ' with False, neither changes and the current DBname is used.
        If SystemFlag = True Then TableName = "TblEstMojiCtrl" Else TableName = "EstMojiCtrl"
        If SystemFlag = True Then
            If DBname = "" Or Not DBname.Contains(".sirSys") Then
                DBname = BasicTool.TableFile
            End If
        End If

        If Me.AutoAccess Then Me.Open()

        'レコード数を取得する
        RecordCount = Me.GetRecordNumber(TableName, "")

        'レコードについてのエラーチェック
        If RecordCount < 1 Then 'データが1件も無い場合
            ' An empty table returns 0 with the default set, not the slot-0-only array the steel
            ' readers give back.
            If Me.AutoAccess Then Me.Close()
            EstMojiCtrl = OldEstMojiCtrl
            Return 0
        End If
        ReDim EstMojiCtrl(RecordCount)

        For i = 1 To RecordCount
            EstMojiCtrl(i) = New FileFormat.EstMojiCtrlxStructure()
        Next

        'データベースの読込み
        sSQL = "Select * FROM " & TableName
        Try
            _command.CommandText = sSQL
            objRecord = _command.ExecuteReader
            ' RecordCount is reset and now counts the rows actually read, so the ReadEstMoji2 loop
            ' covers only filled slots.
            RecordCount = 0

            Do
                objRecord.Read()

                If objRecord.HasRows = False Then
                    Exit Do 'すべてのレコードが読み込まれた
                End If
                RecordCount += 1

                ' Only TblID, TableName and UseFlag are taken here, with UseFlag kept as text.
                ' Moji is filled afterwards through ReadEstMoji2, keyed by each row's TblID.
                For i = 0 To objRecord.FieldCount - 1
                    If Not objRecord.IsDBNull(i) Then
                        FieldName = objRecord.GetName(i)

                        Select Case FieldName
                            Case "TblID"
                                EstMojiCtrl(RecordCount).TblID = CType(objRecord("TblID"), Integer)
                            Case "TableName"
                                EstMojiCtrl(RecordCount).TableName = CType(objRecord("TableName"), String)
                            Case "UseFlag"
                                EstMojiCtrl(RecordCount).UseFlag = CType(objRecord("UseFlag"), String)
                        End Select
                    End If
                Next i
            Loop

            ' The reader is closed before the per-row ReadEstMoji2 calls start.
            objRecord.Close()

            If RecordCount = 0 Then
                ErrCode = 10000  'レコードが１件も無かった場合
            Else
                ErrCode = 0  'OK
                For i = 1 To RecordCount
                    ' The loop stops at the first entry that fails, and that entry's code is
                    ' returned.
                    ErrCode = ReadEstMoji2(EstMojiCtrl(i).TblID, EstMojiCtrl(i).Moji, SystemFlag)
                    If ErrCode <> 0 Then Exit For
                Next
            End If

        Catch SQLex As SQLiteException
            ErrCode = SQLex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        Finally
            If objRecord IsNot Nothing AndAlso Not objRecord.IsClosed Then objRecord.Close()
        End Try

        If Not ErrCode = 0 Then
            ' Replaces the whole array with the defaults, discarding the rows read and any Moji
            ' already loaded before the failing entry.
            EstMojiCtrl = OldEstMojiCtrl
            _succeeded = False 'エラー発生を有効にする
        End If

        If Me.AutoAccess Then Me.Close()

        Return ErrCode

    End Function


    '積算内訳編集マスタ
    Public Function ReadEstMoji(ByRef EstMoji As FileFormat.EstMojiCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer

        ' Finds the active entry, the first row whose UseFlag is the text '1', and loads its Moji
        ' through ReadEstMoji2. Only EstMoji.Moji is passed on; EstMoji's TblID, TableName and
        ' UseFlag are not set from the row. On failure, EstMoji becomes element 1 of the default
        ' set.
        Dim sSQL As String

        Dim objRecord As SQLiteDataReader = Nothing

        Dim ErrCode As Integer
        Dim FieldName As String = ""

        Dim i As Integer
        Dim TblID As Integer = 0
        Dim UseFlag As Boolean = False

        Dim OldEstMoji() As FileFormat.EstMojiCtrlxStructure
        Dim TableName As String

        ' The defaults are built up front so every failure path can fall back to element 1 of
        ' them.
        OldEstMoji = DefaultDataSet.SetDefaultEstMoji()

        If SystemFlag = True Then TableName = "TblEstMojiCtrl" Else TableName = "EstMojiCtrl"
        If SystemFlag = True Then
            If DBname = "" Or Not DBname.Contains(".sirSys") Then
                DBname = BasicTool.TableFile
            End If
        End If

        If Me.AutoAccess Then Me.Open()

        'データベースの読込み
        sSQL = "Select * FROM " & TableName
        ' UseFlag is compared as the text '1'. There is no ORDER BY, so when several rows match,
        ' SQLite decides which comes first.
        sSQL = sSQL & " WHERE UseFlag='1'"

        Try
            _command.CommandText = sSQL
            objRecord = _command.ExecuteReader

            ' Only the first matching row is examined; any further rows with UseFlag '1' are
            ' ignored.
            objRecord.Read()

            If objRecord.HasRows Then

                ' Scans the columns until TblID is found and then leaves the column loop; a NULL
                ' TblID leaves it at 0.
                For i = 0 To objRecord.FieldCount - 1
                    If Not objRecord.IsDBNull(i) Then
                        FieldName = objRecord.GetName(i)

                        Select Case FieldName
                            Case "TblID"
                                TblID = CType(objRecord("TblID"), Integer)
                                Exit For
                        End Select
                    End If
                Next i
                ' Set whenever a row was returned, even if its TblID was NULL.
                UseFlag = True
            End If

            objRecord.Close()

            ' No active row, or a TblID of 0, gives 10000. Otherwise, for example, a row with
            ' TblID 5 leads to ReadEstMoji2(5, EstMoji.Moji, SystemFlag), whose code is returned.
            If Not UseFlag Or TblID = 0 Then
                ErrCode = 10000  'レコードが１件も無かった場合
            Else
                ErrCode = ReadEstMoji2(TblID, EstMoji.Moji, SystemFlag)
            End If


        Catch SQLex As SQLiteException
            ErrCode = SQLex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        Finally
            If objRecord IsNot Nothing AndAlso Not objRecord.IsClosed Then objRecord.Close()
        End Try

        If Not ErrCode = 0 Then
            ' Indexing element 1 requires the default set to hold at least two elements; this line
            ' is outside the Try, so a failure here is not turned into an error code.
            EstMoji = OldEstMoji(1)
            _succeeded = False 'エラー発生を有効にする
        End If

        If Me.AutoAccess Then Me.Close()

        Return ErrCode

    End Function

End Class
End Namespace
