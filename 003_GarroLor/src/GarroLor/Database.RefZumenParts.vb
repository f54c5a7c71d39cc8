' Stores and restores a reference drawing's layered geometry in SQLite tables keyed by a reference
' ID, a layer number and an item number. The Create methods make the circle, point and text tables
' if they are absent. InsertLayers writes each layer row, then hands that layer's lines, circles,
' points and texts to the matching Insert method; LoadLayers reads the layers back and calls the
' matching Load methods. Every method shares the class's _command object, replacing its
' CommandText and parameters before each execution. Arrays are 1-based: slot 0 is never written or
' read, and layer and item IDs are array indexes. Failures return an SQLite error code, or 10000,
' which the Load methods also return when no rows match.
Imports SCLib
Imports SCLib.SCLibDeclare
Imports System.Data.SQLite
Imports FileFormat

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Creates REFCIRCLE if it is absent. The composite key makes each circle unique per reference
    ''' and layer, so writing the same RefID twice without clearing makes InsertCircles fail with a
    ''' constraint error. Returns False only when execution throws.
    ''' </summary>
    Private Function CreateCircleTable() As Boolean
        Dim Q As String
        Dim OK As Boolean

        OK = True
        Q = "CREATE TABLE  If Not EXISTS REFCIRCLE( "
        Q &= "RefID Integer(8),"
        Q &= "LayerID Integer(8),"
        Q &= "CircleID Integer(8),"
        Q &= "CX REAL,"
        Q &= "CY REAL,"
        Q &= "Radius REAL,"
        Q &= "RotS REAL,"
        Q &= "RotE REAL,"
        Q &= "Primary Key(RefID, LayerID, CircleID))"
        Try
            _command.CommandText = Q
            ' A negative result from ExecuteNonQuery empties the table through ClearTable; any
            ' other result leaves existing rows in place.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFCIRCLE")
            End If
        Catch ex As Exception
            OK = False
        End Try
        Return OK
    End Function
    ''' <summary>
    ''' Follows the same pattern as CreateCircleTable for point rows, where PointID is the point's
    ''' index within its layer's array.
    ''' </summary>
    Private Function CreateRefPointTable() As Boolean
        Dim Q As String
        Dim OK As Boolean

        OK = True
        Q = "CREATE TABLE  If Not EXISTS REFPOINT( "
        Q &= "RefID Integer(8),"
        Q &= "LayerID Integer(8),"
        Q &= "PointID Integer(8),"
        Q &= "PX REAL,"
        Q &= "PY REAL,"
        Q &= "Primary Key(RefID, LayerID, PointID))"
        Try
            _command.CommandText = Q
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFPOINT")
            End If
        Catch ex As Exception
            OK = False
        End Try
        Return OK
    End Function
    ''' <summary>
    ''' Follows the same pattern for text rows. SQLite ignores the length in TEXT(256) and
    ''' Integer(1), so longer strings and wider integers are stored as given.
    ''' </summary>
    Private Function CreateTextTable() As Boolean
        Dim Q As String
        Dim OK As Boolean

        OK = True
        Q = "CREATE TABLE  If Not EXISTS REFTEXT( "
        Q &= "RefID Integer(8),"
        Q &= "LayerID Integer(8),"
        Q &= "TextID Integer(8),"
        Q &= "Text TEXT(256),"
        Q &= "OX REAL,"
        Q &= "OY REAL,"
        Q &= "Osae Integer(1),"
        Q &= "Rot REAL,"
        Q &= "Height REAL,"
        Q &= "Primary Key(RefID, LayerID, TextID))"
        Try
            _command.CommandText = Q
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFTEXT")
            End If
        Catch ex As Exception
            OK = False
        End Try
        Return OK
    End Function
    ''' <summary>
    ''' Writes every layer of one reference, with each layer's geometry written right after its
    ''' layer row, and returns 0 or the first nonzero code met. The method opens no transaction
    ''' itself.
    ''' </summary>
    Private Function InsertLayers(ByVal RefID As Integer, ByVal REFLAYER() As REFLAYERxStructure) As Integer
        Dim Q As String
        Dim Er As Integer = 0
        Dim i As Integer
        Dim c As Integer

        ' UBound < 1 covers both a missing array and one holding only the unused slot 0; both
        ' return 0, so an empty layer list counts as success.
        If REFLAYER Is Nothing OrElse UBound(REFLAYER) < 1 Then
            Return 0
        End If

        Q = "INSERT INTO REFLAYER("
        Q &= "RefID,"
        Q &= "LayerID,"
        Q &= "LayerName,"
        Q &= "DefaultOnOff)"
        Q &= " VALUES (  "
        Q &= "@RefID,"
        Q &= "@LayerID,"
        Q &= "@LayerName,"
        Q &= "@DefaultOnOff)"

        Try
            ' LayerID is the array index i, not a value from the structure, and LoadLayers relies
            ' on this when it asks for child rows with LayerID k.
            For i = 1 To UBound(REFLAYER)
                _command.Parameters.Clear()
                _command.Parameters.Add("@RefID", Data.DbType.Int32).Value = RefID
                _command.Parameters.Add("@LayerID", Data.DbType.Int32).Value = i
                _command.Parameters.Add("@LayerName", Data.DbType.String).Value = REFLAYER(i).LayerName
                _command.Parameters.Add("@DefaultOnOff", Data.DbType.Boolean).Value = REFLAYER(i).DefaultOnOff
                ' CommandText is set inside the loop because the child Insert calls below replace
                ' _command's text and parameters with their own.
                _command.CommandText = Q
                c = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the affected-row count, so a successful single-row
                ' insert turns its 1 into 0.
                If c > 0 Then
                    c = 0
                End If
                If Er = 0 Then Er = c
                ' Er keeps the first nonzero code returned by the insert above or the calls below,
                ' across all layers.
                c = InsertLines(RefID, i, REFLAYER(i).Line)
                If Er = 0 Then Er = c
                ' Each child Insert catches its own exceptions and returns a code, so a failing
                ' geometry list does not stop the remaining lists or layers. For example, codes 0,
                ' 19, 0, 5 from the layer, lines, circles and points give Er = 19.
                c = InsertCircles(RefID, i, REFLAYER(i).Circle)
                If Er = 0 Then Er = c
                c = InsertPoints(RefID, i, REFLAYER(i).Point)
                If Er = 0 Then Er = c
                c = InsertTexts(RefID, i, REFLAYER(i).Text)
                If Er = 0 Then Er = c
            Next
        Catch ex As SQLiteException
            ' Only an exception from this method's own statements lands here. It ends the loop,
            ' overwrites any earlier code, and leaves already inserted layers in the table.
            Er = ex.ErrorCode
        Catch ex As Exception
            ' The message is kept only for non-SQLite exceptions; SQLite failures report just the
            ' error code.
            _lastErrorMessage = ex.Message
            Er = 10000
        End Try
        Return Er
    End Function
    ''' <summary>
    ''' Writes one REFLINE row per element 1..UBound, with LineID as the index. Er is overwritten on
    ''' every row, so after the loop it holds the last row's normalized result. An exception stops
    ''' at the failing row and returns its code, and earlier rows stay written.
    ''' </summary>
    Private Function InsertLines(ByVal RefID As Integer, ByVal LayerID As Integer, ByVal REFLINE() As REFLINExStructure) As Integer
        Dim Q As String
        Dim Er As Integer = 0
        Dim i As Integer

        If REFLINE Is Nothing OrElse UBound(REFLINE) < 1 Then
            Return 0
        End If


        Q = "INSERT INTO REFLINE("
        Q &= "RefID,"
        Q &= "LayerID,"
        Q &= "LineID,"
        Q &= "SX,"
        Q &= "SY,"
        Q &= "EX,"
        Q &= "EY,"
        Q &= "Startless,"
        Q &= "Endless)"
        Q &= " VALUES (  "
        Q &= "@RefID,"
        Q &= "@LayerID,"
        Q &= "@LineID,"
        Q &= "@SX,"
        Q &= "@SY,"
        Q &= "@EX,"
        Q &= "@EY,"
        Q &= "@Startless,"
        Q &= "@Endless)"

        Try
            For i = 1 To UBound(REFLINE)
                _command.Parameters.Clear()
                _command.Parameters.Add("@RefID", Data.DbType.Int32).Value = RefID
                _command.Parameters.Add("@LayerID", Data.DbType.Int32).Value = LayerID
                _command.Parameters.Add("@LineID", Data.DbType.Int32).Value = i
                _command.Parameters.Add("@SX", Data.DbType.Double).Value = REFLINE(i).SX
                _command.Parameters.Add("@SY", Data.DbType.Double).Value = REFLINE(i).SY
                _command.Parameters.Add("@EX", Data.DbType.Double).Value = REFLINE(i).EX
                _command.Parameters.Add("@EY", Data.DbType.Double).Value = REFLINE(i).EY
                _command.Parameters.Add("@Startless", Data.DbType.Boolean).Value = REFLINE(i).Startless
                _command.Parameters.Add("@Endless", Data.DbType.Boolean).Value = REFLINE(i).Endless
                _command.CommandText = Q
                Er = _command.ExecuteNonQuery()
                If Er > 0 Then
                    Er = 0
                End If
            Next
        Catch ex As SQLiteException
            Er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Er = 10000
        End Try
        Return Er
    End Function
    ''' <summary>
    ''' Uses the same scheme as InsertLines for circles, with CircleID as the array index. Because
    ''' (RefID, LayerID, CircleID) is REFCIRCLE's key, rerunning for an existing RefID throws an
    ''' SQLiteException at the first circle, and its ErrorCode is returned.
    ''' </summary>
    Private Function InsertCircles(ByVal RefID As Integer, ByVal LayerID As Integer, ByVal REFCIRCLE() As REFCIRCLExStructure) As Integer
        Dim Q As String
        Dim Er As Integer = 0
        Dim i As Integer

        If REFCIRCLE Is Nothing OrElse UBound(REFCIRCLE) < 1 Then
            Return 0
        End If


        Q = "INSERT INTO REFCIRCLE("
        Q &= "RefID,"
        Q &= "LayerID,"
        Q &= "CircleID,"
        Q &= "CX,"
        Q &= "CY,"
        Q &= "Radius,"
        Q &= "RotS,"
        Q &= "RotE)"
        Q &= " VALUES (  "
        Q &= "@RefID,"
        Q &= "@LayerID,"
        Q &= "@CircleID,"
        Q &= "@CX,"
        Q &= "@CY,"
        Q &= "@Radius,"
        Q &= "@RotS,"
        Q &= "@RotE)"

        Try
            For i = 1 To UBound(REFCIRCLE)
                _command.Parameters.Clear()
                _command.Parameters.Add("@RefID", Data.DbType.Int32).Value = RefID
                _command.Parameters.Add("@LayerID", Data.DbType.Int32).Value = LayerID
                _command.Parameters.Add("@CircleID", Data.DbType.Int32).Value = i
                _command.Parameters.Add("@CX", Data.DbType.Double).Value = REFCIRCLE(i).CX
                _command.Parameters.Add("@CY", Data.DbType.Double).Value = REFCIRCLE(i).CY
                _command.Parameters.Add("@Radius", Data.DbType.Double).Value = REFCIRCLE(i).Radius
                _command.Parameters.Add("@RotS", Data.DbType.Double).Value = REFCIRCLE(i).RotS
                _command.Parameters.Add("@RotE", Data.DbType.Double).Value = REFCIRCLE(i).RotE
                _command.CommandText = Q
                Er = _command.ExecuteNonQuery()
                If Er > 0 Then
                    Er = 0
                End If
            Next
        Catch ex As SQLiteException
            Er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Er = 10000
        End Try
        Return Er
    End Function
    ''' <summary>
    ''' Uses the same scheme for points, with PointID as the index and only PX and PY stored beside
    ''' the key columns.
    ''' </summary>
    Private Function InsertPoints(ByVal RefID As Integer, ByVal LayerID As Integer, ByVal REFPOINT() As REFPOINTxStructure) As Integer
        Dim Q As String
        Dim Er As Integer = 0
        Dim i As Integer

        If REFPOINT Is Nothing OrElse UBound(REFPOINT) < 1 Then
            Return 0
        End If


        Q = "INSERT INTO REFPOINT("
        Q &= "RefID,"
        Q &= "LayerID,"
        Q &= "PointID,"
        Q &= "PX,"
        Q &= "PY)"
        Q &= " VALUES (  "
        Q &= "@RefID,"
        Q &= "@LayerID,"
        Q &= "@PointID,"
        Q &= "@PX,"
        Q &= "@PY)"

        Try
            For i = 1 To UBound(REFPOINT)
                _command.Parameters.Clear()
                _command.Parameters.Add("@RefID", Data.DbType.Int32).Value = RefID
                _command.Parameters.Add("@LayerID", Data.DbType.Int32).Value = LayerID
                _command.Parameters.Add("@PointID", Data.DbType.Int32).Value = i
                _command.Parameters.Add("@PX", Data.DbType.Double).Value = REFPOINT(i).PX
                _command.Parameters.Add("@PY", Data.DbType.Double).Value = REFPOINT(i).PY
                _command.CommandText = Q
                Er = _command.ExecuteNonQuery()
                If Er > 0 Then
                    Er = 0
                End If
            Next
        Catch ex As SQLiteException
            Er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Er = 10000
        End Try
        Return Er
    End Function
    ''' <summary>
    ''' Uses the same scheme for text items, with TextID as the index.
    ''' </summary>
    Private Function InsertTexts(ByVal RefID As Integer, ByVal LayerID As Integer, ByVal REFTEXT() As REFTEXTxStructure) As Integer
        Dim Q As String
        Dim Er As Integer = 0
        Dim i As Integer

        If REFTEXT Is Nothing OrElse UBound(REFTEXT) < 1 Then
            Return 0
        End If


        Q = "INSERT INTO REFTEXT("
        Q &= "RefID,"
        Q &= "LayerID,"
        Q &= "TextID,"
        Q &= "Text,"
        Q &= "OX,"
        Q &= "OY,"
        Q &= "Osae,"
        Q &= "Rot,"
        Q &= "Height)"
        Q &= " VALUES (  "
        Q &= "@RefID,"
        Q &= "@LayerID,"
        Q &= "@TextID,"
        Q &= "@Text,"
        Q &= "@OX,"
        Q &= "@OY,"
        Q &= "@Osae,"
        Q &= "@Rot,"
        Q &= "@Height)"

        Try
            For i = 1 To UBound(REFTEXT)
                _command.Parameters.Clear()
                _command.Parameters.Add("@RefID", Data.DbType.Int32).Value = RefID
                _command.Parameters.Add("@LayerID", Data.DbType.Int32).Value = LayerID
                _command.Parameters.Add("@TextID", Data.DbType.Int32).Value = i
                _command.Parameters.Add("@Text", Data.DbType.String).Value = REFTEXT(i).Text
                _command.Parameters.Add("@OX", Data.DbType.Double).Value = REFTEXT(i).OX
                _command.Parameters.Add("@OY", Data.DbType.Double).Value = REFTEXT(i).OY
                ' Osae is bound as a 16-bit integer.
                _command.Parameters.Add("@Osae", Data.DbType.Int16).Value = REFTEXT(i).Osae
                _command.Parameters.Add("@Rot", Data.DbType.Double).Value = REFTEXT(i).Rot
                _command.Parameters.Add("@Height", Data.DbType.Double).Value = REFTEXT(i).Height
                _command.CommandText = Q
                Er = _command.ExecuteNonQuery()
                If Er > 0 Then
                    Er = 0
                End If
            Next
        Catch ex As SQLiteException
            Er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Er = 10000
        End Try
        Return Er
    End Function
    ''' <summary>
    ''' Rebuilds the layer list of one reference, then fills each layer's lines, circles, points and
    ''' texts. Returns 0 when at least one layer yields some geometry, 10000 when no layer rows
    ''' exist or no layer yields geometry, or an SQLite error code.
    ''' </summary>
    Private Function LoadLayers(ByVal RefID As Integer, ByRef REFLAYER() As REFLAYERxStructure) As Integer
        ' The array is reset to one unused slot first, so an early return hands the caller an
        ' empty 1-based list rather than old contents.
        ReDim REFLAYER(0)
        Dim Q As String
        Dim fc As Integer
        Dim rc As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim Er As Integer
        Dim N As Integer
        Dim g As Integer

        ' GetRecordNumber's result sizes the array, and a result below 1 returns 10000, so an
        ' unknown RefID is reported as a failure.
        N = GetRecordNumber("REFLAYER", " WHERE RefID=" & RefID)
        If N < 1 Then
            Return 10000
        End If
        ReDim REFLAYER(N)

        ' Each slot gets a fresh structure, so a field stored as null keeps that structure's
        ' default value.
        For g = 1 To N
            REFLAYER(g) = New REFLAYERxStructure
        Next

        ' The query has no ORDER BY, so slot numbers follow the order in which SQLite returns the
        ' rows.
        Q = "Select * FROM REFLAYER WHERE RefID=" & RefID
        Try
            _command.CommandText = Q
            rc = _command.ExecuteReader()
            Dim k As Integer

            ' N is reused as the next slot to fill; after the loop, N - 1 is the number of layers
            ' read.
            N = 1

            While True
                rc.Read()
                If Not rc.HasRows Then
                    Exit While
                End If

                fc = rc.FieldCount - 1
                For g = 0 To fc
                    If Not rc.IsDBNull(g) Then
                        ' Only LayerName and DefaultOnOff are copied. The RefID and LayerID
                        ' columns fall through the Select Case, so a layer's number comes from its
                        ' position in the reader.
                        Select Case rc.GetName(g)
                            Case "LayerName"
                                REFLAYER(N).LayerName = CType(rc("LayerName"), String)
                            Case "DefaultOnOff"
                                REFLAYER(N).DefaultOnOff = CType(rc("DefaultOnOff"), Boolean)
                        End Select
                    Else
                        'This null field is ignored
                    End If
                Next g
                N += 1
            End While
            rc.Close()
            ' N below 2 means no layer row was read.
            If N < 2 Then
                Return 10000
            End If

            Dim r As Integer

            ' r starts at 10000 and becomes 0 once any layer has at least one child load returning
            ' 0. Example: with two layers, where layer 1 has only circles (LoadCircles 0, the
            ' others 10000) and layer 2 is empty, r = 0. If every layer lacks geometry, r stays
            ' 10000.
            r = 10000
            For k = 1 To N - 1
                ' All four loads run before the test, so every array of every layer is rebuilt
                ' even when an earlier load returns 10000. The index k is passed as LayerID,
                ' matching what InsertLayers wrote.
                Dim j As Integer = LoadLines(RefID, k, REFLAYER(k).Line)
                Dim e As Integer = LoadCircles(RefID, k, REFLAYER(k).Circle)
                Dim p As Integer = LoadPoints(RefID, k, REFLAYER(k).Point)
                Dim t As Integer = LoadTextRows(RefID, k, REFLAYER(k).Text)
                If (j = 0 Or e = 0 Or p = 0 Or t = 0) Then r = 0
            Next

            ' Returning from inside Try still runs the Finally block, which finds the reader
            ' already closed.
            Return r
        Catch ex As SQLiteException
            Er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Er = 10000
        Finally
            ' Closes the reader if an exception left it open, before Er is returned.
            If rc IsNot Nothing AndAlso Not rc.IsClosed Then rc.Close()
        End Try

        Return Er
    End Function
    ''' <summary>
    ''' Reads one layer's lines into slots 1..N of REFLINE in reader order and returns 0. A layer
    ''' with no lines returns 10000 with a one-slot array, which LoadLayers treats as that layer
    ''' holding nothing of this kind. LineID and the key columns are not copied.
    ''' </summary>
    Private Function LoadLines(ByVal RefID As Integer, ByVal LayerID As Integer, ByRef REFLINE() As REFLINExStructure) As Integer
        Dim Q As String
        Dim fc As Integer
        Dim rc As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim Er As Integer = 0
        Dim N As Integer
        Dim g As Integer

        ReDim REFLINE(0)
        ' The WHERE text is built from the two integer arguments, and the same filter is used for
        ' the count and for the select below.
        N = GetRecordNumber("REFLINE", " WHERE RefID=" & RefID & " AND LayerID=" & LayerID)
        If N < 1 Then
            Return 10000
        End If
        ReDim REFLINE(N)

        For g = 1 To N
            REFLINE(g) = New REFLINExStructure
        Next

        Q = "Select * FROM REFLINE WHERE RefID=" & RefID & " AND LayerID=" & LayerID
        Try
            _command.CommandText = Q
            rc = _command.ExecuteReader()

            N = 1

            While True
                rc.Read()
                If Not rc.HasRows Then
                    Exit While
                End If

                fc = rc.FieldCount - 1
                For g = 0 To fc
                    If Not rc.IsDBNull(g) Then
                        Select Case rc.GetName(g)
                            Case "SX"
                                REFLINE(N).SX = CType(rc("SX"), Double)
                            Case "SY"
                                REFLINE(N).SY = CType(rc("SY"), Double)
                            Case "EX"
                                REFLINE(N).EX = CType(rc("EX"), Double)
                            Case "EY"
                                REFLINE(N).EY = CType(rc("EY"), Double)
                            Case "Startless"
                                REFLINE(N).Startless = CType(rc("Startless"), Boolean)
                            Case "Endless"
                                REFLINE(N).Endless = CType(rc("Endless"), Boolean)
                        End Select
                    Else
                        'This null field is ignored
                    End If
                Next g
                N += 1
            End While
            rc.Close()
            ' N below 2 means no line row was read.
            If N < 2 Then
                Return 10000
            End If

            ' Er is still 0 here, because only the Catch blocks change it.
            Return Er
        Catch ex As SQLiteException
            Er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Er = 10000
        Finally
            If rc IsNot Nothing AndAlso Not rc.IsClosed Then rc.Close()
        End Try

        Return Er
    End Function
    ''' <summary>
    ''' Uses the same scheme as LoadLines for one layer's circles. CX, CY, Radius, RotS and RotE are
    ''' copied, null columns keep the fresh structure's defaults, and an empty layer returns 10000.
    ''' </summary>
    Private Function LoadCircles(ByVal RefID As Integer, ByVal LayerID As Integer, ByRef REFCIRCLE() As REFCIRCLExStructure) As Integer
        Dim Q As String
        Dim fc As Integer
        Dim rc As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim Er As Integer = 0
        Dim N As Integer
        Dim g As Integer

        ReDim REFCIRCLE(0)
        N = GetRecordNumber("REFCIRCLE", " WHERE RefID=" & RefID & " AND LayerID=" & LayerID)
        If N < 1 Then
            Return 10000
        End If
        ReDim REFCIRCLE(N)

        For g = 1 To N
            REFCIRCLE(g) = New REFCIRCLExStructure
        Next

        Q = "Select * FROM REFCIRCLE WHERE RefID=" & RefID & " AND LayerID=" & LayerID
        Try
            _command.CommandText = Q
            rc = _command.ExecuteReader()

            N = 1

            While True
                rc.Read()
                If Not rc.HasRows Then
                    Exit While
                End If

                fc = rc.FieldCount - 1
                For g = 0 To fc
                    If Not rc.IsDBNull(g) Then
                        Select Case rc.GetName(g)
                            Case "CX"
                                REFCIRCLE(N).CX = CType(rc("CX"), Double)
                            Case "CY"
                                REFCIRCLE(N).CY = CType(rc("CY"), Double)
                            Case "Radius"
                                REFCIRCLE(N).Radius = CType(rc("Radius"), Double)
                            Case "RotS"
                                REFCIRCLE(N).RotS = CType(rc("RotS"), Double)
                            Case "RotE"
                                REFCIRCLE(N).RotE = CType(rc("RotE"), Double)
                        End Select
                    Else
                        'This null field is ignored
                    End If
                Next g
                N += 1
            End While
            rc.Close()
            ' N below 2 means no circle row was read.
            If N < 2 Then
                Return 10000
            End If

            Return Er
        Catch ex As SQLiteException
            Er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Er = 10000
        Finally
            If rc IsNot Nothing AndAlso Not rc.IsClosed Then rc.Close()
        End Try

        Return Er
    End Function
    ''' <summary>
    ''' Uses the same scheme as LoadLines for one layer's points, copying only PX and PY. An empty
    ''' layer returns 10000 and leaves REFPOINT with just slot 0.
    ''' </summary>
    Private Function LoadPoints(ByVal RefID As Integer, ByVal LayerID As Integer, ByRef REFPOINT() As REFPOINTxStructure) As Integer
        Dim Q As String
        Dim fc As Integer
        Dim rc As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim Er As Integer = 0
        Dim N As Integer
        Dim g As Integer

        ReDim REFPOINT(0)
        N = GetRecordNumber("REFPOINT", " WHERE RefID=" & RefID & " AND LayerID=" & LayerID)
        If N < 1 Then
            Return 10000
        End If
        ReDim REFPOINT(N)

        For g = 1 To N
            REFPOINT(g) = New REFPOINTxStructure
        Next

        Q = "Select * FROM REFPOINT WHERE RefID=" & RefID & " AND LayerID=" & LayerID
        Try
            _command.CommandText = Q
            rc = _command.ExecuteReader()

            N = 1

            While True
                rc.Read()
                If Not rc.HasRows Then
                    Exit While
                End If

                fc = rc.FieldCount - 1
                For g = 0 To fc
                    If Not rc.IsDBNull(g) Then
                        Select Case rc.GetName(g)
                            Case "PX"
                                REFPOINT(N).PX = CType(rc("PX"), Double)
                            Case "PY"
                                REFPOINT(N).PY = CType(rc("PY"), Double)
                        End Select
                    Else
                        'This null field is ignored
                    End If
                Next g
                N += 1
            End While
            rc.Close()
            If N < 2 Then
                Return 10000
            End If

            Return Er
        Catch ex As SQLiteException
            ' An SQLite failure returns its error code, and the Finally block still closes the
            ' reader.
            Er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            Er = 10000
        Finally
            If rc IsNot Nothing AndAlso Not rc.IsClosed Then rc.Close()
        End Try

        Return Er
    End Function
End Class
End Namespace
