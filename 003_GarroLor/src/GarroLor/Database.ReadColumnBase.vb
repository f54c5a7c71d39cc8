' Loads the rows of one of two column-base tables from SQLite into a 1-based array, and falls back
' to a default data set when the table is empty or the read fails. For the second set it also
' appends any default entries that the stored rows lack. Two private helpers create these tables
' and a TblCBP pair with the same column layout. All three methods send their SQL through the
' shared _command object. When AutoAccess is set, ReadColumnBase opens the connection itself and
' closes it again on both of its exit paths.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    '2012.10.11 Add


    '2014/01/28 {Read Base Column Table}
    Public Function ReadColumnBase(ByRef rdata() As FileFormat.ColumnBasexStructure, Optional No As Integer = 1) As Integer
        Dim idx As Integer                      'record index
        Dim i As Integer
        Dim sqlstr As String
        Dim reader As SQLiteDataReader = Nothing

        ' Holds the default entries; the ReDim sizes below are discarded once the default set is
        ' assigned further down.
        Dim defdat() As FileFormat.ColumnBasexStructure
        Dim fs As String
        Dim cnt As Integer
        Dim defrec As Integer

        ' The return value starts at 0 and is later used as an internal error flag; the error
        ' branch resets it to 0 before returning.
        ReadColumnBase = 0
        If No = 1 Then
            ReDim defdat(1345)
        Else
            ReDim defdat(1656)
        End If
        If No = 1 Then
            fs = "ColumnBase"
        Else
            fs = "ColumnBase2"
        End If
        '
        If AutoAccess = True Then
            Open()
        End If
        If No = 1 Then
            defdat = DefaultDataSet.SetDefaultColumnBase1()
        Else
            defdat = DefaultDataSet.SetDefaultColumnBase2()
        End If
        ' GetRecordNumber supplies the row count that sizes rdata; a count below 1 skips the query
        ' and hands back the defaults.
        defrec = GetRecordNumber(fs, "")
        If defrec < 1 Then
            If AutoAccess = True Then
                Me.Close()
            End If
            If No = 1 Then
                ReDim rdata(1345)
            Else
                ReDim rdata(1656)
            End If
            ' Assigning one array to another makes rdata refer to the defdat array, so the ReDim
            ' just above has no lasting effect.
            rdata = defdat
            ReadColumnBase = 0
            Exit Function
        End If
        ' Rows go into slots 1 to defrec, and slot 0 stays unused; if the query returns more rows
        ' than defrec, the index goes out of range and the catch-all below turns that into the
        ' default fallback.
        ReDim rdata(defrec)
        For cnt = 1 To defrec
            rdata(cnt) = New FileFormat.ColumnBasexStructure
        Next
        sqlstr = "Select * FROM " & fs
        Try
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader()
            idx = 1
            Do
                If reader.Read() = False Then Exit Do
                ' Columns are matched by name, so unlisted columns such as ID are ignored; NULL
                ' values leave the field as the constructor set it.
                For i = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(i) Then
                        Select Case reader.GetName(i)
                            Case "ProductName"
                                rdata(idx).ProductName = reader.Item("ProductName")
                            Case "ModelName"
                                rdata(idx).ModelName = reader.Item("ModelName")
                            Case "BPLType"
                                rdata(idx).Plate.Type = reader.Item("BPLType")
                            Case "BPLBx"
                                rdata(idx).Plate.Bx = reader.Item("BPLBx")
                            Case "BPLBy"
                                rdata(idx).Plate.By = reader.Item("BPLBy")
                            Case "BPLTT"
                                rdata(idx).Plate.TT = reader.Item("BPLTT")
                            Case "BPLdx"
                                rdata(idx).Plate.dx = reader.Item("BPLdx")
                            Case "BPLdy"
                                rdata(idx).Plate.dy = reader.Item("BPLdy")
                            Case "BPLex"
                                rdata(idx).Plate.ex = reader.Item("BPLex")
                            Case "BPLey"
                                rdata(idx).Plate.ey = reader.Item("BPLey")
                            Case "BPLMM"
                                rdata(idx).Plate.MM = reader.Item("BPLMM")
                            Case "ANKex1"
                                rdata(idx).Bolt.ex1 = reader.Item("ANKex1")
                            Case "ANKex2"
                                rdata(idx).Bolt.ex2 = reader.Item("ANKex2")
                            Case "ANKex3"
                                rdata(idx).Bolt.ex3 = reader.Item("ANKex3")
                            Case "ANKey1"
                                rdata(idx).Bolt.ey1 = reader.Item("ANKey1")
                            Case "ANKey2"
                                rdata(idx).Bolt.ey2 = reader.Item("ANKey2")
                            Case "ANKey3"
                                rdata(idx).Bolt.ey3 = reader.Item("ANKey3")
                            Case "ANKAB"
                                rdata(idx).Bolt.AB = reader.Item("ANKAB")
                            Case "ANKLL"
                                rdata(idx).Bolt.LL = reader.Item("ANKLL")
                            Case "ANKLT"
                                rdata(idx).Bolt.LT = reader.Item("ANKLT")
                            Case "ANKMM"
                                rdata(idx).Bolt.MM = reader.Item("ANKMM")
                        End Select
                    End If
                Next i
                ' idx is one past the last filled slot, so it is still 1 if no row was read.
                idx = idx + 1
            Loop
            ' An empty result set is treated as a failure (10000) so that the defaults are used.
            If idx < 2 Then
                ReadColumnBase = 10000
            End If
            reader.Close()
        Catch excpt1 As SQLiteException
            ' The SQLite error code becomes the flag; only the catch-all below records a message
            ' in _lastErrorMessage.
            ReadColumnBase = excpt1.ErrorCode
        Catch excpt As Exception
            _lastErrorMessage = excpt.Message
            ReadColumnBase = 10000
        Finally
            ' Closes the reader when an exception skipped the Close call inside the Try.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try
        '2012.10.03
        If (ReadColumnBase <> 0) Then
            _succeeded = False
        End If
        If AutoAccess = True Then
            Me.Close()
        End If
        '
        If ReadColumnBase <> 0 Then
            ' Any failure is hidden from the caller: rdata becomes the default set and the
            ' function returns 0.
            If No = 1 Then
                ReDim rdata(1345)
            Else
                ReDim rdata(1656)
            End If
            rdata = defdat
            ReadColumnBase = 0
        Else
            ' For set 2, each default entry with no stored row matching it is appended as a clone.
            ' For example, 3 stored rows and 5 defaults of which 2 have no match leave rdata with
            ' upper bound 5.
            If No = 2 Then
                Dim ii, iii, num As Integer
                Dim fg As Boolean

                num = UBound(rdata)
                For ii = 1 To UBound(defdat)
                    fg = True
                    ' UBound(rdata) is read again each time the outer loop runs, so entries
                    ' appended earlier also take part in later comparisons.
                    For iii = 1 To UBound(rdata)
                        ' ProductName and ModelName are compared without regard to case through
                        ' StrConv; Plate.Type must match exactly.
                        If StrConv(rdata(iii).ProductName, vbUpperCase) = StrConv(defdat(ii).ProductName, vbUpperCase) _
                            AndAlso StrConv(rdata(iii).ModelName, vbUpperCase) = StrConv(defdat(ii).ModelName, vbUpperCase) _
                            AndAlso rdata(iii).Plate.Type = defdat(ii).Plate.Type Then
                            fg = False
                            Exit For
                        End If
                    Next
                    If fg = True Then
                        num += 1
                        ' ReDim Preserve grows the array by one slot per appended entry and keeps
                        ' the existing rows.
                        ReDim Preserve rdata(num)
                        rdata(num) = defdat(ii).Clone
                    End If
                Next
            End If
            ' Reached only on success, where the value is already 0.
            ReadColumnBase = ReadColumnBase
        End If
    End Function

    '2014/01/28 {Create Base Column Table}
    Private Function CreateCBPTable(Optional No As Integer = 1) As Boolean
        Dim cmd As String
        Dim tblname As String

        ' No = 2 selects TblCBP2; any other value selects TblCBP.
        tblname = "TblCBP"
        If No = 2 Then
            tblname = "TblCBP2"
        End If
        '
        CreateCBPTable = True
        ' IF NOT EXISTS leaves an existing table and its rows untouched, and the statement still
        ' succeeds.
        cmd = "CREATE TABLE  If Not EXISTS " & tblname & "( "
        cmd = cmd & "ID Integer(4) Primary Key,"
        cmd = cmd & "ProductName TEXT(30) ,"
        cmd = cmd & "ModelName TEXT(60) ,"
        cmd = cmd & "BPLType TEXT(2) ,"
        cmd = cmd & "BPLBx Real ,"
        cmd = cmd & "BPLBy Real ,"
        cmd = cmd & "BPLTT Real ,"
        cmd = cmd & "BPLdx Real ,"
        cmd = cmd & "BPLdy Real ,"
        cmd = cmd & "BPLex Real ,"
        cmd = cmd & "BPLey Real ,"
        cmd = cmd & "BPLMM TEXT(30) ,"
        cmd = cmd & "ANKex1 Real ,"
        cmd = cmd & "ANKex2 Real ,"
        cmd = cmd & "ANKex3 Real ,"
        cmd = cmd & "ANKey1 Real ,"
        cmd = cmd & "ANKey2 Real ,"
        cmd = cmd & "ANKey3 Real ,"
        cmd = cmd & "ANKAB TEXT(5) ,"
        cmd = cmd & "ANKLL Real ,"
        cmd = cmd & "ANKLT Real ,"
        cmd = cmd & "ANKMM TEXT(20))"
        Try
            _command.CommandText = cmd
            ' ClearTable runs only when ExecuteNonQuery reports a negative count.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable(tblname)
            End If
        Catch exx As Exception
            ' Any exception yields False, and no error message is stored.
            CreateCBPTable = False
        End Try
    End Function


    ''' <summary>
    ''' Builds the same schema for ColumnBase or ColumnBase2, the tables that ReadColumnBase
    ''' queries; the column names here match the names its Select Case dispatches on.
    ''' </summary>
    Private Function CreateColumnBaseTable(Optional No As Integer = 1) As Boolean
        Dim cmd As String
        Dim tblname As String

        tblname = "ColumnBase"
        If No = 2 Then
            tblname = "ColumnBase2"
        End If
        CreateColumnBaseTable = True
        cmd = "CREATE TABLE  If Not EXISTS " & tblname & "( "
        cmd = cmd & "ID Integer(4) Primary Key,"
        cmd = cmd & "ProductName TEXT(30) ,"
        cmd = cmd & "ModelName TEXT(60) ,"
        cmd = cmd & "BPLType TEXT(2) ,"
        cmd = cmd & "BPLBx Real ,"
        cmd = cmd & "BPLBy Real ,"
        cmd = cmd & "BPLTT Real ,"
        cmd = cmd & "BPLdx Real ,"
        cmd = cmd & "BPLdy Real ,"
        cmd = cmd & "BPLex Real ,"
        cmd = cmd & "BPLey Real ,"
        cmd = cmd & "BPLMM TEXT(30) ,"
        cmd = cmd & "ANKex1 Real ,"
        cmd = cmd & "ANKex2 Real ,"
        cmd = cmd & "ANKex3 Real ,"
        cmd = cmd & "ANKey1 Real ,"
        cmd = cmd & "ANKey2 Real ,"
        cmd = cmd & "ANKey3 Real ,"
        cmd = cmd & "ANKAB TEXT(5) ,"
        cmd = cmd & "ANKLL Real ,"
        cmd = cmd & "ANKLT Real ,"
        cmd = cmd & "ANKMM TEXT(20))"
        Try
            _command.CommandText = cmd
            ' As in CreateCBPTable, the table is cleared only when the reported count is negative.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable(tblname)
            End If
        Catch exx As Exception
            ' Failures come back only as False, with no message or code kept.
            CreateColumnBaseTable = False
        End Try
    End Function
End Class
End Namespace
