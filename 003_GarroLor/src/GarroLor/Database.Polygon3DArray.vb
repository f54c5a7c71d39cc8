' Stores and reloads an array of 3D polygon records in SQLite across four tables: one row per
' record in Polygon3DArray, with its solids, each solid's points and its connections in child
' tables keyed by the parent's RecID. Writing creates any missing tables, then inserts each record
' followed by its solids (each solid followed by its points) and then its connects, stopping at
' the first nonzero result. Reading counts the rows, fills a 1-based array from Polygon3DArray,
' then loads solids and connects per record. Every insert shares the one _command object, so each
' step resets its parameters and command text. Results are 0 for success, an SQLite error code, or
' 10000 for any other exception, and a nonzero result clears _succeeded.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' The arrays here are 1-based: slot 0 is never written, and slot m is stored with RecID m,
    ''' which also keys its child rows. For input with UBound 3, rows get RecID 1, 2 and 3, and the
    ''' solids and connects of slot 3 are stored with RecID 3. With AutoAccess set, the connection
    ''' is opened here and closed before the function returns, on every path.
    ''' </summary>
    Public Function WritePolygon3DArray(ByVal Polygon3Ddata() As FileFormat.Polygon3DArrayxStructure) As Integer
        Dim iRet As Integer = 0

        If AutoAccess Then
            Open()
        End If

        ' Each table is created only if it is missing. The Boolean results are not checked, so a
        ' failure here shows up later as an insert error.
        CreatePolygon3DArrayTable()
        CreatePolygon3DConnectTable()
        CreatePolygon3DSolidTable()
        CreatePolygon3DPointTable()

        ' Nothing, or an array holding only slot 0, counts as no data. The function returns 0
        ' without inserting anything and without calling UpdateJobInfo.
        If Polygon3Ddata Is Nothing OrElse UBound(Polygon3Ddata) < 1 Then
            If AutoAccess Then Close()
            Return iRet
        End If

        Dim m As Integer
        Dim sqlstr As String


        sqlstr = "INSERT INTO Polygon3DArray("
        sqlstr = sqlstr & "RecID,"
        sqlstr = sqlstr & "LineID,"
        sqlstr = sqlstr & "SolidNum,"
        sqlstr = sqlstr & "SakuzuFlag,"
        sqlstr = sqlstr & "Kai1,"
        sqlstr = sqlstr & "Kai2,"
        sqlstr = sqlstr & "HaiFile,"
        sqlstr = sqlstr & "HaiRec,"
        sqlstr = sqlstr & "Det3DRec,"
        sqlstr = sqlstr & "StaFile,"
        sqlstr = sqlstr & "StaRec,"
        sqlstr = sqlstr & "Buzai1,"
        sqlstr = sqlstr & "FgoID,"
        sqlstr = sqlstr & "FgoName,"
        sqlstr = sqlstr & "Buzai2,"
        sqlstr = sqlstr & "SinSx,"
        sqlstr = sqlstr & "SinSy,"
        sqlstr = sqlstr & "SinSz,"
        sqlstr = sqlstr & "SinEx,"
        sqlstr = sqlstr & "SinEy,"
        sqlstr = sqlstr & "SinEz,"
        sqlstr = sqlstr & "GUID,"
        sqlstr = sqlstr & "ShapeType)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@RecID,"
        sqlstr = sqlstr & "@LineID,"
        sqlstr = sqlstr & "@SolidNum,"
        sqlstr = sqlstr & "@SakuzuFlag,"
        sqlstr = sqlstr & "@Kai1,"
        sqlstr = sqlstr & "@Kai2,"
        sqlstr = sqlstr & "@HaiFile,"
        sqlstr = sqlstr & "@HaiRec,"
        sqlstr = sqlstr & "@Det3DRec,"
        sqlstr = sqlstr & "@StaFile,"
        sqlstr = sqlstr & "@StaRec,"
        sqlstr = sqlstr & "@Buzai1,"
        sqlstr = sqlstr & "@FgoID,"
        sqlstr = sqlstr & "@FgoName,"
        sqlstr = sqlstr & "@Buzai2,"
        sqlstr = sqlstr & "@SinSx,"
        sqlstr = sqlstr & "@SinSy,"
        sqlstr = sqlstr & "@SinSz,"
        sqlstr = sqlstr & "@SinEx,"
        sqlstr = sqlstr & "@SinEy,"
        sqlstr = sqlstr & "@SinEz,"
        sqlstr = sqlstr & "@GUID,"
        sqlstr = sqlstr & "@ShapeType)"

        ' RecID is the primary key and comes from the array index, so the table must not already
        ' hold these RecIDs. A duplicate raises SQLiteException, and its ErrorCode is returned.
        Try
            For m = 1 To UBound(Polygon3Ddata)
                ' The parameters are rebuilt for each row because SaveSolids and SaveConnects
                ' clear and refill the same shared _command.
                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", Data.DbType.Int32).Value = m
                _command.Parameters.Add("@LineID", Data.DbType.Int16).Value = Polygon3Ddata(m).LineID
                _command.Parameters.Add("@SolidNum", Data.DbType.Int16).Value = Polygon3Ddata(m).SolidNum
                _command.Parameters.Add("@SakuzuFlag", Data.DbType.Int16).Value = Polygon3Ddata(m).SakuzuFlag
                _command.Parameters.Add("@Kai1", Data.DbType.Int16).Value = Polygon3Ddata(m).FloorFrom
                _command.Parameters.Add("@Kai2", Data.DbType.Int16).Value = Polygon3Ddata(m).FloorTo
                _command.Parameters.Add("@HaiFile", Data.DbType.String).Value = Polygon3Ddata(m).HaiFile
                _command.Parameters.Add("@HaiRec", Data.DbType.Int32).Value = Polygon3Ddata(m).HaiRec
                _command.Parameters.Add("@Det3DRec", Data.DbType.Int32).Value = Polygon3Ddata(m).Det3DRec
                _command.Parameters.Add("@StaFile", Data.DbType.String).Value = Polygon3Ddata(m).StaFile
                _command.Parameters.Add("@StaRec", Data.DbType.Int32).Value = Polygon3Ddata(m).StaRec
                _command.Parameters.Add("@Buzai1", Data.DbType.Double).Value = Polygon3Ddata(m).Buzai1
                _command.Parameters.Add("@FgoID", Data.DbType.Int32).Value = Polygon3Ddata(m).JointId
                _command.Parameters.Add("@FgoName", Data.DbType.String).Value = Polygon3Ddata(m).FgoName
                _command.Parameters.Add("@Buzai2", Data.DbType.Double).Value = Polygon3Ddata(m).Buzai2
                _command.Parameters.Add("@SinSx", Data.DbType.Double).Value = Polygon3Ddata(m).SinSx
                _command.Parameters.Add("@SinSy", Data.DbType.Double).Value = Polygon3Ddata(m).SinSy
                _command.Parameters.Add("@SinSz", Data.DbType.Double).Value = Polygon3Ddata(m).SinSz
                _command.Parameters.Add("@SinEx", Data.DbType.Double).Value = Polygon3Ddata(m).SinEx
                _command.Parameters.Add("@SinEy", Data.DbType.Double).Value = Polygon3Ddata(m).SinEy
                _command.Parameters.Add("@SinEz", Data.DbType.Double).Value = Polygon3Ddata(m).SinEz
                _command.Parameters.Add("@GUID", Data.DbType.String).Value = Polygon3Ddata(m).GUID
                _command.Parameters.Add("@ShapeType", Data.DbType.Int16).Value = Polygon3Ddata(m).ShapeType
                ' CommandText is set inside the loop for the same reason: the child saves replace
                ' it with their own INSERT.
                _command.CommandText = sqlstr
                iRet = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the affected row count, which is 1 for a good insert.
                ' That count is mapped to 0 so that 0 means success, and SaveSolids then
                ' overwrites the value.
                If iRet > 0 Then
                    iRet = 0
                End If
                ' Solids are saved before connects. The first nonzero code ends the loop, and rows
                ' already inserted stay in the tables, since no transaction wraps the loop.
                iRet = SaveSolids(m, Polygon3Ddata(m).Solids)
                If iRet <> 0 Then Exit For
                iRet = SaveConnects(m, Polygon3Ddata(m).Connect)
                If iRet <> 0 Then Exit For
            Next m
        Catch se As SQLiteException
            ' An SQLite failure returns the library's error code. Any other exception stores its
            ' message in _lastErrorMessage and returns 10000.
            iRet = se.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        If iRet <> 0 Then
            _succeeded = False
        End If
        If AutoAccess Then Close()

        ' UpdateJobInfo runs only after a fully successful write, and after Close when AutoAccess
        ' is set.
        If iRet = 0 Then
            UpdateJobInfo()
        End If

        WritePolygon3DArray = iRet
    End Function

    ''' <summary>
    ''' Fills Polygon3Ddata as a 1-based array sized from GetRecordNumber, so slot 0 stays unused.
    ''' With no rows, the caller still gets a one-element array and a return of 0. ReadID keeps each
    ''' row's stored RecID next to its slot so that solids can be loaded by it.
    ''' </summary>
    Public Function ReadPolygon3DArray(ByRef Polygon3Ddata() As FileFormat.Polygon3DArrayxStructure) As Integer
        Dim iRet As Integer = 0

        ReDim Polygon3Ddata(0)
        If AutoAccess Then
            Open()
        End If
        Dim i As Integer
        Dim sqlstr As String
        Dim reader As SQLiteDataReader = Nothing
        Dim ReadCount, subRet As Integer

        Dim ReadID() As Integer

        ReadCount = GetRecordNumber("Polygon3DArray", "")
        If ReadCount < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ' For 3 rows, both arrays get UBound 3, and slots 1 to 3 each get a fresh structure so the
        ' reader can assign fields into them.
        ReDim Polygon3Ddata(ReadCount)
        ReDim ReadID(ReadCount)
        For i = 1 To ReadCount
            Polygon3Ddata(i) = New FileFormat.Polygon3DArrayxStructure
        Next i

        sqlstr = "Select * FROM Polygon3DArray"

        Try


            Dim j As Integer
            _command.CommandText = sqlstr
            reader = _command.ExecuteReader
            ' From here ReadCount is reused as the slot cursor, starting at 1. After the loop it
            ' is one past the last slot filled.
            ReadCount = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do
                ' Columns are matched by name, so their order in the table does not matter. NULL
                ' columns are skipped and leave the field as the new structure set it.
                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        Dim fldName As String = reader.GetName(i)
                        Select Case fldName
                            Case "RecID"
                                ReadID(ReadCount) = reader.Item("RecID")
                            Case "LineID"
                                Polygon3Ddata(ReadCount).LineID = reader.Item("LineID")
                            Case "SolidNum"
                                Polygon3Ddata(ReadCount).SolidNum = reader.Item("SolidNum")
                            Case "SakuzuFlag"
                                Polygon3Ddata(ReadCount).SakuzuFlag = reader.Item("SakuzuFlag")
                            Case "Kai1"
                                Polygon3Ddata(ReadCount).FloorFrom = reader.Item("Kai1")
                            Case "Kai2"
                                Polygon3Ddata(ReadCount).FloorTo = reader.Item("Kai2")
                            Case "HaiFile"
                                Polygon3Ddata(ReadCount).HaiFile = reader.Item("HaiFile")
                            Case "HaiRec"
                                Polygon3Ddata(ReadCount).HaiRec = reader.Item("HaiRec")
                            Case "Det3DRec"
                                Polygon3Ddata(ReadCount).Det3DRec = reader.Item("Det3DRec")
                            Case "StaFile"
                                Polygon3Ddata(ReadCount).StaFile = reader.Item("StaFile")
                            Case "StaRec"
                                Polygon3Ddata(ReadCount).StaRec = reader.Item("StaRec")
                            Case "Buzai1"
                                Polygon3Ddata(ReadCount).Buzai1 = reader.Item("Buzai1")
                            Case "FgoID"
                                Polygon3Ddata(ReadCount).JointId = reader.Item("FgoID")
                            Case "FgoName"
                                Polygon3Ddata(ReadCount).FgoName = reader.Item("FgoName")
                            Case "Buzai2"
                                Polygon3Ddata(ReadCount).Buzai2 = reader.Item("Buzai2")
                            Case "SinSx"
                                Polygon3Ddata(ReadCount).SinSx = reader.Item("SinSx")
                            Case "SinSy"
                                Polygon3Ddata(ReadCount).SinSy = reader.Item("SinSy")
                            Case "SinSz"
                                Polygon3Ddata(ReadCount).SinSz = reader.Item("SinSz")
                            Case "SinEx"
                                Polygon3Ddata(ReadCount).SinEx = reader.Item("SinEx")
                            Case "SinEy"
                                Polygon3Ddata(ReadCount).SinEy = reader.Item("SinEy")
                            Case "SinEz"
                                Polygon3Ddata(ReadCount).SinEz = reader.Item("SinEz")
                            Case "GUID"
                                Polygon3Ddata(ReadCount).GUID = reader.Item("GUID")
                            Case "ShapeType"
                                Polygon3Ddata(ReadCount).ShapeType = reader.Item("ShapeType")
                        End Select
                    End If
                Next i
                ReadCount = ReadCount + 1
            Loop
            ' A ReadCount below 2 means no slot was filled even though GetRecordNumber counted
            ' rows, and this is treated as a failure.
            If ReadCount < 2 Then
                iRet = 10000
            End If
            reader.Close()
            ' Child data is loaded only for the slots actually filled. Solids are keyed by the
            ' stored RecID from ReadID, and connects by the slot index i.
            For i = 1 To ReadCount - 1
                If Polygon3Ddata(i).SolidNum > 0 Then
                    ' Solids is sized from the stored SolidNum and prefilled from 1 to SolidNum
                    ' before LoadSolids fills it. When SolidNum is 0, the array is left as the
                    ' structure was created.
                    ReDim Polygon3Ddata(i).Solids(Polygon3Ddata(i).SolidNum)
                    For j = 1 To Polygon3Ddata(i).SolidNum
                        Polygon3Ddata(i).Solids(j) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
                    Next j
                    subRet = LoadSolids(ReadID(i), Polygon3Ddata(i).Solids)
                    ' Only the first nonzero code is kept, but loading continues for the remaining
                    ' slots.
                    If iRet = 0 Then iRet = subRet
                End If
                subRet = LoadConnects(i, Polygon3Ddata(i).Connect)
                If iRet = 0 Then iRet = subRet
            Next i

        Catch se As SQLiteException
            iRet = se.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        Finally
            ' The Finally block closes the reader when an exception skipped the Close above.
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        If iRet <> 0 Then
            _succeeded = False
        End If
        If AutoAccess Then Close()

        ReadPolygon3DArray = iRet
    End Function

    ''' <summary>
    ''' Each Create function runs CREATE TABLE IF NOT EXISTS, so an existing table keeps its rows.
    ''' ClearTable is called only if ExecuteNonQuery reports a negative count, and any exception
    ''' makes the function return False instead of propagating.
    ''' </summary>
    Private Function CreatePolygon3DArrayTable() As Boolean
        Dim sqlstr As String
        CreatePolygon3DArrayTable = True

        sqlstr = "CREATE TABLE  If Not EXISTS Polygon3DArray( "
        ' RecID is this table's only key and links the child tables' rows to their parent record.
        sqlstr = sqlstr & "RecID Integer(8) Primary Key,"
        sqlstr = sqlstr & "LineID Integer(4) ,"
        sqlstr = sqlstr & "SolidNum Integer(4) ,"
        sqlstr = sqlstr & "SakuzuFlag Integer(1) ,"
        sqlstr = sqlstr & "Kai1 Integer(3) ,"
        sqlstr = sqlstr & "Kai2 Integer(3) ,"
        sqlstr = sqlstr & "HaiFile TEXT(10) ,"
        sqlstr = sqlstr & "HaiRec Integer(8) ,"
        sqlstr = sqlstr & "Det3DRec Integer(8) ,"
        sqlstr = sqlstr & "StaFile TEXT(10) ,"
        sqlstr = sqlstr & "StaRec Integer(8) ,"
        sqlstr = sqlstr & "Buzai1 REAL ,"
        sqlstr = sqlstr & "FgoID Integer(8) ,"
        sqlstr = sqlstr & "FgoName TEXT(32) ,"
        sqlstr = sqlstr & "Buzai2 REAL ,"
        sqlstr = sqlstr & "SinSx REAL ,"
        sqlstr = sqlstr & "SinSy REAL ,"
        sqlstr = sqlstr & "SinSz REAL ,"
        sqlstr = sqlstr & "SinEx REAL ,"
        sqlstr = sqlstr & "SinEy REAL ,"
        sqlstr = sqlstr & "SinEz REAL ,"
        sqlstr = sqlstr & "GUID TEXT(32) ,"
        sqlstr = sqlstr & "ShapeType Integer(4) )"

        Try
            _command.CommandText = sqlstr
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("Polygon3DArray")
            End If
        Catch ex As Exception
            CreatePolygon3DArrayTable = False
        End Try
    End Function

    ''' <summary>
    ''' Holds one row per solid, keyed by the parent RecID and the solid's 1-based index, SolID.
    ''' </summary>
    Private Function CreatePolygon3DSolidTable() As Boolean
        Dim sqlstr As String
        CreatePolygon3DSolidTable = True

        sqlstr = "CREATE TABLE  If Not EXISTS Polygon3DSolid( "
        sqlstr = sqlstr & "RecID Integer(8),"
        sqlstr = sqlstr & "SolID Integer(8),"
        sqlstr = sqlstr & "PointNum Integer(4) ,"
        sqlstr = sqlstr & "PointFlag REAL ,"
        sqlstr = sqlstr & "PointNot Boolean,"
        sqlstr = sqlstr & "Primary Key(RecID,SolID) )"

        Try
            _command.CommandText = sqlstr
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("Polygon3DSolid")
            End If
        Catch ex As Exception
            CreatePolygon3DSolidTable = False
        End Try
    End Function

    ''' <summary>
    ''' Holds one row per connect entry, keyed by RecID and the entry's 1-based position, No.
    ''' </summary>
    Private Function CreatePolygon3DConnectTable() As Boolean
        Dim sqlstr As String
        CreatePolygon3DConnectTable = True

        sqlstr = "CREATE TABLE  If Not EXISTS Polygon3DConnect( "
        sqlstr = sqlstr & "RecID Integer(8),"
        sqlstr = sqlstr & "No Integer(8),"
        sqlstr = sqlstr & "BUI Integer(4) ,"
        sqlstr = sqlstr & "ConnectHaiRec Integer(8) ,"
        sqlstr = sqlstr & "Primary Key(RecID,No) )"

        Try
            _command.CommandText = sqlstr
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("Polygon3DConnect")
            End If
        Catch ex As Exception
            CreatePolygon3DConnectTable = False
        End Try
    End Function

    ''' <summary>
    ''' Holds one row per point, keyed by RecID, SolID and the point's 1-based position, PointID, so
    ''' the points are grouped under their solid.
    ''' </summary>
    Private Function CreatePolygon3DPointTable() As Boolean
        Dim sqlstr As String
        CreatePolygon3DPointTable = True

        sqlstr = "CREATE TABLE  If Not EXISTS Polygon3DPoint( "
        sqlstr = sqlstr & "RecID Integer(8),"
        sqlstr = sqlstr & "SolID Integer(8),"
        sqlstr = sqlstr & "PointID Integer(4),"
        sqlstr = sqlstr & "X REAL,"
        sqlstr = sqlstr & "Y REAL,"
        sqlstr = sqlstr & "Z REAL,"
        sqlstr = sqlstr & "Primary Key(RecID,SolID,PointID) )"

        Try
            _command.CommandText = sqlstr
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("Polygon3DPoint")
            End If
        Catch ex As Exception
            CreatePolygon3DPointTable = False
        End Try
    End Function

    ''' <summary>
    ''' Inserts one record's Connect entries, numbering them No = 1, 2, ... from their array index.
    ''' Slot 0 is skipped, and Nothing or an empty array returns 0. This function clears and sets
    ''' the shared _command's parameters and text, so the caller must reset both before its next
    ''' insert. An error stops the loop and returns the SQLite code or 10000.
    ''' </summary>
    Private Function SaveConnects(ByVal RecID As Integer, ByVal take3Ddata() As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect) As Integer
        SaveConnects = 0
        Dim k As Integer
        Dim sqlstr As String
        If take3Ddata Is Nothing OrElse UBound(take3Ddata) < 1 Then
            Exit Function
        End If

        sqlstr = "INSERT INTO Polygon3DConnect("
        sqlstr = sqlstr & "RecID,"
        sqlstr = sqlstr & "No,"
        sqlstr = sqlstr & "BUI,"
        sqlstr = sqlstr & "ConnectHaiRec)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@RecID,"
        sqlstr = sqlstr & "@No,"
        sqlstr = sqlstr & "@BUI,"
        sqlstr = sqlstr & "@ConnectHaiRec)"

        Try
            For k = 1 To UBound(take3Ddata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", Data.DbType.Int32).Value = RecID
                _command.Parameters.Add("@No", Data.DbType.Int32).Value = k
                _command.Parameters.Add("@BUI", Data.DbType.Int16).Value = take3Ddata(k).BUI
                _command.Parameters.Add("@ConnectHaiRec", Data.DbType.Int32).Value = take3Ddata(k).ConnectHaiRec
                _command.CommandText = sqlstr
                ' The row count of 1 is mapped to 0, so a loop with no errors ends with 0.
                SaveConnects = _command.ExecuteNonQuery()
                If SaveConnects > 0 Then
                    SaveConnects = 0
                End If
            Next k
        Catch se As SQLiteException
            SaveConnects = se.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            SaveConnects = 10000
        End Try
    End Function

    ''' <summary>
    ''' Inserts each solid of one record and then, straight away, that solid's points, so a solid's
    ''' row always comes before its point rows. Example: solid 2 of record 3 with four points gives
    ''' one Polygon3DSolid row (3, 2) and the Polygon3DPoint rows (3, 2, 1) to (3, 2, 4).
    ''' </summary>
    Private Function SaveSolids(ByVal RecID As Integer, ByVal take3Ddata() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid) As Integer
        SaveSolids = 0
        Dim k As Integer
        Dim sqlstr As String
        If take3Ddata Is Nothing OrElse UBound(take3Ddata) < 1 Then
            Exit Function
        End If

        sqlstr = "INSERT INTO Polygon3DSolid("
        sqlstr = sqlstr & "RecID,"
        sqlstr = sqlstr & "SolID,"
        sqlstr = sqlstr & "PointNum,"
        sqlstr = sqlstr & "PointFlag,"
        sqlstr = sqlstr & "PointNot)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@RecID,"
        sqlstr = sqlstr & "@SolID,"
        sqlstr = sqlstr & "@PointNum,"
        sqlstr = sqlstr & "@PointFlag,"
        sqlstr = sqlstr & "@PointNot)"

        Try
            For k = 1 To UBound(take3Ddata)
                ' The parameters and CommandText are reset on every pass because SavePoints
                ' replaced them on the shared _command during the previous pass.
                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", Data.DbType.Int32).Value = RecID
                _command.Parameters.Add("@SolID", Data.DbType.Int32).Value = k
                _command.Parameters.Add("@PointNum", Data.DbType.Int16).Value = take3Ddata(k).PointNum
                _command.Parameters.Add("@PointFlag", Data.DbType.Double).Value = take3Ddata(k).PointFlag
                _command.Parameters.Add("@PointNot", Data.DbType.Boolean).Value = take3Ddata(k).PointNot
                _command.CommandText = sqlstr
                SaveSolids = _command.ExecuteNonQuery()
                If SaveSolids > 0 Then
                    SaveSolids = 0
                End If

                ' The solid insert's result is discarded here, and the points' result becomes the
                ' return value. A nonzero code stops the loop at this solid.
                SaveSolids = SavePoints(RecID, k, take3Ddata(k).Points)
                If SaveSolids <> 0 Then Exit For
            Next k
        Catch se As SQLiteException
            SaveSolids = se.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            SaveSolids = 10000
        End Try
    End Function

    ''' <summary>
    ''' Inserts one solid's points, taking each PointID from the 1-based array index. Nothing, or
    ''' only slot 0, inserts nothing and returns 0. Errors return the SQLite code or 10000, as in
    ''' the other save functions.
    ''' </summary>
    Private Function SavePoints(ByVal RecID As Integer, ByVal SolID As Integer, ByVal take3Ddata() As FileFormat.Polygon3DArrayxStructure.Polygon3DPoint) As Integer
        SavePoints = 0
        Dim k As Integer
        Dim sqlstr As String
        If take3Ddata Is Nothing OrElse UBound(take3Ddata) < 1 Then
            Exit Function
        End If

        sqlstr = "INSERT INTO Polygon3DPoint("
        sqlstr = sqlstr & "RecID,"
        sqlstr = sqlstr & "SolID,"
        sqlstr = sqlstr & "PointID,"
        sqlstr = sqlstr & "X,"
        sqlstr = sqlstr & "Y,"
        sqlstr = sqlstr & "Z)"
        sqlstr = sqlstr & " VALUES (  "
        sqlstr = sqlstr & "@RecID,"
        sqlstr = sqlstr & "@SolID,"
        sqlstr = sqlstr & "@PointID,"
        sqlstr = sqlstr & "@X,"
        sqlstr = sqlstr & "@Y,"
        sqlstr = sqlstr & "@Z)"

        Try
            For k = 1 To UBound(take3Ddata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@RecID", Data.DbType.Int32).Value = RecID
                _command.Parameters.Add("@SolID", Data.DbType.Int32).Value = SolID
                _command.Parameters.Add("@PointID", Data.DbType.Int16).Value = k
                _command.Parameters.Add("@X", Data.DbType.Double).Value = take3Ddata(k).x
                _command.Parameters.Add("@Y", Data.DbType.Double).Value = take3Ddata(k).y
                _command.Parameters.Add("@Z", Data.DbType.Double).Value = take3Ddata(k).z
                _command.CommandText = sqlstr
                ' Each successful insert reports 1, which is reset to 0, so the final value stays
                ' 0 unless an exception occurs.
                SavePoints = _command.ExecuteNonQuery()
                If SavePoints > 0 Then
                    SavePoints = 0
                End If
            Next k
        Catch se As SQLiteException
            SavePoints = se.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            SavePoints = 10000
        End Try
    End Function

End Class
End Namespace
