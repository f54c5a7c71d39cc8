' Loads and stores material Fc tables in SQLite for the Database class. Two pairs of tables are
' used: a control table listing table ids with a name and a use flag, and a value table holding
' one row per table id and Buzai number. The All readers copy every control row into a 1-based
' array and then fill each entry's MateFC through a two-argument read overload, while the
' single-structure readers load only the first control row whose UseFlag is "1". WriteMateFcAll
' creates the MateFc tables if they are absent, then inserts each control row followed by its
' value rows through InsertMateFcRows and InsertFcRow. Every public method here opens and closes
' the connection itself when AutoAccess is True, and all of them share the one _command object, so
' its CommandText and Parameters are replaced on each use.
Imports System.Data.SQLite
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class Database

#Region "MateFcCtrl"
    ''' <summary>
    ''' TblMateFc
    ''' </summary>
    Public Function ReadTblMateFcAll(ByRef TblMateFcCtrlData() As MateFcCtrlxStructure) As Integer
        ' The Tbl tables are read from a .sirSys file. When DBname is empty or does not contain
        ' .sirSys, it is switched to BasicTool.TableFile before opening, and because DBname is an
        ' instance member the switch stays in effect for later calls.
        If DBname = "" OrElse (DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If

        ' With AutoAccess the method opens the connection for its own duration, and each exit path
        ' below closes it again, including the early return and the exception paths.
        If (AutoAccess = True) Then
            Open()
        End If

        ' Resets the output to a single slot at index 0 with no filled entries, which is what the
        ' caller gets back when the control table is empty.
        ReDim TblMateFcCtrlData(0)

        Dim maxn As Integer = 0
        Dim Sql As String
        Dim ErorNum As Integer

        ' GetRecordNumber sizes the array. A count below one returns 0, which means success, with
        ' the array left at its single empty slot.
        maxn = GetRecordNumber("TblMateFcCtrl", "")
        If maxn < 1 Then
            If (AutoAccess = True) Then
                Close()
            End If
            ReadTblMateFcAll = 0
            Exit Function
        End If
        ' Index 0 stays unused and entries run from 1 to maxn. For example, a table of 3 rows
        ' gives indices 0 to 3, with 1 to 3 filled.
        ReDim TblMateFcCtrlData(maxn)

        Dim mc As Integer
        For mc = 1 To maxn
            TblMateFcCtrlData(mc) = New MateFcCtrlxStructure
        Next

        Dim reader As SQLiteDataReader

        Sql = "Select * FROM TblMateFcCtrl"

        Try
            _command.CommandText = Sql
            reader = _command.ExecuteReader
            ' maxn is reused as the 1-based row cursor. After the loop it is one past the last
            ' filled index, so 3 rows leave it at 4.
            maxn = 1
            Do
                reader.Read()
                If Not reader.HasRows Then
                    Exit Do
                End If
                ' Columns are matched by name, so their order in the table does not matter and any
                ' other column is ignored. NULL columns keep the values of the freshly created
                ' structure.
                For mc = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(mc) = False Then
                        Select Case reader.GetName(mc)
                            Case "TblID"
                                TblMateFcCtrlData(maxn).TblID = CType(reader.Item("TblID"), Integer)
                            Case "TableName"
                                TblMateFcCtrlData(maxn).TableName = CType(reader.Item("TableName"), String)

                            Case "UseFlag"
                                TblMateFcCtrlData(maxn).UseFlag = CType(reader.Item("UseFlag"), String)
                        End Select
                    End If
                Next

                maxn = maxn + 1
            Loop
            reader.Close()

            ' A cursor still at 1 means no row was copied even though GetRecordNumber counted
            ' some, and that case is reported as 10000.
            If maxn < 2 Then
                ErorNum = 10000
            Else
                ErorNum = 0
                ' Each control row's values are loaded into its own MateFC by TblID. ErorNum is
                ' overwritten on each pass, so the returned code is that of the last table read.
                For mc = 1 To maxn - 1
                    ErorNum = ReadTblMateFc(TblMateFcCtrlData(mc).TblID, TblMateFcCtrlData(mc).MateFC)
                Next
            End If

        Catch ex1 As SQLiteException
            ' A SQLite error returns its ErrorCode without recording a message. Any other
            ' exception stores its message in _lastErrorMessage and returns 10000.
            ErorNum = ex1.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErorNum = 10000
        End Try

        ' This method only clears _succeeded on a non-zero code and never sets it back to True.
        If ErorNum <> 0 Then
            _succeeded = False
        End If
        If (AutoAccess = True) Then
            Close()
        End If
        ReadTblMateFcAll = ErorNum
    End Function
    ''' <summary>
    ''' 读取默认的
    ''' </summary>
    Public Function ReadTblMateFc(ByRef TblMateFcData As MATESTDxStructure) As Integer
        ' Loads only the active table. It uses the same DBname fallback and the same control-row
        ' read as ReadTblMateFcAll, but reads into a local array, then passes the first row
        ' flagged "1" to the two-argument ReadTblMateFc.
        If DBname = "" OrElse (DBname.Contains(".sirSys") = False) Then
            DBname = BasicTool.TableFile
        End If

        If (AutoAccess = True) Then
            Open()
        End If

        ' The output is replaced with a new structure up front, so an empty control table or a
        ' missing flag hands back an empty structure rather than the caller's earlier data.
        TblMateFcData = New MATESTDxStructure

        Dim maxn As Integer = 0
        Dim Sql As String
        Dim ErorNum As Integer

        maxn = GetRecordNumber("TblMateFcCtrl", "")
        If maxn < 1 Then
            If (AutoAccess = True) Then
                Close()
            End If
            ReadTblMateFc = 0
            Exit Function
        End If
        Dim mc As Integer
        ' Local copy of the control rows, used at indices 1 to maxn just as in ReadTblMateFcAll.
        Dim TblMateFcCtrlData(maxn) As MateFcCtrlxStructure
        For mc = 1 To maxn
            TblMateFcCtrlData(mc) = New MateFcCtrlxStructure
        Next

        Dim reader As SQLiteDataReader

        Sql = "Select * FROM TblMateFcCtrl"

        Try
            _command.CommandText = Sql
            reader = _command.ExecuteReader
            maxn = 1
            Do
                reader.Read()
                If Not reader.HasRows Then
                    Exit Do
                End If
                For mc = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(mc) = False Then
                        Select Case reader.GetName(mc)
                            Case "TblID"
                                TblMateFcCtrlData(maxn).TblID = CType(reader.Item("TblID"), Integer)
                            Case "TableName"
                                TblMateFcCtrlData(maxn).TableName = CType(reader.Item("TableName"), String)

                            Case "UseFlag"
                                TblMateFcCtrlData(maxn).UseFlag = CType(reader.Item("UseFlag"), String)
                        End Select
                    End If
                Next

                maxn = maxn + 1
            Loop
            reader.Close()

            If maxn < 2 Then
                ErorNum = 10000
            Else
                ErorNum = 0
                For mc = 1 To maxn - 1
                    ' UseFlag is compared as the text "1", and only the first match is loaded. For
                    ' example, flags "0", "1", "1" load the second row's TblID and ignore the
                    ' third. If no row is flagged, the method returns 0 with the empty structure.
                    If TblMateFcCtrlData(mc).UseFlag = "1" Then
                        ErorNum = ReadTblMateFc(TblMateFcCtrlData(mc).TblID, TblMateFcData)
                        Exit For
                    End If
                Next
            End If

        Catch ex1 As SQLiteException
            ' Error codes are mapped the same way as in ReadTblMateFcAll.
            ErorNum = ex1.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErorNum = 10000
        End Try

        If ErorNum <> 0 Then
            _succeeded = False
        End If
        If (AutoAccess = True) Then
            Close()
        End If
        ReadTblMateFc = ErorNum
    End Function
#End Region


#Region "MateFcCtrl"

    ''' <summary>
    ''' Appends control rows and their value rows to MateFcCtrl and MateFc. The tables are created
    ''' first, so even a Nothing or empty input leaves them in place. The Boolean results of the
    ''' create calls are not checked.
    ''' </summary>
    Public Function WriteMateFcAll(ByVal MateFcCtrlData() As MateFcCtrlxStructure) As Integer
        Dim ErorNum As Integer
        Dim Sql As String
        ErorNum = 0
        If AutoAccess = True Then
            Open()
        End If

        CreateMateFcCtrlTable()

        CreateMateFcTable()


        If MateFcCtrlData Is Nothing Then
            If (AutoAccess = True) Then
                Close()
            End If
            WriteMateFcAll = ErorNum
            Exit Function
        End If
        ' Entry 0 is never written, so an array holding only index 0 counts as empty and returns
        ' 0.
        If UBound(MateFcCtrlData) < 1 Then
            If (AutoAccess = True) Then
                Close()
            End If
            WriteMateFcAll = ErorNum
            Exit Function
        End If


        ' The same SQL text is reused for every row, and its parameter names must match those
        ' added in the loop.
        Sql = "INSERT INTO MateFcCtrl("
        Sql &= "TblID,"
        Sql &= "TableName,"

        Sql &= "UseFlag)"
        Sql &= " VALUES (  "
        Sql &= "@TblID,"
        Sql &= "@TableName,"

        Sql &= "@UseFlag)"

        Try
            Dim mc As Integer
            ' The stored TblID is the array position mc, not the entry's own TblID field, and the
            ' value rows are keyed by the same mc. For example, entries at indices 1 and 2 with
            ' TblID 7 and 9 are saved with ids 1 and 2.
            For mc = 1 To UBound(MateFcCtrlData)
                ' Parameters are cleared before each row because _command is shared with
                ' InsertFcRow, which adds its own four parameters.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = mc
                _command.Parameters.Add("@TableName", DbType.String).Value = MateFcCtrlData(mc).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = MateFcCtrlData(mc).UseFlag

                _command.CommandText = Sql
                ' TblID is the primary key, so rows with these ids must not already exist. A
                ' conflict raises a SQLiteException, which ends the loop and returns its
                ' ErrorCode.
                ErorNum = _command.ExecuteNonQuery()
                If ErorNum > 0 Then
                    ErorNum = 0
                End If
                ' The insert count is discarded, and ErorNum becomes the value-row result for this
                ' entry. InsertMateFcRows catches its own exceptions, so a non-zero code from one
                ' entry does not stop the loop, and the last entry's code is the one returned.
                ErorNum = InsertMateFcRows(mc, MateFcCtrlData(mc).MateFC)
            Next
        Catch ex1 As SQLiteException

            ErorNum = ex1.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErorNum = 10000
        End Try

        If ErorNum <> 0 Then
            _succeeded = False
        End If

        ' The connection is closed before UpdateJobInfo runs, and UpdateJobInfo is called only
        ' when ErorNum is 0.
        If (AutoAccess = True) Then
            Close()
        End If

        If ErorNum = 0 Then
            UpdateJobInfo()
        End If

        WriteMateFcAll = ErorNum
    End Function

    ''' <summary>
    ''' Follows the same steps as ReadTblMateFcAll against MateFcCtrl, but without the DBname
    ''' fallback, so it reads whatever database DBname currently names.
    ''' </summary>
    Public Function ReadMateFcAll(ByRef MateFcCtrlData() As MateFcCtrlxStructure) As Integer

        If (AutoAccess = True) Then
            Open()
        End If

        ReDim MateFcCtrlData(0)

        Dim maxn As Integer = 0
        Dim Sql As String
        Dim ErorNum As Integer

        ' An empty MateFcCtrl returns 0 with the array holding only index 0.
        maxn = GetRecordNumber("MateFcCtrl", "")
        If maxn < 1 Then
            If (AutoAccess = True) Then
                Close()
            End If
            ReadMateFcAll = 0
            Exit Function
        End If
        ReDim MateFcCtrlData(maxn)

        Dim mc As Integer
        For mc = 1 To maxn
            MateFcCtrlData(mc) = New MateFcCtrlxStructure
        Next

        Dim reader As SQLiteDataReader

        Sql = "Select * FROM MateFcCtrl"

        Try
            _command.CommandText = Sql
            reader = _command.ExecuteReader
            ' Rows are copied starting at index 1, and the cursor ends one past the last filled
            ' entry.
            maxn = 1
            Do
                reader.Read()
                If Not reader.HasRows Then
                    Exit Do
                End If
                For mc = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(mc) = False Then
                        Select Case reader.GetName(mc)
                            Case "TblID"
                                MateFcCtrlData(maxn).TblID = CType(reader.Item("TblID"), Integer)
                            Case "TableName"
                                MateFcCtrlData(maxn).TableName = CType(reader.Item("TableName"), String)

                            Case "UseFlag"
                                MateFcCtrlData(maxn).UseFlag = CType(reader.Item("UseFlag"), String)
                        End Select
                    End If
                Next

                maxn = maxn + 1
            Loop
            reader.Close()

            If maxn < 2 Then
                ErorNum = 10000
            Else
                ErorNum = 0
                For mc = 1 To maxn - 1
                    ' Each entry's MateFC is filled by the two-argument ReadMateFc. Earlier codes
                    ' are overwritten, so only the last call's code is returned unless an
                    ' exception intervenes.
                    ErorNum = ReadMateFc(MateFcCtrlData(mc).TblID, MateFcCtrlData(mc).MateFC)
                Next
            End If

        Catch ex1 As SQLiteException
            ErorNum = ex1.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErorNum = 10000
        End Try

        If ErorNum <> 0 Then
            _succeeded = False
        End If
        If (AutoAccess = True) Then
            Close()
        End If
        ReadMateFcAll = ErorNum
    End Function

    ''' <summary>
    ''' Returns the MateFc values of the first control row flagged "1", using the current DBname
    ''' with no fallback. No rows or no flagged row give 0 and an empty structure.
    ''' </summary>
    Public Function ReadMateFc(ByRef MateFcData As MATESTDxStructure) As Integer
        If (AutoAccess = True) Then
            Open()
        End If

        MateFcData = New MATESTDxStructure
        Dim maxn As Integer = 0
        Dim Sql As String
        Dim ErorNum As Integer
        Dim mc As Integer
        ' Starts with one slot and is resized once the row count is known.
        Dim MateFcCtrlData(0) As MateFcCtrlxStructure

        maxn = GetRecordNumber("MateFcCtrl", "")
        If maxn < 1 Then
            If (AutoAccess = True) Then
                Close()
            End If
            ReadMateFc = 0
            Exit Function
        End If
        ReDim MateFcCtrlData(maxn)
        For mc = 1 To maxn
            MateFcCtrlData(mc) = New MateFcCtrlxStructure
        Next

        Dim reader As SQLiteDataReader

        Sql = "Select * FROM MateFcCtrl"

        Try
            _command.CommandText = Sql
            reader = _command.ExecuteReader
            maxn = 1
            Do
                reader.Read()
                If Not reader.HasRows Then
                    Exit Do
                End If
                For mc = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(mc) = False Then
                        Select Case reader.GetName(mc)
                            Case "TblID"
                                MateFcCtrlData(maxn).TblID = CType(reader.Item("TblID"), Integer)
                            Case "TableName"
                                MateFcCtrlData(maxn).TableName = CType(reader.Item("TableName"), String)

                            Case "UseFlag"
                                MateFcCtrlData(maxn).UseFlag = CType(reader.Item("UseFlag"), String)
                        End Select
                    End If
                Next

                maxn = maxn + 1
            Loop
            reader.Close()

            If maxn < 2 Then
                ErorNum = 10000
            Else
                ErorNum = 0
                For mc = 1 To maxn - 1
                    ' Only the first row whose UseFlag is the text "1" is loaded, and the loop
                    ' stops there. For example, flags "1", "1" load the first row only.
                    If MateFcCtrlData(mc).UseFlag = "1" Then
                        ErorNum = ReadMateFc(MateFcCtrlData(mc).TblID, MateFcData)
                        Exit For
                    End If

                Next
            End If

        Catch ex1 As SQLiteException
            ErorNum = ex1.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErorNum = 10000
        End Try

        If ErorNum <> 0 Then
            _succeeded = False
        End If
        If (AutoAccess = True) Then
            Close()
        End If
        ReadMateFc = ErorNum
    End Function


    ''' <summary>
    ''' Creates the control table only if it is absent, so existing rows are kept. TblID as the
    ''' primary key makes each table id unique.
    ''' </summary>
    Private Function CreateTblMateFcCtrlTable() As Boolean
        Dim Sql As String

        CreateTblMateFcCtrlTable = True

        ' SQLite treats sizes such as Integer(4) and TEXT(50) as part of the type name and does
        ' not enforce them as limits.
        Sql = "CREATE TABLE  If Not EXISTS TblMateFcCtrl( "
        Sql = Sql & "TblID Integer(4) Primary Key,"
        Sql = Sql & "TableName TEXT(50) ,"
        Sql = Sql & "UseFlag TEXT(1) )"

        Try
            _command.CommandText = Sql

            ' ClearTable is called with an empty name when ExecuteNonQuery returns a negative
            ' value; otherwise the result is ignored.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("")
            End If

        Catch ex As Exception
            ' Any failure returns False without setting _lastErrorMessage or _succeeded.
            CreateTblMateFcCtrlTable = False
        End Try

    End Function
    ''' <summary>
    ''' Same layout as TblMateFcCtrl, under the name MateFcCtrl that WriteMateFcAll and the MateFc
    ''' readers use.
    ''' </summary>
    Private Function CreateMateFcCtrlTable() As Boolean
        Dim Sql As String

        CreateMateFcCtrlTable = True

        Sql = "CREATE TABLE  If Not EXISTS MateFcCtrl( "
        Sql = Sql & "TblID Integer(4) Primary Key,"
        Sql = Sql & "TableName TEXT(50) ,"
        Sql = Sql & "UseFlag TEXT(1) )"

        Try
            _command.CommandText = Sql

            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("")
            End If

        Catch ex As Exception
            CreateMateFcCtrlTable = False
        End Try

    End Function

    Private Function CreateTblMateFcTable() As Boolean
        Dim Sql As String

        CreateTblMateFcTable = True

        ' The composite key (TblID, Buzai) allows one row per Buzai number under each table id. A
        ' second insert with the same pair raises a SQLiteException.
        Sql = "CREATE TABLE  If Not EXISTS TblMateFc( "
        Sql = Sql & "TblID Integer(4),"
        Sql = Sql & "Buzai Integer(2),"
        Sql = Sql & "FcShu TEXT(2) ,"
        Sql = Sql & "Fc REAL ,"
        Sql = Sql & "Primary Key(TblID,Buzai))"

        Try
            _command.CommandText = Sql

            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("")
            End If

        Catch ex As Exception
            CreateTblMateFcTable = False
        End Try

    End Function
    Private Function CreateMateFcTable() As Boolean
        Dim Sql As String

        CreateMateFcTable = True

        ' Same columns and key as TblMateFc, and this is the table that InsertMateFcRows writes
        ' to.
        Sql = "CREATE TABLE  If Not EXISTS MateFc( "
        Sql = Sql & "TblID Integer(4),"
        Sql = Sql & "Buzai Integer(2),"
        Sql = Sql & "FcShu TEXT(2) ,"
        Sql = Sql & "Fc REAL ,"
        Sql = Sql & "Primary Key(TblID,Buzai))"

        Try
            _command.CommandText = Sql

            If _command.ExecuteNonQuery() < 0 Then
                ' Unlike the other three create methods, this one passes the table name MateFc to
                ' ClearTable.
                ClearTable("MateFc")
            End If

        Catch ex As Exception
            CreateMateFcTable = False
        End Try

    End Function

    Private Function InsertFcRow(ByVal Sql As String, ByVal tID As Integer, ByVal bz As Integer, _
                                    ByVal FcShu As String, ByVal Fc As Double) As Integer
        Dim ErorNum As Integer

        ' Clearing first removes parameters left from the previous row or from WriteMateFcAll's
        ' control-row insert.
        _command.Parameters.Clear()
        _command.Parameters.Add("@TblID", DbType.Int16).Value = tID
        _command.Parameters.Add("@Buzai", DbType.Int16).Value = bz
        _command.Parameters.Add("@FcShu", DbType.String).Value = FcShu
        _command.Parameters.Add("@Fc", DbType.Double).Value = Fc
        _command.CommandText = Sql
        ' Maps the row count to a code: 1 or more becomes 0 (success), 0 becomes 10000, and a
        ' negative count is returned unchanged.
        ErorNum = _command.ExecuteNonQuery()
        If ErorNum > 0 Then
            ErorNum = 0
        ElseIf ErorNum = 0 Then
            ErorNum = 10000
        End If
        InsertFcRow = ErorNum
    End Function

    ''' <summary>
    ''' Stores one FcShu/Fc pair in the grade slot chosen by Buzai. Numbers 1 to 19 map to Grade01
    ''' through Grade19 and 20 maps to VOID, the same numbering the insert methods write. For
    ''' example, Buzai 12 sets Grade12. Any other number changes nothing, and the result is always
    ''' 0.
    ''' </summary>
    Private Function SetFcValue(ByRef MateFcData As MATESTDxStructure, ByVal Buzai As Integer, _
    ByVal FcShu As String, ByVal Fc As Double) As Integer
        Dim ErorNum As Integer = 0
        Select Case Buzai
            Case 1
                MateFcData.Grade01.FcShu = FcShu
                MateFcData.Grade01.Fc = Fc
            Case 2
                MateFcData.Grade02.FcShu = FcShu
                MateFcData.Grade02.Fc = Fc
            Case 3
                MateFcData.Grade03.FcShu = FcShu
                MateFcData.Grade03.Fc = Fc
            Case 4
                MateFcData.Grade04.FcShu = FcShu
                MateFcData.Grade04.Fc = Fc
            Case 5
                MateFcData.Grade05.FcShu = FcShu
                MateFcData.Grade05.Fc = Fc
            Case 6
                MateFcData.Grade06.FcShu = FcShu
                MateFcData.Grade06.Fc = Fc
            Case 7
                MateFcData.Grade07.FcShu = FcShu
                MateFcData.Grade07.Fc = Fc
            Case 8
                MateFcData.Grade08.FcShu = FcShu
                MateFcData.Grade08.Fc = Fc
            Case 9
                MateFcData.Grade09.FcShu = FcShu
                MateFcData.Grade09.Fc = Fc
            Case 10
                MateFcData.Grade10.FcShu = FcShu
                MateFcData.Grade10.Fc = Fc
            Case 11
                MateFcData.Grade11.FcShu = FcShu
                MateFcData.Grade11.Fc = Fc
            Case 12
                MateFcData.Grade12.FcShu = FcShu
                MateFcData.Grade12.Fc = Fc
            Case 13
                MateFcData.Grade13.FcShu = FcShu
                MateFcData.Grade13.Fc = Fc
            Case 14
                MateFcData.Grade14.FcShu = FcShu
                MateFcData.Grade14.Fc = Fc
            Case 15
                MateFcData.Grade15.FcShu = FcShu
                MateFcData.Grade15.Fc = Fc
            Case 16
                MateFcData.Grade16.FcShu = FcShu
                MateFcData.Grade16.Fc = Fc
            Case 17
                MateFcData.Grade17.FcShu = FcShu
                MateFcData.Grade17.Fc = Fc
            Case 18
                MateFcData.Grade18.FcShu = FcShu
                MateFcData.Grade18.Fc = Fc
            Case 19
                MateFcData.Grade19.FcShu = FcShu
                MateFcData.Grade19.Fc = Fc
            Case 20
                MateFcData.VOID.FcShu = FcShu
                MateFcData.VOID.Fc = Fc

        End Select
        SetFcValue = ErorNum
    End Function

    ''' <summary>
    ''' Writes one TblMateFc row for each grade object that is not Nothing, using the grade number
    ''' as Buzai and 20 for VOID. A Nothing structure writes nothing and returns 0.
    ''' </summary>
    Private Function InsertTblMateFcRows(ByVal tID As Integer, ByVal MateFcData As MATESTDxStructure) As Integer
        Dim ErorNum As Integer
        Dim Sql As String

        ErorNum = 0

        If MateFcData Is Nothing Then
            InsertTblMateFcRows = ErorNum
            Exit Function
        End If

        Sql = "INSERT INTO TblMateFc("
        Sql &= "TblID,"
        Sql &= "Buzai,"
        Sql &= "FcShu,"
        Sql &= "Fc)"
        Sql &= " VALUES (  "
        Sql &= "@TblID,"
        Sql &= "@Buzai,"
        Sql &= "@FcShu,"
        Sql &= "@Fc)"

        Try
            ' "Is Nothing = False" evaluates as (Is Nothing) = False, so a row is written only
            ' when the grade exists. ErorNum is overwritten by each insert, so it reports the last
            ' row written.
            If MateFcData.Grade01 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 1, MateFcData.Grade01.FcShu, MateFcData.Grade01.Fc)
            End If
            If MateFcData.Grade02 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 2, MateFcData.Grade02.FcShu, MateFcData.Grade02.Fc)
            End If
            If MateFcData.Grade03 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 3, MateFcData.Grade03.FcShu, MateFcData.Grade03.Fc)
            End If
            If MateFcData.Grade04 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 4, MateFcData.Grade04.FcShu, MateFcData.Grade04.Fc)
            End If
            If MateFcData.Grade05 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 5, MateFcData.Grade05.FcShu, MateFcData.Grade05.Fc)
            End If
            If MateFcData.Grade06 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 6, MateFcData.Grade06.FcShu, MateFcData.Grade06.Fc)
            End If
            If MateFcData.Grade07 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 7, MateFcData.Grade07.FcShu, MateFcData.Grade07.Fc)
            End If

            If MateFcData.Grade08 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 8, MateFcData.Grade08.FcShu, MateFcData.Grade08.Fc)
            End If
            If MateFcData.Grade09 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 9, MateFcData.Grade09.FcShu, MateFcData.Grade09.Fc)
            End If
            If MateFcData.Grade10 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 10, MateFcData.Grade10.FcShu, MateFcData.Grade10.Fc)
            End If
            If MateFcData.Grade11 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 11, MateFcData.Grade11.FcShu, MateFcData.Grade11.Fc)
            End If
            If MateFcData.Grade12 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 12, MateFcData.Grade12.FcShu, MateFcData.Grade12.Fc)
            End If
            If MateFcData.Grade13 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 13, MateFcData.Grade13.FcShu, MateFcData.Grade13.Fc)
            End If
            If MateFcData.Grade14 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 14, MateFcData.Grade14.FcShu, MateFcData.Grade14.Fc)
            End If
            If MateFcData.Grade15 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 15, MateFcData.Grade15.FcShu, MateFcData.Grade15.Fc)
            End If
            If MateFcData.Grade16 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 16, MateFcData.Grade16.FcShu, MateFcData.Grade16.Fc)
            End If
            If MateFcData.Grade17 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 17, MateFcData.Grade17.FcShu, MateFcData.Grade17.Fc)
            End If
            If MateFcData.Grade18 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 18, MateFcData.Grade18.FcShu, MateFcData.Grade18.Fc)
            End If
            If MateFcData.Grade19 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 19, MateFcData.Grade19.FcShu, MateFcData.Grade19.Fc)
            End If
            ' VOID is stored under Buzai 20, which SetFcValue maps back to VOID.
            If MateFcData.VOID Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 20, MateFcData.VOID.FcShu, MateFcData.VOID.Fc)
            End If
        Catch ex1 As SQLiteException

            ' An exception skips the remaining grades. Rows already inserted are not removed here,
            ' since no transaction is opened.
            ErorNum = ex1.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErorNum = 10000
        End Try

        InsertTblMateFcRows = ErorNum
    End Function

    ''' <summary>
    ''' Same as InsertTblMateFcRows but writes into MateFc. WriteMateFcAll passes the array position
    ''' as tID, so these rows line up with the control row it has just inserted.
    ''' </summary>
    Private Function InsertMateFcRows(ByVal tID As Integer, ByVal MateFcData As MATESTDxStructure) As Integer
        Dim ErorNum As Integer
        Dim Sql As String

        ErorNum = 0

        If MateFcData Is Nothing Then
            InsertMateFcRows = ErorNum
            Exit Function
        End If

        Sql = "INSERT INTO MateFc("
        Sql &= "TblID,"
        Sql &= "Buzai,"
        Sql &= "FcShu,"
        Sql &= "Fc)"
        Sql &= " VALUES (  "
        Sql &= "@TblID,"
        Sql &= "@Buzai,"
        Sql &= "@FcShu,"
        Sql &= "@Fc)"

        Try
            ' Grades that are Nothing are skipped, so the stored rows cover only the grades
            ' present, each under its own Buzai number.
            If MateFcData.Grade01 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 1, MateFcData.Grade01.FcShu, MateFcData.Grade01.Fc)
            End If
            If MateFcData.Grade02 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 2, MateFcData.Grade02.FcShu, MateFcData.Grade02.Fc)
            End If
            If MateFcData.Grade03 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 3, MateFcData.Grade03.FcShu, MateFcData.Grade03.Fc)
            End If
            If MateFcData.Grade04 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 4, MateFcData.Grade04.FcShu, MateFcData.Grade04.Fc)
            End If
            If MateFcData.Grade05 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 5, MateFcData.Grade05.FcShu, MateFcData.Grade05.Fc)
            End If
            If MateFcData.Grade06 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 6, MateFcData.Grade06.FcShu, MateFcData.Grade06.Fc)
            End If
            If MateFcData.Grade07 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 7, MateFcData.Grade07.FcShu, MateFcData.Grade07.Fc)
            End If

            If MateFcData.Grade08 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 8, MateFcData.Grade08.FcShu, MateFcData.Grade08.Fc)
            End If
            If MateFcData.Grade09 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 9, MateFcData.Grade09.FcShu, MateFcData.Grade09.Fc)
            End If
            If MateFcData.Grade10 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 10, MateFcData.Grade10.FcShu, MateFcData.Grade10.Fc)
            End If
            If MateFcData.Grade11 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 11, MateFcData.Grade11.FcShu, MateFcData.Grade11.Fc)
            End If
            If MateFcData.Grade12 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 12, MateFcData.Grade12.FcShu, MateFcData.Grade12.Fc)
            End If
            If MateFcData.Grade13 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 13, MateFcData.Grade13.FcShu, MateFcData.Grade13.Fc)
            End If
            If MateFcData.Grade14 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 14, MateFcData.Grade14.FcShu, MateFcData.Grade14.Fc)
            End If
            If MateFcData.Grade15 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 15, MateFcData.Grade15.FcShu, MateFcData.Grade15.Fc)
            End If
            If MateFcData.Grade16 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 16, MateFcData.Grade16.FcShu, MateFcData.Grade16.Fc)
            End If
            If MateFcData.Grade17 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 17, MateFcData.Grade17.FcShu, MateFcData.Grade17.Fc)
            End If
            If MateFcData.Grade18 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 18, MateFcData.Grade18.FcShu, MateFcData.Grade18.Fc)
            End If
            If MateFcData.Grade19 Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 19, MateFcData.Grade19.FcShu, MateFcData.Grade19.Fc)
            End If
            ' VOID takes Buzai 20, after the nineteen numbered grades.
            If MateFcData.VOID Is Nothing = False Then
                ErorNum = InsertFcRow(Sql, tID, 20, MateFcData.VOID.FcShu, MateFcData.VOID.Fc)
            End If
        Catch ex1 As SQLiteException

            ' A SQLite error stops the remaining grades and returns its ErrorCode. Other
            ' exceptions record their message and return 10000, which WriteMateFcAll then carries
            ' as this entry's result.
            ErorNum = ex1.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErorNum = 10000
        End Try

        InsertMateFcRows = ErorNum
    End Function
#End Region

End Class
End Namespace
