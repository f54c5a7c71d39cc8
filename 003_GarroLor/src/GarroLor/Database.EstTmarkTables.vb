' Creates and upgrades the four SQLite tables that hold marking data (a control table, a mark
' table, and per-mark line and circle tables), and moves 1-based arrays of mark structures into
' and out of them. Each method uses the "Tbl"-prefixed table names when bStdDB is True and the
' bare names otherwise. LoadTmarks fills the mark array and then calls LoadTmarkLines and
' LoadTmarkCircles for each mark; SaveTmarks inserts each mark and then its lines and circles
' through SaveTmarkLines and SaveTmarkCircles. All of these methods drive the shared _command
' object, resetting its CommandText (and, when saving, its Parameters) before every statement, so
' one call must finish before the next starts. Load and save methods return 0 on success, an
' SQLiteException ErrorCode, or 10000 with the message kept in _lastErrorMessage.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class Database

#Region "TblEstTmark&TblEstTmarkLine&TblEstTmarkCircle操作関係"

    '           機能 : データベースにテーブルを作成する(TblEstTmark&TblEstTmarkLine&TblEstTmarkCircle)
    '           引数 : bStdDB  True = StdDB
    ' 戻り値 : True = Success, False = Failed
    Private Function CreateEstTmarkTables(ByVal bStdDB As Boolean) As Boolean
        Dim bRetValue As Boolean = True
        ' Both arrays are sized 0..TABLE_NUM and used from index 1, so slot 0 stays empty and
        ' index i in strTABLE pairs with the same index in strSQL.
        Dim TABLE_NUM As Integer = 4
        Dim strSQL(TABLE_NUM) As String
        Dim strTABLE(TABLE_NUM) As String
        Dim i As Integer

        ' The order here fixes the order of the SQL below: 1 = control table, 2 = mark table, 3 =
        ' lines, 4 = circles; later code relies on index 1 being the control table and index 2 the
        ' mark table.
        If bStdDB Then
            i = i + 1 : strTABLE(i) = "TblEstTmarkCtrl"
            i = i + 1 : strTABLE(i) = "TblEstTmark"
            i = i + 1 : strTABLE(i) = "TblEstTmarkLine"
            i = i + 1 : strTABLE(i) = "TblEstTmarkCircle"
        Else
            i = i + 1 : strTABLE(i) = "EstTmarkCtrl"
            i = i + 1 : strTABLE(i) = "EstTmark"
            i = i + 1 : strTABLE(i) = "EstTmarkLine"
            i = i + 1 : strTABLE(i) = "EstTmarkCircle"
        End If

        ' i counted up to 4 while filling the names, so it is reset so the statements line up with
        ' strTABLE(1) to strTABLE(4).
        i = 0
        i = i + 1 : strSQL(i) = "CREATE TABLE  If Not EXISTS " & strTABLE(i) & "( "
        strSQL(i) = strSQL(i) & "TblID Integer(4) Primary Key,"
        strSQL(i) = strSQL(i) & "TableName TEXT(50) ,"
        strSQL(i) = strSQL(i) & "UseFlag TEXT(1) ,"
        strSQL(i) = strSQL(i) & "TableVersion Integer(4) )"

        i = i + 1 : strSQL(i) = "CREATE TABLE  If Not EXISTS " & strTABLE(i) & "( "
        strSQL(i) = strSQL(i) & "TblID Integer(4),"
        strSQL(i) = strSQL(i) & "ID Integer(4),"
        strSQL(i) = strSQL(i) & "KEI TEXT(3) ,"
        strSQL(i) = strSQL(i) & "DrawSize REAL ,"
        strSQL(i) = strSQL(i) & "MarkOffset REAL ,"
        strSQL(i) = strSQL(i) & "CornerRemove Integer(1),"
        strSQL(i) = strSQL(i) & "Primary Key(TblID,ID))"

        i = i + 1 : strSQL(i) = "CREATE TABLE  If Not EXISTS " & strTABLE(i) & "( "
        strSQL(i) = strSQL(i) & "TblID Integer(4),"
        strSQL(i) = strSQL(i) & "ID Integer(4),"
        strSQL(i) = strSQL(i) & "LineID Integer(4),"
        strSQL(i) = strSQL(i) & "Sx REAL ,"
        strSQL(i) = strSQL(i) & "Sy REAL ,"
        strSQL(i) = strSQL(i) & "Ex REAL ,"
        strSQL(i) = strSQL(i) & "Ey REAL ,"
        strSQL(i) = strSQL(i) & "Primary Key(TblID,ID,LineID))"

        i = i + 1 : strSQL(i) = "CREATE TABLE  If Not EXISTS " & strTABLE(i) & "( "
        strSQL(i) = strSQL(i) & "TblID Integer(4),"
        strSQL(i) = strSQL(i) & "ID Integer(4),"
        strSQL(i) = strSQL(i) & "CircleID Integer(4),"
        strSQL(i) = strSQL(i) & "Cx REAL ,"
        strSQL(i) = strSQL(i) & "Cy REAL ,"
        strSQL(i) = strSQL(i) & "Radius REAL ,"
        strSQL(i) = strSQL(i) & "RotS REAL ,"
        strSQL(i) = strSQL(i) & "RotE REAL ,"
        strSQL(i) = strSQL(i) & "Primary Key(TblID,ID,CircleID))"

        'テーブルバージョンを取得
        Dim TableVersion As Integer = 1
        ' TableVersionRead is set only when a control row with UseFlag='1' was found, which
        ' separates "no such row or table" from "row found but no usable TableVersion value".
        Dim TableVersionRead As Boolean = False
        Try
            _command.CommandText = "Select * FROM " & strTABLE(1)
            _command.CommandText &= " WHERE UseFlag='1'"
            Dim reader As SQLite.SQLiteDataReader
            reader = _command.ExecuteReader()
            ' From here TableVersion stays 0 unless the row carries a non-null TableVersion
            ' column. Example: an older control table with no TableVersion column gives a row, the
            ' field loop finds no match, and the result is TableVersionRead = True with
            ' TableVersion = 0, which triggers the column additions below.
            TableVersion = 0
            reader.Read()
            If reader.HasRows = True Then
                ' Fields are matched by column name, so the check works whatever column order the
                ' existing table has.
                For sys% = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(sys) = False Then
                        Select Case reader.GetName(sys)
                            Case "TableVersion"
                                TableVersion = reader("TableVersion")
                                Exit For
                        End Select
                    End If
                Next
                TableVersionRead = True
            End If
            reader.Close()
        Catch ex As Exception
            ' A failing select, for instance when the control table does not exist yet, lands here
            ' and leaves TableVersionRead False.
            TableVersion = 0
        End Try
        ' When no active control row was read, the tables are treated as current (version 1), so
        ' the AddColumn steps below are skipped; only a read row lacking TableVersion counts as
        ' version 0.
        If TableVersionRead = False Then
            TableVersion = 1
        End If

        'テーブル生成
        Try
            ' Statements run in index order, so the control table is handled first; an exception
            ' on any table ends the loop and the remaining tables are not attempted.
            For i = 1 To TABLE_NUM
                _command.CommandText = strSQL(i)
                If (_command.ExecuteNonQuery() < 0) Then
                    'テーブル作成失敗・・・既にある場合もある
                    Call ClearTable(strTABLE(i))
                    ' Columns are only added for version 0, so tables already marked as version 1
                    ' or higher are left in their current layout.
                    If TableVersion < 1 Then
                        ' InStr matches both "TblEstTmarkCtrl" and "EstTmarkCtrl", so the control
                        ' table gets its TableVersion column in either database.
                        If InStr(strTABLE(i), "EstTmarkCtrl") > 0 Then
                            Call AddColumn(strTABLE(i), "TableVersion", "Integer(1)")
                        End If
                        ' Index 2 is the mark table in both name sets, which is where CornerRemove
                        ' belongs in the CREATE statement above.
                        If i = 2 Then
                            '2014/02/27 行追加
                            Call AddColumn(strTABLE(i), "CornerRemove", "Integer(1)")
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Only an exception reports failure; a negative ExecuteNonQuery result is handled by
            ' the clear-and-upgrade branch and still returns True.
            bRetValue = False
        End Try

        CreateEstTmarkTables = bRetValue
    End Function

    '機能　：Select & マーキングデータ(TblExtTmark)を読み込む
    '引数　：TblID          :TblID
    '       ：udtEstTmarkx() :マーキングデータ配列(TblExtTmark)
    '       ：bStdDB         :標準DB? True = StdDB
    '戻り値：0  = Success
    '       ：以外 = Failed;エラーコード
    Private Function LoadTmarks(ByVal TblID As Integer, ByRef udtEstTmarkx() As FileFormat.EstTmarkxStructure, ByVal bStdDB As Boolean) As Integer
        LoadTmarks = 0

        Dim TABLE_NAME As String
        Dim WHERE_STRING As String
        Dim sql As String

        LoadTmarks = 0
        ' The caller's array is replaced before anything else, so an empty result leaves a single
        ' unused slot 0 rather than stale marks.
        ReDim udtEstTmarkx(0)


        If bStdDB Then
            TABLE_NAME = "TblEstTmark" : WHERE_STRING = " WHERE TblID=" & TblID.ToString

        Else
            TABLE_NAME = "EstTmark" : WHERE_STRING = " WHERE TblID=" & TblID.ToString

        End If
        sql = "Select * FROM " & TABLE_NAME & WHERE_STRING

        ' GetRecordNumber, given the same table and WHERE clause as the select, sets the array
        ' size; zero matching rows returns success with the one-slot array.
        Dim count As Integer = GetRecordNumber(TABLE_NAME, WHERE_STRING)
        If count < 1 Then
            LoadTmarks = 0
            Exit Function
        End If
        ' ReDim(count) creates indices 0..count; for 3 stored marks that is 0..3 with marks in
        ' 1..3, and each used slot gets a fresh structure so columns that are NULL keep its
        ' default values.
        ReDim udtEstTmarkx(count)
        For j As Integer = 1 To count
            udtEstTmarkx(j) = New FileFormat.EstTmarkxStructure
        Next

        Try
            _command.CommandText = sql
            Dim reader As SQLite.SQLiteDataReader
            reader = _command.ExecuteReader()
            ' count is reused as the 1-based write position for the rows read, independent of the
            ' stored ID values.
            count = 0
            Do While True
                reader.Read()
                If reader.HasRows = False Then
                    Exit Do
                End If
                count = count + 1
                ' Only KEI, DrawSize, MarkOffset and CornerRemove are copied; TblID and ID are not
                ' stored in the structure because the array position stands for the ID.
                For sys% = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(sys) = False Then
                        Select Case reader.GetName(sys)
                            Case "KEI"
                                udtEstTmarkx(count).KEI = reader("KEI")
                            Case "DrawSize"
                                udtEstTmarkx(count).DrawSize = reader("DrawSize")
                            Case "MarkOffset"
                                udtEstTmarkx(count).MarkOffset = reader("MarkOffset")
                            Case "CornerRemove"
                                udtEstTmarkx(count).CornerRemove = reader("CornerRemove")
                        End Select
                    End If
                Next
            Loop
            reader.Close()
            ' A positive record count followed by no rows read is reported as 10000, not as
            ' success.
            If count = 0 Then
                LoadTmarks = 10000
                Exit Function
            End If
            ' Child rows are fetched with ID = m, the array position, which matches SaveTmarks
            ' writing each mark's ID as its index j. The children's return codes are not examined,
            ' so this method's result reflects only the mark rows.
            For m As Integer = 1 To count
                LoadTmarkLines(TblID, m, udtEstTmarkx(m).Line, bStdDB)
                LoadTmarkCircles(TblID, m, udtEstTmarkx(m).Circle, bStdDB)
            Next
        Catch ex As SQLite.SQLiteException
            ' The SQLite error code is returned as is; _lastErrorMessage is set only for other
            ' exception types.
            LoadTmarks = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            LoadTmarks = 10000
        End Try

    End Function

    '機能　：Select & マーキングデータ－直線(TblEstTmarkLine)を読み込む
    '引数　：TblID         :TblID
    ' MarkID        :ID
    ' udtEstTmarkLinex() :マーキングデータ－直線配列(TblEstTmarkLine)
    ' bStdDB        :標準DB? True = StdDB
    '戻り値：0  = Success
    '       ：以外 = Failed;エラーコード
    Private Function LoadTmarkLines(ByVal TblID As Integer, ByVal MarkID As Integer, ByRef udtEstTmarkLinex() As FileFormat.EstTmarkLinexStructure, ByVal bStdDB As Boolean) As Integer
        LoadTmarkLines = 0

        Dim TABLE_NAME As String
        Dim WHERE_STRING As String
        Dim sql As String


        LoadTmarkLines = 0
        ' As with marks, the caller's line array is replaced first, so a mark with no lines ends
        ' up with only the unused slot 0.
        ReDim udtEstTmarkLinex(0)


        If bStdDB Then
            ' Lines are selected by both TblID and mark ID, the first two columns of the table's
            ' primary key.
            TABLE_NAME = "TblEstTmarkLine" : WHERE_STRING = " WHERE TblID=" & TblID.ToString & " AND ID=" & MarkID.ToString
        Else
            TABLE_NAME = "EstTmarkLine" : WHERE_STRING = " WHERE TblID=" & TblID.ToString & " AND ID=" & MarkID.ToString
        End If
        sql = "Select * FROM " & TABLE_NAME & WHERE_STRING

        ' The count drives the array size 0..count; each line is stored at the next position in
        ' read order, not at its LineID.
        Dim count As Integer = GetRecordNumber(TABLE_NAME, WHERE_STRING)
        If count < 1 Then
            LoadTmarkLines = 0
            Exit Function
        End If
        ReDim udtEstTmarkLinex(count)
        For k As Integer = 1 To count
            udtEstTmarkLinex(k) = New FileFormat.EstTmarkLinexStructure
        Next

        Try
            _command.CommandText = sql
            Dim reader As SQLite.SQLiteDataReader
            reader = _command.ExecuteReader()
            count = 0
            Do While True
                reader.Read()
                If reader.HasRows = False Then
                    Exit Do
                End If
                count = count + 1
                ' Only the start point (Sx, Sy) and end point (Ex, Ey) are copied; LineID is
                ' dropped because the array position stands for it.
                For sys% = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(sys) = False Then
                        Select Case reader.GetName(sys)
                            Case "Sx"
                                udtEstTmarkLinex(count).Sx = reader("Sx")
                            Case "Sy"
                                udtEstTmarkLinex(count).Sy = reader("Sy")
                            Case "Ex"
                                udtEstTmarkLinex(count).Ex = reader("Ex")
                            Case "Ey"
                                udtEstTmarkLinex(count).Ey = reader("Ey")
                        End Select
                    End If
                Next
            Loop
            reader.Close()
            ' A positive record count with no rows read gives 10000.
            If count = 0 Then
                LoadTmarkLines = 10000
                Exit Function
            End If
        Catch ex As SQLite.SQLiteException
            ' Failures here are returned to LoadTmarks, which does not check them.
            LoadTmarkLines = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            LoadTmarkLines = 10000
        End Try

    End Function

    '機能　：Select & マーキングデータ－マーキング円(TblEstTmarkCircle)を読み込む
    '引数　：TblID            :TblID
    '       ：MarkID           :ID
    '       ：udtEstTmarkCirclex() :マーキングデータ－マーキング円配列(TblEstTmarkCircle)
    '       ：bStdDB           :標準DB? True = StdDB
    '戻り値：0  = Success
    '       ：以外 = Failed;エラーコード
    Private Function LoadTmarkCircles(ByVal TblID As Integer, ByVal MarkID As Integer, ByRef udtEstTmarkCirclex() As FileFormat.EstTmarkCirclexStructure, ByVal bStdDB As Boolean) As Integer
        LoadTmarkCircles = 0

        Dim TABLE_NAME As String
        Dim WHERE_STRING As String
        Dim sql As String

        LoadTmarkCircles = 0
        ' The caller's circle array is replaced first, so a mark without circles keeps only slot
        ' 0.
        ReDim udtEstTmarkCirclex(0)


        If bStdDB Then
            ' Circles are keyed the same way as lines: TblID plus the mark's ID.
            TABLE_NAME = "TblEstTmarkCircle" : WHERE_STRING = " WHERE TblID=" & TblID.ToString & " AND ID=" & MarkID.ToString

        Else
            TABLE_NAME = "EstTmarkCircle" : WHERE_STRING = " WHERE TblID=" & TblID.ToString & " AND ID=" & MarkID.ToString

        End If
        sql = "Select * FROM " & TABLE_NAME & WHERE_STRING

        ' The record count sets the array to 0..count with one new structure per stored circle.
        Dim count As Integer = GetRecordNumber(TABLE_NAME, WHERE_STRING)
        If count < 1 Then
            LoadTmarkCircles = 0
            Exit Function
        End If
        ReDim udtEstTmarkCirclex(count)
        For k As Integer = 1 To count
            udtEstTmarkCirclex(k) = New FileFormat.EstTmarkCirclexStructure
        Next

        Try
            _command.CommandText = sql
            Dim reader As SQLite.SQLiteDataReader
            reader = _command.ExecuteReader()
            count = 0
            Do While True
                reader.Read()
                If reader.HasRows = False Then
                    Exit Do
                End If
                count = count + 1
                ' Centre (Cx, Cy), Radius and the RotS/RotE values are copied by column name;
                ' CircleID is dropped since the array position stands for it.
                For sys% = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(sys) = False Then
                        Select Case reader.GetName(sys)
                            Case "Cx"
                                udtEstTmarkCirclex(count).Cx = reader("Cx")
                            Case "Cy"
                                udtEstTmarkCirclex(count).Cy = reader("Cy")
                            Case "Radius"
                                udtEstTmarkCirclex(count).Radius = reader("Radius")
                            Case "RotS"
                                udtEstTmarkCirclex(count).RotS = reader("RotS")
                            Case "RotE"
                                udtEstTmarkCirclex(count).RotE = reader("RotE")
                        End Select
                    End If
                Next
            Loop
            reader.Close()
            ' A positive record count with no rows read gives 10000.
            If count = 0 Then
                LoadTmarkCircles = 10000
                Exit Function
            End If
        Catch ex As SQLite.SQLiteException
            ' The error code goes back to LoadTmarks, which does not check it.
            LoadTmarkCircles = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            LoadTmarkCircles = 10000
        End Try

    End Function

    '機能　：Insert into マーキングデータ(TblExtTmark)
    '引数　：TblID          :TblID
    ' udtEstTmarkx() :マーキングデータ配列(TblExtTmark)
    ' bStdDB         :標準DB? True = StdDB
    '戻り値：0  = Success
    '       ：以外 = Failed;エラーコード
    Private Function SaveTmarks(ByVal TblID As Integer, ByVal udtEstTmarkx() As FileFormat.EstTmarkxStructure, ByVal bStdDB As Boolean) As Integer
        SaveTmarks = 0

        Dim TABLE_NAME As String
        Dim sql As String

        If bStdDB Then
            TABLE_NAME = "TblEstTmark"
        Else
            TABLE_NAME = "EstTmark"
        End If
        ' Nothing, or an array holding only slot 0, writes nothing and returns 0.
        If IsNothing(udtEstTmarkx) Then Exit Function
        If UBound(udtEstTmarkx) < 1 Then Exit Function

        ' Only inserts are issued, and no delete runs first, so saving over an existing TblID
        ' whose IDs are already stored makes the insert raise an SQLiteException, whose ErrorCode
        ' is returned.
        sql = "INSERT INTO " & TABLE_NAME & "("
        sql = sql & "TblID,"
        sql = sql & "ID,"
        sql = sql & "KEI,"
        sql = sql & "DrawSize,"
        sql = sql & "MarkOffset,"
        sql = sql & "CornerRemove)"
        sql = sql & " VALUES (  "
        sql = sql & "@TblID,"
        sql = sql & "@ID,"
        sql = sql & "@KEI,"
        sql = sql & "@DrawSize,"
        sql = sql & "@MarkOffset,"
        sql = sql & "@CornerRemove)"
        Try
            ' Slot 0 is skipped, matching the 1-based arrays LoadTmarks builds.
            For j As Integer = 1 To UBound(udtEstTmarkx)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                ' The stored ID is the array position j, not a value taken from the structure;
                ' LoadTmarks depends on this when it fetches children with ID = m.
                _command.Parameters.Add("@ID", DbType.Int16).Value = j
                _command.Parameters.Add("@KEI", DbType.String).Value = udtEstTmarkx(j).KEI
                _command.Parameters.Add("@DrawSize", DbType.Double).Value = udtEstTmarkx(j).DrawSize
                _command.Parameters.Add("@MarkOffset", DbType.Double).Value = udtEstTmarkx(j).MarkOffset
                _command.Parameters.Add("@CornerRemove", DbType.Int16).Value = udtEstTmarkx(j).CornerRemove
                _command.CommandText = sql
                ' ExecuteNonQuery returns the affected row count, so 1 for a successful insert
                ' becomes 0, the success code.
                SaveTmarks = _command.ExecuteNonQuery()
                If SaveTmarks > 0 Then SaveTmarks = 0

                ' The first failing child save stops the loop and its code is returned.
                SaveTmarks = SaveTmarkLines(TblID, j, udtEstTmarkx(j).Line, bStdDB)
                If SaveTmarks <> 0 Then Exit For
                ' SaveTmarkCircles runs only after the lines for the same mark were all saved, so
                ' a failure leaves the marks, lines and circles already written in place.
                SaveTmarks = SaveTmarkCircles(TblID, j, udtEstTmarkx(j).Circle, bStdDB)
                If SaveTmarks <> 0 Then Exit For

            Next
        Catch ex As SQLite.SQLiteException
            ' Any exception, including one from a child call, ends the loop, and rows inserted
            ' before it stay in place.
            SaveTmarks = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            SaveTmarks = 10000
        End Try

    End Function

    '機能　：Insert into マーキングデータ－直線(TblEstTmarkLine)
    '引数　：TblID           :TblID
    ' MarkID          :ID
    ' udtEstTmarkLinex() :マーキングデータ－直線配列(TblEstTmarkLine)
    ' bStdDB          :標準DB? True = StdDB
    '戻り値：0  = Success
    '       ：以外 = Failed;エラーコード
    Private Function SaveTmarkLines(ByVal TblID As Integer, ByVal MarkID As Integer, ByVal udtEstTmarkLinex() As FileFormat.EstTmarkLinexStructure, ByVal bStdDB As Boolean) As Integer
        SaveTmarkLines = 0

        Dim TABLE_NAME As String
        Dim sql As String


        If bStdDB Then
            TABLE_NAME = "TblEstTmarkLine"
        Else
            TABLE_NAME = "EstTmarkLine"
        End If
        ' A missing line array or one holding only slot 0 is not an error; the mark is saved with
        ' no lines.
        If IsNothing(udtEstTmarkLinex) Then Exit Function
        If UBound(udtEstTmarkLinex) < 1 Then Exit Function

        sql = "INSERT INTO " & TABLE_NAME & "("
        sql = sql & "TblID,"
        sql = sql & "ID,"
        sql = sql & "LineID,"
        sql = sql & "Sx,"
        sql = sql & "Sy,"
        sql = sql & "Ex,"
        sql = sql & "Ey)"
        sql = sql & " VALUES (  "
        sql = sql & "@TblID,"
        sql = sql & "@ID,"
        sql = sql & "@LineID,"
        sql = sql & "@Sx,"
        sql = sql & "@Sy,"
        sql = sql & "@Ex,"
        sql = sql & "@Ey)"
        Try
            ' Each iteration rebuilds the parameters from scratch because _command is shared with
            ' the caller, which set its own mark parameters just before this call.
            For k As Integer = 1 To UBound(udtEstTmarkLinex)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                _command.Parameters.Add("@ID", DbType.Int16).Value = MarkID
                ' LineID is the array position k, so the lines of one mark are stored as 1..n in
                ' array order and read back in that order.
                _command.Parameters.Add("@LineID", DbType.Int16).Value = k
                _command.Parameters.Add("@Sx", DbType.Double).Value = udtEstTmarkLinex(k).Sx
                _command.Parameters.Add("@Sy", DbType.Double).Value = udtEstTmarkLinex(k).Sy
                _command.Parameters.Add("@Ex", DbType.Double).Value = udtEstTmarkLinex(k).Ex
                _command.Parameters.Add("@Ey", DbType.Double).Value = udtEstTmarkLinex(k).Ey
                _command.CommandText = sql
                SaveTmarkLines = _command.ExecuteNonQuery()
                ' A row count of 1 is turned into 0; the loop keeps going, so the value returned
                ' is the one from the last insert.
                If SaveTmarkLines > 0 Then SaveTmarkLines = 0

            Next
        Catch ex As SQLite.SQLiteException
            ' The error code returns to SaveTmarks, which stops its mark loop on any non-zero
            ' value.
            SaveTmarkLines = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            SaveTmarkLines = 10000
        End Try

    End Function

    '機能　：Insert into マーキングデータ－マーキング円(TblEstTmarkCircle)
    '引数　：TblID            :TblID
    ' MarkID           :ID
    ' udtEstTmarkCirclex() :マーキングデータ－マーキング円配列(TblEstTmarkCircle)
    ' bStdDB           :標準DB? True = StdDB
    '戻り値：0  = Success
    '       ：以外 = Failed;エラーコード

    Private Function SaveTmarkCircles(ByVal TblID As Integer, ByVal MarkID As Integer, ByVal udtEstTmarkCirclex() As FileFormat.EstTmarkCirclexStructure, ByVal bStdDB As Boolean) As Integer
        SaveTmarkCircles = 0

        Dim TABLE_NAME As String
        Dim sql As String


        If bStdDB Then
            TABLE_NAME = "TblEstTmarkCircle"
        Else
            TABLE_NAME = "EstTmarkCircle"
        End If
        ' A missing circle array or one holding only slot 0 saves no circles and returns success.
        If IsNothing(udtEstTmarkCirclex) Then Exit Function
        If UBound(udtEstTmarkCirclex) < 1 Then Exit Function

        sql = "INSERT INTO " & TABLE_NAME & "("
        sql = sql & "TblID,"
        sql = sql & "ID,"
        sql = sql & "CircleID,"
        sql = sql & "Cx,"
        sql = sql & "Cy,"
        sql = sql & "Radius,"
        sql = sql & "RotS,"
        sql = sql & "RotE)"
        sql = sql & " VALUES (  "
        sql = sql & "@TblID,"
        sql = sql & "@ID,"
        sql = sql & "@CircleID,"
        sql = sql & "@Cx,"
        sql = sql & "@Cy,"
        sql = sql & "@Radius,"
        sql = sql & "@RotS,"
        sql = sql & "@RotE)"
        Try
            For k As Integer = 1 To UBound(udtEstTmarkCirclex)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                _command.Parameters.Add("@ID", DbType.Int16).Value = MarkID
                ' CircleID is the array position k, so the circles of one mark are numbered 1..n
                ' and together with TblID and ID form the primary key.
                _command.Parameters.Add("@CircleID", DbType.Int16).Value = k
                _command.Parameters.Add("@Cx", DbType.Double).Value = udtEstTmarkCirclex(k).Cx
                _command.Parameters.Add("@Cy", DbType.Double).Value = udtEstTmarkCirclex(k).Cy
                _command.Parameters.Add("@Radius", DbType.Double).Value = udtEstTmarkCirclex(k).Radius
                _command.Parameters.Add("@RotS", DbType.Double).Value = udtEstTmarkCirclex(k).RotS
                _command.Parameters.Add("@RotE", DbType.Double).Value = udtEstTmarkCirclex(k).RotE
                _command.CommandText = sql
                SaveTmarkCircles = _command.ExecuteNonQuery()
                ' Positive row counts are collapsed to 0 so the caller can test for any non-zero
                ' value as failure.
                If SaveTmarkCircles > 0 Then SaveTmarkCircles = 0

            Next
        Catch ex As SQLite.SQLiteException
            ' SaveTmarks receives this code and ends its loop, leaving later marks unsaved.
            SaveTmarkCircles = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            SaveTmarkCircles = 10000
        End Try

    End Function

#End Region

End Class
End Namespace
