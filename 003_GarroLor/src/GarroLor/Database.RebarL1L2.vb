Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Math
Imports System.IO
Imports System.Data.SQLite
Imports SCLib4
Imports GarroLor.CommonTool
Imports GarroLor.DBTool

Namespace GarroLor
Partial Public Class Database
#Region "DB pubilc variables"
#End Region

#Region "DB database variables(private)"
#End Region

#Region "TblRebarL1L2"
    '=====================================================================================================
    'TblRebarL1L2寫入預設資料庫
    '=====================================================================================================
    Public Function WriteTblRebarL1L2All(ByVal wdata() As FileFormat.RebarL1L2CtrlxStructure) As Integer
        Dim sql As String
        Dim rtn As Integer = 0
        ' When DBname is empty or lacks ".sirSys" it is replaced by BasicTool.TableFile, so the
        ' Tbl methods in this region use either a ".sirSys" name already set or that table file;
        ' the job-file methods further down skip this step and use DBname as they find it.
        If DBname = "" Or Not DBname.Contains(".sirSys") Then DBname = BasicTool.TableFile
        ' With AutoAccess set, each public method opens the connection itself and closes it on
        ' every return path, including the early exit for empty input.
        If AutoAccess Then Call Open()
        ' Both tables are created before the input check, so even an empty call leaves the control
        ' and detail tables in place. The Boolean results are not checked, so a failed create
        ' shows up only when the inserts fail.
        CreateTblRebarL1L2CtrlTable()
        CreateTblRebarL1L2Table()
        ' Slot 0 is never written. An array whose upper bound is 0 stores nothing and returns 0.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Call Close()
            Return rtn
        End If
        '-------------------------------------------------------------------------------                                                       
        sql = "INSERT INTO TblRebarL1L2Ctrl("
        sql &= "TblID,"
        sql &= "TableName,"
        sql &= "UseFlag,"
        sql &= "La2010)"
        sql &= " VALUES (  "
        sql &= "@TblID,"
        sql &= "@TableName,"
        sql &= "@UseFlag,"
        sql &= "@La2010)"
        Try
            Dim Tbl As Integer
            ' Rows are numbered by array position: wdata(1) gets TblID 1, wdata(2) gets TblID 2,
            ' and so on, whatever TblID the structures carry. The detail rows of each entry are
            ' saved under that same number.
            For Tbl = 1 To UBound(wdata)
                ' The shared _command is reused for every insert, so the previous parameters are
                ' cleared first. SaveRebarTableRows uses the same command and clears it again for
                ' its own rows.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Tbl
                _command.Parameters.Add("@TableName", DbType.String).Value = wdata(Tbl).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = wdata(Tbl).UseFlag
                _command.Parameters.Add("@La2010", DbType.Int16).Value = wdata(Tbl).La2010
                _command.CommandText = sql
                ' TblID is the primary key and no rows are deleted here, so a TblID already stored
                ' makes SQLite reject the insert, and the SQLiteException's code is then returned.
                rtn = _command.ExecuteNonQuery()
                If rtn > 0 Then rtn = 0
                ' SaveRebarTableRows catches its own exceptions and returns a code, so the loop
                ' goes on after a failed entry and rtn ends with the result of the last entry.
                rtn = SaveRebarTableRows(Tbl, wdata(Tbl).TblRebarL1L2)
            Next Tbl
        Catch err As SQLiteException
            ' A SQLite failure on a control insert stops the loop, leaving the entries before it
            ' already stored, and its error code is returned.
            rtn = err.ErrorCode
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' 10000 is the code used throughout this class for a failure other than an
            ' SQLiteException.
            rtn = 10000
        End Try
        ' Any nonzero result clears _succeeded; nothing in these methods sets it back to True.
        If rtn <> SQLiteErrorCode.Ok Then _succeeded = False
        If AutoAccess Then Call Close()
        Return rtn
    End Function
    '=====================================================================================================
    Public Function ReadTblRebarL1L2All(ByRef rdata() As FileFormat.RebarL1L2CtrlxStructure) As Integer
        If DBname = "" Or Not DBname.Contains(".sirSys") Then DBname = BasicTool.TableFile
        If AutoAccess Then Call Open()
        Dim i, rn, rtn As Integer
        Dim sql As String
        Dim DBcmr As SQLiteDataReader
        Dim wx As New FileFormat.RebarL1L2CtrlxStructure
        ' The default built by DefaultDataSet.FillRebarTable is used only when the control table
        ' has no rows.
        DefaultDataSet.FillRebarTable(wx)
        ReDim rdata(0)
        rn = GetRecordNumber("TblRebarL1L2Ctrl", "")
        If rn < 1 Then
            If AutoAccess Then Call Close()
            ' An empty control table still yields one usable entry: slot 1 holds a clone of the
            ' default, so callers can index rdata(1) without a check.
            ReDim rdata(1)
            rdata(1) = wx.Clone
            Return 0 'return 0 should only when read Table1 only TblID=1 exist
        End If
        '-------------------------------------------------------------------------------                                                         
        ReDim rdata(rn)
        For i = 1 To rn
            rdata(i) = New FileFormat.RebarL1L2CtrlxStructure
        Next i
        ' There is no ORDER BY, so control rows fill the array in the order SQLite returns them,
        ' not by TblID.
        sql = "Select * FROM TblRebarL1L2Ctrl"
        Try
            _command.CommandText = sql
            DBcmr = _command.ExecuteReader
            ' rn is reused as the next slot to fill. With three control rows the loop stores slots
            ' 1 to 3 and leaves rn at 4, so rn - 1 is the number of rows read.
            rn = 1
            While CBool(1)
                DBcmr.Read()
                If Not DBcmr.HasRows Then Exit While
                For i = 0 To DBcmr.FieldCount - 1
                    If Not DBcmr.IsDBNull(i) Then
                        ' Columns are matched by name, so their order in the table does not
                        ' matter; any other column is ignored.
                        Select Case DBcmr.GetName(i)
                            Case "TblID" : rdata(rn).TblID = DBcmr.Item("TblID")
                            Case "TableName" : rdata(rn).TableName = DBcmr.Item("TableName")
                            Case "UseFlag" : rdata(rn).UseFlag = DBcmr.Item("UseFlag")
                            Case "La2010" : rdata(rn).La2010 = DBcmr.Item("La2010")
                        End Select
                    End If
                Next i
                rn = rn + 1
            End While
            DBcmr.Close()
            ' rn still at 1 means the count reported rows but the reader delivered none, which is
            ' reported as 10000.
            If rn < 2 Then
                rtn = 10000
            Else
                rtn = 0
                For i = 1 To rn - 1
                    ' Detail rows are fetched by the TblID stored in the row, not by array
                    ' position. Each pass replaces rtn, so the returned code is that of the last
                    ' table loaded.
                    rtn = LoadRebarTable(rdata(i).TblID, rdata(i).TblRebarL1L2)
                Next i
            End If
        Catch err As SQLiteException
            rtn = err.ErrorCode
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtn = 10000
        End Try
        If rtn <> SQLiteErrorCode.Ok Then _succeeded = False
        If AutoAccess Then Call Close()
        Return rtn
    End Function
    ''' <summary>
    ''' Only the detail rows of the first control entry whose UseFlag is "1" are returned; the
    ''' control entries themselves stay in a local array.
    ''' </summary>
    Public Function ReadTblRebarL1L2(ByRef TblRebarL1L2Data() As FileFormat.RebarL1L2xStructure) As Integer
        If DBname = "" Or Not DBname.Contains(".sirSys") Then DBname = BasicTool.TableFile
        If AutoAccess Then Call Open()
        Dim i, rn, rtn As Integer
        Dim sql As String
        Dim DBcmr As SQLiteDataReader
        ' The output is reset to slot 0 only, which is what the caller gets when the control table
        ' is empty or no entry is flagged. Unlike ReadTblRebarL1L2All, no default entry is
        ' supplied.
        ReDim TblRebarL1L2Data(0)
        rn = GetRecordNumber("TblRebarL1L2Ctrl", "")
        If rn < 1 Then
            If AutoAccess Then Call Close()
            Return 0 'return 0 should only when read Table1 only TblID=1 exist
        End If
        '-------------------------------------------------------------------------------                                                         
        Dim xx(rn) As FileFormat.RebarL1L2CtrlxStructure
        For i = 1 To rn
            xx(i) = New FileFormat.RebarL1L2CtrlxStructure
        Next i
        sql = "Select * FROM TblRebarL1L2Ctrl"
        Try
            _command.CommandText = sql
            DBcmr = _command.ExecuteReader
            rn = 1
            While CBool(1)
                DBcmr.Read()
                If Not DBcmr.HasRows Then Exit While
                For i = 0 To DBcmr.FieldCount - 1
                    If Not DBcmr.IsDBNull(i) Then
                        Select Case DBcmr.GetName(i)
                            Case "TblID" : xx(rn).TblID = DBcmr.Item("TblID")
                            Case "TableName" : xx(rn).TableName = DBcmr.Item("TableName")
                            Case "UseFlag" : xx(rn).UseFlag = DBcmr.Item("UseFlag")
                            Case "La2010" : xx(rn).La2010 = DBcmr.Item("La2010")
                        End Select
                    End If
                Next i
                rn = rn + 1
            End While
            DBcmr.Close()
            If rn < 2 Then
                rtn = 10000
            Else
                '只讀取Use table
                rtn = 0
                For i = 1 To rn - 1
                    ' UseFlag is compared as the text "1". Entries are visited in reader order and
                    ' the loop stops at the first match, so if several are flagged only the first
                    ' is loaded.
                    If xx(i).UseFlag = "1" Then
                        rtn = LoadRebarTable(xx(i).TblID, TblRebarL1L2Data)
                        Exit For
                    End If
                Next i
            End If
        Catch err As SQLiteException
            rtn = err.ErrorCode
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtn = 10000
        End Try
        If rtn <> SQLiteErrorCode.Ok Then _succeeded = False
        If AutoAccess Then Call Close()
        Return rtn
    End Function
#End Region

#Region "RebarL1L2"
    '=====================================================================================================
    'Job file version
    '=====================================================================================================
    Public Function WriteRebarL1L2All(ByVal wdata() As FileFormat.RebarL1L2CtrlxStructure) As Integer
        ' Same steps as WriteTblRebarL1L2All, but against the RebarL1L2Ctrl and RebarL1L2 tables
        ' and with no DBname fallback, so whatever file is currently set is written.
        Dim sql As String
        Dim rtn As Integer = 0
        If AutoAccess Then Call Open()
        CreateRebarL1L2CtrlTable()
        CreateRebarL1L2Table()
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Call Close()
            Return rtn
        End If
        '-------------------------------------------------------------------------------                                                       
        sql = "INSERT INTO RebarL1L2Ctrl("
        sql &= "TblID,"
        sql &= "TableName,"
        sql &= "UseFlag,"
        sql &= "La2010)"
        sql &= " VALUES (  "
        sql &= "@TblID,"
        sql &= "@TableName,"
        sql &= "@UseFlag,"
        sql &= "@La2010)"
        Try
            Dim Tbl As Integer
            For Tbl = 1 To UBound(wdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = Tbl
                _command.Parameters.Add("@TableName", DbType.String).Value = wdata(Tbl).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = wdata(Tbl).UseFlag
                _command.Parameters.Add("@La2010", DbType.Int16).Value = wdata(Tbl).La2010
                _command.CommandText = sql
                rtn = _command.ExecuteNonQuery()
                If rtn > 0 Then rtn = 0
                ' SaveRebarRows writes to RebarL1L2 with the same column mapping
                ' SaveRebarTableRows uses for TblRebarL1L2.
                rtn = SaveRebarRows(Tbl, wdata(Tbl).TblRebarL1L2)
            Next Tbl
        Catch err As SQLiteException
            rtn = err.ErrorCode
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtn = 10000
        End Try
        If rtn <> SQLiteErrorCode.Ok Then _succeeded = False
        If AutoAccess Then Call Close()
        ' UpdateJobInfo and WriteArrays(True) run only when the final rtn is 0, and only after the
        ' connection has been closed.
        If rtn = 0 Then
            Call UpdateJobInfo()
            Call WriteArrays(True)
        End If
        Return rtn
    End Function

    'Job file version
    '=====================================================================================================
    Public Function ReadRebarL1L2All(ByRef rdata() As FileFormat.RebarL1L2CtrlxStructure) As Integer
        ' Mirrors ReadTblRebarL1L2All on the RebarL1L2Ctrl table without the DBname fallback;
        ' details come from ReadRebarL1L2Details instead of LoadRebarTable.
        If AutoAccess Then Call Open()
        Dim i, rn, rtn As Integer
        Dim sql As String
        Dim DBcmr As SQLiteDataReader
        Dim wx As New FileFormat.RebarL1L2CtrlxStructure
        DefaultDataSet.FillRebarTable(wx)
        ReDim rdata(0)
        rn = GetRecordNumber("RebarL1L2Ctrl", "")
        If rn < 1 Then
            If AutoAccess Then Call Close()
            ReDim rdata(1)
            rdata(1) = wx.Clone
            Return 0 'return 0 should only when read Table1 only TblID=1 exist
        End If
        '-------------------------------------------------------------------------------                                                         
        ReDim rdata(rn)
        For i = 1 To rn
            rdata(i) = New FileFormat.RebarL1L2CtrlxStructure
        Next i
        sql = "Select * FROM RebarL1L2Ctrl"
        Try
            _command.CommandText = sql
            DBcmr = _command.ExecuteReader
            rn = 1
            While CBool(1)
                DBcmr.Read()
                If Not DBcmr.HasRows Then Exit While
                For i = 0 To DBcmr.FieldCount - 1
                    If Not DBcmr.IsDBNull(i) Then
                        Select Case DBcmr.GetName(i)
                            Case "TblID" : rdata(rn).TblID = DBcmr.Item("TblID")
                            Case "TableName" : rdata(rn).TableName = DBcmr.Item("TableName")
                            Case "UseFlag" : rdata(rn).UseFlag = DBcmr.Item("UseFlag")
                            Case "La2010" : rdata(rn).La2010 = DBcmr.Item("La2010")
                        End Select
                    End If
                Next i
                rn = rn + 1
            End While
            DBcmr.Close()
            If rn < 2 Then
                rtn = 10000
            Else
                rtn = 0
                For i = 1 To rn - 1
                    ' Keyed by the stored TblID; rtn keeps only the last entry's result.
                    rtn = ReadRebarL1L2Details(rdata(i).TblID, rdata(i).TblRebarL1L2)
                Next i
            End If
        Catch err As SQLiteException
            rtn = err.ErrorCode
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtn = 10000
        End Try
        If rtn <> SQLiteErrorCode.Ok Then _succeeded = False
        If AutoAccess Then Call Close()
        Return rtn
    End Function
    'Job file version
    Public Function ReadRebarL1L2(ByRef RebarL1L2Data() As FileFormat.RebarL1L2xStructure) As Integer
        ' Mirrors ReadTblRebarL1L2 on RebarL1L2Ctrl: only the first entry flagged "1" has its
        ' details read, through ReadRebarL1L2Details.
        If AutoAccess Then Call Open()
        Dim i, rn, rtn As Integer
        Dim sql As String
        Dim DBcmr As SQLiteDataReader
        ReDim RebarL1L2Data(0)
        rn = GetRecordNumber("RebarL1L2Ctrl", "")
        If rn < 1 Then
            If AutoAccess Then Call Close()
            Return 0 'return 0 should only when read Table1 only TblID=1 exist
        End If
        '-------------------------------------------------------------------------------                                                         
        Dim xx(rn) As FileFormat.RebarL1L2CtrlxStructure
        For i = 1 To rn
            xx(i) = New FileFormat.RebarL1L2CtrlxStructure
        Next i
        sql = "Select * FROM RebarL1L2Ctrl"
        Try
            _command.CommandText = sql
            DBcmr = _command.ExecuteReader
            rn = 1
            While CBool(1)
                DBcmr.Read()
                If Not DBcmr.HasRows Then Exit While
                For i = 0 To DBcmr.FieldCount - 1
                    If Not DBcmr.IsDBNull(i) Then
                        Select Case DBcmr.GetName(i)
                            Case "TblID" : xx(rn).TblID = DBcmr.Item("TblID")
                            Case "TableName" : xx(rn).TableName = DBcmr.Item("TableName")
                            Case "UseFlag" : xx(rn).UseFlag = DBcmr.Item("UseFlag")
                            Case "La2010" : xx(rn).La2010 = DBcmr.Item("La2010")
                        End Select
                    End If
                Next i
                rn = rn + 1
            End While
            DBcmr.Close()
            If rn < 2 Then
                rtn = 10000
            Else
                '只讀取Use table
                rtn = 0
                For i = 1 To rn - 1
                    If xx(i).UseFlag = "1" Then
                        rtn = ReadRebarL1L2Details(xx(i).TblID, RebarL1L2Data)
                        Exit For
                    End If
                Next i
            End If
        Catch err As SQLiteException
            rtn = err.ErrorCode
            Exit Try
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            rtn = 10000
        End Try
        If rtn <> SQLiteErrorCode.Ok Then _succeeded = False
        If AutoAccess Then Call Close()
        Return rtn
    End Function
#End Region

#Region "RebarL1L2 tables"
    ''' <summary>
    ''' One row per stored table: TblID is the primary key, so each table number appears once.
    ''' SQLite does not enforce the lengths written in TEXT(50) or Integer(4).
    ''' </summary>
    Private Function CreateTblRebarL1L2CtrlTable() As Boolean
        Dim sql As String
        Dim rtn As Boolean = True
        sql = "CREATE TABLE  If Not EXISTS TblRebarL1L2Ctrl( "
        sql &= "TblID Integer(4) Primary Key,"
        sql &= "TableName TEXT(50) ,"
        sql &= "UseFlag TEXT(1) ,"
        sql &= "La2010 Integer(1) )"
        Try
            _command.CommandText = sql
            ' CREATE TABLE IF NOT EXISTS leaves an existing table and its rows untouched;
            ' ClearTable runs only if the command reports a negative count.
            If _command.ExecuteNonQuery() < 0 Then ClearTable("")
        Catch ex As Exception
            ' Any exception is reduced to False, and its message is not stored in
            ' _lastErrorMessage.
            rtn = False
        End Try
        Return rtn
    End Function
    ''' <summary>
    ''' Detail rows are keyed by (TblID, ID): TblID links to the control row and ID is the 1-based
    ''' array position given by SaveRebarTableRows. Unprefixed L columns hold L123(0) and N-prefixed
    ''' ones hold L123(1); this column list must match SaveRebarTableRows and LoadRebarTable.
    ''' </summary>
    Private Function CreateTblRebarL1L2Table() As Boolean
        Dim sql As String
        Dim rtn As Boolean = True
        sql = "CREATE TABLE  If Not EXISTS TblRebarL1L2( "
        sql &= "TblID Integer(4),"
        sql &= "ID Integer(4),"
        sql &= "Fc1 REAL ,"
        sql &= "Fc2 REAL ,"
        sql &= "BarMate1 TEXT(8) ,"
        sql &= "BarMate2 TEXT(8) ,"
        sql &= "BarMate3 TEXT(8) ,"
        sql &= "BarMate4 TEXT(8) ,"
        sql &= "BarMate5 TEXT(8) ,"
        sql &= "L1 Integer(3) ,"
        sql &= "L2 Integer(3) ,"
        sql &= "L3B Integer(3) ,"
        sql &= "L3Sd Integer(3) ,"
        sql &= "L3Sm REAL ,"
        sql &= "L2V Integer(3) ,"
        sql &= "L3Vd Integer(3) ,"
        sql &= "L3Vm REAL ,"
        sql &= "NL1 Integer(3) ,"
        sql &= "NL2 Integer(3) ,"
        sql &= "NL3B Integer(3) ,"
        sql &= "NL3Sd Integer(3) ,"
        sql &= "NL3Sm REAL ,"
        sql &= "NL2V Integer(3) ,"
        sql &= "NL3Vd Integer(3) ,"
        sql &= "NL3Vm REAL ,"
        sql &= "Primary Key(TblID,ID))"
        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery() < 0 Then ClearTable("TblRebarL1L2")
        Catch ex As Exception
            rtn = False
        End Try
        Return rtn
    End Function
    ''' <summary>
    ''' Job-file counterpart of the TblRebarL1L2Ctrl table, with the same columns and key.
    ''' </summary>
    Private Function CreateRebarL1L2CtrlTable() As Boolean
        Dim sql As String
        Dim rtn As Boolean = True
        sql = "CREATE TABLE  If Not EXISTS RebarL1L2Ctrl( "
        sql &= "TblID Integer(4) Primary Key,"
        sql &= "TableName TEXT(50) ,"
        sql &= "UseFlag TEXT(1) ,"
        sql &= "La2010 Integer(1) )"
        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery() < 0 Then ClearTable("RebarL1L2Ctrl")
        Catch ex As Exception
            rtn = False
        End Try
        Return rtn
    End Function
    ''' <summary>
    ''' Job-file counterpart of TblRebarL1L2; its columns must stay in step with SaveRebarRows.
    ''' </summary>
    Private Function CreateRebarL1L2Table() As Boolean
        Dim sql As String
        Dim rtn As Boolean = True
        sql = "CREATE TABLE  If Not EXISTS RebarL1L2( "
        sql &= "TblID Integer(4),"
        sql &= "ID Integer(4),"
        sql &= "Fc1 REAL ,"
        sql &= "Fc2 REAL ,"
        sql &= "BarMate1 TEXT(8) ,"
        sql &= "BarMate2 TEXT(8) ,"
        sql &= "BarMate3 TEXT(8) ,"
        sql &= "BarMate4 TEXT(8) ,"
        sql &= "BarMate5 TEXT(8) ,"
        sql &= "L1 Integer(3) ,"
        sql &= "L2 Integer(3) ,"
        sql &= "L3B Integer(3) ,"
        sql &= "L3Sd Integer(3) ,"
        sql &= "L3Sm REAL ,"
        sql &= "L2V Integer(3) ,"
        sql &= "L3Vd Integer(3) ,"
        sql &= "L3Vm REAL ,"
        sql &= "NL1 Integer(3) ,"
        sql &= "NL2 Integer(3) ,"
        sql &= "NL3B Integer(3) ,"
        sql &= "NL3Sd Integer(3) ,"
        sql &= "NL3Sm REAL ,"
        sql &= "NL2V Integer(3) ,"
        sql &= "NL3Vd Integer(3) ,"
        sql &= "NL3Vm REAL ,"
        sql &= "Primary Key(TblID,ID))"
        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery() < 0 Then ClearTable("RebarL1L2")
        Catch ex As Exception
            rtn = False
        End Try
        Return rtn
    End Function
#End Region

End Class
End Namespace 'GarroLor
