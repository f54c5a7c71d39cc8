' Reads and writes RolL table sets held in SQLite, where a control table lists each numbered table
' with a name and a UseFlag and a detail table holds the rows of every numbered table, keyed by
' TblID and row position. Each method uses the Tbl-prefixed table names when SystemFlag is True
' and the plain names otherwise, and the public methods open and close the connection themselves
' when AutoAccess is True. The readers size 1-based arrays from GetRecordNumber and then fill them
' by column name, while WriteRolLCtrl clears both tables before inserting rows renumbered from 1.
' Failures return either an SQLite error code or 10000, and the public methods also clear
' _succeeded.
Imports SCLib
Imports Microsoft.VisualBasic.FileIO
Imports System.IO.Compression
Imports System.Security.AccessControl
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports SCLib4

Namespace GarroLor
Partial Public Class Database
#Region "RolL"

    ''' <summary>
    ''' Fills RolCData with the RolC (or TblRolC) rows whose TblID equals ID, one element per row
    ''' from index 1, in the order the SELECT returns them. Index 0 is left empty. It returns 0 when
    ''' no row matches and leaves RolCData untouched in that case. It returns 10000 when the count
    ''' was positive but no row was read, or when a non-SQLite error occurs. It never calls Open, so
    ''' the connection must already be open.
    ''' </summary>
    Private Function LoadRolCxRecords(ID As Integer, ByRef RolCData() As FileFormat.RolCxStructure, SystemFlag As Boolean) As Integer
        Dim ErrCode As Integer
        Dim i, j As Integer
        Dim Msg As String, SearchData As String
        Dim dr As SQLiteDataReader
        Dim No As Integer
        Dim BufTblName As String

        ErrCode = 0
        If SystemFlag = True Then
            BufTblName = "TblRolC"
        Else
            BufTblName = "RolC"
        End If
        SearchData = " WHERE TblID=" & ID
        Msg = "Select * FROM " & BufTblName & SearchData
        ' The count sizes the array before the query runs, so it must use the same WHERE text as
        ' the SELECT. If more rows come back than were counted, the write past the last slot
        ' throws and ends in the general catch.
        No = GetRecordNumber(BufTblName, SearchData)
        If No < 1 Then
            Return 0
        End If
        ' ReDim to No gives slots 0 to No, but only 1 to No are filled, so callers index from 1.
        ReDim RolCData(No)
        For i = 1 To No
            RolCData(i) = New FileFormat.RolCxStructure
        Next
        Try
            _command.CommandText = Msg
            dr = _command.ExecuteReader
            i = 1
            Do
                dr.Read()
                ' The result of Read is not tested, so the loop ends only when HasRows reports
                ' false.
                If Not dr.HasRows Then Exit Do
                For j = 0 To dr.FieldCount - 1
                    ' NULL columns are skipped, so those fields keep the values set by New.
                    ' Columns not named below, such as TblID, are ignored.
                    If Not dr.IsDBNull(j) Then
                        Select Case dr.GetName(j)
                            Case "KEI"
                                RolCData(i).KEI = CType(dr("KEI"), String)
                            Case "AA"
                                RolCData(i).AA = CType(dr("AA"), Double)
                            Case "BB"
                                RolCData(i).BB = CType(dr("BB"), Double)
                            Case "T1"
                                RolCData(i).T1 = CType(dr("T1"), Double)
                            Case "T2"
                                RolCData(i).T2 = CType(dr("T2"), Double)
                            Case "R1"
                                RolCData(i).R1 = CType(dr("R1"), Double)
                            Case "R2"
                                RolCData(i).R2 = CType(dr("R2"), Double)
                            Case "MM"
                                RolCData(i).MM = CType(dr("MM"), Integer)
                        End Select
                    End If
                Next
                i += 1
            Loop
            ' i starts at 1 and rises once per row, so i < 2 means no row was read. For example,
            ' three rows leave i at 4 and ErrCode at 0, while no rows leave i at 1 and ErrCode at
            ' 10000.
            If i < 2 Then
                ErrCode = 10000
            End If
            dr.Close()
        Catch ex As SQLiteException
            ' An SQLite failure returns its own code and does not set _lastErrorMessage; only
            ' other exceptions record their message.
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        Return ErrCode
    End Function

    ''' <summary>
    ''' Loads every control row into RolLCtrl from index 1, then loads the matching detail rows into
    ''' each element's TblRolL, stopping at the first failed load. Any nonzero result replaces the
    ''' whole array with the default set and clears _succeeded. An empty control table instead
    ''' returns 0 with only the unused slot 0.
    ''' </summary>
    Public Function ReadRolLCtrl(ByRef RolLCtrl() As FileFormat.RolLCtrlxStructure, SystemFlag As Boolean) As Integer
        Dim ErrCode As Integer
        Dim Msg As String
        Dim dr As SQLiteDataReader
        Dim BufTblName As String
        ' The defaults are built before any read so that they can replace RolLCtrl on failure.
        Dim DefaultRolLCtrl() As FileFormat.RolLCtrlxStructure = DefaultDataSet.SetDefaultRolL()
        Dim No, i, j As Integer

        ReDim RolLCtrl(0)
        If SystemFlag = True Then
            BufTblName = "TblRolLCtrl"
        Else
            BufTblName = "RolLCtrl"
        End If
        ' With SystemFlag set, a DBname that is empty or lacks .sirSys is replaced by
        ' BasicTool.TableFile before Open is called.
        If SystemFlag = True AndAlso (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess = True Then
            Open()
        End If
        No = GetRecordNumber(BufTblName, "")
        If No < 1 Then
            ' Each early return closes the connection itself when AutoAccess opened it, matching
            ' the Close at the end.
            If AutoAccess = True Then Close()
            Return 0
        End If
        ReDim RolLCtrl(No)
        For i = 1 To No
            RolLCtrl(i) = New FileFormat.RolLCtrlxStructure
        Next
        Msg = "Select * FROM " & BufTblName
        Try
            _command.CommandText = Msg
            dr = _command.ExecuteReader
            ' No is reused as the count of rows actually read. It starts at 0 and is raised before
            ' each row is filled, so the n-th row lands in slot n.
            No = 0
            Do
                dr.Read()
                If Not dr.HasRows Then Exit Do
                No += 1
                For j = 0 To dr.FieldCount - 1
                    If Not dr.IsDBNull(j) Then
                        Select Case dr.GetName(j)
                            Case "TblID"
                                RolLCtrl(No).TblID = CType(dr("TblID"), Integer)
                            Case "TableName"
                                RolLCtrl(No).TableName = CType(dr("TableName"), String)
                            Case "UseFlag"
                                RolLCtrl(No).UseFlag = CType(dr("UseFlag"), String)
                        End Select
                    End If
                Next
            Loop
            dr.Close()
            ' No = 0 means the count was positive but the reader returned nothing. This is treated
            ' as an error and leads to the defaults below.
            If No = 0 Then
                ErrCode = 10000
            Else
                ErrCode = 0
                For i = 1 To No
                    ' Detail rows are fetched by the stored TblID, not by array position. A
                    ' control row with no detail rows leaves its TblRolL unchanged.
                    ErrCode = LoadRolLRecords(RolLCtrl(i).TblID, RolLCtrl(i).TblRolL, SystemFlag)
                    If ErrCode <> 0 Then Exit For
                Next
            End If
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        If ErrCode <> 0 Then
            ' On error, any partly loaded data is discarded in favour of the defaults, while the
            ' nonzero code still tells the caller the read failed.
            RolLCtrl = DefaultRolLCtrl
            _succeeded = False
        End If
        If AutoAccess = True Then Close()
        Return ErrCode
    End Function

    ''' <summary>
    ''' Replaces the stored control and detail tables with the contents of RolLCtrl. Each element
    ''' from index 1 becomes a control row, and its TblRolL becomes detail rows, both numbered by
    ''' array position. Stored TblIDs are not kept: elements with TblIDs 5 and 9 are saved as 1 and
    ''' 2, and ReadRolLCtrl then links them through those new numbers. Writing stops at the first
    ''' failed detail save.
    ''' </summary>
    Public Function WriteRolLCtrl(ByRef RolLCtrl() As FileFormat.RolLCtrlxStructure, SystemFlag As Boolean) As Integer
        Dim ErrCode, i As Integer
        Dim Msg As String
        Dim BufTblName As String

        ErrCode = 0
        If SystemFlag = True Then
            BufTblName = "TblRolLCtrl"
        Else
            BufTblName = "RolLCtrl"
        End If
        If SystemFlag = True AndAlso (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess = True Then
            Open()
        End If
        ' The create calls clear any existing rows, so the inserts below replace the stored list.
        CreateRolLCtrlTable(SystemFlag)
        ' The results of the create calls are not checked, so a failed create shows up only as an
        ' error from the inserts below.
        CreateRolLTable(SystemFlag)

        ' An empty or missing array still runs the two create calls above. It therefore leaves
        ' both tables empty and returns 0 without calling WriteSystemInfo.
        If RolLCtrl Is Nothing OrElse UBound(RolLCtrl) < 1 Then
            If AutoAccess = True Then Close()
            Return ErrCode
        End If
        Msg = "INSERT INTO " & BufTblName & "("
        Msg &= "TblID,"
        Msg &= "TableName,"
        Msg &= "UseFlag)"
        Msg &= " VALUES (  "
        Msg &= "@TblID,"
        Msg &= "@TableName,"
        Msg &= "@UseFlag)"
        Try
            For i = 1 To UBound(RolLCtrl)
                _command.Parameters.Clear()
                ' TblID is the array index i, not RolLCtrl(i).TblID.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = RolLCtrl(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = RolLCtrl(i).UseFlag
                _command.CommandText = Msg
                ErrCode = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the affected row count. A positive count is folded to 0
                ' and is then overwritten by the result of the detail save.
                If ErrCode > 0 Then
                    ErrCode = 0
                End If
                ' The detail rows use the same i as their control row, which keeps the TblID link
                ' that ReadRolLCtrl follows.
                ErrCode = SaveRolLRecords(i, RolLCtrl(i).TblRolL, SystemFlag)
                If ErrCode <> 0 Then Exit For
            Next
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        If ErrCode <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then Close()
        ' WriteSystemInfo runs after Close on both success and failure, but not on the empty-array
        ' return above.
        WriteSystemInfo(SystemFlag)
        Return ErrCode
    End Function

    ''' <summary>
    ''' Loads into TblRolLData, from index 1, only the detail rows of the first control row whose
    ''' UseFlag is "1". If no control row carries that flag, it returns 0 with only slot 0. Unlike
    ''' ReadRolLCtrl, it applies no defaults on error.
    ''' </summary>
    Public Function ReadTblRolL(ByRef TblRolLData() As FileFormat.RolLxStructure, SystemFlag As Boolean) As Integer
        Dim Msg As String
        Dim dr As SQLiteDataReader
        Dim ErrCode, i, No As Integer
        Dim CtrlBuf() As FileFormat.RolLCtrlxStructure
        Dim BufTblName As String

        If SystemFlag = True Then
            BufTblName = "TblRolLCtrl"
        Else
            BufTblName = "RolLCtrl"
        End If
        ReDim TblRolLData(0)
        If SystemFlag = True AndAlso (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess = True Then
            Open()
        End If
        No = GetRecordNumber(BufTblName, "")
        If No < 1 Then
            If AutoAccess = True Then Close()
            Return 0
        End If
        ReDim CtrlBuf(No)
        For i = 1 To No
            CtrlBuf(i) = New FileFormat.RolLCtrlxStructure
        Next
        Msg = "Select * FROM " & BufTblName
        Try
            _command.CommandText = Msg
            dr = _command.ExecuteReader
            ' No counts from 1 and ends one past the number of rows read. So No < 2 below means
            ' none were read, and the selection loop runs to No - 1. For example, two rows leave
            ' No at 3, and the loop checks slots 1 and 2.
            No = 1
            Do
                dr.Read()
                If Not dr.HasRows Then Exit Do
                ' i is used here as the column index and later as the row index; the two uses do
                ' not overlap.
                For i = 0 To dr.FieldCount - 1
                    If Not dr.IsDBNull(i) Then
                        Select Case dr.GetName(i)
                            Case "TblID"
                                CtrlBuf(No).TblID = CType(dr("TblID"), Integer)
                            Case "TableName"
                                CtrlBuf(No).TableName = CType(dr("TableName"), String)
                            Case "UseFlag"
                                CtrlBuf(No).UseFlag = CType(dr("UseFlag"), String)
                        End Select
                    End If
                Next
                No += 1
            Loop
            dr.Close()
            If No < 2 Then
                ErrCode = 10000
            Else
                ErrCode = 0
                For i = 1 To No - 1
                    ' Control rows are checked in read order and the search stops at the first
                    ' flagged one, so if several rows are marked "1" only the earliest is loaded.
                    If CtrlBuf(i).UseFlag = "1" Then
                        ' The flagged row's TblID, not its position in CtrlBuf, selects the detail
                        ' rows.
                        ErrCode = LoadRolLRecords(CtrlBuf(i).TblID, TblRolLData, SystemFlag)
                        Exit For
                    End If
                Next
            End If
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        If ErrCode <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then Close()
        Return ErrCode
    End Function

    ''' <summary>
    ''' Creates the control table when it is absent and then empties it, whether or not it already
    ''' existed. Returns False on any exception, in which case the clear may not have run.
    ''' </summary>
    Private Function CreateRolLCtrlTable(SystemFlag As Boolean) As Boolean
        Dim Msg As String
        Dim Result As Boolean = True
        Dim BufTblName As String

        If SystemFlag = True Then
            BufTblName = "TblRolLCtrl"
        Else
            BufTblName = "RolLCtrl"
        End If
        Msg = "CREATE TABLE  If Not EXISTS " & BufTblName & "( "
        ' SQLite ignores the sizes in type names such as Integer(4) and TEXT(50), so the database
        ' does not enforce these lengths.
        Msg &= "TblID Integer(4) Primary Key,"
        Msg &= "TableName TEXT(50) ,"
        Msg &= "UseFlag TEXT(1) )"
        Try
            _command.CommandText = Msg
            _command.ExecuteNonQuery()
            ClearTable(BufTblName)
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Applies the same create-then-clear sequence to the detail table, which is keyed by TblID
    ''' together with ID.
    ''' </summary>
    Private Function CreateRolLTable(SystemFlag As Boolean) As Boolean
        Dim Msg As String
        Dim Result As Boolean = True
        Dim BufTblName As String

        If SystemFlag = True Then
            BufTblName = "TblRolL"
        Else
            BufTblName = "RolL"
        End If
        Msg = "CREATE TABLE  If Not EXISTS " & BufTblName & "( "
        Msg &= "TblID Integer(4),"
        Msg &= "ID Integer(4),"
        Msg &= "KEI TEXT(2) ,"
        Msg &= "AA REAL ,"
        Msg &= "BB REAL ,"
        ' The detail table has a single TT column, which is filled from and read back into the
        ' Thickness field.
        Msg &= "TT REAL ,"
        Msg &= "R1 REAL ,"
        Msg &= "R2 REAL ,"
        Msg &= "MM Integer(3) ,"
        ' The key pair is the table number plus the row position inside that table. The table is
        ' cleared first, so a table number saved again does not break this key.
        Msg &= "Primary Key(TblID,ID))"
        Try
            _command.CommandText = Msg
            _command.ExecuteNonQuery()
            ClearTable(BufTblName)
        Catch ex As Exception
            Result = False
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Inserts RolLData elements 1 to UBound as detail rows under TblID = ID, with ID set to each
    ''' element's position. For example, a three-element list under table 2 yields the keys (2,1),
    ''' (2,2) and (2,3). Slot 0 is never stored. Returns 0 for a missing array or one with only slot
    ''' 0. An exception skips the remaining elements.
    ''' </summary>
    Private Function SaveRolLRecords(ID As Integer, RolLData As FileFormat.RolLxStructure(), SystemFlag As Boolean) As Integer
        Dim ErrCode As Integer
        Dim i As Integer
        Dim Msg As String
        Dim BufTblName As String

        ErrCode = 0
        If SystemFlag = True Then
            BufTblName = "TblRolL"
        Else
            BufTblName = "RolL"
        End If

        If RolLData Is Nothing OrElse UBound(RolLData) < 1 Then
            Return ErrCode
        End If
        Msg = "INSERT INTO " & BufTblName & "("
        Msg &= "TblID,"
        Msg &= "ID,"
        Msg &= "KEI,"
        Msg &= "AA,"
        Msg &= "BB,"
        Msg &= "TT,"
        Msg &= "R1,"
        Msg &= "R2,"
        Msg &= "MM)"
        Msg &= " VALUES (  "
        Msg &= "@TblID,"
        Msg &= "@ID,"
        Msg &= "@KEI,"
        Msg &= "@AA,"
        Msg &= "@BB,"
        Msg &= "@TT,"
        Msg &= "@R1,"
        Msg &= "@R2,"
        Msg &= "@MM)"

        Try
            For i = 1 To UBound(RolLData)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = ID
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@KEI", DbType.String).Value = RolLData(i).KEI
                _command.Parameters.Add("@AA", DbType.Double).Value = RolLData(i).AA
                _command.Parameters.Add("@BB", DbType.Double).Value = RolLData(i).BB
                _command.Parameters.Add("@TT", DbType.Double).Value = RolLData(i).Thickness
                _command.Parameters.Add("@R1", DbType.Double).Value = RolLData(i).R1
                _command.Parameters.Add("@R2", DbType.Double).Value = RolLData(i).R2
                _command.Parameters.Add("@MM", DbType.Int16).Value = RolLData(i).MM
                _command.CommandText = Msg
                ErrCode = _command.ExecuteNonQuery()
                If ErrCode > 0 Then
                    ErrCode = 0
                End If
            Next
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        Return ErrCode
    End Function

    ''' <summary>
    ''' Reads the detail rows of one TblID into RolLData from index 1, mapping the TT column to
    ''' Thickness. Its counting, NULL handling and return codes follow LoadRolCxRecords. Row order
    ''' is whatever the SELECT returns, since no ORDER BY is given, and the stored ID column is not
    ''' read back.
    ''' </summary>
    Private Function LoadRolLRecords(ID As Integer, ByRef RolLData() As FileFormat.RolLxStructure, SystemFlag As Boolean) As Integer
        Dim ErrCode As Integer
        Dim i, j As Integer
        Dim Msg As String, SearchData As String
        Dim dr As SQLiteDataReader
        Dim No As Integer
        Dim BufTblName As String

        ErrCode = 0
        If SystemFlag = True Then
            BufTblName = "TblRolL"
        Else
            BufTblName = "RolL"
        End If
        SearchData = " WHERE TblID=" & ID
        Msg = "Select * FROM " & BufTblName & SearchData
        No = GetRecordNumber(BufTblName, SearchData)
        If No < 1 Then
            Return 0
        End If
        ReDim RolLData(No)
        For i = 1 To No
            RolLData(i) = New FileFormat.RolLxStructure
        Next
        Try
            _command.CommandText = Msg
            dr = _command.ExecuteReader
            i = 1
            Do
                dr.Read()
                If Not dr.HasRows Then Exit Do
                For j = 0 To dr.FieldCount - 1
                    If Not dr.IsDBNull(j) Then
                        Select Case dr.GetName(j)
                            Case "KEI"
                                RolLData(i).KEI = CType(dr("KEI"), String)
                            Case "AA"
                                RolLData(i).AA = CType(dr("AA"), Double)
                            Case "BB"
                                RolLData(i).BB = CType(dr("BB"), Double)
                            Case "TT"
                                RolLData(i).Thickness = CType(dr("TT"), Double)
                            Case "R1"
                                RolLData(i).R1 = CType(dr("R1"), Double)
                            Case "R2"
                                RolLData(i).R2 = CType(dr("R2"), Double)
                            Case "MM"
                                RolLData(i).MM = CType(dr("MM"), Integer)
                        End Select
                    End If
                Next
                i += 1
            Loop
            ' A positive count with no row read is reported as 10000, which makes ReadRolLCtrl
            ' fall back to its defaults.
            If i < 2 Then
                ErrCode = 10000
            End If
            dr.Close()
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try
        Return ErrCode
    End Function

#End Region

#Region "TblMate"

#Region "MateF"

    ''' <summary>
    ''' Factor(MateFc)s of table of Factor of Material
    ''' </summary>
    Public Function WriteTblMateFcAll(ByVal TblMateFcCtrlData As FileFormat.MateFcCtrlxStructure()) As Integer
        ' Writes the MateFc control table the same way WriteRolLCtrl does, but applies the
        ' system-file rule without any flag: a DBname lacking .sirSys is switched to
        ' BasicTool.TableFile. Each element from index 1 becomes control row i, and its MateFC
        ' list is passed to InsertTblMateFcRows under the same i.
        Dim ErrCode As Integer
        Dim Msg As String
        Dim i As Integer


        ErrCode = 0
        If DBname = "" Or Not DBname.Contains(".sirSys") Then
            DBname = BasicTool.TableFile
        End If
        If AutoAccess = True Then
            Open()
        End If
        CreateTblMateFcCtrlTable()
        CreateTblMateFcTable()

        ' For an empty array only the create calls run, and UpdateJobInfo is skipped on that path.
        If TblMateFcCtrlData Is Nothing OrElse UBound(TblMateFcCtrlData) < 1 Then
            If AutoAccess = True Then Close()
            Return ErrCode
        End If

        Msg = "INSERT INTO TblMateFcCtrl("
        Msg &= "TblID,"
        Msg &= "TableName,"
        Msg &= "UseFlag)"
        Msg &= " VALUES (  "
        Msg &= "@TblID,"
        Msg &= "@TableName,"
        Msg &= "@UseFlag)"

        Try
            With TblMateFcCtrlData
                For i = 1 To UBound(TblMateFcCtrlData)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                    _command.Parameters.Add("@TableName", DbType.String).Value = TblMateFcCtrlData(i).TableName
                    _command.Parameters.Add("@UseFlag", DbType.String).Value = TblMateFcCtrlData(i).UseFlag
                    _command.CommandText = Msg
                    ErrCode = _command.ExecuteNonQuery()
                    If ErrCode > 0 Then
                        ErrCode = 0
                    End If
                    ' The first failed detail insert stops the loop, leaving later control rows
                    ' unwritten.
                    ErrCode = InsertTblMateFcRows(i, TblMateFcCtrlData(i).MateFC)
                    If ErrCode <> 0 Then Exit For
                Next i
            End With
        Catch ex As SQLiteException
            ErrCode = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrCode = 10000
        End Try

        If ErrCode <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()

        ' UpdateJobInfo runs only after a fully successful write, and only once the connection has
        ' been closed.
        If ErrCode = 0 Then UpdateJobInfo()

        Return ErrCode
    End Function
#End Region

#End Region

End Class
End Namespace
