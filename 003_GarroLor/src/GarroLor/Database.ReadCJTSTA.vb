' Loads the rows of the CJTSTA table into a 1-based array of CJTSTAxStructure records, copying
' each non-null column into the matching top-level field or into the nested XFlange, XWebH3,
' XWebH4, YFlange, YWebH3 or YWebH4 member. The caller passes the array ByRef and gets it resized,
' and an Integer status comes back: 0 for success or an empty table, the SQLite error code, or
' 10000 for other failures. When AutoAccess is set the method opens and closes the connection
' itself; otherwise the caller must open it first so _command can run. A nonzero status also
' clears _succeeded, which this partial Database class shares.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "Read"

    ''' <summary>
    ''' Returns the status code and fills CJTSTAdata so that records sit at indices 1 through the
    ''' row count, with index 0 not filled by this method.
    ''' </summary>
    Public Function ReadCJTSTA(ByRef CJTSTAdata() As FileFormat.CJTSTAxStructure) As Integer
        Dim stat As Integer = 0
        ' Resizing first means that on the empty-table path the caller still gets a one-element
        ' array rather than whatever it passed in.
        ReDim CJTSTAdata(0)

        ' With AutoAccess off, no connection is opened here, so a caller that has not opened one
        ' will fail at GetRecordNumber or ExecuteReader.
        If AutoAccess Then Open()
        Dim iCnt As Integer
        ' The count from GetRecordNumber sizes the array before the query runs; the reader loop
        ' writes by position, so it must be at least the number of rows SELECT returns.
        Dim intRecordNumber As Integer = GetRecordNumber("CJTSTA", "")
        ' A count of zero or less is treated as success: the connection is released and 0 is
        ' returned without touching _succeeded.
        If intRecordNumber < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If
        ' ReDim to N gives N+1 elements, for example 3 rows give indices 0 to 3, with rows stored
        ' at 1, 2 and 3.
        ReDim CJTSTAdata(intRecordNumber)
        ' Each slot is created up front so that columns that are null or unknown leave the
        ' constructor's values in place instead of an empty slot.
        For iCnt = 1 To intRecordNumber Step 1
            CJTSTAdata(iCnt) = New FileFormat.CJTSTAxStructure
        Next iCnt

        Dim strSQL As String
        strSQL = "SELECT * FROM CJTSTA"
        Dim SQLite As SQLiteDataReader = Nothing
        Try
            ' The shared _command object is reused, so its CommandText is overwritten for this
            ' query.
            _command.CommandText = strSQL
            SQLite = _command.ExecuteReader

            ' The write position restarts at 1 to match the 1-based layout set up above.
            iCnt = 1
            Do While True
                SQLite.Read()
                ' The loop's only exit is HasRows turning false; any exception inside it is
                ' instead routed to the handlers below.
                If Not SQLite.HasRows Then Exit Do

                Dim i As Integer
                For i = 0 To SQLite.FieldCount - 1
                    ' Null columns are skipped, so the field keeps the value set when the slot was
                    ' created.
                    If SQLite.IsDBNull(i) = False Then
                        Dim strFieldName As String = SQLite.GetName(i)
                        ' Columns are matched by name, not position, so column order in the table
                        ' does not matter; a column with no Case here is silently ignored, and a
                        ' new column needs both a Case and a field.
                        Select Case strFieldName
                            Case "Fugo"
                                ' Item returns an Object that is converted implicitly to the
                                ' field's type; a value that cannot be converted throws and ends
                                ' up as status 10000.
                                CJTSTAdata(iCnt).Fugo = SQLite.Item("Fugo")
                            Case "Type"
                                CJTSTAdata(iCnt).Type = SQLite.Item("Type")
                            Case "BoltKEI"
                                CJTSTAdata(iCnt).BoltKEI = SQLite.Item("BoltKEI")
                            Case "BoltMate"
                                CJTSTAdata(iCnt).BoltMate = SQLite.Item("BoltMate")
                            Case "PlateMM"
                                CJTSTAdata(iCnt).PlateMM = SQLite.Item("PlateMM")
                            Case "ShapeHX"
                                CJTSTAdata(iCnt).ShapeHX = SQLite.Item("ShapeHX")
                            Case "ShapeHY"
                                CJTSTAdata(iCnt).ShapeHY = SQLite.Item("ShapeHY")
                            Case "ShapeClearance"
                                CJTSTAdata(iCnt).ShapeClearance = SQLite.Item("ShapeClearance")
                            Case "XFlange_isZigzag"
                                ' Columns prefixed XFlange_ are written into the nested XFlange
                                ' member, with the part after the underscore naming its field.
                                CJTSTAdata(iCnt).XFlange.isZigzag = SQLite.Item("XFlange_isZigzag")
                            Case "XFlange_nf"
                                CJTSTAdata(iCnt).XFlange.nf = SQLite.Item("XFlange_nf")
                            Case "XFlange_mf"
                                CJTSTAdata(iCnt).XFlange.mf = SQLite.Item("XFlange_mf")
                            Case "XFlange_KubiL"
                                CJTSTAdata(iCnt).XFlange.KubiL = SQLite.Item("XFlange_KubiL")
                            Case "XFlange_g1"
                                CJTSTAdata(iCnt).XFlange.g1 = SQLite.Item("XFlange_g1")
                            Case "XFlange_g2"
                                CJTSTAdata(iCnt).XFlange.g2 = SQLite.Item("XFlange_g2")
                            Case "XFlange_pitch"
                                CJTSTAdata(iCnt).XFlange.pitch = SQLite.Item("XFlange_pitch")
                            Case "XFlange_e1"
                                CJTSTAdata(iCnt).XFlange.e1 = SQLite.Item("XFlange_e1")
                            Case "XFlange_OutsideThickness"
                                CJTSTAdata(iCnt).XFlange.OutsideThickness = SQLite.Item("XFlange_OutsideThickness")
                            Case "XFlange_OutsideWidth"
                                CJTSTAdata(iCnt).XFlange.OutsideWidth = SQLite.Item("XFlange_OutsideWidth")
                            Case "XFlange_OutsideLength"
                                CJTSTAdata(iCnt).XFlange.OutsideLength = SQLite.Item("XFlange_OutsideLength")
                            Case "XFlange_InsideThickness"
                                CJTSTAdata(iCnt).XFlange.InsideThickness = SQLite.Item("XFlange_InsideThickness")
                            Case "XFlange_InsideWidth"
                                CJTSTAdata(iCnt).XFlange.InsideWidth = SQLite.Item("XFlange_InsideWidth")
                            Case "XFlange_InsideLength"
                                CJTSTAdata(iCnt).XFlange.InsideLength = SQLite.Item("XFlange_InsideLength")

                            Case "XWebH3_mw"
                                CJTSTAdata(iCnt).XWebH3.mw = SQLite.Item("XWebH3_mw")
                            Case "XWebH3_nw"
                                ' The column name and field name differ here: the nw column is
                                ' stored in BoltColumnCount, and the same holds for every web
                                ' group below.
                                CJTSTAdata(iCnt).XWebH3.BoltColumnCount = SQLite.Item("XWebH3_nw")
                            Case "XWebH3_KubiL"
                                CJTSTAdata(iCnt).XWebH3.KubiL = SQLite.Item("XWebH3_KubiL")
                            Case "XWebH3_pC"
                                CJTSTAdata(iCnt).XWebH3.pC = SQLite.Item("XWebH3_pC")
                            Case "XWebH3_pL"
                                CJTSTAdata(iCnt).XWebH3.pL = SQLite.Item("XWebH3_pL")
                            Case "XWebH3_e1"
                                ' The e1 column of each web group is stored in EdgeDistance,
                                ' unlike the flange groups, which keep the name e1.
                                CJTSTAdata(iCnt).XWebH3.EdgeDistance = SQLite.Item("XWebH3_e1")
                            Case "XWebH3_PlateThickness"
                                CJTSTAdata(iCnt).XWebH3.PlateThickness = SQLite.Item("XWebH3_PlateThickness")
                            Case "XWebH3_PlateWidth"
                                CJTSTAdata(iCnt).XWebH3.PlateWidth = SQLite.Item("XWebH3_PlateWidth")
                            Case "XWebH3_PlateLength"
                                CJTSTAdata(iCnt).XWebH3.PlateLength = SQLite.Item("XWebH3_PlateLength")

                            Case "XWebH4_mw"
                                CJTSTAdata(iCnt).XWebH4.mw = SQLite.Item("XWebH4_mw")
                            Case "XWebH4_nw"
                                CJTSTAdata(iCnt).XWebH4.BoltColumnCount = SQLite.Item("XWebH4_nw")
                            Case "XWebH4_KubiL"
                                CJTSTAdata(iCnt).XWebH4.KubiL = SQLite.Item("XWebH4_KubiL")
                            Case "XWebH4_pC"
                                CJTSTAdata(iCnt).XWebH4.pC = SQLite.Item("XWebH4_pC")
                            Case "XWebH4_pL"
                                CJTSTAdata(iCnt).XWebH4.pL = SQLite.Item("XWebH4_pL")
                            Case "XWebH4_e1"
                                CJTSTAdata(iCnt).XWebH4.EdgeDistance = SQLite.Item("XWebH4_e1")
                            Case "XWebH4_PlateThickness"
                                CJTSTAdata(iCnt).XWebH4.PlateThickness = SQLite.Item("XWebH4_PlateThickness")
                            Case "XWebH4_PlateWidth"
                                CJTSTAdata(iCnt).XWebH4.PlateWidth = SQLite.Item("XWebH4_PlateWidth")
                            Case "XWebH4_PlateLength"
                                CJTSTAdata(iCnt).XWebH4.PlateLength = SQLite.Item("XWebH4_PlateLength")

                            ' The Y groups repeat the X flange and web mappings column for column,
                            ' so a change to one axis normally needs the same change to the other.
                            Case "YFlange_isZigzag"
                                CJTSTAdata(iCnt).YFlange.isZigzag = SQLite.Item("YFlange_isZigzag")
                            Case "YFlange_nf"
                                CJTSTAdata(iCnt).YFlange.nf = SQLite.Item("YFlange_nf")
                            Case "YFlange_mf"
                                CJTSTAdata(iCnt).YFlange.mf = SQLite.Item("YFlange_mf")
                            Case "YFlange_KubiL"
                                CJTSTAdata(iCnt).YFlange.KubiL = SQLite.Item("YFlange_KubiL")
                            Case "YFlange_g1"
                                CJTSTAdata(iCnt).YFlange.g1 = SQLite.Item("YFlange_g1")
                            Case "YFlange_g2"
                                CJTSTAdata(iCnt).YFlange.g2 = SQLite.Item("YFlange_g2")
                            Case "YFlange_pitch"
                                CJTSTAdata(iCnt).YFlange.pitch = SQLite.Item("YFlange_pitch")
                            Case "YFlange_e1"
                                CJTSTAdata(iCnt).YFlange.e1 = SQLite.Item("YFlange_e1")
                            Case "YFlange_OutsideThickness"
                                CJTSTAdata(iCnt).YFlange.OutsideThickness = SQLite.Item("YFlange_OutsideThickness")
                            Case "YFlange_OutsideWidth"
                                CJTSTAdata(iCnt).YFlange.OutsideWidth = SQLite.Item("YFlange_OutsideWidth")
                            Case "YFlange_OutsideLength"
                                CJTSTAdata(iCnt).YFlange.OutsideLength = SQLite.Item("YFlange_OutsideLength")
                            Case "YFlange_InsideThickness"
                                CJTSTAdata(iCnt).YFlange.InsideThickness = SQLite.Item("YFlange_InsideThickness")
                            Case "YFlange_InsideWidth"
                                CJTSTAdata(iCnt).YFlange.InsideWidth = SQLite.Item("YFlange_InsideWidth")
                            Case "YFlange_InsideLength"
                                CJTSTAdata(iCnt).YFlange.InsideLength = SQLite.Item("YFlange_InsideLength")

                            Case "YWebH3_mw"
                                CJTSTAdata(iCnt).YWebH3.mw = SQLite.Item("YWebH3_mw")
                            Case "YWebH3_nw"
                                CJTSTAdata(iCnt).YWebH3.BoltColumnCount = SQLite.Item("YWebH3_nw")
                            Case "YWebH3_KubiL"
                                CJTSTAdata(iCnt).YWebH3.KubiL = SQLite.Item("YWebH3_KubiL")
                            Case "YWebH3_pC"
                                CJTSTAdata(iCnt).YWebH3.pC = SQLite.Item("YWebH3_pC")
                            Case "YWebH3_pL"
                                CJTSTAdata(iCnt).YWebH3.pL = SQLite.Item("YWebH3_pL")
                            Case "YWebH3_e1"
                                CJTSTAdata(iCnt).YWebH3.EdgeDistance = SQLite.Item("YWebH3_e1")
                            Case "YWebH3_PlateThickness"
                                CJTSTAdata(iCnt).YWebH3.PlateThickness = SQLite.Item("YWebH3_PlateThickness")
                            Case "YWebH3_PlateWidth"
                                CJTSTAdata(iCnt).YWebH3.PlateWidth = SQLite.Item("YWebH3_PlateWidth")
                            Case "YWebH3_PlateLength"
                                CJTSTAdata(iCnt).YWebH3.PlateLength = SQLite.Item("YWebH3_PlateLength")

                            Case "YWebH4_mw"
                                CJTSTAdata(iCnt).YWebH4.mw = SQLite.Item("YWebH4_mw")
                            Case "YWebH4_nw"
                                CJTSTAdata(iCnt).YWebH4.BoltColumnCount = SQLite.Item("YWebH4_nw")
                            Case "YWebH4_KubiL"
                                CJTSTAdata(iCnt).YWebH4.KubiL = SQLite.Item("YWebH4_KubiL")
                            Case "YWebH4_pC"
                                CJTSTAdata(iCnt).YWebH4.pC = SQLite.Item("YWebH4_pC")
                            Case "YWebH4_pL"
                                CJTSTAdata(iCnt).YWebH4.pL = SQLite.Item("YWebH4_pL")
                            Case "YWebH4_e1"
                                CJTSTAdata(iCnt).YWebH4.EdgeDistance = SQLite.Item("YWebH4_e1")
                            Case "YWebH4_PlateThickness"
                                CJTSTAdata(iCnt).YWebH4.PlateThickness = SQLite.Item("YWebH4_PlateThickness")
                            Case "YWebH4_PlateWidth"
                                CJTSTAdata(iCnt).YWebH4.PlateWidth = SQLite.Item("YWebH4_PlateWidth")
                            Case "YWebH4_PlateLength"
                                CJTSTAdata(iCnt).YWebH4.PlateLength = SQLite.Item("YWebH4_PlateLength")
                            ' ActiveFlag is the only top-level column after the nested groups.
                            Case "ActiveFlag"
                                CJTSTAdata(iCnt).ActiveFlag = SQLite.Item("ActiveFlag")
                        End Select
                    End If
                Next i
                ' After the loop, iCnt equals the number of rows read plus one.
                iCnt += 1
            Loop
            ' If no row was read even though the count was at least 1, the result is an error: for
            ' example a count of 2 with an empty reader leaves iCnt at 1 and the status at 10000.
            If iCnt < 2 Then stat = 10000
        Catch ex As SQLiteException
            ' The SQLite error code becomes the status directly, and _lastErrorMessage is not
            ' updated on this path.
            stat = ex.ErrorCode
        Catch ex As Exception
            ' For non-SQLite failures, such as a conversion error or an index past the array's
            ' upper bound, the message is kept and the status is set to 10000.
            _lastErrorMessage = ex.Message
            stat = 10000
        Finally
            ' The reader is closed on every path, including after an exception, before the
            ' connection may be closed below.
            If SQLite IsNot Nothing Then SQLite.Close()
        End Try
        ' This line only ever clears _succeeded; a successful read leaves its earlier value
        ' unchanged.
        If stat <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        ' Callers should test for 0, because 10000 and SQLite error codes both mean failure and
        ' the array may be only partly filled.
        Return stat
    End Function

#End Region

End Class
End Namespace
