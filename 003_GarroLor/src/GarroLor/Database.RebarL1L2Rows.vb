' Writes arrays of rebar L1L2 records into the SQLite tables TblRebarL1L2 and RebarL1L2, and reads
' them back from TblRebarL1L2, all through the class's shared _command object. Arrays are treated
' as 1-based: slot 0 is never written on save and never filled on load, so a record count of N
' means an array with upper bound N. Each database row flattens one structure, with its L123(0)
' set under the plain column names and its L123(1) set under the N-prefixed names. Every method
' returns 0 on success, the SQLite error code on a database exception, or 10000 for any other
' failure (setting _lastErrorMessage in that case).
Imports System.Data.SQLite
Imports SCLib4


Namespace GarroLor
Partial Public Class Database


#Region "Tbl Rebar L1L2"
    ''' <summary>
    ''' Inserts one TblRebarL1L2 row per array element from index 1 to UBound, all tagged with
    ''' aiTblID. An array with upper bound 0 inserts nothing and returns 0. The first failing insert
    ''' ends the loop, and rows already inserted by this call are not removed here.
    ''' </summary>
    Private Function SaveRebarTableRows(ByVal aiTblID As Integer, ByVal alL1L2() As FileFormat.RebarL1L2xStructure) As Integer

        Dim lsSQL As String
        Dim liInd As Integer
        Dim liRet As Integer = 0

        ' The column list and the parameter list below must stay in the same order and count, and
        ' must match the parameter names bound inside the loop.
        lsSQL = "INSERT INTO TblRebarL1L2("

        lsSQL &= "TblID,"
        lsSQL &= "ID,"
        lsSQL &= "Fc1,"
        lsSQL &= "Fc2,"
        lsSQL &= "BarMate1,"
        lsSQL &= "BarMate2,"
        lsSQL &= "BarMate3,"
        lsSQL &= "BarMate4,"
        lsSQL &= "BarMate5,"
        lsSQL &= "L1,"
        lsSQL &= "L2,"
        lsSQL &= "L3B,"
        lsSQL &= "L3Sd,"
        lsSQL &= "L3Sm,"
        lsSQL &= "L2V,"
        lsSQL &= "L3Vd,"
        lsSQL &= "L3Vm,"
        lsSQL &= "NL1,"
        lsSQL &= "NL2,"
        lsSQL &= "NL3B,"
        lsSQL &= "NL3Sd,"
        lsSQL &= "NL3Sm,"
        lsSQL &= "NL2V,"
        lsSQL &= "NL3Vd,"
        lsSQL &= "NL3Vm)"

        lsSQL &= " VALUES (  "
        lsSQL &= "@TblID,"
        lsSQL &= "@ID,"
        lsSQL &= "@Fc1,"
        lsSQL &= "@Fc2,"
        lsSQL &= "@BarMate1,"
        lsSQL &= "@BarMate2,"
        lsSQL &= "@BarMate3,"
        lsSQL &= "@BarMate4,"
        lsSQL &= "@BarMate5,"
        lsSQL &= "@L1,"
        lsSQL &= "@L2,"
        lsSQL &= "@L3B,"
        lsSQL &= "@L3Sd,"
        lsSQL &= "@L3Sm,"
        lsSQL &= "@L2V,"
        lsSQL &= "@L3Vd,"
        lsSQL &= "@L3Vm,"
        lsSQL &= "@NL1,"
        lsSQL &= "@NL2,"
        lsSQL &= "@NL3B,"
        lsSQL &= "@NL3Sd,"
        lsSQL &= "@NL3Sm,"
        lsSQL &= "@NL2V,"
        lsSQL &= "@NL3Vd,"
        lsSQL &= "@NL3Vm)"

        Try
            ' Starting at 1 skips slot 0, matching the layout that LoadRebarTable produces. If
            ' alL1L2 is Nothing, UBound throws and the general handler returns 10000.
            For liInd = 1 To UBound(alL1L2)
                ' The command object is shared by the whole class, so parameters left over from a
                ' previous row or a previous statement are cleared before each row is bound.
                _command.Parameters.Clear()

                _command.Parameters.Add("@TblID", DbType.Int16).Value = aiTblID
                ' ID is the element's position in the array, not a value taken from the structure.
                ' For an array with upper bound 3, the rows get IDs 1, 2 and 3.
                _command.Parameters.Add("@ID", DbType.Int16).Value = liInd

                _command.Parameters.Add("@Fc1", DbType.Double).Value = alL1L2(liInd).Fc1
                _command.Parameters.Add("@Fc2", DbType.Double).Value = alL1L2(liInd).Fc2

                _command.Parameters.Add("@BarMate1", DbType.String).Value = alL1L2(liInd).BarMate(1)
                _command.Parameters.Add("@BarMate2", DbType.String).Value = alL1L2(liInd).BarMate(2)
                _command.Parameters.Add("@BarMate3", DbType.String).Value = alL1L2(liInd).BarMate(3)
                _command.Parameters.Add("@BarMate4", DbType.String).Value = alL1L2(liInd).BarMate(4)
                _command.Parameters.Add("@BarMate5", DbType.String).Value = alL1L2(liInd).BarMate(5)

                ' L123(0) fills the plain L-columns and L123(1) fills the N-prefixed columns.
                ' LoadRebarTable relies on the same mapping when it reads rows back.
                _command.Parameters.Add("@L1", DbType.Int16).Value = alL1L2(liInd).L123(0).L1
                _command.Parameters.Add("@L2", DbType.Int16).Value = alL1L2(liInd).L123(0).L2
                _command.Parameters.Add("@L3B", DbType.Int16).Value = alL1L2(liInd).L123(0).L3B
                _command.Parameters.Add("@L3Sd", DbType.Int16).Value = alL1L2(liInd).L123(0).L3Sd
                _command.Parameters.Add("@L3Sm", DbType.Double).Value = alL1L2(liInd).L123(0).L3Sm
                _command.Parameters.Add("@L2V", DbType.Int16).Value = alL1L2(liInd).L123(0).L2V
                _command.Parameters.Add("@L3Vd", DbType.Int16).Value = alL1L2(liInd).L123(0).L3Vd
                _command.Parameters.Add("@L3Vm", DbType.Double).Value = alL1L2(liInd).L123(0).L3Vm

                _command.Parameters.Add("@NL1", DbType.Int16).Value = alL1L2(liInd).L123(1).L1
                _command.Parameters.Add("@NL2", DbType.Int16).Value = alL1L2(liInd).L123(1).L2
                _command.Parameters.Add("@NL3B", DbType.Int16).Value = alL1L2(liInd).L123(1).L3B
                _command.Parameters.Add("@NL3Sd", DbType.Int16).Value = alL1L2(liInd).L123(1).L3Sd
                _command.Parameters.Add("@NL3Sm", DbType.Double).Value = alL1L2(liInd).L123(1).L3Sm
                _command.Parameters.Add("@NL2V", DbType.Int16).Value = alL1L2(liInd).L123(1).L2V
                _command.Parameters.Add("@NL3Vd", DbType.Int16).Value = alL1L2(liInd).L123(1).L3Vd
                _command.Parameters.Add("@NL3Vm", DbType.Double).Value = alL1L2(liInd).L123(1).L3Vm
                ' CommandText is set on every pass because the shared command may hold different
                ' text when the method is entered.
                _command.CommandText = lsSQL
                liRet = _command.ExecuteNonQuery()

                ' A successful insert reports one affected row, which is folded back to 0 so the
                ' final return value means success rather than a row count.
                If liRet > 0 Then
                    liRet = 0
                End If

            Next

        Catch exSQL As SQLiteException
            ' On a database error the loop stops and the SQLite error code becomes the return
            ' value; _lastErrorMessage is not set on this path.
            liRet = exSQL.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            liRet = 10000
        End Try

        Return liRet

    End Function

    ''' <summary>
    ''' Fills alL1L2 from the TblRebarL1L2 rows whose TblID equals aiTblID. First it counts the
    ''' matching rows to size the array, then it reads the rows in the order the reader returns
    ''' them. The query has no ORDER BY, so placement does not follow the stored ID column.
    ''' </summary>
    Private Function LoadRebarTable(ByVal aiTblID As Integer, ByRef alL1L2() As FileFormat.RebarL1L2xStructure) As Integer

        Dim lsSQL As String
        Dim lsCondition As String
        Dim liRecNo As Integer
        Dim lrDR As SQLiteDataReader = Nothing
        Dim liInd As Integer
        Dim liRetVal As Integer = 0


        ' The array is reset before any early exit, so a caller with no matching rows gets back an
        ' array whose only slot is 0.
        ReDim alL1L2(0)

        lsCondition = " WHERE TblID=" & aiTblID

        ' GetRecordNumber gets the same WHERE clause as the later SELECT, so the array size
        ' matches the rows that will be read, provided the table does not change in between.
        liRecNo = GetRecordNumber("TblRebarL1L2", lsCondition)
        ' Having no rows for this table counts as success (0), not as an error.
        If liRecNo < 1 Then
            LoadRebarTable = 0
            Exit Function
        End If

        ReDim alL1L2(liRecNo)
        ' Each slot gets a newly constructed structure before any fields are assigned. Columns
        ' that are NULL therefore keep the values the constructor set.
        For liInd = 1 To liRecNo
            alL1L2(liInd) = New FileFormat.RebarL1L2xStructure()
        Next

        lsSQL = "Select * FROM TblRebarL1L2"
        lsSQL &= lsCondition

        Try
            _command.CommandText = lsSQL
            lrDR = _command.ExecuteReader()

            ' liRecNo is reused as the 1-based write position. After the loop it is one past the
            ' last slot filled; for example, three rows read leave it at 4.
            liRecNo = 1
            Do

                If Not lrDR.Read() Then Exit Do

                If Not lrDR.HasRows Then Exit Do

                ' Fields are matched by column name, not by position. TblID and ID match no Case
                ' and are ignored. NULL values are skipped, so they never overwrite the defaults.
                For liInd = 0 To lrDR.FieldCount - 1
                    If Not lrDR.IsDBNull(liInd) Then
                        Select Case lrDR.GetName(liInd)

                            Case "Fc1" : alL1L2(liRecNo).Fc1 = lrDR("Fc1")
                            Case "Fc2" : alL1L2(liRecNo).Fc2 = lrDR("Fc2")
                            Case "BarMate1" : alL1L2(liRecNo).BarMate(1) = lrDR("BarMate1")
                            Case "BarMate2" : alL1L2(liRecNo).BarMate(2) = lrDR("BarMate2")
                            Case "BarMate3" : alL1L2(liRecNo).BarMate(3) = lrDR("BarMate3")
                            Case "BarMate4" : alL1L2(liRecNo).BarMate(4) = lrDR("BarMate4")
                            Case "BarMate5" : alL1L2(liRecNo).BarMate(5) = lrDR("BarMate5")

                            Case "L1" : alL1L2(liRecNo).L123(0).L1 = lrDR("L1")
                            Case "L2" : alL1L2(liRecNo).L123(0).L2 = lrDR("L2")
                            Case "L3B" : alL1L2(liRecNo).L123(0).L3B = lrDR("L3B")
                            Case "L3Sd" : alL1L2(liRecNo).L123(0).L3Sd = lrDR("L3Sd")
                            Case "L3Sm" : alL1L2(liRecNo).L123(0).L3Sm = lrDR("L3Sm")
                            Case "L2V" : alL1L2(liRecNo).L123(0).L2V = lrDR("L2V")
                            Case "L3Vd" : alL1L2(liRecNo).L123(0).L3Vd = lrDR("L3Vd")
                            Case "L3Vm" : alL1L2(liRecNo).L123(0).L3Vm = lrDR("L3Vm")

                            Case "NL1" : alL1L2(liRecNo).L123(1).L1 = lrDR("NL1")
                            Case "NL2" : alL1L2(liRecNo).L123(1).L2 = lrDR("NL2")
                            Case "NL3B" : alL1L2(liRecNo).L123(1).L3B = lrDR("NL3B")
                            Case "NL3Sd" : alL1L2(liRecNo).L123(1).L3Sd = lrDR("NL3Sd")
                            Case "NL3Sm" : alL1L2(liRecNo).L123(1).L3Sm = lrDR("NL3Sm")
                            Case "NL2V" : alL1L2(liRecNo).L123(1).L2V = lrDR("NL2V")
                            Case "NL3Vd" : alL1L2(liRecNo).L123(1).L3Vd = lrDR("NL3Vd")
                            Case "NL3Vm" : alL1L2(liRecNo).L123(1).L3Vm = lrDR("NL3Vm")

                        End Select
                    End If
                Next

                ' If the reader returns more rows than GetRecordNumber counted, the next
                ' assignment indexes past the array's upper bound. That exception is caught by the
                ' general handler and returns 10000.
                liRecNo = liRecNo + 1
            Loop

            ' The count said at least one row existed, so reading no rows at all is reported as
            ' 10000. _lastErrorMessage is not updated in this case.
            If liRecNo < 2 Then
                liRetVal = 10000
            End If

            lrDR.Close()

        Catch exSQL As SQLiteException
            liRetVal = exSQL.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            liRetVal = 10000
        Finally
            ' The reader is closed here only when an exception skipped the normal Close call
            ' above, so the shared command is not left with an open reader.
            If lrDR IsNot Nothing AndAlso Not lrDR.IsClosed Then
                lrDR.Close()
            End If
        End Try

        LoadRebarTable = liRetVal

    End Function

    ''' <summary>
    ''' Performs the same per-element insert as SaveRebarTableRows, with the same 1-based loop, the
    ''' same ID numbering and the same return codes. The only difference is that it writes to the
    ''' RebarL1L2 table. Within this class, only TblRebarL1L2 has a matching loader.
    ''' </summary>
    Private Function SaveRebarRows(ByVal aiTblID As Integer, ByVal alL1L2() As FileFormat.RebarL1L2xStructure) As Integer

        Dim lsSQL As String
        Dim liInd As Integer
        Dim liRet As Integer = 0

        ' Only the table name differs from SaveRebarTableRows. Any column added to one statement
        ' must be added to both statements and to LoadRebarTable.
        lsSQL = "INSERT INTO RebarL1L2("

        lsSQL &= "TblID,"
        lsSQL &= "ID,"
        lsSQL &= "Fc1,"
        lsSQL &= "Fc2,"
        lsSQL &= "BarMate1,"
        lsSQL &= "BarMate2,"
        lsSQL &= "BarMate3,"
        lsSQL &= "BarMate4,"
        lsSQL &= "BarMate5,"
        lsSQL &= "L1,"
        lsSQL &= "L2,"
        lsSQL &= "L3B,"
        lsSQL &= "L3Sd,"
        lsSQL &= "L3Sm,"
        lsSQL &= "L2V,"
        lsSQL &= "L3Vd,"
        lsSQL &= "L3Vm,"
        lsSQL &= "NL1,"
        lsSQL &= "NL2,"
        lsSQL &= "NL3B,"
        lsSQL &= "NL3Sd,"
        lsSQL &= "NL3Sm,"
        lsSQL &= "NL2V,"
        lsSQL &= "NL3Vd,"
        lsSQL &= "NL3Vm)"

        lsSQL &= " VALUES (  "
        lsSQL &= "@TblID,"
        lsSQL &= "@ID,"
        lsSQL &= "@Fc1,"
        lsSQL &= "@Fc2,"
        lsSQL &= "@BarMate1,"
        lsSQL &= "@BarMate2,"
        lsSQL &= "@BarMate3,"
        lsSQL &= "@BarMate4,"
        lsSQL &= "@BarMate5,"
        lsSQL &= "@L1,"
        lsSQL &= "@L2,"
        lsSQL &= "@L3B,"
        lsSQL &= "@L3Sd,"
        lsSQL &= "@L3Sm,"
        lsSQL &= "@L2V,"
        lsSQL &= "@L3Vd,"
        lsSQL &= "@L3Vm,"
        lsSQL &= "@NL1,"
        lsSQL &= "@NL2,"
        lsSQL &= "@NL3B,"
        lsSQL &= "@NL3Sd,"
        lsSQL &= "@NL3Sm,"
        lsSQL &= "@NL2V,"
        lsSQL &= "@NL3Vd,"
        lsSQL &= "@NL3Vm)"

        Try
            For liInd = 1 To UBound(alL1L2)
                _command.Parameters.Clear()

                _command.Parameters.Add("@TblID", DbType.Int16).Value = aiTblID
                _command.Parameters.Add("@ID", DbType.Int16).Value = liInd

                _command.Parameters.Add("@Fc1", DbType.Double).Value = alL1L2(liInd).Fc1
                _command.Parameters.Add("@Fc2", DbType.Double).Value = alL1L2(liInd).Fc2

                _command.Parameters.Add("@BarMate1", DbType.String).Value = alL1L2(liInd).BarMate(1)
                _command.Parameters.Add("@BarMate2", DbType.String).Value = alL1L2(liInd).BarMate(2)
                _command.Parameters.Add("@BarMate3", DbType.String).Value = alL1L2(liInd).BarMate(3)
                _command.Parameters.Add("@BarMate4", DbType.String).Value = alL1L2(liInd).BarMate(4)
                _command.Parameters.Add("@BarMate5", DbType.String).Value = alL1L2(liInd).BarMate(5)

                _command.Parameters.Add("@L1", DbType.Int16).Value = alL1L2(liInd).L123(0).L1
                _command.Parameters.Add("@L2", DbType.Int16).Value = alL1L2(liInd).L123(0).L2
                _command.Parameters.Add("@L3B", DbType.Int16).Value = alL1L2(liInd).L123(0).L3B
                _command.Parameters.Add("@L3Sd", DbType.Int16).Value = alL1L2(liInd).L123(0).L3Sd
                _command.Parameters.Add("@L3Sm", DbType.Double).Value = alL1L2(liInd).L123(0).L3Sm
                _command.Parameters.Add("@L2V", DbType.Int16).Value = alL1L2(liInd).L123(0).L2V
                _command.Parameters.Add("@L3Vd", DbType.Int16).Value = alL1L2(liInd).L123(0).L3Vd
                _command.Parameters.Add("@L3Vm", DbType.Double).Value = alL1L2(liInd).L123(0).L3Vm

                _command.Parameters.Add("@NL1", DbType.Int16).Value = alL1L2(liInd).L123(1).L1
                _command.Parameters.Add("@NL2", DbType.Int16).Value = alL1L2(liInd).L123(1).L2
                _command.Parameters.Add("@NL3B", DbType.Int16).Value = alL1L2(liInd).L123(1).L3B
                _command.Parameters.Add("@NL3Sd", DbType.Int16).Value = alL1L2(liInd).L123(1).L3Sd
                _command.Parameters.Add("@NL3Sm", DbType.Double).Value = alL1L2(liInd).L123(1).L3Sm
                _command.Parameters.Add("@NL2V", DbType.Int16).Value = alL1L2(liInd).L123(1).L2V
                _command.Parameters.Add("@NL3Vd", DbType.Int16).Value = alL1L2(liInd).L123(1).L3Vd
                _command.Parameters.Add("@NL3Vm", DbType.Double).Value = alL1L2(liInd).L123(1).L3Vm
                _command.CommandText = lsSQL
                liRet = _command.ExecuteNonQuery()

                ' As in SaveRebarTableRows, a positive row count is turned into 0 so the method
                ' returns a status code rather than a count.
                If liRet > 0 Then
                    liRet = 0
                End If

            Next

        Catch exSQL As SQLiteException
            ' The SQLite error code from the first failing row is returned, and the rows inserted
            ' before it stay in the table.
            liRet = exSQL.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            liRet = 10000
        End Try

        Return liRet

    End Function

#End Region

End Class
End Namespace
