' Loads the rebar control tables of one table group from SQLite into a 1-based array, then fills
' each table's per-diameter details from a second table. LoadControlTables counts the matching
' header rows, sizes and pre-creates the array, reads the header columns, and then calls
' LoadControlRecord once for each table it read. Both methods share the class's _command and
' _lastErrorMessage. The header reader is closed before any detail load reuses _command. Flgpost
' picks the Tbl-prefixed pair of tables or the unprefixed pair, and it is passed down so headers
' and details come from the same pair. Each call returns 0, 10000, or an SQLite error code.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database


#Region "ScadTekkinCtrl"

    ''' <summary>
    ''' Reads the rebar control tables of a table group and their details
    ''' </summary>
    ''' <param name="TblID">[I ]table group ID</param>
    ''' <param name="tekkinCtrl">[O ]control tables</param>
    ''' <param name="Flgpost">[I ]TRUE=Tbl table, FALSE=work table</param>
    ''' <returns>0 success
    '''          error code</returns>
    ''' <remarks></remarks>
    Private Function LoadControlTables(ByVal TblID As Integer, ByRef tekkinCtrl() As FileFormat.ScadTekkinCtrlxStructure, Optional ByVal Flgpost As Boolean = False) As Integer
        Dim iRet As Integer = 0
        Dim sTable As String = ""
        Dim sCMD As String = ""
        Dim sWhere As String = ""

        ' The flag only switches the table name, and LoadControlRecord gets the same flag, so
        ' TblScadTekkinCtrl is read with TblScadTekkin and ScadTekkinCtrl with ScadTekkin.
        If Flgpost = True Then sTable = "TblScadTekkinCtrl" Else sTable = "ScadTekkinCtrl"

        ' The integer is joined straight into the SQL text, so TblID 5 gives " WHERE TblID=5". The
        ' same clause is used for the count and for the SELECT, so both apply the same filter.
        sWhere = " WHERE TblID=" & TblID

        sCMD = "Select * FROM " + sTable + sWhere

        Dim myDs As SQLiteDataReader
        ' The count is taken before the SELECT runs and fixes the array size. The read loop below
        ' fills elements 1 upward from it.
        Dim nCnt As Integer = GetRecordNumber(sTable, sWhere)
        If nCnt < 1 Then
            ' An empty group is not an error. It returns 0 with a one-element array holding only
            ' the unused index 0, so callers looping from 1 to UBound(tekkinCtrl) do nothing.
            tekkinCtrl = New FileFormat.ScadTekkinCtrlxStructure(0) {}
            Return 0
        End If
        ' ReDim gives nCnt+1 elements and index 0 is left unused, so the tables sit at 1 to nCnt.
        ' For example, 3 matching rows give tekkinCtrl(0) to tekkinCtrl(3), with data in tekkinCtrl(1) to tekkinCtrl(3).
        ReDim tekkinCtrl(nCnt)

        ' Every used slot gets a fresh instance before reading. Any column that is NULL or missing
        ' for a row then keeps that instance's initial value.
        For i As Integer = 1 To nCnt
            tekkinCtrl(i) = New FileFormat.ScadTekkinCtrlxStructure
        Next

        Try
            _command.CommandText = sCMD
            myDs = _command.ExecuteReader()

            ' nCnt is reused here as the number of rows read so far, and it also serves as the
            ' index of the element being filled.
            nCnt = 0
            Do
                myDs.Read()
                If myDs.HasRows = False Then
                    Exit Do
                End If
                nCnt += 1
                ' Columns are matched by name, so their order in the table does not matter.
                ' Columns not named in the Select Case are ignored, and NULL values are skipped.
                For ii As Integer = 0 To myDs.FieldCount - 1
                    If myDs.IsDBNull(ii) = True Then Continue For
                    Select Case myDs.GetName(ii)
                        Case "TblID"
                            ' With Option Strict Off, the reader value is converted to the field's
                            ' type at run time. If a conversion fails, the exception is caught by
                            ' the general handler, which sets 10000.
                            tekkinCtrl(nCnt).TblID = myDs("TblID")
                            Continue For
                        Case "TableNo"
                            tekkinCtrl(nCnt).TableNo = myDs("TableNo")
                            Continue For
                        Case "TableName"
                            tekkinCtrl(nCnt).TableName = myDs("TableName")
                            Continue For
                        Case "UseFlag"
                            tekkinCtrl(nCnt).UseFlag = myDs("UseFlag")
                            Continue For
                    End Select
                Next
            Loop
            ' The reader must be closed here because LoadControlRecord sets a new CommandText on
            ' the same _command and opens its own reader.
            myDs.Close()
            ' This branch is reached when the count step found rows but the SELECT produced none.
            ' That case is reported as 10000, not as an empty success.
            If nCnt = 0 Then
                iRet = 10000
            Else
                For i As Integer = 1 To nCnt
                    ' Each call overwrites iRet, so the value returned reflects the last table
                    ' loaded. tekkinCtrl(i) is passed ByRef so the detail values land in the array element
                    ' itself.
                    iRet = LoadControlRecord(tekkinCtrl(i).TblID, tekkinCtrl(i).TableNo, tekkinCtrl(i), Flgpost)
                Next
            End If
        Catch exSQLite As SQLiteException
            ' SQLite failures return the provider's error code. _lastErrorMessage is not updated
            ' on this path.
            iRet = exSQLite.ErrorCode
        Catch ex As Exception
            ' Any other exception records its message and returns 10000. That is the same code
            ' used for a missing row, so only _lastErrorMessage tells the two apart.
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        ' After an error, tekkinCtrl keeps whatever it held at that point, which may be only
        ' partly loaded. Callers should check the return value before using it.
        Return iRet

    End Function

    ''' <summary>
    ''' Reads the details of one rebar control table
    ''' </summary>
    ''' <param name="TblID">[I ]table group ID</param>
    ''' <param name="TableNo">[I ]table number</param>
    ''' <param name="tekkinCtrl">[O ]control table</param>
    ''' <param name="Flgpost">[I ]TRUE=Tbl table, FALSE=work table</param>
    ''' <returns>0 success
    '''          error code</returns>
    ''' <remarks></remarks>
    Private Function LoadControlRecord(ByVal TblID As Integer, ByVal TableNo As Integer, ByRef tekkinCtrl As FileFormat.ScadTekkinCtrlxStructure, Optional ByVal Flgpost As Boolean = False) As Integer
        Dim iRet As Integer = 0
        Dim sTable As String = ""
        Dim sCMD As String = ""
        Dim sWhere As String = ""

        Dim myDs As SQLiteDataReader
        Dim bFlag As Boolean = False

        ' The detail table pairs with the control table chosen by the same flag in
        ' LoadControlTables.
        If Flgpost = True Then sTable = "TblScadTekkin" Else sTable = "ScadTekkin"

        ' The row is selected by both keys, so TblID 5 and TableNo 2 give " WHERE TblID=5 AND
        ' TableNo=2".
        sWhere = " WHERE TblID=" & TblID & " AND TableNo=" & TableNo

        sCMD = "Select * FROM " + sTable + sWhere

        Try
            _command.CommandText = sCMD
            myDs = _command.ExecuteReader()

            ' Only the first row returned is used. Any further rows with the same TblID and
            ' TableNo are ignored.
            myDs.Read()
            If myDs.HasRows Then
                ' Each column name is matched to one field of the structure. A name's D-number
                ' prefix selects the RebarNN member, and its suffix selects one of five values:
                ' MarkNo, OutSize, InSize, MoveDist or CircleNum.
                For ii As Integer = 0 To myDs.FieldCount - 1
                    ' NULL columns leave the caller's existing value in tekkinCtrl untouched, not reset.
                    If myDs.IsDBNull(ii) = True Then Continue For
                    Select Case myDs.GetName(ii)

                        Case "TblID"
                            ' TblID and TableNo are overwritten from the row. Because the WHERE
                            ' clause filters on the same values, they match the arguments.
                            tekkinCtrl.TblID = myDs("TblID")
                            Continue For
                        Case "TableNo"
                            tekkinCtrl.TableNo = myDs("TableNo")
                            Continue For
                        Case "D10_MarkNo"
                            ' D10 columns fill Rebar10. The same five-column pattern repeats for
                            ' each of the ten diameters from D10 up to D41.
                            tekkinCtrl.Rebar10.MarkNo = myDs("D10_MarkNo")
                            Continue For
                        Case "D10_OutSize"
                            tekkinCtrl.Rebar10.OutSize = myDs("D10_OutSize")
                            Continue For
                        Case "D10_InSize"
                            tekkinCtrl.Rebar10.InSize = myDs("D10_InSize")
                            Continue For
                        Case "D10_MoveDist"
                            tekkinCtrl.Rebar10.MoveDist = myDs("D10_MoveDist")
                            Continue For
                        Case "D10_CircleNum"
                            tekkinCtrl.Rebar10.CircleNum = myDs("D10_CircleNum")
                            Continue For
                        Case "D13_MarkNo"
                            tekkinCtrl.Rebar13.MarkNo = myDs("D13_MarkNo")
                            Continue For
                        Case "D13_OutSize"
                            tekkinCtrl.Rebar13.OutSize = myDs("D13_OutSize")
                            Continue For
                        Case "D13_InSize"
                            tekkinCtrl.Rebar13.InSize = myDs("D13_InSize")
                            Continue For
                        Case "D13_MoveDist"
                            tekkinCtrl.Rebar13.MoveDist = myDs("D13_MoveDist")
                            Continue For
                        Case "D13_CircleNum"
                            tekkinCtrl.Rebar13.CircleNum = myDs("D13_CircleNum")
                            Continue For
                        Case "D16_MarkNo"
                            tekkinCtrl.Rebar16.MarkNo = myDs("D16_MarkNo")
                            Continue For
                        Case "D16_OutSize"
                            tekkinCtrl.Rebar16.OutSize = myDs("D16_OutSize")
                            Continue For
                        Case "D16_InSize"
                            tekkinCtrl.Rebar16.InSize = myDs("D16_InSize")
                            Continue For
                        Case "D16_MoveDist"
                            tekkinCtrl.Rebar16.MoveDist = myDs("D16_MoveDist")
                            Continue For
                        Case "D16_CircleNum"
                            tekkinCtrl.Rebar16.CircleNum = myDs("D16_CircleNum")
                            Continue For
                        Case "D19_MarkNo"
                            tekkinCtrl.Rebar19.MarkNo = myDs("D19_MarkNo")
                            Continue For
                        Case "D19_OutSize"
                            tekkinCtrl.Rebar19.OutSize = myDs("D19_OutSize")
                            Continue For
                        Case "D19_InSize"
                            tekkinCtrl.Rebar19.InSize = myDs("D19_InSize")
                            Continue For
                        Case "D19_MoveDist"
                            tekkinCtrl.Rebar19.MoveDist = myDs("D19_MoveDist")
                            Continue For
                        Case "D19_CircleNum"
                            tekkinCtrl.Rebar19.CircleNum = myDs("D19_CircleNum")
                            Continue For

                        ' Blank lines only separate groups. Every case follows the same pattern of
                        ' assigning the value and then going to the next column.
                        Case "D22_MarkNo"
                            tekkinCtrl.Rebar22.MarkNo = myDs("D22_MarkNo")
                            Continue For
                        Case "D22_OutSize"
                            tekkinCtrl.Rebar22.OutSize = myDs("D22_OutSize")
                            Continue For
                        Case "D22_InSize"
                            tekkinCtrl.Rebar22.InSize = myDs("D22_InSize")
                            Continue For
                        Case "D22_MoveDist"
                            tekkinCtrl.Rebar22.MoveDist = myDs("D22_MoveDist")
                            Continue For
                        Case "D22_CircleNum"
                            tekkinCtrl.Rebar22.CircleNum = myDs("D22_CircleNum")
                            Continue For
                        Case "D25_MarkNo"
                            tekkinCtrl.Rebar25.MarkNo = myDs("D25_MarkNo")
                            Continue For
                        Case "D25_OutSize"
                            tekkinCtrl.Rebar25.OutSize = myDs("D25_OutSize")
                            Continue For
                        Case "D25_InSize"
                            tekkinCtrl.Rebar25.InSize = myDs("D25_InSize")
                            Continue For
                        Case "D25_MoveDist"
                            tekkinCtrl.Rebar25.MoveDist = myDs("D25_MoveDist")
                            Continue For
                        Case "D25_CircleNum"
                            tekkinCtrl.Rebar25.CircleNum = myDs("D25_CircleNum")
                            Continue For

                        ' The D29 columns fill Rebar29 in the same way. Each group is independent,
                        ' so a NULL in one group does not affect the others.
                        Case "D29_MarkNo"
                            tekkinCtrl.Rebar29.MarkNo = myDs("D29_MarkNo")
                            Continue For
                        Case "D29_OutSize"
                            tekkinCtrl.Rebar29.OutSize = myDs("D29_OutSize")
                            Continue For
                        Case "D29_InSize"
                            tekkinCtrl.Rebar29.InSize = myDs("D29_InSize")
                            Continue For
                        Case "D29_MoveDist"
                            tekkinCtrl.Rebar29.MoveDist = myDs("D29_MoveDist")
                            Continue For
                        Case "D29_CircleNum"
                            tekkinCtrl.Rebar29.CircleNum = myDs("D29_CircleNum")
                            Continue For
                        Case "D32_MarkNo"
                            tekkinCtrl.Rebar32.MarkNo = myDs("D32_MarkNo")
                            Continue For
                        Case "D32_OutSize"
                            tekkinCtrl.Rebar32.OutSize = myDs("D32_OutSize")
                            Continue For
                        Case "D32_InSize"
                            tekkinCtrl.Rebar32.InSize = myDs("D32_InSize")
                            Continue For
                        Case "D32_MoveDist"
                            tekkinCtrl.Rebar32.MoveDist = myDs("D32_MoveDist")
                            Continue For
                        Case "D32_CircleNum"
                            tekkinCtrl.Rebar32.CircleNum = myDs("D32_CircleNum")
                            Continue For
                        Case "D35_MarkNo"
                            tekkinCtrl.Rebar35.MarkNo = myDs("D35_MarkNo")
                            Continue For
                        Case "D35_OutSize"
                            tekkinCtrl.Rebar35.OutSize = myDs("D35_OutSize")
                            Continue For
                        Case "D35_InSize"
                            tekkinCtrl.Rebar35.InSize = myDs("D35_InSize")
                            Continue For
                        Case "D35_MoveDist"
                            tekkinCtrl.Rebar35.MoveDist = myDs("D35_MoveDist")
                            Continue For
                        Case "D35_CircleNum"
                            tekkinCtrl.Rebar35.CircleNum = myDs("D35_CircleNum")
                            Continue For

                        Case "D38_MarkNo"
                            tekkinCtrl.Rebar38.MarkNo = myDs("D38_MarkNo")
                            Continue For
                        Case "D38_OutSize"
                            tekkinCtrl.Rebar38.OutSize = myDs("D38_OutSize")
                            Continue For
                        Case "D38_InSize"
                            tekkinCtrl.Rebar38.InSize = myDs("D38_InSize")
                            Continue For
                        Case "D38_MoveDist"
                            tekkinCtrl.Rebar38.MoveDist = myDs("D38_MoveDist")
                            Continue For
                        Case "D38_CircleNum"
                            tekkinCtrl.Rebar38.CircleNum = myDs("D38_CircleNum")
                            Continue For
                        ' D41 is the last group handled. Adding a diameter needs both a new
                        ' RebarNN member in the structure and five new cases here, or its columns
                        ' are silently skipped.
                        Case "D41_MarkNo"
                            tekkinCtrl.Rebar41.MarkNo = myDs("D41_MarkNo")
                            Continue For
                        Case "D41_OutSize"
                            tekkinCtrl.Rebar41.OutSize = myDs("D41_OutSize")
                            Continue For
                        Case "D41_InSize"
                            tekkinCtrl.Rebar41.InSize = myDs("D41_InSize")
                            Continue For
                        Case "D41_MoveDist"
                            tekkinCtrl.Rebar41.MoveDist = myDs("D41_MoveDist")
                            Continue For
                        Case "D41_CircleNum"
                            tekkinCtrl.Rebar41.CircleNum = myDs("D41_CircleNum")
                            Continue For
                    End Select
                Next
                ' bFlag is set only after a row has been processed. It separates a found row, even
                ' one whose columns were all NULL, from no row at all.
                bFlag = True
            End If
            ' Closing the reader here lets the next LoadControlRecord call in the caller's loop
            ' reuse _command.
            myDs.Close()
            ' With no matching row, tekkinCtrl is returned as passed in and the call reports 10000.
            If bFlag = False Then
                iRet = 10000
            End If
        Catch exSQLite As SQLiteException
            ' As in LoadControlTables, SQLite failures pass the provider's error code through
            ' without setting _lastErrorMessage.
            iRet = exSQLite.ErrorCode
        Catch ex As Exception
            ' Any other exception, including a failed value conversion, records the message and
            ' returns 10000. Fields assigned before the failure stay in tekkinCtrl.
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        ' 0 is returned only when a row was found and no exception occurred.
        Return iRet

    End Function


#End Region


End Class
End Namespace
