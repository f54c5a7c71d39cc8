Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database
	

    ''' <summary>
    ''' Stores the 1-based TblBarLadata array in TblBarLa, one row per element from index 1 upward,
    ''' and never writes element 0. It returns 0 on success or on empty input. When the library
    ''' throws, it returns the SQLite error code, or 10000 for any other exception, and in both
    ''' cases clears _succeeded.
    ''' </summary>
    Public Function WriteTblBarLa(ByVal TblBarLadata() As FileFormat.BarLAxStructure) As Integer
        Dim MySQL_Command As String
        Dim i As Integer
        WriteTblBarLa = 0

        ' The Tbl… routines work against a file whose name contains ".sirSys". When DBname is
        ' empty or points elsewhere, it is redirected to TableFile before opening, and the new
        ' value stays in DBname for later calls on this object.
        If DBname = "" Or Not DBname.Contains(".sirSys") Then
            DBname = TableFile
        End If

        ' With AutoAccess set, the routine opens the connection and closes it again before
        ' returning. Without it, the caller must already have opened the connection, and it stays
        ' open afterwards.
        If AutoAccess Then Call Me.Open()

        ' The table is created before the empty-input check, so even a call with nothing to write
        ' leaves a TblBarLa table in the file.
        Call Me.CreateTblBarLaTable()
        '-----------------------------------------------------
        If TblBarLadata Is Nothing OrElse UBound(TblBarLadata) < 1 Then
            If AutoAccess Then Call Me.Close()
            WriteTblBarLa = 0
            Exit Function
        End If
        '-------------------------------------------------------
        MySQL_Command = "INSERT INTO " & "TblBarLa("
        MySQL_Command = MySQL_Command & "ID,"
        MySQL_Command = MySQL_Command & "Fc1,"
        MySQL_Command = MySQL_Command & "Fc2,"
        MySQL_Command = MySQL_Command & "BarMate1,"
        MySQL_Command = MySQL_Command & "BarMate2,"
        MySQL_Command = MySQL_Command & "BarMate3,"
        MySQL_Command = MySQL_Command & "BarMate4,"
        MySQL_Command = MySQL_Command & "BarMate5,"
        MySQL_Command = MySQL_Command & "La)"
        MySQL_Command = MySQL_Command & " VALUES (  "

        MySQL_Command = MySQL_Command & "@ID,"
        MySQL_Command = MySQL_Command & "@Fc1,"
        MySQL_Command = MySQL_Command & "@Fc2,"
        MySQL_Command = MySQL_Command & "@BarMate1,"
        MySQL_Command = MySQL_Command & "@BarMate2,"
        MySQL_Command = MySQL_Command & "@BarMate3,"
        MySQL_Command = MySQL_Command & "@BarMate4,"
        MySQL_Command = MySQL_Command & "@BarMate5,"
        MySQL_Command = MySQL_Command & "@La)"

        Try
            With Me
                ' With UBound = 4 the loop inserts elements 1 to 4 as four rows.
                For i = 1 To UBound(TblBarLadata)
                    ' _command is shared by the routines of the class, so its parameters are
                    ' cleared for each row. Otherwise the names from the previous row, or from
                    ' another routine, would still be attached.
                    ._command.Parameters.Clear()
                    ' ID is the array index, not a field of the structure, so rows get IDs
                    ' 1..UBound in array order.
                    ._command.Parameters.Add("@ID", Data.DbType.Int16).Value = i
                    ._command.Parameters.Add("@Fc1", Data.DbType.Double).Value = TblBarLadata(i).Fc1
                    ._command.Parameters.Add("@Fc2", Data.DbType.Double).Value = TblBarLadata(i).Fc2
                    ' BarMate is addressed at indices 1 to 5. An element whose BarMate is Nothing
                    ' or shorter raises an exception, which ends the whole loop with result 10000.
                    ._command.Parameters.Add("@BarMate1", Data.DbType.String).Value = TblBarLadata(i).BarMate(1)
                    ._command.Parameters.Add("@BarMate2", Data.DbType.String).Value = TblBarLadata(i).BarMate(2)
                    ._command.Parameters.Add("@BarMate3", Data.DbType.String).Value = TblBarLadata(i).BarMate(3)
                    ._command.Parameters.Add("@BarMate4", Data.DbType.String).Value = TblBarLadata(i).BarMate(4)
                    ._command.Parameters.Add("@BarMate5", Data.DbType.String).Value = TblBarLadata(i).BarMate(5)
                    ._command.Parameters.Add("@La", Data.DbType.Int16).Value = TblBarLadata(i).La

                    ._command.CommandText = MySQL_Command
                    ' ExecuteNonQuery returns the number of affected rows, 1 for a single insert.
                    ' The next line folds any positive count to 0, keeping the zero-means-success
                    ' convention, and each row's result replaces the previous one.
                    WriteTblBarLa = ._command.ExecuteNonQuery
                    If WriteTblBarLa > 0 Then WriteTblBarLa = 0
                Next
            End With
        Catch myerror As SQLiteException
            ' No transaction is started here, so rows inserted before the failing one stay in the
            ' table.
            WriteTblBarLa = myerror.ErrorCode
        Catch myerror As Exception
            ' Only non-SQLite errors record a message; an SQLite error leaves _lastErrorMessage as
            ' it was and returns the library's own code.
            Me._lastErrorMessage = myerror.Message
            WriteTblBarLa = 10000
        End Try
        ' This routine only ever sets _succeeded to False, never back to True, so one failed call
        ' stays visible in it after later successful ones.
        If WriteTblBarLa <> 0 Then Me._succeeded = False

        ' Close runs after the Try block, so with AutoAccess the connection is closed on the error
        ' paths as well as on success.
        If AutoAccess Then Call Me.Close()
    End Function

    ''' <summary>
    ''' Fills TblBarLadata from TblBarLa as a 1-based array sized from the table's record count. It
    ''' returns 0 on success or when the table is empty, and uses the same error codes as the write
    ''' routines.
    ''' </summary>
    Public Function ReadTblBarLa(ByRef TblBarLadata() As FileFormat.BarLAxStructure) As Integer
        Dim MySQL_Command As String
        Dim Myrecord As SQLiteDataReader
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        ReadTblBarLa = 0
        ' The caller's array is replaced with a single unused slot first, so an early return hands
        ' back UBound 0, which the write routines treat as empty.
        ReDim TblBarLadata(0)

        If DBname = "" Or Not DBname.Contains(".sirSys") Then
            DBname = TableFile
        End If

        If AutoAccess Then Call Me.Open()
        '
        '-----------------------------------------------------------
        n = Me.GetRecordNumber("TblBarLa", "")
        If n < 1 Then
            If AutoAccess Then Call Me.Close()
            ReadTblBarLa = 0
            Exit Function
        End If
        ReDim TblBarLadata(n)
        For i = 1 To n
            ' Each slot 1..n gets a fresh instance, so a field whose column is NULL keeps the
            ' value that instance starts with.
            TblBarLadata(i) = New FileFormat.BarLAxStructure
        Next i
        '--------------------------------------------------------
        MySQL_Command = "SELECT * FROM " & "TblBarLa"
        Try
            _command.CommandText = MySQL_Command
            ' Rows are mapped to slots only by the order in which the reader returns them. The ID
            ' column is not matched in the Select, so slot i holds the i-th row returned, not the
            ' row whose ID is i.
            Myrecord = _command.ExecuteReader
            i = 1
            Do
                Myrecord.Read()                                 'レコードの読込（必須）
                If Myrecord.HasRows = False Then Exit Do        'レコードがない場合は停止
                ' Columns are picked by name, so the column order of SELECT * does not matter and
                ' columns with other names, such as ID, are skipped.
                For j = 0 To Myrecord.FieldCount - 1            '列でのループ
                    If Not Myrecord.IsDBNull(j) Then              'Nullの場合は読込み不能なのでそれ以外の場合
                        Select Case Myrecord.GetName(j)
                            ' With Option Strict Off the values are converted at run time. A
                            ' stored value that cannot convert to the field's type throws and is
                            ' reported as 10000.
                            Case "Fc1" : TblBarLadata(i).Fc1 = Myrecord("Fc1")
                            Case "Fc2" : TblBarLadata(i).Fc2 = Myrecord("Fc2")
                            Case "BarMate1" : TblBarLadata(i).BarMate(1) = Myrecord("BarMate1")
                            Case "BarMate2" : TblBarLadata(i).BarMate(2) = Myrecord("BarMate2")
                            Case "BarMate3" : TblBarLadata(i).BarMate(3) = Myrecord("BarMate3")
                            Case "BarMate4" : TblBarLadata(i).BarMate(4) = Myrecord("BarMate4")
                            Case "BarMate5" : TblBarLadata(i).BarMate(5) = Myrecord("BarMate5")
                            Case "La" : TblBarLadata(i).La = Myrecord("La")

                        End Select
                    End If
                Next j
                i = i + 1
            Loop

            ' i is still 1 only when no row was processed even though the record count was
            ' positive. That case is reported as 10000 rather than success.
            If i < 2 Then ReadTblBarLa = 10000
            Myrecord.Close()
        Catch myerror As SQLiteException
            ReadTblBarLa = myerror.ErrorCode
        Catch myerror As Exception
            Me._lastErrorMessage = myerror.Message
            ReadTblBarLa = 10000
        End Try
        If ReadTblBarLa <> 0 Then Me._succeeded = False

        If AutoAccess Then Call Me.Close()
    End Function

    ''' <summary>
    ''' Uses the same insert scheme as WriteTblBarLa but targets BarLa and leaves DBname alone, so
    ''' it writes to whichever database is currently selected.
    ''' </summary>
    Public Function WriteBarLa(ByVal BarLadata() As FileFormat.BarLAxStructure) As Integer
        Dim MySQL_Command As String
        Dim i As Integer
        WriteBarLa = 0

        If AutoAccess Then Call Me.Open()

        Call Me.CreateBarLaTable()
        '-----------------------------------------------------
        If BarLadata Is Nothing OrElse UBound(BarLadata) < 1 Then
            If AutoAccess Then Call Me.Close()
            WriteBarLa = 0
            Exit Function
        End If
        '-------------------------------------------------------
        MySQL_Command = "INSERT INTO " & "BarLa("
        MySQL_Command = MySQL_Command & "ID,"
        MySQL_Command = MySQL_Command & "Fc1,"
        MySQL_Command = MySQL_Command & "Fc2,"
        MySQL_Command = MySQL_Command & "BarMate1,"
        MySQL_Command = MySQL_Command & "BarMate2,"
        MySQL_Command = MySQL_Command & "BarMate3,"
        MySQL_Command = MySQL_Command & "BarMate4,"
        MySQL_Command = MySQL_Command & "BarMate5,"
        MySQL_Command = MySQL_Command & "La)"
        MySQL_Command = MySQL_Command & " VALUES (  "

        MySQL_Command = MySQL_Command & "@ID,"
        MySQL_Command = MySQL_Command & "@Fc1,"
        MySQL_Command = MySQL_Command & "@Fc2,"
        MySQL_Command = MySQL_Command & "@BarMate1,"
        MySQL_Command = MySQL_Command & "@BarMate2,"
        MySQL_Command = MySQL_Command & "@BarMate3,"
        MySQL_Command = MySQL_Command & "@BarMate4,"
        MySQL_Command = MySQL_Command & "@BarMate5,"
        MySQL_Command = MySQL_Command & "@La)"

        Try
            With Me
                ' Each element's ID is its array index, as in the TblBarLa write.
                For i = 1 To UBound(BarLadata)
                    ._command.Parameters.Clear()
                    ._command.Parameters.Add("@ID", Data.DbType.Int16).Value = i
                    ._command.Parameters.Add("@Fc1", Data.DbType.Double).Value = BarLadata(i).Fc1
                    ._command.Parameters.Add("@Fc2", Data.DbType.Double).Value = BarLadata(i).Fc2
                    ._command.Parameters.Add("@BarMate1", Data.DbType.String).Value = BarLadata(i).BarMate(1)
                    ._command.Parameters.Add("@BarMate2", Data.DbType.String).Value = BarLadata(i).BarMate(2)
                    ._command.Parameters.Add("@BarMate3", Data.DbType.String).Value = BarLadata(i).BarMate(3)
                    ._command.Parameters.Add("@BarMate4", Data.DbType.String).Value = BarLadata(i).BarMate(4)
                    ._command.Parameters.Add("@BarMate5", Data.DbType.String).Value = BarLadata(i).BarMate(5)
                    ._command.Parameters.Add("@La", Data.DbType.Int16).Value = BarLadata(i).La

                    ._command.CommandText = MySQL_Command
                    WriteBarLa = ._command.ExecuteNonQuery
                    If WriteBarLa > 0 Then WriteBarLa = 0
                Next
            End With
        Catch myerror As SQLiteException
            ' Rows inserted before the failure stay in BarLa.
            WriteBarLa = myerror.ErrorCode
        Catch myerror As Exception
            Me._lastErrorMessage = myerror.Message
            WriteBarLa = 10000
        End Try
        If WriteBarLa <> 0 Then Me._succeeded = False

        If AutoAccess Then Call Me.Close()
        ' Only a fully successful write triggers UpdateJobInfo and WriteArrays(True). Under
        ' AutoAccess they run after this routine has already closed its connection.
        If WriteBarLa = 0 Then
            Call UpdateJobInfo()
            Call WriteArrays(True)
        End If
    End Function

    ''' <summary>
    ''' Mirrors ReadTblBarLa for the BarLa table in the current database, leaving DBname unchanged.
    ''' </summary>
    Public Function ReadBarLa(ByRef BarLadata() As FileFormat.BarLAxStructure) As Integer
        Dim MySQL_Command As String
        Dim Myrecord As SQLiteDataReader
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        ReadBarLa = 0
        ' Resetting to a single slot first means an empty table or an early exit returns an array
        ' with UBound 0.
        ReDim BarLadata(0)

        If AutoAccess Then Call Me.Open()
        '
        '-----------------------------------------------------------
        n = Me.GetRecordNumber("BarLa", "")
        If n < 1 Then
            If AutoAccess Then Call Me.Close()
            ReadBarLa = 0
            Exit Function
        End If
        ReDim BarLadata(n)
        For i = 1 To n
            BarLadata(i) = New FileFormat.BarLAxStructure
        Next i
        '--------------------------------------------------------
        MySQL_Command = "SELECT * FROM " & "BarLa"
        Try
            _command.CommandText = MySQL_Command
            Myrecord = _command.ExecuteReader
            ' Slot numbering starts at 1, matching the IDs the write routine assigns from array
            ' indices.
            i = 1
            Do
                Myrecord.Read()                                 'レコードの読込（必須）
                If Myrecord.HasRows = False Then Exit Do        'レコードがない場合は停止
                For j = 0 To Myrecord.FieldCount - 1            '列でのループ
                    If Not Myrecord.IsDBNull(j) Then              'Nullの場合は読込み不能なのでそれ以外の場合
                        Select Case Myrecord.GetName(j)
                            Case "Fc1" : BarLadata(i).Fc1 = Myrecord("Fc1")
                            Case "Fc2" : BarLadata(i).Fc2 = Myrecord("Fc2")
                            Case "BarMate1" : BarLadata(i).BarMate(1) = Myrecord("BarMate1")
                            Case "BarMate2" : BarLadata(i).BarMate(2) = Myrecord("BarMate2")
                            Case "BarMate3" : BarLadata(i).BarMate(3) = Myrecord("BarMate3")
                            Case "BarMate4" : BarLadata(i).BarMate(4) = Myrecord("BarMate4")
                            Case "BarMate5" : BarLadata(i).BarMate(5) = Myrecord("BarMate5")
                            Case "La" : BarLadata(i).La = Myrecord("La")
                        End Select
                    End If
                Next j
                i = i + 1
            Loop

            ' A positive count with no rows read gives 10000, as in the other readers.
            If i < 2 Then ReadBarLa = 10000
            Myrecord.Close()
        Catch myerror As SQLiteException
            ReadBarLa = myerror.ErrorCode
        Catch myerror As Exception
            Me._lastErrorMessage = myerror.Message
            ReadBarLa = 10000
        End Try
        If ReadBarLa <> 0 Then Me._succeeded = False

        If AutoAccess Then Call Me.Close()
    End Function


    ''' <summary>
    ''' Creates TblBarLa when it does not exist. It returns True unless the statement throws; the
    ''' callers ignore that result, so a failure here shows up only when the following insert fails.
    ''' </summary>
    Private Function CreateTblBarLaTable() As Boolean
        CreateTblBarLaTable = True
        Dim MySQL_Command As String

        MySQL_Command = "CREATE TABLE " & " IF NOT EXISTS " & "TblBarLa( "
        ' SQLite does not enforce the sizes in INTEGER(4) and TEXT(8), so BarMate strings are not
        ' cut to 8 characters and La is not limited to 3 digits.
        MySQL_Command = MySQL_Command & "ID INTEGER(4) Primary Key,"
        MySQL_Command = MySQL_Command & "Fc1 REAL ,"
        MySQL_Command = MySQL_Command & "Fc2 REAL ,"
        MySQL_Command = MySQL_Command & "BarMate1 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "BarMate2 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "BarMate3 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "BarMate4 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "BarMate5 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "La INTEGER(3) )"

        Try
            Me._command.CommandText = MySQL_Command
            ' ClearTable runs only when ExecuteNonQuery reports a negative count. Because of IF
            ' NOT EXISTS, an existing table and its rows are otherwise left untouched.
            If Me._command.ExecuteNonQuery < 0 Then
                Me.ClearTable("TblBarLa")
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Creates BarLa with the same columns as TblBarLa, so both tables hold the same structure and
    ''' are read by identical column matching.
    ''' </summary>
    Private Function CreateBarLaTable() As Boolean
        CreateBarLaTable = True
        Dim MySQL_Command As String

        MySQL_Command = "CREATE TABLE " & " IF NOT EXISTS " & "BarLa( "
        MySQL_Command = MySQL_Command & "ID INTEGER(4) Primary Key,"
        MySQL_Command = MySQL_Command & "Fc1 REAL ,"
        MySQL_Command = MySQL_Command & "Fc2 REAL ,"
        MySQL_Command = MySQL_Command & "BarMate1 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "BarMate2 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "BarMate3 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "BarMate4 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "BarMate5 TEXT(8) ,"
        MySQL_Command = MySQL_Command & "La INTEGER(3) )"

        Try
            Me._command.CommandText = MySQL_Command
            ' Same rule as for TblBarLa: only a negative count from ExecuteNonQuery triggers
            ' ClearTable on BarLa.
            If Me._command.ExecuteNonQuery < 0 Then
                Me.ClearTable("BarLa")
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Writes TblHYsteeldata to TblHYsteel in the same way as the TblBarLa write: it redirects to
    ''' TableFile, creates the table, and inserts indices 1..UBound with ID equal to the index.
    ''' Return codes and the _succeeded handling are the same.
    ''' </summary>
    Public Function WriteTblHYsteel(ByVal TblHYsteeldata() As FileFormat.HYsteelxStructure) As Integer
        Dim MySQL_Command As String
        Dim i As Integer
        WriteTblHYsteel = 0

        If DBname = "" Or Not DBname.Contains(".sirSys") Then
            DBname = TableFile
        End If

        If AutoAccess Then Call Me.Open()

        Call Me.CreateTblHYsteelTable()
        '-----------------------------------------------------
        If TblHYsteeldata Is Nothing OrElse UBound(TblHYsteeldata) < 1 Then
            If AutoAccess Then Call Me.Close()
            WriteTblHYsteel = 0
            Exit Function
        End If
        '-------------------------------------------------------
        MySQL_Command = "INSERT INTO " & "TblHYsteel("
        MySQL_Command = MySQL_Command & "ID,"
        MySQL_Command = MySQL_Command & "KEI,"
        MySQL_Command = MySQL_Command & "HH,"
        MySQL_Command = MySQL_Command & "BB,"
        MySQL_Command = MySQL_Command & "TW,"
        MySQL_Command = MySQL_Command & "TF,"
        MySQL_Command = MySQL_Command & "RR)"
        MySQL_Command = MySQL_Command & " VALUES (  "

        MySQL_Command = MySQL_Command & "@ID,"
        MySQL_Command = MySQL_Command & "@KEI,"
        MySQL_Command = MySQL_Command & "@HH,"
        MySQL_Command = MySQL_Command & "@BB,"
        MySQL_Command = MySQL_Command & "@TW,"
        MySQL_Command = MySQL_Command & "@TF,"
        MySQL_Command = MySQL_Command & "@RR)"
        Try
            With Me
                For i = 1 To UBound(TblHYsteeldata)
                    ' The parameters are cleared for each row because _command is shared.
                    ._command.Parameters.Clear()
                    ._command.Parameters.Add("@ID", Data.DbType.Int16).Value = i
                    ' KEI is bound as text and the five dimensions as doubles, one row per
                    ' element.
                    ._command.Parameters.Add("@KEI", Data.DbType.String).Value = TblHYsteeldata(i).KEI
                    ._command.Parameters.Add("@HH", Data.DbType.Double).Value = TblHYsteeldata(i).HH
                    ._command.Parameters.Add("@BB", Data.DbType.Double).Value = TblHYsteeldata(i).BB
                    ._command.Parameters.Add("@TW", Data.DbType.Double).Value = TblHYsteeldata(i).TW
                    ._command.Parameters.Add("@TF", Data.DbType.Double).Value = TblHYsteeldata(i).TF
                    ._command.Parameters.Add("@RR", Data.DbType.Double).Value = TblHYsteeldata(i).RR

                    ._command.CommandText = MySQL_Command
                    WriteTblHYsteel = ._command.ExecuteNonQuery
                    ' A positive row count is folded to 0, so only an exception makes the result
                    ' nonzero.
                    If WriteTblHYsteel > 0 Then WriteTblHYsteel = 0
                Next
            End With
        Catch myerror As SQLiteException
            ' Rows inserted before the failing element remain in the table.
            WriteTblHYsteel = myerror.ErrorCode
        Catch myerror As Exception
            Me._lastErrorMessage = myerror.Message
            WriteTblHYsteel = 10000
        End Try
        If WriteTblHYsteel <> 0 Then Me._succeeded = False

        If AutoAccess Then Call Me.Close()
    End Function

    ''' <summary>
    ''' Reads TblHYsteel into a 1-based array sized from its record count. Like the other Tbl…
    ''' routines, it first redirects DBname to TableFile when it lacks ".sirSys".
    ''' </summary>
    Public Function ReadTblHYsteel(ByRef TblHYsteeldata() As FileFormat.HYsteelxStructure) As Integer
        Dim MySQL_Command As String
        Dim Myrecord As SQLiteDataReader
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        ReadTblHYsteel = 0
        ' The caller gets an array with only slot 0 if the table is empty or the routine returns
        ' early.
        ReDim TblHYsteeldata(0)

        If DBname = "" Or Not DBname.Contains(".sirSys") Then
            DBname = TableFile
        End If

        If AutoAccess Then Call Me.Open()
        '
        '-----------------------------------------------------------
        n = Me.GetRecordNumber("TblHYsteel", "")
        If n < 1 Then
            If AutoAccess Then Call Me.Close()
            ReadTblHYsteel = 0
            Exit Function
        End If
        ReDim TblHYsteeldata(n)
        For i = 1 To n
            ' Columns that are NULL leave the matching field of this fresh instance unchanged.
            TblHYsteeldata(i) = New FileFormat.HYsteelxStructure
        Next i
        '--------------------------------------------------------
        MySQL_Command = "SELECT * FROM " & "TblHYsteel"
        Try
            _command.CommandText = MySQL_Command
            Myrecord = _command.ExecuteReader
            i = 1
            Do
                Myrecord.Read()                                 'レコードの読込（必須）
                If Myrecord.HasRows = False Then Exit Do        'レコードがない場合は停止
                For j = 0 To Myrecord.FieldCount - 1            '列でのループ
                    If Not Myrecord.IsDBNull(j) Then              'Nullの場合は読込み不能なのでそれ以外の場合
                        ' Only KEI and the five dimension columns are copied; ID is ignored, and
                        ' slot order follows reader order.
                        Select Case Myrecord.GetName(j)
                            Case "KEI" : TblHYsteeldata(i).KEI = Myrecord("KEI")
                            Case "HH" : TblHYsteeldata(i).HH = Myrecord("HH")
                            Case "BB" : TblHYsteeldata(i).BB = Myrecord("BB")
                            Case "TW" : TblHYsteeldata(i).TW = Myrecord("TW")
                            Case "TF" : TblHYsteeldata(i).TF = Myrecord("TF")
                            Case "RR" : TblHYsteeldata(i).RR = Myrecord("RR")
                        End Select
                    End If
                Next j
                i = i + 1
            Loop

            ' i still at 1 means the count promised rows but none were processed, which is
            ' reported as 10000.
            If i < 2 Then ReadTblHYsteel = 10000
            Myrecord.Close()
        Catch myerror As SQLiteException
            ReadTblHYsteel = myerror.ErrorCode
        Catch myerror As Exception
            Me._lastErrorMessage = myerror.Message
            ReadTblHYsteel = 10000
        End Try
        If ReadTblHYsteel <> 0 Then Me._succeeded = False

        ' Under AutoAccess the connection is closed on both success and error paths.
        If AutoAccess Then Call Me.Close()
    End Function

End Class
End Namespace
