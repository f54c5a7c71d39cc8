' Reads every row of the SQLite FFFSTA table into a 1-based structure array, creates that table,
' and writes a KUISTA structure array as one parameterised INSERT per element. Both public methods
' open the connection before their work and close it afterwards only when AutoAccess is True, and
' both run their SQL through the shared _command. They return 0 on success, the SQLiteException
' error code, or 10000 for any other failure, and they clear _succeeded whenever the result is not
' 0. WriteKUISTA calls CreateKuistaTable before inserting, and after a fully successful write it
' calls UpdateJobInfo and WriteArrays.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Returns 0 both on success and when GetRecordNumber reports no rows. Filled entries run from
    ''' rdata(1) to rdata(maxR), and index 0 is never filled.
    ''' </summary>
    Public Function ReadFFFSTA(ByRef rdata() As FileFormat.FFFSTAxStructure) As Integer
        Dim sSql As String
        Dim maxR As Integer
        Dim i As Integer
        Dim rcnt As Integer
        Dim rDb As SQLiteDataReader = Nothing

        Dim rValue As Integer = 0

        ' The caller gets a one-slot array, not Nothing, even on the early return for an empty
        ' table.
        ReDim rdata(0)

        If (AutoAccess = True) Then Open()
        ' The array is sized from this count before the SELECT runs, so the row loop below relies
        ' on the count matching the rows the reader returns.
        maxR = GetRecordNumber("FFFSTA", "")
        If (maxR < 1) Then
            If (AutoAccess = True) Then Close()
            Return 0
        End If
        ' With maxR = 3, the indexes are 0..3. Slots 1..3 each get a new instance, so any field
        ' whose column is NULL keeps the value it was constructed with.
        ReDim rdata(maxR)
        For i = 1 To maxR
            rdata(i) = New FileFormat.FFFSTAxStructure
        Next i

        sSql = "SELECT * FROM FFFSTA"
        Try
            _command.CommandText = sSql
            rDb = _command.ExecuteReader
            ' rcnt is the array index of the row being filled, starting at 1 to match the 1-based
            ' layout.
            rcnt = 1
            Do
                ' The Boolean result of Read is discarded. The loop ends only when HasRows is
                ' False.
                Call rDb.Read()
                If (rDb.HasRows = False) Then Exit Do

                ' Columns are matched by name, so the table's column order does not matter. NULL
                ' values are skipped, and names with no Case, such as the ID key, fall through to
                ' Case Else and are ignored.
                For i = 0 To rDb.FieldCount - 1
                    If (rDb.IsDBNull(i) = False) Then
                        Select Case rDb.GetName(i)
                            Case "Fugo" : rdata(rcnt).Fugo = CStr(rDb.Item("Fugo"))
                            Case "Type" : rdata(rcnt).Type = CInt(rDb.Item("Type"))
                            Case "KUIT" : rdata(rcnt).KUIT = CInt(rDb.Item("KUIT"))
                            Case "KEI" : rdata(rcnt).KEI = CDbl(rDb.Item("KEI"))
                            Case "KEI2" : rdata(rcnt).KEI2 = CDbl(rDb.Item("KEI2"))
                            Case "KEI3" : rdata(rcnt).KEI3 = CDbl(rDb.Item("KEI3"))
                            Case "PIT" : rdata(rcnt).PIT = CDbl(rDb.Item("PIT"))
                            Case "Aki" : rdata(rcnt).Aki = CDbl(rDb.Item("Aki"))
                            Case "KUIL" : rdata(rcnt).KUIL = CDbl(rDb.Item("KUIL"))
                            Case "KUIDep" : rdata(rcnt).KUIDep = CDbl(rDb.Item("KUIDep"))
                            Case "KUIM" : rdata(rcnt).KUIM = CInt(rDb.Item("KUIM"))
                            Case "DXY" : rdata(rcnt).DXY = CStr(rDb.Item("DXY"))
                            Case "BB1" : rdata(rcnt).BB1 = CDbl(rDb.Item("BB1"))
                            Case "BB2" : rdata(rcnt).BB2 = CDbl(rDb.Item("BB2"))
                            Case "FH1" : rdata(rcnt).FH1 = CDbl(rDb.Item("FH1"))
                            Case "FH2" : rdata(rcnt).FH2 = CDbl(rDb.Item("FH2"))
                            Case "STE" : rdata(rcnt).STE = CDbl(rDb.Item("STE"))
                            Case "GRI" : rdata(rcnt).GRI = CDbl(rDb.Item("GRI"))
                            ' Column names with a DKIN_ or UKIN_ prefix are flattened forms of the
                            ' nested DKIN and UKIN members and are written back into them.
                            Case "DKIN_YNUM" : rdata(rcnt).DKIN.YNUM = CInt(rDb.Item("DKIN_YNUM"))
                            Case "DKIN_YKEI" : rdata(rcnt).DKIN.YKEI = CStr(rDb.Item("DKIN_YKEI"))
                            Case "DKIN_TNUM" : rdata(rcnt).DKIN.TNUM = CInt(rDb.Item("DKIN_TNUM"))
                            Case "DKIN_TKEI" : rdata(rcnt).DKIN.TKEI = CStr(rDb.Item("DKIN_TKEI"))
                            Case "DKIN_NNUM" : rdata(rcnt).DKIN.NNUM = CInt(rDb.Item("DKIN_NNUM"))
                            Case "DKIN_NKEI" : rdata(rcnt).DKIN.NKEI = CStr(rDb.Item("DKIN_NKEI"))
                            Case "UKIN_YNUM" : rdata(rcnt).UKIN.YNUM = CInt(rDb.Item("UKIN_YNUM"))
                            Case "UKIN_YKEI" : rdata(rcnt).UKIN.YKEI = CStr(rDb.Item("UKIN_YKEI"))
                            Case "UKIN_TNUM" : rdata(rcnt).UKIN.TNUM = CInt(rDb.Item("UKIN_TNUM"))
                            Case "UKIN_TKEI" : rdata(rcnt).UKIN.TKEI = CStr(rDb.Item("UKIN_TKEI"))
                            Case "UKIN_NNUM" : rdata(rcnt).UKIN.NNUM = CInt(rDb.Item("UKIN_NNUM"))
                            Case "UKIN_NKEI" : rdata(rcnt).UKIN.NKEI = CStr(rDb.Item("UKIN_NKEI"))
                            Case "CX" : rdata(rcnt).CX = CDbl(rDb.Item("CX"))
                            Case "CY" : rdata(rcnt).CY = CDbl(rDb.Item("CY"))
                            Case "ex" : rdata(rcnt).ex = CDbl(rDb.Item("ex"))
                            Case "ey" : rdata(rcnt).ey = CDbl(rDb.Item("ey"))
                            Case "Typ" : rdata(rcnt).Typ = CStr(rDb.Item("Typ"))
                            Case "KSOU" : rdata(rcnt).KSOU = CStr(rDb.Item("KSOU"))
                            Case "KLVL" : rdata(rcnt).KLVL = CDbl(rDb.Item("KLVL"))
                            Case "ActiveFlag" : rdata(rcnt).ActiveFlag = CInt(rDb.Item("ActiveFlag"))
                            Case "TunagiKEI" : rdata(rcnt).TunagiKEI = CStr(rDb.Item("TunagiKEI")) ' Ver.24.12.0.4 20241008 Added
                            Case "TunagiNUM" : rdata(rcnt).TunagiNUM = CInt(rDb.Item("TunagiNUM"))
                            Case Else
                        End Select
                    End If
                Next i

                ' After the loop, rcnt is one more than the number of rows read: three rows leave
                ' rcnt = 4.
                rcnt += 1
            Loop

            ' rcnt = 1 means no row was read even though the count was at least 1, and that case
            ' is reported as 10000.
            If (rcnt < 2) Then
                rValue = 10000
            End If
            rDb.Close()
        Catch Es As SQLiteException
            ' A SQLite failure returns the provider's error code unchanged. _lastErrorMessage is
            ' not set on this path.
            rValue = Es.ErrorCode
        Catch Ex As Exception
            ' Any other exception, including an index beyond maxR, keeps its message and maps to
            ' 10000.
            _lastErrorMessage = Ex.Message
            rValue = 10000
        Finally
            ' This closes the reader only when an exception left it open, because the success path
            ' already closed it.
            If (rDb IsNot Nothing) AndAlso (rDb.IsClosed = False) Then rDb.Close()
        End Try


        ' _succeeded is only ever set to False here, never back to True.
        If (rValue <> 0) Then _succeeded = False
        If (AutoAccess = True) Then Close()
        Return rValue
    End Function

    ''' <summary>
    ''' Returns False only if an exception reaches the outer Catch. Failures inside AddColumn are
    ''' swallowed by the inner Try.
    ''' </summary>
    Private Function CreateFFFSTATable() As Boolean
        Dim sEmessage As String = String.Empty
        Dim [Cstr] As String
        Dim bRes As Boolean = True

        ' The column names must match the Case labels in ReadFFFSTA for a column to be read back.
        ' ID is the primary key and is not read.
        [Cstr] = "CREATE TABLE  IF NOT EXISTS FFFSTA( "
        [Cstr] += "ID INTEGER(4) Primary Key,"
        [Cstr] += "Fugo TEXT(32) ,"
        [Cstr] += "Type INTEGER(3) ,"
        [Cstr] += "KUIT INTEGER(1) ,"
        [Cstr] += "KEI REAL ,"
        [Cstr] += "KEI2 REAL ,"
        [Cstr] += "KEI3 REAL ,"
        [Cstr] += "PIT REAL ,"
        [Cstr] += "Aki REAL ,"
        [Cstr] += "KUIL REAL ,"
        [Cstr] += "KUIDep REAL ,"
        [Cstr] += "KUIM INTEGER(2) ,"
        [Cstr] += "DXY TEXT(1) ,"
        [Cstr] += "BB1 REAL ,"
        [Cstr] += "BB2 REAL ,"
        [Cstr] += "FH1 REAL ,"
        [Cstr] += "FH2 REAL ,"
        [Cstr] += "STE REAL ,"
        [Cstr] += "GRI REAL ,"
        [Cstr] += "DKIN_YNUM INTEGER(2) ,"
        [Cstr] += "DKIN_YKEI TEXT(3) ,"
        [Cstr] += "DKIN_TNUM INTEGER(2) ,"
        [Cstr] += "DKIN_TKEI TEXT(3) ,"
        [Cstr] += "DKIN_NNUM INTEGER(2) ,"
        [Cstr] += "DKIN_NKEI TEXT(3) ,"
        [Cstr] += "UKIN_YNUM INTEGER(2) ,"
        [Cstr] += "UKIN_YKEI TEXT(3) ,"
        [Cstr] += "UKIN_TNUM INTEGER(2) ,"
        [Cstr] += "UKIN_TKEI TEXT(3) ,"
        [Cstr] += "UKIN_NNUM INTEGER(2) ,"
        [Cstr] += "UKIN_NKEI TEXT(3) ,"
        [Cstr] += "CX REAL ,"
        [Cstr] += "CY REAL ,"
        [Cstr] += "ex REAL ,"
        [Cstr] += "ey REAL ,"
        [Cstr] += "Typ TEXT(1) ,"
        [Cstr] += "KSOU TEXT(2) ,"
        [Cstr] += "KLVL REAL,"
        [Cstr] += "ActiveFlag INTEGER(1) ,"
        ' Ver.24.12.0.4 20241008  Added
        [Cstr] += "TunagiKEI TEXT(3),"
        ' End of Ver.24.12.0.4 20241008  Added
        ' Ver.26.0.0 20241221  Added
        [Cstr] += "TunagiNUM INTEGER(2))"
        ' Ver.26.0.0 20241221  End of Addition

        Try

            ' IF NOT EXISTS keeps this statement harmless when the table is already present.
            _command.CommandText = [Cstr]
            ' When ExecuteNonQuery reports a negative count, the two later columns are added to
            ' the table in case it predates them. ClearTable is then called on it.
            If (_command.ExecuteNonQuery < 0) Then
                Dim tablename As String = "FFFSTA"
                Try
                    ' Ver.24.12.0.4 20241008  Added
                    AddColumn(tablename, "TunagiKEI", "TEXT(3)")
                    ' End of Ver.24.12.0.4 20241008  Added
                    ' Ver.26.0.0 20241221  Added
                    AddColumn(tablename, "TunagiNUM", "INTEGER(2)")
                    ' Ver.26.0.0 20241221  End of Addition
                Catch ex As Exception
                End Try

                ' This runs even if either AddColumn call threw, because the inner Catch discards
                ' the exception.
                ClearTable(tablename)
            End If
        Catch ex As Exception
            bRes = False
        End Try

        Return bRes
    End Function

    ''' <summary>
    ''' wdata is 1-based, so element 0 is never written. The return codes follow ReadFFFSTA: 0, a
    ''' SQLite error code, or 10000.
    ''' </summary>
    Public Function WriteKUISTA(ByVal wdata() As FileFormat.KUISTAxStructure,
                                Optional ByVal HistoryFlag As Boolean = False) As Integer
        Dim retValue As Integer = 0
        Dim sSql As String

        If (AutoAccess = True) Then Open()
        ' The table is ensured before the empty-input checks, so it exists even when nothing is
        ' inserted.
        Call CreateKuistaTable()

        If (wdata Is Nothing) Then
            If (AutoAccess = True) Then Close()
            Return retValue
        End If
        ' An upper bound of 0 means only the unused slot exists, so the method returns 0 without
        ' writing anything.
        If (UBound(wdata) < 1) Then
            If (AutoAccess = True) Then Close()
            Return retValue
        End If

        ' Each column has a parameter of the same name with an @ prefix. The Add calls below must
        ' use these exact names.
        sSql = "INSERT INTO KUISTA("
        sSql += "ID,"
        sSql += "Fugo,"
        sSql += "KEI1,"
        sSql += "KEI1b,"
        sSql += "KEI2,"
        sSql += "KEI2b,"
        sSql += "TKIN_NUM1,"
        sSql += "TKIN_KEI1,"
        sSql += "TKIN_NUM2,"
        sSql += "TKIN_KEI2,"
        sSql += "BKIN_NUM1,"
        sSql += "BKIN_KEI1,"
        sSql += "BKIN_NUM2,"
        sSql += "BKIN_KEI2,"
        sSql += "THOOP_KEI,"
        sSql += "THOOP_PIT,"
        sSql += "BHOOP_KEI,"
        sSql += "BHOOP_PIT,"
        sSql += "TKINSTD_NUM,"
        sSql += "TKINSTD_KEI,"
        sSql += "BKINSTD_NUM,"
        sSql += "BKINSTD_KEI,"
        sSql += "ActiveFlag,"
        sSql += "KuiFugo)"
        sSql += " VALUES (  "
        sSql += "@ID,"
        sSql += "@Fugo,"
        sSql += "@KEI1,"
        sSql += "@KEI1b,"
        sSql += "@KEI2,"
        sSql += "@KEI2b,"
        sSql += "@TKIN_NUM1,"
        sSql += "@TKIN_KEI1,"
        sSql += "@TKIN_NUM2,"
        sSql += "@TKIN_KEI2,"
        sSql += "@BKIN_NUM1,"
        sSql += "@BKIN_KEI1,"
        sSql += "@BKIN_NUM2,"
        sSql += "@BKIN_KEI2,"
        sSql += "@THOOP_KEI,"
        sSql += "@THOOP_PIT,"
        sSql += "@BHOOP_KEI,"
        sSql += "@BHOOP_PIT,"
        sSql += "@TKINSTD_NUM,"
        sSql += "@TKINSTD_KEI,"
        sSql += "@BKINSTD_NUM,"
        sSql += "@BKINSTD_KEI,"
        sSql += "@ActiveFlag,"
        sSql += "@KuiFugo)"

        Try
            Dim i As Integer
            ' The stored ID is the array index, so three elements are inserted as IDs 1, 2 and 3
            ' whatever their position in any earlier data.
            For i = 1 To UBound(wdata)
                ' _command is reused for every row, so its parameters are cleared first. Without
                ' this, each Add would pile up a second parameter with the same name.
                _command.Parameters.Clear()
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", DbType.String).Value = wdata(i).Fugo
                _command.Parameters.Add("@KEI1", DbType.Int16).Value = wdata(i).KEI1
                _command.Parameters.Add("@KEI1b", DbType.Int16).Value = wdata(i).KEI1b
                _command.Parameters.Add("@KEI2", DbType.Int16).Value = wdata(i).KEI2
                _command.Parameters.Add("@KEI2b", DbType.Int16).Value = wdata(i).KEI2b
                _command.Parameters.Add("@TKIN_NUM1", DbType.Int16).Value = wdata(i).TKIN.NUM1
                _command.Parameters.Add("@TKIN_KEI1", DbType.String).Value = wdata(i).TKIN.KEI1
                _command.Parameters.Add("@TKIN_NUM2", DbType.Int16).Value = wdata(i).TKIN.NUM2
                _command.Parameters.Add("@TKIN_KEI2", DbType.String).Value = wdata(i).TKIN.KEI2
                _command.Parameters.Add("@BKIN_NUM1", DbType.Int16).Value = wdata(i).BKIN.NUM1
                _command.Parameters.Add("@BKIN_KEI1", DbType.String).Value = wdata(i).BKIN.KEI1
                _command.Parameters.Add("@BKIN_NUM2", DbType.Int16).Value = wdata(i).BKIN.NUM2
                _command.Parameters.Add("@BKIN_KEI2", DbType.String).Value = wdata(i).BKIN.KEI2
                _command.Parameters.Add("@THOOP_KEI", DbType.String).Value = wdata(i).THOOP.KEI
                _command.Parameters.Add("@THOOP_PIT", DbType.Int16).Value = wdata(i).THOOP.PIT
                _command.Parameters.Add("@BHOOP_KEI", DbType.String).Value = wdata(i).BHOOP.KEI
                _command.Parameters.Add("@BHOOP_PIT", DbType.Int16).Value = wdata(i).BHOOP.PIT
                _command.Parameters.Add("@TKINSTD_NUM", DbType.Int16).Value = wdata(i).TKINSTD.NUM
                _command.Parameters.Add("@TKINSTD_KEI", DbType.String).Value = wdata(i).TKINSTD.KEI
                _command.Parameters.Add("@BKINSTD_NUM", DbType.Int16).Value = wdata(i).BKINSTD.NUM
                _command.Parameters.Add("@BKINSTD_KEI", DbType.String).Value = wdata(i).BKINSTD.KEI
                _command.Parameters.Add("@ActiveFlag", DbType.Int16).Value = wdata(i).ActiveFlag
                _command.Parameters.Add("@KuiFugo", DbType.String).Value = wdata(i).KuiFugo
                _command.CommandText = sSql
                ' Each iteration overwrites retValue, so after the loop it holds only the last
                ' row's result. One affected row maps to 0, zero rows map to 10000, and a negative
                ' count is kept as it is.
                retValue = _command.ExecuteNonQuery
                If (retValue > 0) Then
                    retValue = 0
                ElseIf (retValue = 0) Then
                    retValue = 10000
                End If
            Next i
        Catch Es As SQLiteException
            ' An exception ends the loop at the failing row, and rows inserted before it are not
            ' removed here.
            retValue = Es.ErrorCode
        Catch Ex As Exception
            _lastErrorMessage = Ex.Message
            retValue = 10000
        End Try

        ' As in ReadFFFSTA, a failure clears _succeeded, and the connection is closed afterwards
        ' only when AutoAccess is True.
        If (retValue <> 0) Then _succeeded = False
        If (AutoAccess = True) Then Close()

        ' The follow-up calls run only when the final status is 0, and after any AutoAccess close.
        ' WriteArrays gets False when StaChangePolyCalc1 is set and True otherwise.
        If retValue = 0 Then
            UpdateJobInfo()
            If BasicTool.DevelopmentFlag.StaChangePolyCalc1 Then
                WriteArrays(False)
            Else
                WriteArrays(True)
            End If
        End If

        Return retValue
    End Function

End Class

End Namespace
