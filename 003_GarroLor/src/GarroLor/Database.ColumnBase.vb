' Moves column base records (product and model names, plate dimensions and anchor bolt values)
' between 1-based arrays of ColumnBasexStructure and SQLite tables. Reading starts from a built-in
' default set and falls back to it whenever the table is empty or the read fails. For set 2,
' default rows missing from the table are appended to the result. Writing first creates the target
' table, then inserts each element with its array index as ID, and only on success updates job
' info and calls WriteArrays. Both methods open and close the connection around their work when
' AutoAccess is set, and report failure through _succeeded and _lastErrorMessage.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite
Imports SCREENINGlib
Imports SCREENINGlib.FileFormat

Namespace GarroLor
Partial Public Class Database


#Region "I/O ColumnBase"
    ''' <summary>
    ''' Fills rdata from TblCBP, or from TblCBP2 when No is 2. Every return yields 0, so callers
    ''' learn of a failed read only through _succeeded or _lastErrorMessage, never from the return
    ''' value.
    ''' </summary>
    Public Function ReadTblColumnBase(ByRef rdata() As ColumnBasexStructure, Optional No As Integer = 1) As Integer

        Dim sql As String
        Dim ret As Integer = 0
        Dim i, lastIndex As Integer, recNo As Integer
        ' The initial size does not matter, because the array is replaced by the default set a few
        ' lines below.
        Dim defaults(1345) As ColumnBasexStructure
        Dim reader As System.Data.SQLite.SQLiteDataReader = Nothing


        Dim tableName As String = "TblCBP"
        If (No = 2) Then tableName = "TblCBP2"

        ' A database name that is empty or lacks the ".sirSys" extension is replaced by
        ' BasicTool.TableFile before any access.
        If DBname = "" Or DBname.Contains(".sirSys") = False Then
            DBname = BasicTool.TableFile
        End If
        ' The connection must be open before GetRecordNumber runs, so each early return below has
        ' to close it again when AutoAccess is set.
        If AutoAccess = True Then Open()

        If (No = 1) Then
            defaults = DefaultDataSet.SetDefaultColumnBase1()
        Else
            defaults = DefaultDataSet.SetDefaultColumnBase2()
        End If

        ' make records check
        recNo = GetRecordNumber(tableName, "")
        ' An empty or missing table gives the caller the default set. The ReDim is overwritten
        ' straight away by the assignment, so rdata takes the bounds of the defaults array.
        If recNo < 1 Then
            If AutoAccess = True Then Close()

            If (No = 1) Then
                ReDim rdata(1345)
            Else
                ReDim rdata(1656)
            End If
            rdata = defaults

            Return 0
        End If

        ' The array is 1-based: slot 0 is left unfilled, and slots 1 to recNo get fresh records
        ' that keep their initial values for any column the table leaves NULL.
        ReDim rdata(recNo)
        For i = 1 To recNo
            rdata(i) = New ColumnBasexStructure
        Next i

        ' read data
        sql = "Select * FROM " + tableName
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader
            ' recNo is reused from here on as the index of the row being filled, starting at 1.
            recNo = 1

            Do
                reader.Read()
                If reader.HasRows = False Then
                    Exit Do
                End If

                ' Columns are matched by name, so column order does not matter, unknown columns
                ' are ignored, and NULL values are skipped.
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        Select Case reader.GetName(i)
                            Case "ProductName"
                                rdata(recNo).ProductName = CStr(reader.Item("ProductName"))
                            Case "ModelName"
                                rdata(recNo).ModelName = CStr(reader.Item("ModelName"))
                            Case "BPLType"
                                rdata(recNo).Plate.Type = CStr(reader.Item("BPLType"))
                            Case "BPLBx"
                                rdata(recNo).Plate.Bx = CDbl(reader.Item("BPLBx"))
                            Case "BPLBy"
                                rdata(recNo).Plate.By = CDbl(reader.Item("BPLBy"))
                            Case "BPLTT"
                                rdata(recNo).Plate.TT = CDbl(reader.Item("BPLTT"))
                            Case "BPLdx"
                                rdata(recNo).Plate.dx = CDbl(reader.Item("BPLdx"))
                            Case "BPLdy"
                                rdata(recNo).Plate.dy = CDbl(reader.Item("BPLdy"))
                            Case "BPLex"
                                rdata(recNo).Plate.ex = CDbl(reader.Item("BPLex"))
                            Case "BPLey"
                                rdata(recNo).Plate.ey = CDbl(reader.Item("BPLey"))
                            Case "BPLMM"
                                rdata(recNo).Plate.MM = CStr(reader.Item("BPLMM"))

                            Case "ANKex1"
                                rdata(recNo).Bolt.ex1 = CDbl(reader.Item("ANKex1"))
                            Case "ANKex2"
                                rdata(recNo).Bolt.ex2 = CDbl(reader.Item("ANKex2"))
                            Case "ANKex3"
                                rdata(recNo).Bolt.ex3 = CDbl(reader.Item("ANKex3"))
                            Case "ANKey1"
                                rdata(recNo).Bolt.ey1 = CDbl(reader.Item("ANKey1"))
                            Case "ANKey2"
                                rdata(recNo).Bolt.ey2 = CDbl(reader.Item("ANKey2"))
                            Case "ANKey3"
                                rdata(recNo).Bolt.ey3 = CDbl(reader.Item("ANKey3"))
                            Case "ANKAB"
                                rdata(recNo).Bolt.AB = CStr(reader.Item("ANKAB"))
                            Case "ANKLL"
                                rdata(recNo).Bolt.LL = CDbl(reader.Item("ANKLL"))
                            Case "ANKLT"
                                rdata(recNo).Bolt.LT = CDbl(reader.Item("ANKLT"))
                            Case "ANKMM"
                                rdata(recNo).Bolt.MM = CStr(reader.Item("ANKMM"))
                        End Select
                    End If
                Next i
                recNo += 1
            Loop

            ' If no row was read, recNo is still 1, and the read is treated as failed so the
            ' defaults are used.
            If recNo < 2 Then ret = 10000
            reader.Close()

        Catch exSql As SQLiteException
            ' The SQLite error code becomes ret, so any SQL failure also leads to the default set
            ' below.
            ret = exSql.ErrorCode
        Catch exGeneral As System.Exception
            _lastErrorMessage = exGeneral.Message
            ret = 10000
        Finally
            ' Closes the reader when an exception left it open, so the command can be reused.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        If ret <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()

        ' On any failure, whatever was read so far is discarded and the caller gets the defaults
        ' with a 0 return.
        If ret <> 0 Then
            If (No = 1) Then
                ReDim rdata(1345)
            Else
                ReDim rdata(1656)
            End If
            rdata = defaults
            Return 0
        Else
            ' For set 2, each default record is appended unless some row already matches it. A
            ' match needs the same ProductName and ModelName, compared case-insensitively, and the
            ' same Plate.Type, compared exactly. Example: 3 table rows and 5 defaults, 2 of which
            ' match nothing, leave rdata with an upper bound of 5. Appended rows are included in
            ' later comparisons, so a repeated default is added only once.
            If (No = 2) Then
                lastIndex = UBound(rdata)
                Dim flg As Boolean

                For defIndex As Integer = 1 To UBound(defaults)
                    flg = True
                    For rowIndex As Integer = 1 To UBound(rdata)
                        If StrConv(rdata(rowIndex).ProductName, VbStrConv.Uppercase) = StrConv(defaults(defIndex).ProductName, VbStrConv.Uppercase) AndAlso
                            StrConv(rdata(rowIndex).ModelName, VbStrConv.Uppercase) = StrConv(defaults(defIndex).ModelName, VbStrConv.Uppercase) AndAlso
                            rdata(rowIndex).Plate.Type = defaults(defIndex).Plate.Type Then flg = False : Exit For
                    Next
                    If flg = True Then
                        lastIndex = lastIndex + 1
                        ' The array grows by one slot per appended record, and the records already
                        ' read are kept.
                        ReDim Preserve rdata(lastIndex)
                        rdata(lastIndex) = defaults(defIndex).Clone
                    End If
                Next
            End If
            Return ret
        End If

    End Function
    ''' <summary>
    ''' Inserts wdata(1) to the upper bound into ColumnBase, or into ColumnBase2 when No is 2.
    ''' Returns 0 on success, the SQLite error code on an SQL failure, or 10000 on any other
    ''' exception.
    ''' </summary>
    Public Function WriteColumnBase(wdata() As ColumnBasexStructure, Optional No As Integer = 1) As Integer


        Dim sql As String
        Dim i As Integer
        Dim tableName As String = "ColumnBase"
        If (No = 2) Then tableName = "ColumnBase2"

        Dim ret As Integer = 0

        If AutoAccess = True Then Open()

        ' The table is created before the empty-input checks, so it exists even when nothing is
        ' written.
        CreateColumnBaseTable(No)

        ' Nothing, or an array holding only slot 0, writes no rows and returns 0. In that case
        ' UpdateJobInfo and WriteArrays are not called.
        If wdata Is Nothing Then
            If AutoAccess = True Then Close()
            Return ret
        End If
        If UBound(wdata) < 1 Then
            If AutoAccess = True Then Close()
            Return ret
        End If

        ' The column list and the VALUES placeholders must stay in the same order and match the
        ' parameters added in the loop.
        sql = "INSERT INTO " + tableName + "("
        sql = sql + "ID,"
        sql = sql + "ProductName,"
        sql = sql + "ModelName,"
        sql = sql + "BPLType,"
        sql = sql + "BPLBx,"
        sql = sql + "BPLBy,"
        sql = sql + "BPLTT,"
        sql = sql + "BPLdx,"
        sql = sql + "BPLdy,"
        sql = sql + "BPLex,"
        sql = sql + "BPLey,"
        sql = sql + "BPLMM,"
        sql = sql + "ANKex1,"
        sql = sql + "ANKex2,"
        sql = sql + "ANKex3,"
        sql = sql + "ANKey1,"
        sql = sql + "ANKey2,"
        sql = sql + "ANKey3,"
        sql = sql + "ANKAB,"
        sql = sql + "ANKLL,"
        sql = sql + "ANKLT,"
        sql = sql + "ANKMM)"

        sql = sql + " VALUES (  "
        sql = sql + "@ID,"
        sql = sql + "@ProductName,"
        sql = sql + "@ModelName,"
        sql = sql + "@BPLType,"
        sql = sql + "@BPLBx,"
        sql = sql + "@BPLBy,"
        sql = sql + "@BPLTT,"
        sql = sql + "@BPLdx,"
        sql = sql + "@BPLdy,"
        sql = sql + "@BPLex,"
        sql = sql + "@BPLey,"
        sql = sql + "@BPLMM,"
        sql = sql + "@ANKex1,"
        sql = sql + "@ANKex2,"
        sql = sql + "@ANKex3,"
        sql = sql + "@ANKey1,"
        sql = sql + "@ANKey2,"
        sql = sql + "@ANKey3,"
        sql = sql + "@ANKAB,"
        sql = sql + "@ANKLL,"
        sql = sql + "@ANKLT,"
        sql = sql + "@ANKMM)"

        Try

            With _command
                For i = 1 To UBound(wdata)

                    ' The single command object is reused for every row, so the parameters from
                    ' the previous row must be cleared first.
                    _command.Parameters.Clear()

                    ' The ID is the array position, so stored IDs run 1 to n in array order,
                    ' whatever the records contain.
                    _command.Parameters.Add("@ID", DbType.Int16).Value = i
                    _command.Parameters.Add("@ProductName", DbType.String).Value = wdata(i).ProductName
                    _command.Parameters.Add("@ModelName", DbType.String).Value = wdata(i).ModelName
                    _command.Parameters.Add("@BPLType", DbType.String).Value = wdata(i).Plate.Type
                    _command.Parameters.Add("@BPLBx", DbType.Double).Value = wdata(i).Plate.Bx
                    _command.Parameters.Add("@BPLBy", DbType.Double).Value = wdata(i).Plate.By
                    _command.Parameters.Add("@BPLTT", DbType.Double).Value = wdata(i).Plate.TT

                    _command.Parameters.Add("@BPLdx", DbType.Double).Value = wdata(i).Plate.dx
                    _command.Parameters.Add("@BPLdy", DbType.Double).Value = wdata(i).Plate.dy
                    _command.Parameters.Add("@BPLex", DbType.Double).Value = wdata(i).Plate.ex
                    _command.Parameters.Add("@BPLey", DbType.Double).Value = wdata(i).Plate.ey
                    _command.Parameters.Add("@BPLMM", DbType.String).Value = wdata(i).Plate.MM

                    _command.Parameters.Add("@ANKex1", DbType.Double).Value = wdata(i).Bolt.ex1
                    _command.Parameters.Add("@ANKex2", DbType.Double).Value = wdata(i).Bolt.ex2
                    _command.Parameters.Add("@ANKex3", DbType.Double).Value = wdata(i).Bolt.ex3
                    _command.Parameters.Add("@ANKey1", DbType.Double).Value = wdata(i).Bolt.ey1
                    _command.Parameters.Add("@ANKey2", DbType.Double).Value = wdata(i).Bolt.ey2
                    _command.Parameters.Add("@ANKey3", DbType.Double).Value = wdata(i).Bolt.ey3

                    _command.Parameters.Add("@ANKAB", DbType.String).Value = wdata(i).Bolt.AB
                    _command.Parameters.Add("@ANKLL", DbType.Double).Value = wdata(i).Bolt.LL
                    _command.Parameters.Add("@ANKLT", DbType.Double).Value = wdata(i).Bolt.LT
                    _command.Parameters.Add("@ANKMM", DbType.String).Value = wdata(i).Bolt.MM

                    _command.CommandText = sql
                    ret = _command.ExecuteNonQuery

                    ' ExecuteNonQuery returns the number of affected rows. Resetting a positive
                    ' count to 0 keeps ret meaning success until an exception sets an error code.
                    If ret > 0 Then
                        ret = 0
                    End If

                Next
            End With

        Catch exSql As SQLiteException
            ' An exception stops the loop at the failing row. Rows inserted before it are not
            ' undone here.
            ret = exSql.ErrorCode
        Catch exGeneral As System.Exception
            _lastErrorMessage = exGeneral.Message
            ret = 10000
        End Try

        If ret <> 0 Then
            _succeeded = False
        End If
        If AutoAccess = True Then Close()

        ' Job info and the array write run only after a fully successful insert.
        ' DevelopmentFlag.StaChangePolyCalc1 decides whether WriteArrays gets False or True.
        If ret = 0 Then
            UpdateJobInfo()
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If

        Return ret

    End Function

#End Region

End Class
End Namespace
