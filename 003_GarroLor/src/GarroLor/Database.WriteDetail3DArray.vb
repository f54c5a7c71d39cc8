' Reads polygon connection, solid and point rows from SQLite into 1-based arrays, and writes
' detail records and their child collections back. All methods share the class's _command object,
' so a reader is closed before another query is issued on it. LoadSolids drives LoadPoints,
' passing each solid's row position as the SolID filter. WriteArrays resets JobData's polygon and
' detail arrays to a lone element 0 and writes them. WriteDetail3DArray inserts one Detail3DArray
' row per selected element, then hands that element's sub-arrays to the child insert methods.
' Results follow one convention: 0 for success, the SQLiteException error code, or 10000 for other
' failures and empty reads.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "Database"

#Region "Sub modules"

    ''' <summary>
    ''' Fills a 1-based array with this record's connection rows; index 0 is left empty. The row
    ''' count from GetRecordNumber sizes the array first, so 3 matching rows give upper bound 3,
    ''' with elements 1 to 3 created before the query runs. No matching rows gives a one-element
    ''' array and a return of 0. A count above zero followed by an empty read returns 10000.
    ''' </summary>
    Private Function LoadConnects(RecID As Integer, ByRef Polygon3DConnect() As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect) As Integer
        Dim retInt As Integer = 0
        Dim NumOfDB As Integer
        Dim sql As String
        Dim myReader As SQLiteDataReader = Nothing
        Dim rNum, fNum As Integer
        Dim fName As String

        NumOfDB = GetRecordNumber("Polygon3DConnect", " WHERE RecID=" & RecID)
        If NumOfDB <= 0 Then
            ReDim Polygon3DConnect(0)
            Return 0
        End If

        ReDim Polygon3DConnect(NumOfDB)
        For rNum = 1 To NumOfDB
            Polygon3DConnect(rNum) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
        Next

        sql = "Select * FROM Polygon3DConnect WHERE RecID=" & RecID
        Try
            _command.CommandText = sql
            myReader = _command.ExecuteReader()
            rNum = 1
            ' The value of Read is not checked; the loop ends when HasRows reports false after a
            ' Read. rNum counts from 1, so it ends one past the last row filled.
            While True
                myReader.Read()
                If Not myReader.HasRows Then
                    Exit While
                End If

                ' Columns are matched by name and null columns are skipped, so a null or unlisted
                ' column leaves that field as the newly created element had it.
                For fNum = 0 To myReader.FieldCount - 1
                    If Not (myReader.IsDBNull(fNum)) Then
                        fName = myReader.GetName(fNum)
                        Select Case fName
                            Case "BUI"
                                Polygon3DConnect(rNum).BUI = CInt(myReader("BUI"))
                            Case "ConnectHaiRec"
                                Polygon3DConnect(rNum).ConnectHaiRec = CInt(myReader("ConnectHaiRec"))
                        End Select
                    End If
                Next

                rNum += 1
            End While
            ' rNum still at 1 means no row was read, which is reported as 10000.
            If rNum < 2 Then
                retInt = 10000
            End If
            myReader.Close()

        Catch ex As SQLiteException
            retInt = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            retInt = 10000
        Finally
            ' This closes the reader only when an exception left it open, since the normal path
            ' has already closed it.
            If myReader IsNot Nothing AndAlso Not myReader.IsClosed Then myReader.Close()
        End Try

        Return retInt
    End Function

    ''' <summary>
    ''' Fills solids for one record into an array that the caller must already have sized and
    ''' populated from index 1, since this method neither resizes it nor creates elements. After all
    ''' solid rows are read, it loads each solid's points, so a failure in either stage surfaces
    ''' through the same return code.
    ''' </summary>
    Private Function LoadSolids(RecID As Integer, ByRef Polygon3DSolid() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid) As Integer
        Dim retInt As Integer = 0
        Dim sql As String
        Dim myReader As SQLiteDataReader = Nothing
        Dim rNum, fNum, i, pNum, pRet As Integer
        Dim fName As String

        sql = "Select * FROM Polygon3DSolid WHERE RecID=" & RecID
        Try
            _command.CommandText = sql
            myReader = _command.ExecuteReader()
            rNum = 1
            While True
                myReader.Read()
                If Not myReader.HasRows Then
                    Exit While
                End If

                For fNum = 0 To myReader.FieldCount - 1
                    If Not (myReader.IsDBNull(fNum)) Then
                        fName = myReader.GetName(fNum)
                        Select Case fName
                            Case "PointNum"
                                Polygon3DSolid(rNum).PointNum = CInt(myReader("PointNum"))
                            Case "PointFlag"
                                Polygon3DSolid(rNum).PointFlag = CDbl(myReader("PointFlag"))
                            Case "PointNot"
                                Polygon3DSolid(rNum).PointNot = CBool(myReader("PointNot"))
                        End Select
                    End If
                Next

                rNum += 1
            End While
            If rNum < 2 Then
                retInt = 10000
            End If
            ' The reader must be closed here because each LoadPoints call below runs its own
            ' reader on the shared _command.
            myReader.Close()

            ' Only the solids actually read, 1 to rNum - 1, get points. The loop position i is
            ' passed as SolID, so point rows are matched by the solid's row order, not by a stored
            ' column.
            For i = 1 To rNum - 1
                ' A PointNum of -1 is treated as four points. For example, -1 gives Points(4) with
                ' elements 1 to 4, while a PointNum of 0 or 1 skips the point load and leaves
                ' Points as it was.
                If Polygon3DSolid(i).PointNum = -1 Then
                    pNum = 4
                Else
                    pNum = Polygon3DSolid(i).PointNum
                End If
                If pNum > 1 Then
                    ' ReDim replaces any earlier Points array, and fresh elements are created here
                    ' because LoadPoints writes into existing ones.
                    ReDim Polygon3DSolid(i).Points(pNum)
                    For fNum = 1 To pNum
                        Polygon3DSolid(i).Points(fNum) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
                    Next
                    ' The first nonzero LoadPoints result is kept in retInt. Later calls do not
                    ' replace it.
                    pRet = LoadPoints(RecID, i, Polygon3DSolid(i).Points)
                    If retInt = 0 Then retInt = pRet
                End If
            Next

        Catch ex As SQLiteException
            retInt = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            retInt = 10000
        Finally
            If myReader IsNot Nothing AndAlso Not myReader.IsClosed Then myReader.Close()
        End Try

        Return retInt
    End Function

    ''' <summary>
    ''' Reads X, Y and Z for one solid into a caller-allocated array, in row order starting at index
    ''' 1. The array must hold at least as many elements as there are matching rows. No rows returns
    ''' 10000, so a solid with allocated points but no stored points reports a failure to
    ''' LoadSolids.
    ''' </summary>
    Private Function LoadPoints(RecID As Integer, SolId As Integer, ByRef Polygon3DPoint() As FileFormat.Polygon3DArrayxStructure.Polygon3DPoint) As Integer
        Dim retInt As Integer = 0
        Dim sql As String
        Dim myReader As SQLiteDataReader = Nothing
        Dim rNum, fNum As Integer
        Dim fName As String

        sql = "Select * FROM Polygon3DPoint WHERE RecID=" & RecID & " And SolID=" & SolId
        Try
            _command.CommandText = sql
            myReader = _command.ExecuteReader()
            rNum = 1
            While True
                myReader.Read()
                If Not myReader.HasRows Then
                    Exit While
                End If

                For fNum = 0 To myReader.FieldCount - 1
                    If Not (myReader.IsDBNull(fNum)) Then
                        fName = myReader.GetName(fNum)
                        Select Case fName
                            Case "X"
                                Polygon3DPoint(rNum).x = CDbl(myReader("X"))
                            Case "Y"
                                Polygon3DPoint(rNum).y = CDbl(myReader("Y"))
                            Case "Z"
                                Polygon3DPoint(rNum).z = CDbl(myReader("Z"))
                        End Select
                    End If
                Next

                rNum += 1
            End While
            If rNum < 2 Then
                retInt = 10000
            End If
            myReader.Close()

        Catch ex As SQLiteException
            retInt = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            retInt = 10000
        Finally
            If myReader IsNot Nothing Then
                myReader.Close()
            End If
        End Try

        Return retInt
    End Function

    ''' <summary>
    ''' Replaces JobData's polygon and detail arrays with single elements at index 0 and writes
    ''' them. Because the detail array's upper bound is 0, WriteDetail3DArray runs its
    ''' table-creation calls with Flag 0 and returns 0 without inserting rows. Passing False skips
    ''' the polygon part and leaves retInt1 at 0.
    ''' </summary>
    Private Function WriteArrays(Optional flgPolygonArray As Boolean = True) As Integer
        Dim retInt1 As Integer
        Dim retInt2 As Integer
        If flgPolygonArray Then
            ' ReDim without Preserve discards whatever the arrays held before.
            ReDim JobData.PolygonArray(0)
            JobData.PolygonArray(0) = New FileFormat.Polygon3DArrayxStructure
            retInt1 = WritePolygon3DArray(JobData.PolygonArray)
        End If
        ReDim JobData.DetailArray(0)
        JobData.DetailArray(0) = New FileFormat.Detail3DArrayxStructure
        retInt2 = WriteDetail3DArray(0, JobData.DetailArray)
        ' The two codes are combined with a bitwise Or, so only zero versus nonzero is meaningful.
        ' For example, 1 Or 10000 gives 10001, which matches neither code.
        Return retInt1 Or retInt2
    End Function

#End Region

#Region "Access functions"

    ''' <summary>
    ''' Writes detail records from index 1 upward, ignoring index 0, and then writes their child
    ''' rows. A Flag above zero restricts the write to elements whose BzType equals Flag, while zero
    ''' or a negative value writes every element. The same Flag is passed to each table-creation
    ''' call. With AutoAccess set, the method opens the connection itself and closes it on every
    ''' path out.
    ''' </summary>
    Public Function WriteDetail3DArray(ByVal Flag As Integer, ByVal Detail3Ddata() As FileFormat.Detail3DArrayxStructure) As Integer
        Dim retInt As Integer = 0

        If AutoAccess Then
            Me.Open()
        End If

        ' These calls run before the empty-array check and their results are ignored, so they take
        ' effect even when no rows are inserted.
        Call CreateDetail3DArrayTable(Flag)
        Call CreateDetail3DHoopStpTable(Flag)
        Call CreateDetail3DShukinTable(Flag)
        Call CreateDetail3DSubHoopStpTable(Flag)
        Call CreateDetail3DKisoKuiSubTable(Flag)
        Call CreateKisoKuiBlockTable(Flag)
        Call CreateSolidTable(Flag)
        Call CreatePlateTable(Flag)
        Call CreatePointTable(Flag)

        ' A null array, or one holding only element 0, counts as empty and returns 0.
        If Detail3Ddata Is Nothing OrElse UBound(Detail3Ddata) < 1 Then
            If AutoAccess Then
                Me.Close()
            End If
            Return retInt
        End If

        Dim strSql As String
        Dim errInt As Integer = 0

        ' The column list and the VALUES placeholders must stay in step: there are forty columns,
        ' each bound below by a parameter of the same name.
        strSql = "INSERT INTO Detail3DArray("
        strSql = strSql & "RecID,"
        strSql = strSql & "BzType,"
        strSql = strSql & "Fugo,"
        strSql = strSql & "STX,"
        strSql = strSql & "STY,"
        strSql = strSql & "STZ,"
        strSql = strSql & "Ho,"
        strSql = strSql & "ENX,"
        strSql = strSql & "ENY,"
        strSql = strSql & "ENZ,"
        strSql = strSql & "StPos_X,"
        strSql = strSql & "StPos_Y,"
        strSql = strSql & "StPos_Z,"
        strSql = strSql & "EdPos_X,"
        strSql = strSql & "EdPos_Y,"
        strSql = strSql & "EdPos_Z,"
        strSql = strSql & "Xvec_X,"
        strSql = strSql & "Xvec_Y,"
        strSql = strSql & "Xvec_Z,"
        strSql = strSql & "Yvec_X,"
        strSql = strSql & "Yvec_Y,"
        strSql = strSql & "Yvec_Z,"
        strSql = strSql & "STA1,"
        strSql = strSql & "STA2,"
        strSql = strSql & "STA3,"
        strSql = strSql & "HaiRec,"
        strSql = strSql & "KEIJYO,"
        strSql = strSql & "Danm1_BB,"
        strSql = strSql & "Danm1_DD,"
        strSql = strSql & "Danm2_BB,"
        strSql = strSql & "Danm2_DD,"
        strSql = strSql & "Danm3_BB,"
        strSql = strSql & "Danm3_DD,"
        strSql = strSql & "Kbr_Top,"
        strSql = strSql & "Kbr_Btm,"
        strSql = strSql & "Kbr_Lft,"
        strSql = strSql & "Kbr_Rgt,"
        strSql = strSql & "HoopStpN,"
        strSql = strSql & "ShukinN,"
        strSql = strSql & "PanelN)"
        strSql = strSql & " VALUES (  "
        strSql = strSql & "@RecID,"
        strSql = strSql & "@BzType,"
        strSql = strSql & "@Fugo,"
        strSql = strSql & "@STX,"
        strSql = strSql & "@STY,"
        strSql = strSql & "@STZ,"
        strSql = strSql & "@Ho,"
        strSql = strSql & "@ENX,"
        strSql = strSql & "@ENY,"
        strSql = strSql & "@ENZ,"
        strSql = strSql & "@StPos_X,"
        strSql = strSql & "@StPos_Y,"
        strSql = strSql & "@StPos_Z,"
        strSql = strSql & "@EdPos_X,"
        strSql = strSql & "@EdPos_Y,"
        strSql = strSql & "@EdPos_Z,"
        strSql = strSql & "@Xvec_X,"
        strSql = strSql & "@Xvec_Y,"
        strSql = strSql & "@Xvec_Z,"
        strSql = strSql & "@Yvec_X,"
        strSql = strSql & "@Yvec_Y,"
        strSql = strSql & "@Yvec_Z,"
        strSql = strSql & "@STA1,"
        strSql = strSql & "@STA2,"
        strSql = strSql & "@STA3,"
        strSql = strSql & "@HaiRec,"
        strSql = strSql & "@KEIJYO,"
        strSql = strSql & "@Danm1_BB,"
        strSql = strSql & "@Danm1_DD,"
        strSql = strSql & "@Danm2_BB,"
        strSql = strSql & "@Danm2_DD,"
        strSql = strSql & "@Danm3_BB,"
        strSql = strSql & "@Danm3_DD,"
        strSql = strSql & "@Kbr_Top,"
        strSql = strSql & "@Kbr_Btm,"
        strSql = strSql & "@Kbr_Lft,"
        strSql = strSql & "@Kbr_Rgt,"
        strSql = strSql & "@HoopStpN,"
        strSql = strSql & "@ShukinN,"
        strSql = strSql & "@PanelN)"

        Try
            Dim num As Integer
            For num = 1 To UBound(Detail3Ddata)
                ' For example, with Flag 2 and elements 1 to 5 where only 3 and 5 have BzType 2,
                ' two rows are written with RecID 3 and 5. RecID is the array position rather than
                ' a count of written rows.
                If (Flag > 0 And Flag <> Detail3Ddata(num).BzType) Then Continue For

                ' The command is reused for every row, so the earlier parameters are cleared
                ' before the next set is added.
                _command.Parameters.Clear()

                _command.Parameters.Add("@RecID", DbType.Int32).Value = num
                _command.Parameters.Add("@BzType", DbType.Int16).Value = Detail3Ddata(num).BzType
                _command.Parameters.Add("@Fugo", DbType.String).Value = Detail3Ddata(num).Fugo
                _command.Parameters.Add("@STX", DbType.Int16).Value = Detail3Ddata(num).StartX
                _command.Parameters.Add("@STY", DbType.Int16).Value = Detail3Ddata(num).StartY
                _command.Parameters.Add("@STZ", DbType.Int16).Value = Detail3Ddata(num).STZ
                _command.Parameters.Add("@Ho", DbType.Int16).Value = Detail3Ddata(num).Height
                _command.Parameters.Add("@ENX", DbType.Int16).Value = Detail3Ddata(num).EndX
                _command.Parameters.Add("@ENY", DbType.Int16).Value = Detail3Ddata(num).EndY
                _command.Parameters.Add("@ENZ", DbType.Int16).Value = Detail3Ddata(num).EndZ
                _command.Parameters.Add("@StPos_X", DbType.Double).Value = Detail3Ddata(num).StPos.X
                _command.Parameters.Add("@StPos_Y", DbType.Double).Value = Detail3Ddata(num).StPos.Y
                _command.Parameters.Add("@StPos_Z", DbType.Double).Value = Detail3Ddata(num).StPos.Z
                _command.Parameters.Add("@EdPos_X", DbType.Double).Value = Detail3Ddata(num).EdPos.X
                _command.Parameters.Add("@EdPos_Y", DbType.Double).Value = Detail3Ddata(num).EdPos.Y
                _command.Parameters.Add("@EdPos_Z", DbType.Double).Value = Detail3Ddata(num).EdPos.Z
                _command.Parameters.Add("@Xvec_X", DbType.Double).Value = Detail3Ddata(num).XVec.X
                _command.Parameters.Add("@Xvec_Y", DbType.Double).Value = Detail3Ddata(num).XVec.Y
                _command.Parameters.Add("@Xvec_Z", DbType.Double).Value = Detail3Ddata(num).XVec.Z
                _command.Parameters.Add("@Yvec_X", DbType.Double).Value = Detail3Ddata(num).YVec.X
                _command.Parameters.Add("@Yvec_Y", DbType.Double).Value = Detail3Ddata(num).YVec.Y
                _command.Parameters.Add("@Yvec_Z", DbType.Double).Value = Detail3Ddata(num).YVec.Z
                _command.Parameters.Add("@STA1", DbType.String).Value = Detail3Ddata(num).StationName1
                _command.Parameters.Add("@STA2", DbType.String).Value = Detail3Ddata(num).StationName2
                _command.Parameters.Add("@STA3", DbType.String).Value = Detail3Ddata(num).StationName3
                _command.Parameters.Add("@HaiRec", DbType.Int16).Value = Detail3Ddata(num).HaiRec
                _command.Parameters.Add("@KEIJYO", DbType.Int16).Value = Detail3Ddata(num).SectionShape
                ' Danm is read at indices 1 to 3, so each element needs a Danm array that reaches
                ' index 3.
                _command.Parameters.Add("@Danm1_BB", DbType.Double).Value = Detail3Ddata(num).Danm(1).Width
                _command.Parameters.Add("@Danm1_DD", DbType.Double).Value = Detail3Ddata(num).Danm(1).Depth
                _command.Parameters.Add("@Danm2_BB", DbType.Double).Value = Detail3Ddata(num).Danm(2).Width
                _command.Parameters.Add("@Danm2_DD", DbType.Double).Value = Detail3Ddata(num).Danm(2).Depth
                _command.Parameters.Add("@Danm3_BB", DbType.Double).Value = Detail3Ddata(num).Danm(3).Width
                _command.Parameters.Add("@Danm3_DD", DbType.Double).Value = Detail3Ddata(num).Danm(3).Depth
                _command.Parameters.Add("@Kbr_Top", DbType.Int16).Value = Detail3Ddata(num).Margin.Top
                _command.Parameters.Add("@Kbr_Btm", DbType.Int16).Value = Detail3Ddata(num).Margin.Btm
                _command.Parameters.Add("@Kbr_Lft", DbType.Int16).Value = Detail3Ddata(num).Margin.Lft
                _command.Parameters.Add("@Kbr_Rgt", DbType.Int16).Value = Detail3Ddata(num).Margin.Rgt
                _command.Parameters.Add("@HoopStpN", DbType.Int16).Value = Detail3Ddata(num).HoopStpN
                _command.Parameters.Add("@ShukinN", DbType.Int16).Value = Detail3Ddata(num).ShukinN
                _command.Parameters.Add("@PanelN", DbType.Int16).Value = Detail3Ddata(num).PanelN

                _command.CommandText = strSql
                retInt = _command.ExecuteNonQuery()
                ' ExecuteNonQuery gives the number of rows affected, and a positive count is
                ' mapped to 0. This value is not copied into errInt, so it only reaches the result
                ' if nothing assigns retInt after it.
                If retInt > 0 Then retInt = 0

                ' Each child insert replaces retInt. The first nonzero result is kept in errInt
                ' for the checks below.
                If Detail3Ddata(num).HoopStps IsNot Nothing Then
                    ' HoopStps and Panels go through the same InsertHoopStps call and are told
                    ' apart by the name string. Each child write gets the parent's array position
                    ' as its record number, and Teks is written without the BzType.
                    retInt = InsertHoopStps(Detail3Ddata(num).BzType, num, "HoopStps", Detail3Ddata(num).HoopStps)
                    If errInt = 0 Then errInt = retInt
                End If
                If Detail3Ddata(num).Shukins IsNot Nothing Then
                    retInt = InsertShukins(Detail3Ddata(num).BzType, num, Detail3Ddata(num).Shukins)
                    If errInt = 0 Then errInt = retInt
                End If
                If Detail3Ddata(num).SubHoopStp IsNot Nothing Then
                    retInt = InsertSubHoopStps(Detail3Ddata(num).BzType, num, Detail3Ddata(num).SubHoopStp)
                    If errInt = 0 Then errInt = retInt
                End If
                If Detail3Ddata(num).Panels IsNot Nothing Then
                    retInt = InsertHoopStps(Detail3Ddata(num).BzType, num, "Panels", Detail3Ddata(num).Panels)
                    If errInt = 0 Then errInt = retInt
                End If
                If Detail3Ddata(num).Teks IsNot Nothing Then
                    retInt = InsertKisoKuiSubs(num, Detail3Ddata(num).Teks)
                    If errInt = 0 Then errInt = retInt
                End If
            Next

        Catch ex As SQLiteException
            ' As in the loaders, an SQLite failure returns its error code, and any other exception
            ' stores its message and returns 10000.
            retInt = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            retInt = 10000
        End Try
        ' The final code is the exception code if one was thrown, otherwise the last retInt if it
        ' is nonzero, otherwise the first child error held in errInt.
        If retInt = 0 Then retInt = errInt

        If retInt <> 0 Then
            ' This method only clears _succeeded; it never sets it.
            _succeeded = False
        End If

        If AutoAccess Then
            Me.Close()
        End If

        If retInt = 0 Then
            ' UpdateJobInfo runs only after a fully successful write, and only after any
            ' auto-opened connection has been closed.
            UpdateJobInfo()
        End If

        Return retInt
    End Function

#End Region

#End Region

End Class
End Namespace
