Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Loads the Detail3DSolid rows that match all four keys into solids(1) to solids(n) and leaves
    ''' solids(0) as an unused slot. It then loads the points of each solid through
    ''' LoadPointRecords. The return value is 0, an SQLite error code, or 10000.
    ''' </summary>
    Private Function LoadSolidRecords(ByVal bzType As Integer, ByVal parentName As String, ByVal recId As Integer, ByVal tekId As Integer, ByRef solids() As FileFormat.Detail3DSolidxStructure) As Integer

        Dim sql As String
        Dim whereClause As String
        Dim result As Integer = 0
        ReDim solids(0)
        ' Single quotes in parentName are doubled so the name stays inside its SQL string literal.
        ' For example, A'B becomes 'A''B'. The numeric keys are joined in as their text form.
        whereClause = " WHERE BzType=" & bzType & " And RecID=" & recId & " And TekID=" & tekId & " And ParentName='" & Replace(parentName, "'", "''") & "'"
        Dim index As Integer
        ' The count for the same table and WHERE clause sets the array size before any row is
        ' read. The read loop then fills one slot per row, starting at slot 1.
        Dim recordCount As Integer = GetRecordNumber("Detail3DSolid", whereClause)
        sql = "SELECT * FROM Detail3DSolid" & whereClause
        ' When no rows match, solids keeps the single slot from ReDim solids(0) and the method
        ' returns 0, so an empty result counts as success.
        If recordCount < 1 Then Return 0
        ReDim solids(recordCount)
        ' SolID is kept in this parallel array instead of on the structure, and it keys the point
        ' lookup for the solid at the same index.
        Dim solidIds(recordCount) As Integer
        Dim reader As SQLiteDataReader
        ' Slots 1 to n each get a new instance before any field is assigned. Slot 0 is not filled.
        For index = 1 To recordCount
            solids(index) = New FileFormat.Detail3DSolidxStructure
        Next index
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader
            ' From here on, recordCount is the write index. It starts at 1 and finishes one past
            ' the last row read.
            recordCount = 1
            Do
                reader.Read()
                If Not reader.HasRows Then Exit Do
                Dim lastField As Integer = reader.FieldCount - 1
                For index = 0 To lastField
                    ' A NULL column is skipped, so that field keeps the value the new instance was
                    ' created with.
                    If reader.IsDBNull(index) Then GoTo NextField
                    Dim fieldName As String = reader.GetName(index)
                    ' Columns are matched by name, so their order in the table does not matter and
                    ' any column not listed is ignored.
                    Select Case fieldName
                        Case "SolID"
                            solidIds(recordCount) = reader.Item("SolID")
                        Case "PointNum"
                            solids(recordCount).PointNum = reader.Item("PointNum")
                        Case "PointFlag"
                            ' Val reads the leading number of the value's text form. For example,
                            ' "12abc" gives 12, and text with no leading number gives 0.
                            solids(recordCount).PointFlag = Val(reader.Item("PointFlag"))
                        Case "PointNot"
                            solids(recordCount).PointNot = Val(reader.Item("PointNot"))
                    End Select
NextField:
                Next index
                recordCount += 1
            Loop
            ' If recordCount is still 1, the count said rows existed but none were read, and that
            ' case is reported as 10000.
            If recordCount < 2 Then result = 10000
            reader.Close()

            ' lastRecord is the number of rows actually read. For example, 3 rows leave
            ' recordCount at 4 and lastRecord at 3.
            Dim lastRecord As Integer = recordCount - 1
            For index = 1 To lastRecord
                ' Points are loaded only when PointNum is positive or exactly -1. For 0 or any
                ' other negative value, Points is left as the new instance left it.
                If solids(index).PointNum > 0 OrElse solids(index).PointNum = -1 Then
                    ' Point rows sit under the parent name with "Detail3DSolid" appended and under
                    ' this solid's SolID, so parent "P1" is looked up as "P1Detail3DSolid". This
                    ' step runs after reader.Close because the shared _command is reused for the
                    ' point query.
                    result = LoadPointRecords(bzType, parentName & "Detail3DSolid", recId, tekId, solidIds(index), solids(index).Points)
                End If
            Next index
        Catch sqlEx As SQLiteException
            ' An SQLite error returns its own code. Any other exception stores its message in
            ' _lastErrorMessage and returns 10000.
            result = sqlEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Follows the same read pattern as LoadSolidRecords, but for Detail3DPlate rows. It fills
    ''' PosFlag, Kei, PlateSize, PlateType and PointNum by column name.
    ''' </summary>
    Private Function LoadPlateRecords(ByVal bzType As Integer, ByVal parentName As String, ByVal recId As Integer, ByVal tekId As Integer, ByRef plates() As FileFormat.Detail3DPlatexStructrue) As Integer

        Dim sql As String
        Dim whereClause As String
        Dim result As Integer = 0
        ReDim plates(0)
        whereClause = " WHERE BzType=" & bzType & " And RecID=" & recId & " And TekID=" & tekId & " And ParentName='" & Replace(parentName, "'", "''") & "'"
        Dim index As Integer
        Dim recordCount As Integer = GetRecordNumber("Detail3DPlate", whereClause)
        sql = "SELECT * FROM Detail3DPlate" & whereClause
        If recordCount < 1 Then Return 0
        ReDim plates(recordCount)
        ' Holds each plate's SolID at the same index as plates, so that plate's points can be
        ' looked up after the reader is closed.
        Dim solIds(recordCount) As Integer
        Dim reader As SQLiteDataReader
        For index = 1 To recordCount
            plates(index) = New FileFormat.Detail3DPlatexStructrue
        Next index
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader
            recordCount = 1
            Do
                reader.Read()
                If Not reader.HasRows Then Exit Do
                Dim lastField As Integer = reader.FieldCount - 1
                For index = 0 To lastField
                    If reader.IsDBNull(index) Then GoTo NextField
                    Dim fieldName As String = reader.GetName(index)
                    Select Case fieldName
                        Case "SolID"
                            solIds(recordCount) = reader.Item("SolID")
                        Case "PosFlag"
                            ' PosFlag goes through CInt, while the other columns are assigned
                            ' straight from the reader value.
                            plates(recordCount).PosFlag = CInt(reader.Item("PosFlag"))
                        Case "Kei"
                            plates(recordCount).Kei = reader.Item("Kei")
                        Case "PlateSize"
                            plates(recordCount).PlateSize = reader.Item("PlateSize")
                        Case "PlateType"
                            plates(recordCount).PlateType = reader.Item("PlateType")
                        Case "PointNum"
                            plates(recordCount).PointNum = reader.Item("PointNum")
                    End Select
NextField:
                Next index
                recordCount += 1
            Loop
            If recordCount < 2 Then result = 10000
            reader.Close()

            Dim lastRecord As Integer = recordCount - 1
            For index = 1 To lastRecord
                ' Points are requested for every plate whatever its PointNum. They are looked up
                ' under the parent name with "Detail3DPlate" appended, for example
                ' "P1Detail3DPlate".
                result = LoadPointRecords(bzType, parentName & "Detail3DPlate", recId, tekId, solIds(index), plates(index).Points)
            Next index
        Catch sqlEx As SQLiteException
            result = sqlEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try
        Return result

    End Function
    ''' <summary>
    ''' Loads the X, Y and Z rows of Detail3DPoint for one SolID into points(1) to points(n), with
    ''' points(0) unused. SolID is added to the four keys used by the solid and plate loaders.
    ''' </summary>
    Private Function LoadPointRecords(ByVal bzType As Integer, ByVal parentName As String, ByVal recId As Integer, ByVal tekId As Integer, ByVal solId As Integer, ByRef points() As FileFormat.Detail3DPointxStructure) As Integer

        Dim sql As String
        Dim whereClause As String
        Dim result As Integer = 0
        ReDim points(0)
        ' The keywords here are uppercase AND. SQLite keywords are case-insensitive, so this
        ' filter behaves like the mixed-case ones above.
        whereClause = " WHERE BzType=" & bzType & " AND RecID=" & recId & " AND TekID=" & tekId & " AND SolID=" & solId & " AND ParentName='" & Replace(parentName, "'", "''") & "'"
        Dim index As Integer
        Dim recordCount As Integer = GetRecordNumber("Detail3DPoint", whereClause)
        sql = "SELECT * FROM Detail3DPoint" & whereClause
        If recordCount < 1 Then Return 0
        ReDim points(recordCount)
        Dim reader As SQLiteDataReader
        For index = 1 To recordCount
            points(index) = New FileFormat.Detail3DPointxStructure
        Next index
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader
            recordCount = 1
            Do

                reader.Read()
                If Not reader.HasRows Then Exit Do
                Dim lastField As Integer = reader.FieldCount - 1
                For index = 0 To lastField
                    If reader.IsDBNull(index) Then GoTo NextField
                    Dim fieldName As String = reader.GetName(index)
                    Select Case fieldName
                        Case "X"
                            ' Each coordinate goes through Val, so a stored number or numeric text
                            ' both become a Double.
                            points(recordCount).x = Val(reader.Item("X"))
                        Case "Y"
                            points(recordCount).y = Val(reader.Item("Y"))
                        Case "Z"
                            points(recordCount).z = Val(reader.Item("Z"))
                    End Select
NextField:

                Next index
                recordCount += 1
            Loop
            ' No rows read despite a positive count gives 10000, the same rule the other loaders
            ' use.
            If recordCount < 2 Then result = 10000
            reader.Close()
        Catch sqlEx As SQLiteException
            result = sqlEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Writes ViewSetdata(1) to ViewSetdata(UBound) into ViewSet. The Category argument, not any
    ''' value on the items, is stored as each row's category. The return value is 0, an SQLite error
    ''' code, or 10000.
    ''' </summary>
    Public Function WriteViewSet(ByVal Category As Integer, ByVal ViewSetdata() As FileFormat.ViewSetxStructure) As Integer
        Dim sql As String
        Dim result As Integer = 0
        ' With AutoAccess set, the method opens and closes the connection itself. Otherwise the
        ' caller is expected to have the connection open.
        If AutoAccess Then Open()
        ' The table is created before the empty check, so even a call with no data leaves a
        ' ViewSet table behind.
        CreateViewSetTable2(Category)

        ' Element 0 is never written. Nothing, or an array holding only element 0, returns 0, and
        ' UpdateJobInfo is not called on this path.
        If ViewSetdata Is Nothing OrElse UBound(ViewSetdata) < 1 Then
            If AutoAccess = True Then Close()
            Return result
        End If

        'ViewSetテーブル書き込み
        sql = "INSERT OR REPLACE INTO ViewSet("
        sql += "LineID,"
        sql += "Category,"
        sql += "OnOff,"
        sql += "Color,"
        sql += "LineKind,"
        sql += "LineWidth,"
        sql += "FillType,"
        sql += "FontName,"
        sql += "FontSize)"
        sql += " VALUES (  "
        sql += "@LineID,"
        sql += "@Category,"
        sql += "@OnOff,"
        sql += "@Color,"
        sql += "@LineKind,"
        sql += "@LineWidth,"
        sql += "@FillType,"
        sql += "@FontName,"
        sql += "@FontSize)"
        ' The key is (LineID, Category) and the statement is INSERT OR REPLACE, so writing an
        ' existing pair overwrites the row. For example, writing LineID 5 twice for Category 2
        ' leaves one row holding the second values.
        Try
            With ViewSetdata
                For index As Integer = 1 To UBound(ViewSetdata)
                    ' The same command object is reused for each row, so the parameters are
                    ' cleared first and each row binds only its own values.
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@LineID", DbType.Int16).Value = ViewSetdata(index).LineID
                    _command.Parameters.Add("@Category", DbType.Int16).Value = Category
                    _command.Parameters.Add("@OnOff", DbType.Int16).Value = ViewSetdata(index).OnOff
                    _command.Parameters.Add("@Color", DbType.Int32).Value = ViewSetdata(index).Color
                    _command.Parameters.Add("@LineKind", DbType.Int16).Value = ViewSetdata(index).LineKind
                    _command.Parameters.Add("@LineWidth", DbType.Double).Value = ViewSetdata(index).LineWidth
                    _command.Parameters.Add("@FillType", DbType.Int16).Value = ViewSetdata(index).FillType
                    _command.Parameters.Add("@FontName", DbType.String).Value = ViewSetdata(index).FontName
                    _command.Parameters.Add("@FontSize", DbType.Double).Value = ViewSetdata(index).FontSize
                    _command.CommandText = sql
                    result = _command.ExecuteNonQuery()
                    ' ExecuteNonQuery returns the number of affected rows, and any positive count
                    ' maps to 0.
                    If result > 0 Then result = 0
                Next index
            End With

        Catch sqlEx As SQLiteException
            result = sqlEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try

        ' _succeeded is only ever cleared here, never set back to True.
        If result <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()
        ' UpdateJobInfo runs after the connection is closed, and only when every row was written.
        If result = 0 Then UpdateJobInfo()
        Return result
    End Function

    ''' <summary>
    ''' Reads the ViewSet rows of one Category into ViewSetdata(1) to ViewSetdata(n), with slot 0
    ''' unused. The return value is 0, an SQLite error code, or 10000.
    ''' </summary>
    Public Function ReadViewSet(ByVal Category As Integer, ByRef ViewSetdata() As FileFormat.ViewSetxStructure) As Integer

        Dim sql, whereClause As String
        Dim result As Integer = 0
        ' The array is reset to one slot first, so on the empty path and the error paths the
        ' caller never gets its old contents back.
        ReDim ViewSetdata(0)
        If AutoAccess Then Open()

        whereClause = " WHERE Category=" & Category
        Dim index As Integer
        Dim recordCount As Integer = GetRecordNumber("ViewSet", whereClause)
        ' When the category has no rows, the connection is closed and 0 is returned, so an empty
        ' result counts as success.
        If recordCount < 1 Then
            If AutoAccess = True Then Close()
            Return 0
        End If
        ReDim ViewSetdata(recordCount)
        Dim reader As SQLiteDataReader
        For index = 1 To recordCount
            ViewSetdata(index) = New FileFormat.ViewSetxStructure
        Next index
        'ViewSetテーブル読み込み
        sql = "SELECT * FROM ViewSet WHERE Category=" & Category
        Try
            _command.CommandText = sql
            reader = _command.ExecuteReader
            recordCount = 1
            Do
                reader.Read()
                If Not reader.HasRows Then Exit Do
                Dim lastField As Integer = reader.FieldCount - 1
                For index = 0 To lastField
                    If reader.IsDBNull(index) Then GoTo NextField
                    Dim fieldName As String = reader.GetName(index)
                    ' The Category column has no case here, so it is never copied into the items.
                    ' The caller already knows it from the argument.
                    Select Case fieldName
                        Case "LineID"
                            ViewSetdata(recordCount).LineID = reader.Item("LineID")
                        Case "OnOff"
                            ViewSetdata(recordCount).OnOff = reader.Item("OnOff")
                        Case "Color"
                            ViewSetdata(recordCount).Color = reader.Item("Color")
                        Case "LineKind"
                            ViewSetdata(recordCount).LineKind = reader.Item("LineKind")
                        Case "LineWidth"
                            ' LineWidth and FontSize go through Val, so a REAL or numeric text
                            ' both become numbers. Text with no leading digits gives 0.
                            ViewSetdata(recordCount).LineWidth = Val(reader.Item("LineWidth"))
                        Case "FillType"
                            ViewSetdata(recordCount).FillType = reader.Item("FillType")
                        Case "FontName"
                            ViewSetdata(recordCount).FontName = reader.Item("FontName")
                        Case "FontSize"
                            ViewSetdata(recordCount).FontSize = Val(reader.Item("FontSize"))
                    End Select
NextField:
                Next index
                recordCount += 1
            Loop
            If recordCount < 2 Then result = 10000
            reader.Close()
        Catch sqlEx As SQLiteException
            result = sqlEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try

        If result <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()
        ' Assigning to the function name sets the value that is returned.
        ReadViewSet = result
    End Function
    ''' <summary>
    ''' Creates ViewSet if it does not exist yet. It returns True, or False if the statement throws.
    ''' </summary>
    Private Function CreateViewSetTable2(ByVal category As Integer) As Boolean
        Dim sql As String
        Dim result As Boolean = True
        ' IF NOT EXISTS makes the statement do nothing when the table is already there, so each
        ' write can call it first.
        sql = "CREATE TABLE  IF NOT EXISTS ViewSet( "
        ' SQLite does not enforce the sizes in INTEGER(4) or TEXT(50). Only the INTEGER, TEXT and
        ' REAL affinities take effect.
        sql += "LineID INTEGER(4) ,"
        sql += "Category INTEGER(1) ,"
        sql += "OnOff INTEGER(1) ,"
        sql += "Color INTEGER(8) ,"
        sql += "LineKind INTEGER(1) ,"
        sql += "LineWidth REAL ,"
        sql += "FillType INTEGER(1) ,"
        sql += "FontName TEXT(50) ,"
        sql += "FontSize REAL ,"
        ' Because the key is composite, the same LineID can appear once in each Category.
        sql += "Primary Key(LineID,Category))"
        Try
            _command.CommandText = sql
            _command.ExecuteNonQuery()
        Catch ex As Exception
            result = False
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Makes sure six tables exist, then inserts each REFCTRL row and passes its layers to
    ''' InsertLayers under its RefID. The return value is 0, an SQLite error code, or 10000.
    ''' </summary>
    Public Function WriteRefZumen(ByVal wdata() As FileFormat.REFCTRLxStructure) As Integer
        Dim sql As String
        Dim result As Integer = 0
        If AutoAccess Then Open()
        ' All six creators run before the empty check, so a call with no data still leaves the
        ' tables in place.
        CreateRefCtrlTable()
        CreateRefLayerTable()
        CreateRefLineTable()
        CreateCircleTable()
        CreateRefPointTable()
        CreateTextTable()
        ' Element 0 is never written. Nothing, or an array holding only element 0, returns 0, and
        ' UpdateJobInfo is not called.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess = True Then Close()
            Return result
        End If

        ' This is a plain INSERT, so a RefID already in REFCTRL breaks the primary key. That
        ' raises an SQLiteException, and its error code is returned.
        sql = "INSERT INTO REFCTRL("
        sql += "RefID,"
        sql += "Title,"
        sql += "FrameKind)"
        sql += " VALUES (  "
        sql += "@RefID,"
        sql += "@Title,"
        sql += "@FrameKind)"
        Try
            With wdata
                For index As Integer = 1 To UBound(wdata)
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@RefID", DbType.Int32).Value = wdata(index).RefID
                    _command.Parameters.Add("@Title", DbType.String).Value = wdata(index).Title
                    _command.Parameters.Add("@FrameKind", DbType.Int16).Value = wdata(index).FrameKind

                    _command.CommandText = sql
                    result = _command.ExecuteNonQuery()
                    If result > 0 Then
                        result = 0
                    Else
                        result = 10000
                    End If

                    ' Layers are written under this row's RefID. A nonzero result ends the loop,
                    ' and rows written before it stay in the database.
                    result = InsertLayers(wdata(index).RefID, wdata(index).Layer)
                    If result <> 0 Then Exit For
                Next index
            End With
        Catch sqlEx As SQLiteException
            result = sqlEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try

        If result <> 0 Then
            _succeeded = False
        End If

        If AutoAccess = True Then Close()
        ' The job info is updated only when the last result is 0, and only after the connection
        ' has been closed.
        If result = 0 Then UpdateJobInfo()
        Return result
    End Function
    ''' <summary>
    ''' whereinfo is a complete SELECT statement, not just a WHERE clause, and it runs as given. By
    ''' default it reads every REFCTRL row into rdatas(1) onward.
    ''' </summary>
    Public Function ReadRefZumen(ByRef rdatas() As FileFormat.REFCTRLxStructure, Optional ByVal whereinfo As String = "Select * FROM REFCTRL") As Integer
        Dim result As Integer = 0
        ReDim rdatas(0)
        If AutoAccess Then Open()
        Dim index As Integer
        ' The count covers the whole table, with no WHERE clause. A narrower whereinfo therefore
        ' leaves the trailing slots as new, empty instances.
        Dim recordCount As Integer = GetRecordNumber("REFCTRL", "")

        If recordCount < 1 Then
            If AutoAccess = True Then Close()
            Return 0
        End If
        ReDim rdatas(recordCount)
        Dim reader As SQLiteDataReader

        For index = 1 To recordCount
            rdatas(index) = New FileFormat.REFCTRLxStructure
        Next index

        Try
            _command.CommandText = whereinfo
            reader = _command.ExecuteReader
            recordCount = 1
            Do
                reader.Read()
                If Not reader.HasRows Then Exit Do
                Dim lastField As Integer = reader.FieldCount - 1
                For index = 0 To lastField
                    If reader.IsDBNull(index) Then GoTo NextField
                    Dim fieldName As String = reader.GetName(index)
                    Select Case fieldName
                        Case "RefID"
                            rdatas(recordCount).RefID = reader.Item("RefID")
                        Case "Title"
                            rdatas(recordCount).Title = reader.Item("Title")
                        Case "FrameKind"
                            rdatas(recordCount).FrameKind = reader.Item("FrameKind")
                    End Select
NextField:
                Next index
                recordCount += 1
            Loop
            reader.Close()
            ' Here the reader is closed before the row check. No rows read despite a positive
            ' count gives 10000.
            If recordCount < 2 Then
                result = 10000
            Else
                Dim lastRecord As Integer = recordCount - 1
                For index = 1 To lastRecord
                    ' Each row's layers are loaded by its RefID. The first nonzero result is
                    ' reported as 10000 and stops the remaining loads.
                    result = LoadLayers(rdatas(index).RefID, rdatas(index).Layer)
                    If result <> 0 Then
                        result = 10000
                        Exit For
                    End If
                Next index
            End If

        Catch sqlEx As SQLiteException
            result = sqlEx.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            result = 10000
        End Try

        If result <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()
        Return result
    End Function

    Private Function CreateRefCtrlTable() As Boolean
        ' The function name is the return value. It starts as True, and only an exception turns it
        ' to False.
        CreateRefCtrlTable = True
        Dim sql As String
        sql = "CREATE TABLE  If Not EXISTS REFCTRL( "
        sql += "RefID Integer(8),"
        sql += "Title TEXT(255),"
        sql += "FrameKind Integer(1),"
        sql += "Primary Key(RefID))"
        Try
            _command.CommandText = sql
            If _command.ExecuteNonQuery() < 0 Then ClearTable("")
        Catch ex As Exception
            CreateRefCtrlTable = False
        End Try
    End Function
    Private Function CreateRefLayerTable() As Boolean
        CreateRefLayerTable = True
        Dim sql As String
        ' REFLAYER holds the layers of each REFCTRL row, joined to it by RefID.
        sql = "CREATE TABLE  If Not EXISTS REFLAYER( "
        sql += "RefID Integer(8),"
        sql += "LayerID Integer(8),"
        sql += "LayerName TEXT(50),"
        ' SQLite has no Boolean storage class. A column declared Boolean gets NUMERIC affinity, so
        ' its values are stored as numbers.
        sql += "DefaultOnOff Boolean,"
        ' Because the key is composite, LayerID only has to be unique within one RefID.
        sql += "Primary Key(RefID, LayerID))"
        Try
            _command.CommandText = sql
            ' When ExecuteNonQuery returns a negative value, ClearTable is called with this
            ' table's name. Any exception makes the method return False.
            If _command.ExecuteNonQuery() < 0 Then ClearTable("REFLAYER")
        Catch ex As Exception
            CreateRefLayerTable = False
        End Try
    End Function
    Private Function CreateRefLineTable() As Boolean
        CreateRefLineTable = True
        Dim sql As String
        ' REFLINE rows are keyed under both a RefID and a LayerID, the same pair that keys
        ' REFLAYER.
        sql = "CREATE TABLE  If Not EXISTS REFLINE( "
        sql += "RefID Integer(8),"
        sql += "LayerID Integer(8),"
        sql += "LineID Integer(8),"
        ' The four coordinate columns have REAL affinity, so values are stored as floating point.
        sql += "SX REAL,"
        sql += "SY REAL,"
        sql += "EX REAL,"
        sql += "EY REAL,"
        ' Like DefaultOnOff, Startless and Endless get NUMERIC affinity and are stored as numbers.
        sql += "Startless Boolean,"
        sql += "Endless Boolean,"
        ' With this three-part key, a LineID only has to be unique within one layer of one RefID.
        sql += "Primary Key(RefID, LayerID, LineID))"
        Try
            _command.CommandText = sql
            ' Same rule as the layer table: a negative result calls ClearTable with "REFLINE", and
            ' an exception returns False.
            If _command.ExecuteNonQuery() < 0 Then ClearTable("REFLINE")
        Catch ex As Exception
            CreateRefLineTable = False
        End Try
    End Function

End Class
End Namespace
