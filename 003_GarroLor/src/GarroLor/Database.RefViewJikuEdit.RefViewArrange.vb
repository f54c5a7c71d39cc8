' Stores two parallel sets of reference-view records, JikuEdit and Arrange, in SQLite through the
' class's shared _command, and also provides a private loader for REFTEXT rows. Each set uses a
' parent table keyed by ViewID and two child tables keyed by (ViewID, ID), which hold each view's
' integer references and layer names. The write methods create the tables when needed, insert one
' parent row per 1-based array slot using the slot number as ViewID, and then insert that view's
' children. The read methods fill 1-based arrays from the parent table, then load each slot's
' children by passing the slot number back as ViewID. Results are 0 for success, 10000 for a
' general failure, or a SQLite error code, and the public methods wrap their work in Open/Close
' when AutoAccess is set.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Fills texts(1..n) with the REFTEXT rows that match both refId and layerId, and leaves slot 0
    ''' as an unused placeholder. Unlike LoadFrameRefs, finding no matching rows is reported as
    ''' 10000, with texts left holding only slot 0. On failure it returns a SQLite error code or
    ''' 10000, and the message of a non-SQLite exception is kept in _lastErrorMessage.
    ''' </summary>
    Private Function LoadTextRows(ByVal refId As Integer, ByVal layerId As Integer, ByRef texts As FileFormat.REFTEXTxStructure()) As Integer

        Dim fieldName As String
        Dim sql As String
        Dim i As Integer
        Dim reader As SQLiteDataReader
        Dim col As Integer
        Dim count As Integer

        LoadTextRows = 0
        ReDim texts(0)
        ' The count sizes the array before the query runs. refId and layerId are written into the
        ' SQL as integer text, for example RefID=5 AND LayerID=2.
        count = GetRecordNumber("REFTEXT", " WHERE RefID=" & refId & " AND LayerID=" & layerId)
        If count < 1 Then
            LoadTextRows = 10000
            Exit Function
        End If
        ' Each slot is created in advance, so a row whose columns are all NULL still yields a
        ' default structure instead of Nothing.
        ReDim texts(count)
        For i = 1 To count
            texts(i) = New FileFormat.REFTEXTxStructure
        Next i
        sql = "Select * FROM REFTEXT WHERE RefID=" & refId & " AND LayerID=" & layerId

        Try

            _command.CommandText = sql

            reader = _command.ExecuteReader
            ' count now serves as the 1-based slot cursor, so the first row read goes into
            ' texts(1).
            count = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do

                For col = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(col) = False Then
                        fieldName = reader.GetName(col)
                        ' Columns are matched by name, so column order does not matter and any
                        ' column not listed here is ignored. A NULL column keeps the structure's
                        ' default value.
                        Select Case fieldName
                            Case "Text"
                                ' Option Strict Off lets the Object returned by the reader convert
                                ' implicitly to each field's type at run time.
                                texts(count).Text = reader("Text")
                            Case "OX"
                                texts(count).OX = reader("OX")
                            Case "OY"
                                texts(count).OY = reader("OY")
                            Case "Osae"
                                texts(count).Osae = reader("Osae")
                            Case "Rot"
                                texts(count).Rot = reader("Rot")
                            Case "Height"
                                texts(count).Height = reader("Height")
                        End Select
                    End If
                Next col
                count = count + 1
            Loop
            reader.Close()
            ' The cursor starts at 1 and rises once per row, so a value below 2 means no row was
            ' filled.
            If count < 2 Then LoadTextRows = 10000

        Catch [er] As SQLiteException
            ' The SQLite error code becomes the return value. Other exceptions are folded into
            ' 10000, with their message stored.
            LoadTextRows = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            LoadTextRows = 10000
        End Try

    End Function
    ''' <summary>
    ''' Saves wdata(1..n) as REFVIEWJIKUEDIT rows plus their child rows, returning 0 on success;
    ''' slot 0 is never written. For example, an array with UBound 3 produces parent rows with
    ''' ViewID 1, 2 and 3, and the ViewRefID and ViewLayer arrays of slot 2 become child rows under
    ''' ViewID 2. On the first failure the loop stops, rows already inserted stay, _succeeded is set
    ''' False and UpdateJobInfo is skipped.
    ''' </summary>
    Public Function WriteRefViewJikuEdit(ByVal wdata() As FileFormat.REFVIEWxStructure) As Integer

        Dim i As Integer
        Dim bfs As String

        WriteRefViewJikuEdit = 0
        If AutoAccess Then Open()

        ' Create Table
        CreateRefViewJikuEditTable()
        ' All three tables are created before the empty-input check, so even a call with no data
        ' leaves them present. Their Boolean results are not checked here.
        CreateRefViewJikuEditFrameTable()
        CreateRefViewJikuEditLayerTable()

        ' Nothing, or an array holding only slot 0, is treated as success with nothing to write.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            WriteRefViewJikuEdit = 0
            Exit Function
        End If

        bfs = "INSERT INTO REFVIEWJIKUEDIT("
        bfs += "ViewID,"
        bfs += "FrameKind,"
        bfs += "FrameID1,"
        bfs += "FrameID2)"
        bfs += " VALUES (  "
        bfs += "@ViewID,"
        bfs += "@FrameKind,"
        bfs += "@FrameID1,"
        bfs += "@FrameID2)"

        Try
            For i = 1 To UBound(wdata)
                ' Parameters are cleared first because _command is shared, and the child saves add
                ' their own parameters to it on every pass.
                _command.Parameters.Clear()
                ' ViewID is the array slot number, not a value taken from the structure, and
                ' ReadRefViewJikuEdit depends on this when it passes slot numbers back as ViewIDs.
                ' Because ViewID is the primary key, a ViewID already present in the table raises
                ' a SQLiteException, and its ErrorCode is returned.
                _command.Parameters.Add("@ViewID", DbType.Int32).Value = i
                _command.Parameters.Add("@FrameKind", DbType.Int16).Value = wdata(i).FrameKind
                _command.Parameters.Add("@FrameID1", DbType.Int32).Value = wdata(i).FrameID1
                _command.Parameters.Add("@FrameID2", DbType.Int32).Value = wdata(i).FrameID2
                _command.CommandText = bfs

                ' ExecuteNonQuery returns the number of rows inserted. A positive count becomes
                ' success (0); anything else becomes 10000 and ends the loop.
                WriteRefViewJikuEdit = _command.ExecuteNonQuery()
                If WriteRefViewJikuEdit > 0 Then
                    WriteRefViewJikuEdit = 0
                Else
                    WriteRefViewJikuEdit = 10000
                    Exit For
                End If

                ' The children are written right after their parent row, using the same slot
                ' number as ViewID. A nonzero result from either child save stops the whole write.
                WriteRefViewJikuEdit = SaveFrameRefs(i, wdata(i).ViewRefID)
                If WriteRefViewJikuEdit <> 0 Then Exit For
                WriteRefViewJikuEdit = SaveLayers(i, wdata(i).ViewLayer)
                If WriteRefViewJikuEdit <> 0 Then Exit For
            Next i

        Catch [er] As SQLiteException
            WriteRefViewJikuEdit = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            WriteRefViewJikuEdit = 10000
        End Try

        If WriteRefViewJikuEdit <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        ' UpdateJobInfo runs only after a fully successful write, and after the connection has
        ' been closed when AutoAccess is set.
        If WriteRefViewJikuEdit = 0 Then UpdateJobInfo()

    End Function
    ''' <summary>
    ''' Fills rdatas(1..n) from REFVIEWJIKUEDIT, then loads each slot's ViewRefID and ViewLayer
    ''' arrays from the child tables. whereinfo is the complete SQL text that gets run, not just a
    ''' WHERE clause. An empty table returns 0, with rdatas holding only slot 0.
    ''' </summary>
    Public Function ReadRefViewJikuEdit(ByRef rdatas() As FileFormat.REFVIEWxStructure,
                                     Optional ByVal whereinfo As String = "Select * FROM REFVIEWJIKUEDIT") As Integer

        Dim bfs As String
        Dim i As Integer
        Dim rcdcnt As Integer
        Dim bh As SQLiteDataReader
        Dim j As Integer

        ReadRefViewJikuEdit = 0
        ReDim rdatas(0)
        If AutoAccess Then Open()

        ' The array is sized from the row count of the whole table, whatever whereinfo selects.
        rcdcnt = GetRecordNumber("REFVIEWJIKUEDIT", "")

        If rcdcnt < 1 Then
            If AutoAccess Then Close()
            ReadRefViewJikuEdit = 0
            Exit Function
        End If
        ReDim rdatas(rcdcnt)
        For i = 1 To rcdcnt
            rdatas(i) = New FileFormat.REFVIEWxStructure
        Next i
        bfs = whereinfo

        Try
            _command.CommandText = bfs

            bh = _command.ExecuteReader
            ' rcdcnt is reused as the 1-based slot cursor for the rows returned.
            rcdcnt = 1
            Do
                bh.Read()
                If bh.HasRows = False Then Exit Do

                For j = 0 To bh.FieldCount - 1
                    If bh.IsDBNull(j) = False Then
                        bfs = bh.GetName(j)
                        ' Only FrameKind, FrameID1 and FrameID2 are copied. ViewID is not read, so
                        ' each row lands in the slot that matches its position in the result.
                        Select Case bfs
                            Case "FrameKind"
                                rdatas(rcdcnt).FrameKind = bh("FrameKind")
                            Case "FrameID1"
                                rdatas(rcdcnt).FrameID1 = bh("FrameID1")
                            Case "FrameID2"
                                rdatas(rcdcnt).FrameID2 = bh("FrameID2")
                        End Select
                    End If
                Next j
                rcdcnt = rcdcnt + 1
            Loop
            bh.Close()
            If rcdcnt < 2 Then
                ReadRefViewJikuEdit = 10000
            Else
                ' Slot number i is passed as the ViewID for the child lookups, matching how
                ' WriteRefViewJikuEdit stored ViewID as the slot number. This pairs the right
                ' children with a slot only when rows arrive in ViewID order starting at 1.
                For i = 1 To rcdcnt - 1
                    ReadRefViewJikuEdit = LoadFrameRefs(i, rdatas(i).ViewRefID)
                    ' Any nonzero child result, including a SQLite error code passed up from the
                    ' loader, is reported as 10000.
                    If ReadRefViewJikuEdit <> 0 Then
                        ReadRefViewJikuEdit = 10000
                        Exit For
                    End If
                    ReadRefViewJikuEdit = LoadLayers(i, rdatas(i).ViewLayer)
                    If ReadRefViewJikuEdit <> 0 Then
                        ReadRefViewJikuEdit = 10000
                        Exit For
                    End If
                Next i
            End If

        Catch [er] As SQLiteException
            ReadRefViewJikuEdit = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            ReadRefViewJikuEdit = 10000
        End Try

        If ReadRefViewJikuEdit <> 0 Then _succeeded = False
        If AutoAccess Then Close()

    End Function
    ''' <summary>
    ''' Creates the parent table, with ViewID as the primary key, if it does not already exist; an
    ''' existing table and its rows are left in place. It returns False only when executing the
    ''' statement throws.
    ''' </summary>
    Private Function CreateRefViewJikuEditTable() As Boolean

        Dim bfs As String

        CreateRefViewJikuEditTable = True
        bfs = "CREATE TABLE  If Not EXISTS REFVIEWJIKUEDIT( "
        bfs += "ViewID Integer(8),"
        bfs += "FrameKind Integer(1),"
        bfs += "FrameID1 Integer(8),"
        bfs += "FrameID2 Integer(8),"
        bfs += "Primary Key(ViewID))"

        Try
            _command.CommandText = bfs
            ' When ExecuteNonQuery reports a negative count, the table is passed to ClearTable by
            ' name.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFVIEWJIKUEDIT")
            End If

        Catch [ex] As Exception
            CreateRefViewJikuEditTable = False
        End Try

    End Function
    ''' <summary>
    ''' Creates the frame child table keyed by (ViewID, ID), where ID is the position of a reference
    ''' within its view's array.
    ''' </summary>
    Private Function CreateRefViewJikuEditFrameTable() As Boolean

        Dim bfs As String

        CreateRefViewJikuEditFrameTable = True
        bfs = "CREATE TABLE  If Not EXISTS REFVIEWJIKUEDITFRAME( "
        bfs += "ViewID Integer(8),"
        bfs += "ID Integer(8),"
        bfs += "ViewRefID Integer(8),"
        bfs += "Primary Key(ViewID, ID))"

        Try
            _command.CommandText = bfs
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFVIEWJIKUEDITFRAME")
            End If

        Catch [ex] As Exception
            CreateRefViewJikuEditFrameTable = False
        End Try

    End Function
    ''' <summary>
    ''' Creates the layer child table keyed by (ViewID, ID), with the layer name column declared as
    ''' TEXT(50).
    ''' </summary>
    Private Function CreateRefViewJikuEditLayerTable() As Boolean

        Dim bfs As String

        CreateRefViewJikuEditLayerTable = True
        bfs = "CREATE TABLE  If Not EXISTS REFVIEWJIKUEDITLAYER( "
        bfs += "ViewID Integer(8),"
        bfs += "ID Integer(8),"
        bfs += "ViewLayer TEXT(50),"
        bfs += "Primary Key(ViewID, ID))"

        Try
            _command.CommandText = bfs
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFVIEWJIKUEDITLAYER")
            End If

        Catch [ex] As Exception
            CreateRefViewJikuEditLayerTable = False
        End Try

    End Function
    ''' <summary>
    ''' Inserts frameRefs(1..n) as REFVIEWJIKUEDITFRAME rows under viewId, with ID set to each
    ''' element's index; for example, frameRefs(2)=7 becomes the row (viewId, 2, 7). Nothing, or an
    ''' array holding only slot 0, returns 0 without touching the database.
    ''' </summary>
    Private Function SaveFrameRefs(ByVal viewId As Integer, ByVal frameRefs() As Integer) As Integer

        Dim sql As String
        Dim result As Integer
        Dim i As Integer

        SaveFrameRefs = 0
        If frameRefs Is Nothing OrElse UBound(frameRefs) < 1 Then Exit Function

        sql = "INSERT INTO REFVIEWJIKUEDITFRAME("
        sql += "ViewID,"
        sql += "ID,"
        sql += "ViewRefID)"
        sql += " VALUES (  "
        sql += "@ViewID,"
        sql += "@ID,"
        sql += "@ViewRefID)"

        Try
            For i = 1 To UBound(frameRefs)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ViewID", DbType.Int32).Value = viewId
                _command.Parameters.Add("@ID", DbType.Int32).Value = i
                _command.Parameters.Add("@ViewRefID", DbType.Int32).Value = frameRefs(i)
                _command.CommandText = sql
                result = _command.ExecuteNonQuery()
                ' A positive count becomes 0, and a zero count also stays 0. The loop carries on
                ' after each insert, so only an exception ends it early, with its SQLite error
                ' code or 10000 as the result.
                If result > 0 Then
                    result = 0
                End If
            Next i
        Catch [er] As SQLiteException
            result = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            result = 10000
        End Try

        SaveFrameRefs = result

    End Function
    ''' <summary>
    ''' Uses the same scheme as SaveFrameRefs for layer names: layers(i) is inserted with ID i under
    ''' viewId. A missing or slot-0-only array does nothing and returns 0.
    ''' </summary>
    Private Function SaveLayers(ByVal viewId As Integer, ByVal layers() As String) As Integer

        Dim sql As String
        Dim result As Integer
        Dim i As Integer

        SaveLayers = 0
        If layers Is Nothing OrElse UBound(layers) < 1 Then Exit Function

        sql = "INSERT INTO REFVIEWJIKUEDITLAYER("
        sql += "ViewID,"
        sql += "ID,"
        sql += "ViewLayer)"
        sql += " VALUES (  "
        sql += "@ViewID,"
        sql += "@ID,"
        sql += "@ViewLayer)"

        Try
            For i = 1 To UBound(layers)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ViewID", DbType.Int32).Value = viewId
                _command.Parameters.Add("@ID", DbType.Int32).Value = i
                _command.Parameters.Add("@ViewLayer", DbType.String).Value = layers(i)
                _command.CommandText = sql
                result = _command.ExecuteNonQuery()
                If result > 0 Then
                    result = 0
                End If
            Next i
        Catch [er] As SQLiteException
            result = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            result = 10000
        End Try

        SaveLayers = result

    End Function
    ''' <summary>
    ''' Loads the ViewRefID values of one view into frameRefs(1..n). When the view has no rows, this
    ''' returns 0 and frameRefs holds only slot 0. Slots whose column is NULL stay 0.
    ''' </summary>
    Private Function LoadFrameRefs(ByVal viewId As Integer, ByRef frameRefs() As Integer) As Integer

        Dim sql As String
        Dim reader As SQLiteDataReader
        Dim i As Integer
        Dim count As Integer

        LoadFrameRefs = 0
        ReDim frameRefs(0)
        ' viewId is concatenated as integer text into both this count query and the later select.
        count = GetRecordNumber("REFVIEWJIKUEDITFRAME", " WHERE ViewID=" & viewId)
        If count < 1 Then
            LoadFrameRefs = 0
            Exit Function
        End If

        ReDim frameRefs(count)
        For i = 1 To count
            frameRefs(i) = 0
        Next i

        sql = "Select * FROM REFVIEWJIKUEDITFRAME WHERE ViewID=" & viewId

        Try
            _command.CommandText = sql

            reader = _command.ExecuteReader
            ' Row n of the result fills frameRefs(n), so element order follows the order in which
            ' rows are returned, not the ID column.
            count = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do

                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        sql = reader.GetName(i)
                        Select Case sql
                            Case "ViewRefID"
                                frameRefs(count) = reader("ViewRefID")
                        End Select
                    End If
                Next i
                count = count + 1
            Loop
            reader.Close()
            ' A positive count with no row actually read is reported as 10000.
            If count < 2 Then LoadFrameRefs = 10000

        Catch [er] As SQLiteException
            LoadFrameRefs = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            LoadFrameRefs = 10000
        End Try

    End Function
    ''' <summary>
    ''' Uses the same scheme as LoadFrameRefs for layer names. NULL entries stay "", and a view with
    ''' no rows returns 0.
    ''' </summary>
    Private Function LoadLayers(ByVal viewId As Integer, ByRef layers() As String) As Integer

        Dim sql As String
        Dim reader As SQLiteDataReader
        Dim i As Integer
        Dim count As Integer

        LoadLayers = 0
        ReDim layers(0)
        count = GetRecordNumber("REFVIEWJIKUEDITLAYER", " WHERE ViewID=" & viewId)
        If count < 1 Then
            LoadLayers = 0
            Exit Function
        End If
        ReDim layers(count)
        For i = 1 To count
            layers(i) = ""
        Next i
        sql = "Select * FROM REFVIEWJIKUEDITLAYER WHERE ViewID=" & viewId

        Try
            _command.CommandText = sql

            reader = _command.ExecuteReader
            count = 1
            Do
                reader.Read()
                If reader.HasRows = False Then Exit Do

                For i = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(i) = False Then
                        sql = reader.GetName(i)
                        Select Case sql
                            Case "ViewLayer"
                                ' Row n fills layers(n). The ID column is not read, so element
                                ' order follows the result rows.
                                layers(count) = reader("ViewLayer")
                        End Select
                    End If
                Next i
                count = count + 1
            Loop
            reader.Close()
            If count < 2 Then LoadLayers = 10000

        Catch [er] As SQLiteException
            LoadLayers = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            LoadLayers = 10000
        End Try

    End Function
    ''' <summary>
    ''' Follows the same write sequence as WriteRefViewJikuEdit but against the REFVIEWARRANGE
    ''' tables, with the child rows handed to WriteFrameRefs and WriteLayerRefs. ViewID is again the
    ''' array slot number. The first nonzero result stops the loop, sets _succeeded False and skips
    ''' UpdateJobInfo.
    ''' </summary>
    Public Function WriteRefViewArrange(ByVal wdata() As FileFormat.REFVIEWxStructure) As Integer

        Dim i As Integer
        Dim bfs As String

        WriteRefViewArrange = 0
        If AutoAccess Then Open()

        ' Create Table
        CreateRefViewArrangeTable()
        CreateRefViewArrangeFrameTable()
        CreateRefViewArrangeLayerTable()

        ' A missing or empty array still leaves the three Arrange tables created and returns 0.
        If wdata Is Nothing OrElse UBound(wdata) < 1 Then
            If AutoAccess Then Close()
            WriteRefViewArrange = 0
            Exit Function
        End If

        bfs = "INSERT INTO REFVIEWARRANGE("
        bfs += "ViewID,"
        bfs += "FrameKind,"
        bfs += "FrameID1,"
        bfs += "FrameID2)"
        bfs += " VALUES (  "
        bfs += "@ViewID,"
        bfs += "@FrameKind,"
        bfs += "@FrameID1,"
        bfs += "@FrameID2)"

        Try
            For i = 1 To UBound(wdata)
                _command.Parameters.Clear()
                _command.Parameters.Add("@ViewID", DbType.Int32).Value = i
                _command.Parameters.Add("@FrameKind", DbType.Int16).Value = wdata(i).FrameKind
                _command.Parameters.Add("@FrameID1", DbType.Int32).Value = wdata(i).FrameID1
                _command.Parameters.Add("@FrameID2", DbType.Int32).Value = wdata(i).FrameID2
                _command.CommandText = bfs

                WriteRefViewArrange = _command.ExecuteNonQuery()
                If WriteRefViewArrange > 0 Then
                    WriteRefViewArrange = 0
                Else
                    WriteRefViewArrange = 10000
                    Exit For
                End If

                ' The child writers receive the slot number as ViewID, and any nonzero result they
                ' return ends the loop and is returned unchanged.
                WriteRefViewArrange = WriteFrameRefs(i, wdata(i).ViewRefID)
                If WriteRefViewArrange <> 0 Then Exit For
                WriteRefViewArrange = WriteLayerRefs(i, wdata(i).ViewLayer)
                If WriteRefViewArrange <> 0 Then Exit For
            Next i

        Catch [er] As SQLiteException
            WriteRefViewArrange = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            WriteRefViewArrange = 10000
        End Try

        If WriteRefViewArrange <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        If WriteRefViewArrange = 0 Then UpdateJobInfo()

    End Function
    ''' <summary>
    ''' Mirrors ReadRefViewJikuEdit for REFVIEWARRANGE. whereinfo is the full query, the array is
    ''' sized from the whole table's row count, and slot numbers are passed to ReadFrameRefs and
    ''' ReadLayerRefs as ViewIDs. Any nonzero child result becomes 10000.
    ''' </summary>
    Public Function ReadRefViewArrange(ByRef rdatas() As FileFormat.REFVIEWxStructure,
                                     Optional ByVal whereinfo As String = "Select * FROM REFVIEWARRANGE") As Integer

        Dim bfs As String
        Dim i As Integer
        Dim rcdcnt As Integer
        Dim bh As SQLiteDataReader
        Dim j As Integer

        ReadRefViewArrange = 0
        ReDim rdatas(0)
        If AutoAccess Then Open()

        rcdcnt = GetRecordNumber("REFVIEWARRANGE", "")

        If rcdcnt < 1 Then
            If AutoAccess Then Close()
            ReadRefViewArrange = 0
            Exit Function
        End If
        ReDim rdatas(rcdcnt)
        For i = 1 To rcdcnt
            rdatas(i) = New FileFormat.REFVIEWxStructure
        Next i
        bfs = whereinfo

        Try
            _command.CommandText = bfs

            bh = _command.ExecuteReader
            rcdcnt = 1
            Do
                bh.Read()
                If bh.HasRows = False Then Exit Do

                For j = 0 To bh.FieldCount - 1
                    If bh.IsDBNull(j) = False Then
                        bfs = bh.GetName(j)
                        Select Case bfs
                            Case "FrameKind"
                                rdatas(rcdcnt).FrameKind = bh("FrameKind")
                            Case "FrameID1"
                                rdatas(rcdcnt).FrameID1 = bh("FrameID1")
                            Case "FrameID2"
                                rdatas(rcdcnt).FrameID2 = bh("FrameID2")
                        End Select
                    End If
                Next j
                rcdcnt = rcdcnt + 1
            Loop
            bh.Close()
            ' A positive count but no filled row is reported as 10000, and the child loads are
            ' skipped.
            If rcdcnt < 2 Then
                ReadRefViewArrange = 10000
            Else
                For i = 1 To rcdcnt - 1
                    ReadRefViewArrange = ReadFrameRefs(i, rdatas(i).ViewRefID)
                    If ReadRefViewArrange <> 0 Then
                        ReadRefViewArrange = 10000
                        Exit For
                    End If
                    ReadRefViewArrange = ReadLayerRefs(i, rdatas(i).ViewLayer)
                    If ReadRefViewArrange <> 0 Then
                        ReadRefViewArrange = 10000
                        Exit For
                    End If
                Next i
            End If

        Catch [er] As SQLiteException
            ReadRefViewArrange = [er].ErrorCode
        Catch [ex] As Exception
            _lastErrorMessage = [ex].Message
            ReadRefViewArrange = 10000
        End Try

        If ReadRefViewArrange <> 0 Then _succeeded = False
        If AutoAccess Then Close()

    End Function
    ''' <summary>
    ''' Creates the Arrange parent table with the same layout as REFVIEWJIKUEDIT, using ViewID as
    ''' the primary key. An exception makes it return False.
    ''' </summary>
    Private Function CreateRefViewArrangeTable() As Boolean

        Dim bfs As String

        CreateRefViewArrangeTable = True
        bfs = "CREATE TABLE  If Not EXISTS REFVIEWARRANGE( "
        bfs += "ViewID Integer(8),"
        bfs += "FrameKind Integer(1),"
        bfs += "FrameID1 Integer(8),"
        bfs += "FrameID2 Integer(8),"
        bfs += "Primary Key(ViewID))"

        Try
            _command.CommandText = bfs
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFVIEWARRANGE")
            End If

        Catch [ex] As Exception
            CreateRefViewArrangeTable = False
        End Try

    End Function
    ''' <summary>
    ''' Creates the Arrange frame child table, keyed by (ViewID, ID), holding one integer reference
    ''' per row.
    ''' </summary>
    Private Function CreateRefViewArrangeFrameTable() As Boolean

        Dim bfs As String

        CreateRefViewArrangeFrameTable = True
        bfs = "CREATE TABLE  If Not EXISTS REFVIEWARRANGEFRAME( "
        bfs += "ViewID Integer(8),"
        bfs += "ID Integer(8),"
        bfs += "ViewRefID Integer(8),"
        bfs += "Primary Key(ViewID, ID))"

        Try
            _command.CommandText = bfs
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFVIEWARRANGEFRAME")
            End If

        Catch [ex] As Exception
            CreateRefViewArrangeFrameTable = False
        End Try

    End Function
    ''' <summary>
    ''' Creates the Arrange layer child table, keyed by (ViewID, ID), holding one layer name of up
    ''' to TEXT(50) per row.
    ''' </summary>
    Private Function CreateRefViewArrangeLayerTable() As Boolean

        Dim bfs As String

        CreateRefViewArrangeLayerTable = True
        bfs = "CREATE TABLE  If Not EXISTS REFVIEWARRANGELAYER( "
        bfs += "ViewID Integer(8),"
        bfs += "ID Integer(8),"
        bfs += "ViewLayer TEXT(50),"
        bfs += "Primary Key(ViewID, ID))"

        Try
            _command.CommandText = bfs
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("REFVIEWARRANGELAYER")
            End If

        Catch [ex] As Exception
            CreateRefViewArrangeLayerTable = False
        End Try

    End Function

End Class
End Namespace
