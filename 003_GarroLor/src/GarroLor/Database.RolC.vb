' Stores and reloads two families of records in SQLite through the shared _command object. BldH
' rows and RolC rows are each keyed by a TblID plus a per-table row ID. RolC tables are also
' listed in a control table that gives each one a name and a UseFlag. The public Read and Write
' entry points use SystemFlag to pick between system (Tbl-prefixed, ".sirSys" file) and user table
' names. When AutoAccess is set, those entry points open and close the connection around their
' work. Results come back as integer codes: 0 for success, a SQLite error code, or 10000 with the
' message kept in _lastErrorMessage, and all arrays are used 1-based with slot 0 left empty.
Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Creates the system-side BldH table if it is absent. The composite key (TblID, ID) lets many
    ''' logical tables share one physical table, with rows numbered within each TblID. The function
    ''' returns False only when running the statement throws.
    ''' </summary>
    Private Function CreateTblBldHTable() As Boolean
        CreateTblBldHTable = True
        Dim Query As String = "CREATE TABLE  If Not EXISTS TblBldH( "
        Query += "TblID" & " Integer(4),"
        Query += "ID" & " Integer(4),"
        Query += "KEI" & " TEXT(2) ,"
        Query += "HH" & " REAL ,"
        Query += "BB" & " REAL ,"
        Query += "TW" & " REAL ,"
        Query += "TF" & " REAL ,"
        Query += "MM" & " Integer(3) ,"
        Query += "Primary Key(TblID,ID))"

        Try
            _command.CommandText = Query
            ' A negative count from ExecuteNonQuery is taken as the cue to call ClearTable, and
            ' the function still returns True.
            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("")
            End If

        Catch ex As Exception
            CreateTblBldHTable = False
        End Try

    End Function

    ''' <summary>
    ''' Same layout as TblBldH but under the user-side name BldH. On the negative-count path
    ''' ClearTable is given this table's name.
    ''' </summary>
    Private Function CreateBldHTable() As Boolean
        CreateBldHTable = True
        Dim Query As String = "CREATE TABLE  If Not EXISTS BldH( "
        Query += "TblID" & " Integer(4),"
        Query += "ID" & " Integer(4),"
        Query += "KEI" & " TEXT(2) ,"
        Query += "HH" & " REAL ,"
        Query += "BB" & " REAL ,"
        Query += "TW" & " REAL ,"
        Query += "TF" & " REAL ,"
        Query += "MM" & " Integer(3) ,"
        Query += "Primary Key(TblID,ID))"
        Try
            _command.CommandText = Query
            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable("BldH")
            End If

        Catch ex As Exception
            CreateBldHTable = False
        End Try

    End Function

    ''' <summary>
    ''' Writes elements 1 to UBound of BldHx as TblBldH rows under the given TblID. ID comes from
    ''' the array position, not from the element, so the stored IDs are always 1 to n. For example,
    ''' an array sized with ReDim(3) yields rows with ID 1, 2 and 3, and slot 0 is never written.
    ''' </summary>
    Private Function InsertTblBldHRows(ByVal TblID As Integer, ByVal BldHx() As FileFormat.BldHxStructure) As Integer
        Dim Query As String
        Dim ErrorCode As Integer = 0
        Dim i As Integer
        ' Nothing, or an array holding only slot 0, counts as nothing to write; it returns 0
        ' without touching the database.
        If BldHx Is Nothing OrElse UBound(BldHx) < 1 Then
            Return ErrorCode
        End If

        Query = "INSERT INTO TblBldH("
        Query += "TblID" & ","
        Query += "ID" & ","
        Query += "KEI" & ","
        Query += "HH" & ","
        Query += "BB" & ","
        Query += "TW" & ","
        Query += "TF" & ","
        Query += "MM)"
        Query += " VALUES (  "
        Query += "@TblID" & ","
        Query += "@ID" & ","
        Query += "@KEI" & ","
        Query += "@HH" & ","
        Query += "@BB" & ","
        Query += "@TW" & ","
        Query += "@TF" & ","
        Query += "@MM)"


        Try
            ' The parameter list is cleared and rebuilt on every pass because the one _command
            ' object is reused for every row and for every other query in the class.
            For i = 1 To UBound(BldHx)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@KEI", DbType.[String]).Value = BldHx(i).KEI
                _command.Parameters.Add("@HH", DbType.Double).Value = BldHx(i).HH
                _command.Parameters.Add("@BB", DbType.Double).Value = BldHx(i).BB
                _command.Parameters.Add("@TW", DbType.Double).Value = BldHx(i).TW
                _command.Parameters.Add("@TF", DbType.Double).Value = BldHx(i).TF
                _command.Parameters.Add("@MM", DbType.Int16).Value = BldHx(i).MM
                _command.CommandText = Query
                ErrorCode = _command.ExecuteNonQuery
                ' A successful insert reports a positive affected-row count, which is folded into
                ' 0 for success. Without an exception, ErrorCode ends up holding only the last
                ' row's outcome.
                If ErrorCode > 0 Then ErrorCode = 0
            Next
        Catch ex As SQLite.SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            ' Failures other than SQLite's are reported as 10000, with the text kept in
            ' _lastErrorMessage for the caller.
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try
        Return ErrorCode


    End Function

    ''' <summary>
    ''' Same as InsertTblBldHRows, but the rows go into the user-side BldH table.
    ''' </summary>
    Private Function InsertBldHRows(ByVal TblID As Integer, ByVal BldHx() As FileFormat.BldHxStructure) As Integer
        Dim Query As String
        Dim ErrorCode As Integer = 0
        Dim i As Integer
        If BldHx Is Nothing OrElse UBound(BldHx) < 1 Then
            Return ErrorCode
        End If

        Query = "INSERT INTO BldH("
        Query += "TblID" & ","
        Query += "ID" & ","
        Query += "KEI" & ","
        Query += "HH" & ","
        Query += "BB" & ","
        Query += "TW" & ","
        Query += "TF" & ","
        Query += "MM)"
        Query += " VALUES (  "
        Query += "@TblID" & ","
        Query += "@ID" & ","
        Query += "@KEI" & ","
        Query += "@HH" & ","
        Query += "@BB" & ","
        Query += "@TW" & ","
        Query += "@TF" & ","
        Query += "@MM)"


        Try
            For i = 1 To UBound(BldHx)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@KEI", DbType.[String]).Value = BldHx(i).KEI
                _command.Parameters.Add("@HH", DbType.Double).Value = BldHx(i).HH
                _command.Parameters.Add("@BB", DbType.Double).Value = BldHx(i).BB
                _command.Parameters.Add("@TW", DbType.Double).Value = BldHx(i).TW
                _command.Parameters.Add("@TF", DbType.Double).Value = BldHx(i).TF
                _command.Parameters.Add("@MM", DbType.Int16).Value = BldHx(i).MM
                _command.CommandText = Query
                ErrorCode = _command.ExecuteNonQuery
                If ErrorCode > 0 Then ErrorCode = 0
            Next
        Catch ex As SQLite.SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try
        Return ErrorCode


    End Function
    ''' <summary>
    ''' Fills BldHx from the TblBldH rows whose TblID matches, as a 1-based array sized by the count
    ''' from GetRecordNumber. Returns 0 with only slot 0 allocated when no rows match.
    ''' </summary>
    Private Function LoadTblBldHRows(ByVal TblID As Integer, ByRef BldHx() As FileFormat.BldHxStructure) As Integer
        Dim Query As String, Condition As String
        Dim RecordNumber As Integer
        Dim ErrorCode As Integer = 0
        ' Resetting first means the caller always gets an allocated array, even on the early
        ' return.
        ReDim BldHx(0)
        Dim i As Integer
        ' TblID is an Integer, so the filter text is purely numeric, for example " WHERE TblID=5".
        Condition = " WHERE TblID=" & TblID
        Dim Reader As SQLite.SQLiteDataReader
        Dim icolumn As Integer
        RecordNumber = GetRecordNumber("TblBldH", Condition)
        If RecordNumber < 1 Then Return 0

        ReDim BldHx(RecordNumber)
        ' Each element is created before reading so the field assignments below land on a real
        ' instance.
        For i = 1 To RecordNumber
            BldHx(i) = New FileFormat.BldHxStructure
        Next
        Query = "Select * FROM TblBldH" & Condition

        Try
            _command.CommandText = Query
            Reader = _command.ExecuteReader()
            ' RecordNumber is reused as the 1-based write position, so after N rows it stands at
            ' N+1.
            RecordNumber = 1
            Do
                Reader.Read()
                If Reader.HasRows = False Then
                    Exit Do
                End If
                For icolumn = 0 To Reader.FieldCount - 1
                    ' Null columns are skipped, leaving the value the element got when it was
                    ' created. Columns are matched by name, so column order does not matter, and
                    ' TblID and ID fall through the Select Case without being copied.
                    If Not Reader.IsDBNull(icolumn) Then
                        Select Case Reader.GetName(icolumn)
                            Case "KEI"
                                BldHx(RecordNumber).KEI = Reader("KEI")
                            Case "HH"
                                BldHx(RecordNumber).HH = Reader("HH")
                            Case "BB"
                                BldHx(RecordNumber).BB = Reader("BB")
                            Case "TW"
                                BldHx(RecordNumber).TW = Reader("TW")
                            Case "TF"
                                BldHx(RecordNumber).TF = Reader("TF")
                            Case "MM"
                                BldHx(RecordNumber).MM = Reader("MM")
                        End Select
                    End If
                Next
                RecordNumber += 1
            Loop
            ' Example: reading 3 rows leaves RecordNumber at 4 and ErrorCode stays 0. If the count
            ' said rows existed but none were read, it stays at 1 and 10000 is returned.
            If RecordNumber < 2 Then ErrorCode = 10000
            Reader.Close()
        Catch ex As SQLite.SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        Return ErrorCode


    End Function

    ''' <summary>
    ''' Mirror of LoadTblBldHRows that reads the user-side BldH table with the same 1-based filling
    ''' and the same return codes.
    ''' </summary>
    Private Function LoadBldHRows(ByVal TblID As Integer, ByRef BldHx() As FileFormat.BldHxStructure) As Integer
        Dim Query As String, Condition As String
        Dim RecordNumber As Integer
        Dim ErrorCode As Integer = 0
        ReDim BldHx(0)
        Dim i As Integer
        Condition = " WHERE TblID=" & TblID
        Dim Reader As SQLite.SQLiteDataReader
        Dim icolumn As Integer
        RecordNumber = GetRecordNumber("BldH", Condition)
        If RecordNumber < 1 Then Return 0

        ReDim BldHx(RecordNumber)
        For i = 1 To RecordNumber
            BldHx(i) = New FileFormat.BldHxStructure
        Next
        Query = "Select * FROM BldH" & Condition

        Try
            _command.CommandText = Query
            Reader = _command.ExecuteReader()
            RecordNumber = 1
            Do
                Reader.Read()
                If Reader.HasRows = False Then
                    Exit Do
                End If
                For icolumn = 0 To Reader.FieldCount - 1
                    If Not Reader.IsDBNull(icolumn) Then
                        Select Case Reader.GetName(icolumn)
                            Case "KEI"
                                BldHx(RecordNumber).KEI = Reader("KEI")
                            Case "HH"
                                BldHx(RecordNumber).HH = Reader("HH")
                            Case "BB"
                                BldHx(RecordNumber).BB = Reader("BB")
                            Case "TW"
                                BldHx(RecordNumber).TW = Reader("TW")
                            Case "TF"
                                BldHx(RecordNumber).TF = Reader("TF")
                            Case "MM"
                                BldHx(RecordNumber).MM = Reader("MM")
                        End Select
                    End If
                Next
                RecordNumber += 1
            Loop
            If RecordNumber < 2 Then ErrorCode = 10000
            Reader.Close()
        Catch ex As SQLite.SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        Return ErrorCode


    End Function

    ''' <summary>
    ''' Loads every row of the chosen control table, then loads each row's RolC records into that
    ''' element's TblRolC through LoadRolCxRecords. On any non-zero code the whole output is
    ''' replaced by the defaults from DefaultDataSet.SetDefaultRolC, which are fetched before any
    ''' database work.
    ''' </summary>
    Public Function ReadRolCCtrl(ByRef RolCCtrl() As FileFormat.RolCCtrlxStructure, ByVal SystemFlag As Boolean) As Integer
        Dim ErrorCode As Integer
        Dim Query As String
        Dim Reader As SQLite.SQLiteDataReader
        Dim TableName As String
        Dim DefaultRolCCtrl() As FileFormat.RolCCtrlxStructure = DefaultDataSet.SetDefaultRolC()
        Dim i As Integer
        Dim icolumn As Integer
        ReDim RolCCtrl(0)
        If SystemFlag Then
            TableName = "TblRolCCtrl"
        Else
            TableName = "RolCCtrl"
        End If
        ' System tables belong to a separate database file. With SystemFlag set and DBname empty
        ' or lacking ".sirSys", DBname is switched to BasicTool.TableFile before the connection
        ' opens.
        If SystemFlag AndAlso (DBname = "" OrElse Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        ' With AutoAccess each public call manages its own connection, and every return path below
        ' closes it again.
        If AutoAccess Then Open()

        Dim RecordNumber As Integer = GetRecordNumber(TableName, "")
        ' An empty control table counts as success: RolCCtrl comes back holding only slot 0, and
        ' no defaults are substituted.
        If RecordNumber < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ReDim RolCCtrl(RecordNumber)
        For i = 1 To RecordNumber
            RolCCtrl(i) = New FileFormat.RolCCtrlxStructure
        Next
        Query = "Select * FROM " & TableName

        Try
            _command.CommandText = Query
            Reader = _command.ExecuteReader()
            ' Unlike the private loaders, this counter starts at 0 and is raised before filling,
            ' so after N rows it equals N exactly. The loop at 342 relies on that.
            RecordNumber = 0
            Do
                Reader.Read()
                If Reader.HasRows = False Then
                    Exit Do
                End If
                RecordNumber += 1
                For icolumn = 0 To Reader.FieldCount - 1
                    If Not Reader.IsDBNull(icolumn) Then
                        Select Case Reader.GetName(icolumn)
                            Case "TblID"
                                RolCCtrl(RecordNumber).TblID = Reader("TblID")
                            Case "TableName"
                                RolCCtrl(RecordNumber).TableName = Reader("TableName")
                            Case "UseFlag"
                                RolCCtrl(RecordNumber).UseFlag = Reader("UseFlag")
                        End Select
                    End If
                Next
            Loop
            Reader.Close()
            If RecordNumber = 0 Then
                ErrorCode = 10000
            Else
                ErrorCode = 0
                ' Each control row's TblID selects its own RolC rows. ErrorCode is overwritten on
                ' every pass, so the value kept is the last table's load result.
                For i = 1 To RecordNumber
                    ErrorCode = LoadRolCxRecords(RolCCtrl(i).TblID, RolCCtrl(i).TblRolC, SystemFlag)
                Next
            End If
        Catch ex As SQLite.SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        ' The defaults replace the entire array, including tables that loaded fine. Clearing
        ' _succeeded lets callers detect the fallback beyond the returned code.
        If ErrorCode <> 0 Then
            RolCCtrl = DefaultRolCCtrl
            _succeeded = False
        End If
        If AutoAccess Then Close()
        Return ErrorCode

    End Function

    ''' <summary>
    ''' Creates the control and RolC tables if absent, then writes each control element and its RolC
    ''' rows. The stored TblID is the array position i, not RolCCtrl(i).TblID, and the same i keys
    ''' the element's RolC rows. Three elements are therefore always stored as TblIDs 1, 2 and 3,
    ''' whatever their TblID fields held.
    ''' </summary>
    Public Function WriteRolCCtrl(ByRef RolCCtrl() As FileFormat.RolCCtrlxStructure, ByVal SystemFlag As Boolean) As Integer
        Dim ErrorCode As Integer = 0
        Dim Query As String, TableName As String
        Dim i As Integer
        If SystemFlag Then
            TableName = "TblRolCCtrl"
        Else
            TableName = "RolCCtrl"
        End If
        If SystemFlag AndAlso (DBname = "" OrElse Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess Then Open()
        Call CreateRolCCtrlTable(SystemFlag)
        Call CreateRolCTable(SystemFlag)
        ' Empty input returns 0 after the tables exist, and it skips WriteSystemInfo.
        If RolCCtrl Is Nothing OrElse UBound(RolCCtrl) < 1 Then
            If AutoAccess Then Close()
            Return ErrorCode
        End If

        Query = "INSERT INTO " & TableName & "("
        Query += "TblID" & ","
        Query += "TableName" & ","
        Query += "UseFlag)"
        Query += " VALUES (  "
        Query += "@TblID" & ","
        Query += "@TableName" & ","
        Query += "@UseFlag)"

        Try
            For i = 1 To UBound(RolCCtrl)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.[String]).Value = RolCCtrl(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.[String]).Value = RolCCtrl(i).UseFlag
                _command.CommandText = Query
                ErrorCode = _command.ExecuteNonQuery
                If ErrorCode > 0 Then ErrorCode = 0
                ' The control insert's code is replaced by the result of InsertRolCRows.
                ' InsertRolCRows returns its errors rather than throwing, so a failed RolC write
                ' does not stop the loop, and the final code reflects the last element.
                ErrorCode = InsertRolCRows(i, RolCCtrl(i).TblRolC, SystemFlag)
            Next
        Catch ex As SQLite.SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        ' A non-zero code clears _succeeded but still falls through to closing and writing system
        ' info.
        If ErrorCode <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        ' WriteSystemInfo runs after the connection has been closed and whether or not the inserts
        ' succeeded.
        Call WriteSystemInfo(SystemFlag)
        Return ErrorCode

    End Function

    ''' <summary>
    ''' Returns only the RolC rows of the first control row whose UseFlag is "1", using the same
    ''' system/user table choice and DBname switch as ReadRolCCtrl. No defaults are substituted on
    ''' failure here; only _succeeded is cleared.
    ''' </summary>
    Public Function ReadTblRolC(ByRef TblRolCData() As FileFormat.RolCxStructure, ByVal SystemFlag As Boolean) As Integer
        Dim Query As String
        Dim Reader As SQLite.SQLiteDataReader
        Dim ErrorCode As Integer
        Dim i As Integer
        Dim icolumn As Integer
        Dim RecordNumber As Integer
        Dim CtrlData() As FileFormat.RolCCtrlxStructure
        Dim TableName As String
        If SystemFlag Then
            TableName = "TblRolCCtrl"
        Else
            TableName = "RolCCtrl"
        End If
        ReDim TblRolCData(0)
        If SystemFlag AndAlso (DBname = "" OrElse Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess Then Open()

        RecordNumber = GetRecordNumber(TableName, "")
        If RecordNumber < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ReDim CtrlData(RecordNumber)
        For i = 1 To RecordNumber
            CtrlData(i) = New FileFormat.RolCCtrlxStructure
        Next
        Query = "Select * FROM " & TableName

        Try
            _command.CommandText = Query
            Reader = _command.ExecuteReader()
            ' Counting starts at 1, so after N rows RecordNumber is N+1. The check below and the
            ' loop bound of RecordNumber - 1 both follow from that.
            RecordNumber = 1
            Do
                Reader.Read()
                If Reader.HasRows = False Then
                    Exit Do
                End If
                For icolumn = 0 To Reader.FieldCount - 1
                    If Not Reader.IsDBNull(icolumn) Then
                        Select Case Reader.GetName(icolumn)
                            Case "TblID"
                                CtrlData(RecordNumber).TblID = Reader("TblID")
                            Case "TableName"
                                CtrlData(RecordNumber).TableName = Reader("TableName")
                            Case "UseFlag"
                                CtrlData(RecordNumber).UseFlag = Reader("UseFlag")
                        End Select
                    End If
                Next
                RecordNumber += 1
            Loop
            Reader.Close()
            If RecordNumber < 2 Then
                ErrorCode = 10000
            Else
                ErrorCode = 0
                ' Control rows are scanned in the order the reader returned them, and only the
                ' first match is loaded. If no row has UseFlag "1", ErrorCode stays 0 and
                ' TblRolCData keeps only slot 0.
                For i = 1 To RecordNumber - 1
                    If CtrlData(i).UseFlag = "1" Then
                        ErrorCode = LoadRolCxRecords(CtrlData(i).TblID, TblRolCData, SystemFlag)
                        Exit For
                    End If
                Next
            End If
        Catch ex As SQLite.SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try

        If ErrorCode <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        Return ErrorCode

    End Function

    ''' <summary>
    ''' The control table is keyed by TblID alone, with one row per stored RolC table holding a name
    ''' of up to 50 characters and a one-character UseFlag. ReadTblRolC compares that flag against
    ''' "1".
    ''' </summary>
    Private Function CreateRolCCtrlTable(ByVal SystemFlag As Boolean) As Boolean
        Dim Query As String
        CreateRolCCtrlTable = True
        Dim TableName As String
        If SystemFlag Then
            TableName = "TblRolCCtrl"
        Else
            TableName = "RolCCtrl"
        End If
        Query = "CREATE TABLE  If Not EXISTS " & TableName & "( "
        Query += "TblID" & " Integer(4) Primary Key,"
        Query += "TableName" & " TEXT(50) ,"
        Query += "UseFlag" & " TEXT(1) )"
        Try
            _command.CommandText = Query
            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable(TableName)
            End If

        Catch ex As Exception
            CreateRolCCtrlTable = False
        End Try

    End Function

    ''' <summary>
    ''' RolC rows use the same (TblID, ID) composite key as BldH, with six REAL columns and an
    ''' integer MM. The table name is chosen by SystemFlag in the same way as the control table.
    ''' </summary>
    Private Function CreateRolCTable(ByVal SystemFlag As Boolean) As Boolean
        Dim Query As String
        CreateRolCTable = True
        Dim TableName As String
        If SystemFlag Then
            TableName = "TblRolC"
        Else
            TableName = "RolC"
        End If
        Query = "CREATE TABLE  If Not EXISTS " & TableName & "( "
        Query += "TblID" & " Integer(4),"
        Query += "ID" & " Integer(4),"
        Query += "KEI" & " TEXT(2) ,"
        Query += "AA" & " REAL ,"
        Query += "BB" & " REAL ,"
        Query += "T1" & " REAL ,"
        Query += "T2" & " REAL ,"
        Query += "R1" & " REAL ,"
        Query += "R2" & " REAL ,"
        Query += "MM" & " Integer(3) ,"
        Query += "Primary Key(TblID,ID))"
        Try
            _command.CommandText = Query
            If _command.ExecuteNonQuery < 0 Then
                Call ClearTable(TableName)
            End If

        Catch ex As Exception
            CreateRolCTable = False
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as InsertBldHRows, with the table chosen by SystemFlag. ID is the array
    ''' position, so the rows stored for one TblID are numbered 1 to UBound(RolCx).
    ''' </summary>
    Private Function InsertRolCRows(ByVal TblID As Integer, ByVal RolCx() As FileFormat.RolCxStructure, ByVal SystemFlag As Boolean) As Integer
        Dim ErrorCode As Integer = 0
        Dim Query As String, TableName As String
        Dim i As Integer
        If SystemFlag Then
            TableName = "TblRolC"
        Else
            TableName = "RolC"
        End If
        ' Nothing, or only slot 0, returns 0 with no insert. That lets WriteRolCCtrl pass control
        ' elements that have no RolC rows.
        If RolCx Is Nothing OrElse UBound(RolCx) < 1 Then
            Return ErrorCode
        End If

        Query = "INSERT INTO " & TableName & "("
        Query += "TblID" & ","
        Query += "ID" & ","
        Query += "KEI" & ","
        Query += "AA" & ","
        Query += "BB" & ","
        Query += "T1" & ","
        Query += "T2" & ","
        Query += "R1" & ","
        Query += "R2" & ","
        Query += "MM)"
        Query += " VALUES (  "
        Query += "@TblID" & ","
        Query += "@ID" & ","
        Query += "@KEI" & ","
        Query += "@AA" & ","
        Query += "@BB" & ","
        Query += "@T1" & ","
        Query += "@T2" & ","
        Query += "@R1" & ","
        Query += "@R2" & ","
        Query += "@MM)"

        Try
            For i = 1 To UBound(RolCx)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@KEI", DbType.[String]).Value = RolCx(i).KEI
                _command.Parameters.Add("@AA", DbType.Double).Value = RolCx(i).AA
                _command.Parameters.Add("@BB", DbType.Double).Value = RolCx(i).BB
                _command.Parameters.Add("@T1", DbType.Double).Value = RolCx(i).T1
                _command.Parameters.Add("@T2", DbType.Double).Value = RolCx(i).T2
                _command.Parameters.Add("@R1", DbType.Double).Value = RolCx(i).R1
                _command.Parameters.Add("@R2", DbType.Double).Value = RolCx(i).R2
                _command.Parameters.Add("@MM", DbType.Int16).Value = RolCx(i).MM
                _command.CommandText = Query
                ErrorCode = _command.ExecuteNonQuery
                ' Positive affected-row counts become 0 for success. A SQLite exception ends the
                ' loop and returns its error code, and any other exception returns 10000 with
                ' _lastErrorMessage set.
                If ErrorCode > 0 Then ErrorCode = 0
            Next
        Catch ex As SQLite.SQLiteException
            ErrorCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        End Try
        Return ErrorCode

    End Function

End Class
End Namespace
