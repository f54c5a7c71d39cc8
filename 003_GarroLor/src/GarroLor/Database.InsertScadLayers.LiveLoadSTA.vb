' Writes CAD layer-control, layer, layer-attribute, line-kind and drawing-edit records into
' SQLite, and reads and writes the live-load tables. Each Insert helper builds one parameterized
' INSERT, picks the "Tbl"-prefixed or the unprefixed table from byTable, and runs it on the shared
' _command once per element of a 1-based array, where slot 0 is ignored. InsertLayerCtrlRows calls
' InsertLayerRows for each control entry, so layer rows carry the same TblID and TableNo as their
' parent. Status is 0 on success, the SQLiteException error code on a database error, or 10000 for
' any other exception, with the message kept in _lastErrorMessage. The public LiveLoad methods
' open and close the connection themselves when AutoAccess is set, and set _succeeded to False on
' failure.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "ScadLayerCtrl"

    ''' <summary>
    ''' Each control entry is written first, then its nested Layer array. TableNo is the array
    ''' position i rather than a stored field, and the same i goes to InsertLayerRows, which is what
    ''' ties the child rows to their parent.
    ''' </summary>
    Private Function InsertLayerCtrlRows(tableID As Integer, ByVal data() As FileFormat.ScadLayerCtrlxStructure, byTable As Boolean) As Integer
        '機能:ScadLayerCtrl へのデータ書き込み
        '返値:ステータス (0=正常)
        '引数:tableID  管理テーブルのID
        '     data  書き込むデータ

        Dim ret As Integer = 0
        Dim sqlTable As String = ""
        Dim strSQL As String = ""

        ' Arrays are 1-based here. Nothing, or a UBound of 0 (only the unused slot 0), writes
        ' nothing and still reports success (0).
        If data Is Nothing Then Return ret
        If UBound(data) = 0 Then Return ret

        ' byTable chooses between two table sets that use the same column list, so one SQL text
        ' serves both.
        If byTable Then
            sqlTable = "TblScadLayerCtrl"
        Else
            sqlTable = "ScadLayerCtrl"
        End If

        ' The statement text is built once outside the loop; only the parameter values change per
        ' row.
        strSQL = "INSERT INTO " & sqlTable & "("
        strSQL = strSQL & "TblID ,"
        strSQL = strSQL & "TableNo ,"
        strSQL = strSQL & "TableName ,"
        strSQL = strSQL & "UseFlag ,"
        strSQL = strSQL & "CadType )"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@TblID ,"
        strSQL = strSQL & "@TableNo ,"
        strSQL = strSQL & "@TableName ,"
        strSQL = strSQL & "@UseFlag ,"
        strSQL = strSQL & "@CadType )"


        Try
            For i As Integer = 1 To UBound(data)
                ' _command is shared by every method in this class, so parameters left over from
                ' the previous row or from another method must be removed before re-adding the
                ' same names.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = tableID
                _command.Parameters.Add("@TableNo", DbType.Int32).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = data(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = data(i).UseFlag
                _command.Parameters.Add("@CadType", DbType.Int32).Value = data(i).CadType

                _command.CommandText = strSQL

                ' ExecuteNonQuery returns the affected-row count, normally 1 for a single INSERT,
                ' which is folded into status 0; for example a count of 1 becomes 0.
                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                End If

                ' The child result replaces ret. A nonzero status stops the loop, so later control
                ' entries are not written, and rows already inserted are not removed here.
                ret = InsertLayerRows(tableID, i, data(i).Layer, byTable)
                If ret <> 0 Then Exit For

            Next
        Catch e4 As SQLiteException
            ' The SQLite branch comes first so its ErrorCode becomes the status; _lastErrorMessage
            ' is only set in the general branch below.
            ret = e4.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' 10000 is the generic failure status used throughout this class for non-SQLite
            ' exceptions.
            ret = 10000
        End Try

        Return ret

    End Function


    ''' <summary>
    ''' Writes the layers of one control entry. tableNo comes from the caller's loop position and is
    ''' repeated on every row, while LayID is taken from the data itself rather than from the index.
    ''' </summary>
    Private Function InsertLayerRows(tableID As Integer, tableNo As Integer, ByVal data() As FileFormat.ScadLayerxStructure, byTable As Boolean) As Integer
        '機能:ScadLayer へのデータ書き込み
        '返値:ステータス (0=正常)
        '引数:tableID  管理テーブルのID
        '     data  書き込むデータ

        Dim ret As Integer = 0
        Dim sqlTable As String = ""
        Dim strSQL As String = ""

        If data Is Nothing Then Return ret
        If UBound(data) = 0 Then Return ret

        If byTable Then
            sqlTable = "TblScadLayer"
        Else
            sqlTable = "ScadLayer"
        End If

        strSQL = "INSERT INTO " & sqlTable & "("
        strSQL = strSQL & "TblID ,"
        strSQL = strSQL & "TableNo ,"
        strSQL = strSQL & "LayID ,"
        strSQL = strSQL & "LayBui ,"
        strSQL = strSQL & "LayKind ,"
        strSQL = strSQL & "LayAttrib ,"
        strSQL = strSQL & "LayName ,"
        strSQL = strSQL & "LayLineKind ,"
        strSQL = strSQL & "LayColorNo )"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@TblID ,"
        strSQL = strSQL & "@TableNo ,"
        strSQL = strSQL & "@LayID ,"
        strSQL = strSQL & "@LayBui ,"
        strSQL = strSQL & "@LayKind ,"
        strSQL = strSQL & "@LayAttrib ,"
        strSQL = strSQL & "@LayName ,"
        strSQL = strSQL & "@LayLineKind ,"
        strSQL = strSQL & "@LayColorNo )"


        Try
            For i As Integer = 1 To UBound(data)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = tableID
                ' Links each layer row to its parent control row; together with TblID it
                ' identifies which control entry the layer belongs to.
                _command.Parameters.Add("@TableNo", DbType.Int32).Value = tableNo
                _command.Parameters.Add("@LayID", DbType.Int32).Value = data(i).LayID
                _command.Parameters.Add("@LayBui", DbType.String).Value = data(i).LayBui
                _command.Parameters.Add("@LayKind", DbType.String).Value = data(i).LayKind
                _command.Parameters.Add("@LayAttrib", DbType.String).Value = data(i).LayAttrib
                _command.Parameters.Add("@LayName", DbType.String).Value = data(i).LayName
                _command.Parameters.Add("@LayLineKind", DbType.Int32).Value = data(i).LayLineKind
                _command.Parameters.Add("@LayColorNo", DbType.Int32).Value = data(i).LayColorNo

                _command.CommandText = strSQL

                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                End If

            Next
        Catch e4 As SQLiteException
            ret = e4.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        Return ret

    End Function

#End Region

#Region "ScadLayZoku"

    ''' <summary>
    ''' Writes layer-attribute rows. LayNo is the array position, so reordering the array renumbers
    ''' the stored rows.
    ''' </summary>
    Private Function InsertLayZokuRows(tableID As Integer, ByVal data() As FileFormat.ScadLayZokuxStructure, byTable As Boolean) As Integer
        '機能:ScadLayZoku へのデータ書き込み
        '返値:ステータス (0=正常)
        '引数:tableID  管理テーブルのID
        '     data  書き込むデータ

        Dim ret As Integer = 0
        Dim sqlTable As String = ""
        Dim strSQL As String = ""

        If data Is Nothing Then Return ret
        If UBound(data) = 0 Then Return ret

        If byTable Then
            sqlTable = "TblScadLayZoku"
        Else
            sqlTable = "ScadLayZoku"
        End If

        strSQL = "INSERT INTO " & sqlTable & "("
        strSQL = strSQL & "TblID ,"
        strSQL = strSQL & "LayNo ,"
        strSQL = strSQL & "LayName ,"
        strSQL = strSQL & "LayLineKind ,"
        strSQL = strSQL & "LayColorNo )"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@TblID ,"
        strSQL = strSQL & "@LayNo ,"
        strSQL = strSQL & "@LayName ,"
        strSQL = strSQL & "@LayLineKind ,"
        strSQL = strSQL & "@LayColorNo )"


        Try
            For i As Integer = 1 To UBound(data)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = tableID
                _command.Parameters.Add("@LayNo", DbType.Int32).Value = i
                _command.Parameters.Add("@LayName", DbType.String).Value = data(i).LayName
                _command.Parameters.Add("@LayLineKind", DbType.Int32).Value = data(i).LayLineKind
                _command.Parameters.Add("@LayColorNo", DbType.Int32).Value = data(i).LayColorNo

                _command.CommandText = strSQL

                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                End If

            Next
        Catch e4 As SQLiteException
            ret = e4.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        Return ret

    End Function

#End Region

#Region "ScadLineKind"

    ''' <summary>
    ''' Writes a single row of three line widths as Double values. Because data is one object rather
    ''' than an array, only a Nothing check applies, and Nothing returns 0 without writing.
    ''' </summary>
    Private Function InsertLineKindRow(tableID As Integer, ByVal data As FileFormat.ScadLineKindxStructure, byTable As Boolean) As Integer
        '機能:ScadLineKind へのデータ書き込み
        '返値:ステータス (0=正常)
        '引数:tableID  管理テーブルのID
        '     data  書き込むデータ

        Dim ret As Integer = 0
        Dim sqlTable As String = ""
        Dim strSQL As String = ""

        If data Is Nothing Then Return ret

        If byTable Then
            sqlTable = "TblScadLineKind"
        Else
            sqlTable = "ScadLineKind"
        End If

        strSQL = "INSERT INTO " & sqlTable & "("
        strSQL = strSQL & "TblID ,"
        strSQL = strSQL & "LineHoso ,"
        strSQL = strSQL & "LineRegular ,"
        strSQL = strSQL & "LineFuto )"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@TblID ,"
        strSQL = strSQL & "@LineHoso ,"
        strSQL = strSQL & "@LineRegular ,"
        strSQL = strSQL & "@LineFuto )"


        Try
            ' Clearing is still needed even for one row, because _command may still hold
            ' parameters from an earlier insert.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int32).Value = tableID
            _command.Parameters.Add("@LineHoso", DbType.Double).Value = data.LineHoso
            _command.Parameters.Add("@LineRegular", DbType.Double).Value = data.LineRegular
            _command.Parameters.Add("@LineFuto", DbType.Double).Value = data.LineFuto

            _command.CommandText = strSQL

            ret = _command.ExecuteNonQuery()
            If ret > 0 Then
                ret = 0
            End If

        Catch e4 As SQLiteException
            ret = e4.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        Return ret

    End Function

#End Region

#Region "ScadSakuzuEdit"

    ''' <summary>
    ''' Writes drawing-edit entries. ID is the array position, starting at 1, and IndexNo is taken
    ''' from the data.
    ''' </summary>
    Private Function InsertSakuzuEditRows(tableID As Integer, ByVal data() As FileFormat.ScadSakuzuEditxStructure, byTable As Boolean) As Integer
        '機能:ScadSakuzuEdit へのデータ書き込み
        '返値:ステータス (0=正常)
        '引数:tableID  管理テーブルのID
        '     data  書き込むデータ

        Dim ret As Integer = 0
        Dim sqlTable As String = ""
        Dim strSQL As String = ""

        If data Is Nothing Then Return ret
        If UBound(data) = 0 Then Return ret

        If byTable Then
            sqlTable = "TblScadSakuzuEdit"
        Else
            sqlTable = "ScadSakuzuEdit"
        End If

        strSQL = "INSERT INTO " & sqlTable & "("
        strSQL = strSQL & "TblID ,"
        strSQL = strSQL & "ID ,"
        strSQL = strSQL & "Bunrui ,"
        strSQL = strSQL & "FileTitle ,"
        strSQL = strSQL & "IndexNo ,"
        strSQL = strSQL & "ValueText )"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@TblID ,"
        strSQL = strSQL & "@ID ,"
        strSQL = strSQL & "@Bunrui ,"
        strSQL = strSQL & "@FileTitle ,"
        strSQL = strSQL & "@IndexNo ,"
        strSQL = strSQL & "@ValueText )"


        Try
            For i As Integer = 1 To UBound(data)
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int32).Value = tableID
                _command.Parameters.Add("@ID", DbType.Int32).Value = i
                _command.Parameters.Add("@Bunrui", DbType.String).Value = data(i).Bunrui
                _command.Parameters.Add("@FileTitle", DbType.String).Value = data(i).FileTitle
                _command.Parameters.Add("@IndexNo", DbType.Int32).Value = data(i).IndexNo
                _command.Parameters.Add("@ValueText", DbType.String).Value = data(i).ValueText

                _command.CommandText = strSQL

                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                End If

            Next
        Catch e4 As SQLiteException
            ret = e4.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        Return ret

    End Function

#End Region


#Region "LiveLoadSTA"
    ''' <summary>
    ''' Fills a 1-based array from the LiveLoadSTA table. An empty or uncountable table yields the
    ''' array from DefaultDataSet.SetDefaultLiveLoadSTA with status 0. Otherwise the array is sized
    ''' to the record count and each row's columns are matched by name.
    ''' </summary>
    Public Function ReadLiveLoadSTA(ByRef LiveLoadSTAdata() As FileFormat.LiveLoadSTAxStructure) As Integer

        '機能:LiveLoadSTAテーブルの読み込み
        '返値:ステータス (0=正常)
        '          LiveLoadSTAdata  読み込んだデータ
        '引数:LiveLoadSTAdata  読み込んだデータ

        Dim ret As Integer = 0
        Dim strSQL As String
        Dim rs As SQLiteDataReader
        Dim ic As Integer
        Dim maxvar As Integer
        Dim defLiveLoadSTAdata(7) As FileFormat.LiveLoadSTAxStructure

        ' Slot 0 only, so the caller gets an array rather than Nothing even on early exits.
        ReDim LiveLoadSTAdata(0)
        ' With AutoAccess set, this method owns the connection: every return path below closes it
        ' again.
        If AutoAccess Then Open()

        ' The defaults are fetched before counting, so they are ready for the empty-table branch.
        defLiveLoadSTAdata = DefaultDataSet.SetDefaultLiveLoadSTA()

        maxvar = GetRecordNumber("LiveLoadSTA", "")

        ' A count below 1 covers both an empty table and a failed count. Neither is treated as an
        ' error; defaults are returned instead.
        If maxvar < 1 Then
            If AutoAccess Then Close()
            ReDim LiveLoadSTAdata(7)
            ' The caller receives the array built by SetDefaultLiveLoadSTA itself, so its length
            ' is whatever that method produced.
            LiveLoadSTAdata = defLiveLoadSTAdata
            Return 0
        End If

        ReDim LiveLoadSTAdata(maxvar)
        ' Each slot starts from a freshly constructed instance, so fields whose columns are
        ' missing or NULL keep their constructor values.
        For ic = 1 To maxvar
            LiveLoadSTAdata(ic) = New FileFormat.LiveLoadSTAxStructure
        Next

        strSQL = "SELECT * FROM LiveLoadSTA"

        Try
            _command.CommandText = strSQL
            rs = _command.ExecuteReader()

            ' maxvar is reused from here on as the 1-based index of the next slot to fill.
            maxvar = 1
            Do
                rs.Read()
                If Not rs.HasRows Then
                    Exit Do
                End If

                ' Matching by column name makes column order irrelevant, and unknown columns are
                ' ignored. NULL columns are skipped so the field keeps its initial value.
                For ic = 0 To rs.FieldCount - 1
                    If rs.IsDBNull(ic) Then Continue For

                    Dim name As String = rs.GetName(ic)

                    Select Case name

                        Case "Fugo"
                            ' With Option Strict Off, the Object returned by Item is converted
                            ' implicitly to the field's type.
                            LiveLoadSTAdata(maxvar).Fugo = rs.Item("Fugo")

                        Case "LiveLoadBeam"
                            LiveLoadSTAdata(maxvar).LiveLoadBeam = rs.Item("LiveLoadBeam")

                        Case "LiveLoadSlab"
                            LiveLoadSTAdata(maxvar).LiveLoadSlab = rs.Item("LiveLoadSlab")

                        Case "LiveLoadFrame"
                            LiveLoadSTAdata(maxvar).LiveLoadFrame = rs.Item("LiveLoadFrame")

                        Case "LiveLoadSeismic"
                            LiveLoadSTAdata(maxvar).LiveLoadSeismic = rs.Item("LiveLoadSeismic")

                        Case "Comment"
                            LiveLoadSTAdata(maxvar).Comment = rs.Item("Comment")

                        Case "TableVersion"
                            ' SQLite integers are read back as 64-bit values, so TableVersion is
                            ' narrowed explicitly with CInt.
                            LiveLoadSTAdata(maxvar).TableVersion = CInt(rs.Item("TableVersion"))

                    End Select
                Next

                maxvar = maxvar + 1

            Loop

            ' maxvar starts at 1 and grows once per row read. With a count of at least 1 but no
            ' row read, it is still 1 and the read counts as a failure; for example, three rows
            ' read leave it at 4, which passes.
            If maxvar < 2 Then
                ret = 10000
            End If

            rs.Close()

        Catch e4 As SQLiteException
            ret = e4.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        ' _succeeded is only ever cleared here, never set back to True, so one failure stays
        ' recorded across later calls.
        If ret <> 0 Then _succeeded = False
        If AutoAccess Then Close()

        Return ret

    End Function
    ''' <summary>
    ''' Ensures the table exists, possibly clearing it, then inserts elements 1..UBound with ID set
    ''' to the array position. On success, UpdateJobInfo is called after the connection is closed.
    ''' </summary>
    Public Function WriteLiveLoadSTA(ByVal LiveLoadSTAdata() As FileFormat.LiveLoadSTAxStructure) As Integer
        '機能:LiveLoadSTAテーブルの書き込み
        '返値:ステータス (0=正常)
        '引数:LiveLoadSTAdata  書き込むデータ

        Dim ret As Integer = 0
        Dim strSQL As String

        If AutoAccess Then Open()

        ' This runs before the Nothing and empty checks, so the table is created or cleared even
        ' when there is nothing to write.
        Call CreateLiveLoadSTATable()

        If LiveLoadSTAdata Is Nothing Then
            If AutoAccess Then Close()
            Return ret
        End If

        ' A UBound of 0 means only the unused slot 0 exists, so nothing is inserted.
        If UBound(LiveLoadSTAdata) < 1 Then
            If AutoAccess Then Close()
            Return ret
        End If


        strSQL = "INSERT INTO LiveLoadSTA("
        strSQL = strSQL & "ID,"
        strSQL = strSQL & "Fugo,"
        strSQL = strSQL & "LiveLoadBeam,"
        strSQL = strSQL & "LiveLoadSlab,"
        strSQL = strSQL & "LiveLoadFrame,"
        strSQL = strSQL & "LiveLoadSeismic,"
        strSQL = strSQL & "Comment,"
        strSQL = strSQL & "TableVersion)"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@ID,"
        strSQL = strSQL & "@Fugo,"
        strSQL = strSQL & "@LiveLoadBeam,"
        strSQL = strSQL & "@LiveLoadSlab,"
        strSQL = strSQL & "@LiveLoadFrame,"
        strSQL = strSQL & "@LiveLoadSeismic,"
        strSQL = strSQL & "@Comment,"
        strSQL = strSQL & "@TableVersion)"

        Try

            For i As Integer = 1 To UBound(LiveLoadSTAdata)
                _command.Parameters.Clear()

                ' IDs run from 1 to UBound for each write. If one collides with an existing
                ' primary key, the resulting SQLiteException code is returned and the loop ends.
                _command.Parameters.Add("@ID", DbType.Int16).Value = i
                _command.Parameters.Add("@Fugo", DbType.String).Value = LiveLoadSTAdata(i).Fugo
                _command.Parameters.Add("@LiveLoadBeam", DbType.Double).Value = LiveLoadSTAdata(i).LiveLoadBeam
                _command.Parameters.Add("@LiveLoadSlab", DbType.Double).Value = LiveLoadSTAdata(i).LiveLoadSlab
                _command.Parameters.Add("@LiveLoadFrame", DbType.Double).Value = LiveLoadSTAdata(i).LiveLoadFrame
                _command.Parameters.Add("@LiveLoadSeismic", DbType.Double).Value = LiveLoadSTAdata(i).LiveLoadSeismic
                _command.Parameters.Add("@Comment", DbType.String).Value = LiveLoadSTAdata(i).Comment

                _command.Parameters.Add("@TableVersion", DbType.Int32).Value = LiveLoadSTAdata(i).TableVersion

                _command.CommandText = strSQL

                ret = _command.ExecuteNonQuery()
                If ret > 0 Then
                    ret = 0
                End If

            Next
        Catch e4 As SQLiteException
            ret = e4.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        ' Any nonzero status, whether from SQLite or the generic 10000, marks the object as
        ' failed.
        If ret <> 0 Then _succeeded = False

        If AutoAccess Then Close()

        '更新日付を記録する
        If ret = 0 Then
            ' The job's update information is recorded only after a fully successful write, and
            ' after the connection has been closed.
            UpdateJobInfo()
        End If

        Return ret

    End Function


    ''' <summary>
    ''' Creates LiveLoadSTA if it is missing. When ExecuteNonQuery reports a negative result, it
    ''' adds the two REAL columns if they are absent and empties the table. Any exception turns the
    ''' result into False.
    ''' </summary>
    Private Function CreateLiveLoadSTATable() As Boolean
        '機能:LiveLoadSTAテーブルを作成する
        '返値:True=成功
        '引数:なし

        Dim strSQL As String
        Dim ret As Boolean = True

        strSQL = "CREATE TABLE  IF NOT EXISTS LiveLoadSTA( "
        strSQL = strSQL & "ID INTEGER(4) Primary Key,"
        strSQL = strSQL & "Fugo TEXT(32) ,"
        strSQL = strSQL & "LiveLoadBeam REAL ,"
        strSQL = strSQL & "LiveLoadSlab REAL ,"
        strSQL = strSQL & "LiveLoadFrame REAL ,"
        strSQL = strSQL & "LiveLoadSeismic REAL ,"
        strSQL = strSQL & "Comment TEXT(32) ,"
        strSQL = strSQL & "TableVersion INTEGER(4) )"

        Try
            _command.CommandText = strSQL
            ' In this branch, an older table lacking LiveLoadFrame or LiveLoadSeismic is brought
            ' up to the column list that WriteLiveLoadSTA's INSERT names, before its rows are
            ' removed.
            If _command.ExecuteNonQuery() < 0 Then

                Dim tableName As String = "LiveLoadSTA"

                ' def value LiveLoadFramev1.4.6
                If Not ColumnExists(tableName, "LiveLoadFrame") Then
                    AddColumn(tableName, "LiveLoadFrame", "REAL")
                End If

                ' def value LiveLoadSeismicv1.4.6
                If Not ColumnExists(tableName, "LiveLoadSeismic") Then
                    AddColumn(tableName, "LiveLoadSeismic", "REAL")
                End If

                ' Clearing here is what makes WriteLiveLoadSTA replace the table's contents rather
                ' than append to them.
                Call ClearTable("LiveLoadSTA")

            End If
        Catch
            ' The bare Catch swallows every error; WriteLiveLoadSTA ignores this return value and
            ' goes on to insert regardless.
            ret = False
        End Try

        Return ret

    End Function

#End Region

#Region "LiveLoadHAI"
    ''' <summary>
    ''' whereinfo is a complete SQL statement, not just a condition, and it defaults to reading the
    ''' whole table. The array is sized from the total count of LiveLoadHAI whatever the query, so a
    ''' filtering query fills fewer slots, and the trailing slots stay as fresh instances. Entries
    ''' with Corner above 1 then get their Point data loaded by GID.
    ''' </summary>
    Public Function ReadLiveLoadHAI(ByRef rdatas() As FileFormat.LiveLoadHAIxStructure, Optional ByVal whereinfo As String = "Select * FROM LiveLoadHAI") As Integer

        '機能:LiveLoadHAIテーブルの読み込み
        '返値:ステータス (0=正常)
        '          rdatas  読み込んだデータ
        '引数:rdatas  読み込んだデータ
        '     whereinfo  読み込みに使うSQL


        Dim ret As Integer = 0
        Dim rs As SQLiteDataReader
        Dim ic As Integer
        Dim maxvar As Integer

        ReDim rdatas(0)
        If AutoAccess Then Open()

        maxvar = GetRecordNumber("LiveLoadHAI", "")

        ' Unlike the STA reader there are no defaults: an empty table returns status 0 with only
        ' slot 0.
        If maxvar < 1 Then
            If AutoAccess Then Close()
            Return 0
        End If

        ReDim rdatas(maxvar)
        For ic = 1 To maxvar
            rdatas(ic) = New FileFormat.LiveLoadHAIxStructure
        Next


        Try
            ' The caller-supplied statement is executed as given. Its result must have no more
            ' rows than the table count, or writing past the array raises an exception that
            ' becomes status 10000.
            _command.CommandText = whereinfo
            rs = _command.ExecuteReader()

            maxvar = 1
            Do
                rs.Read()
                If Not rs.HasRows Then
                    Exit Do
                End If


                For ic = 0 To rs.FieldCount - 1
                    If rs.IsDBNull(ic) Then Continue For

                    Dim name As String = rs.GetName(ic)

                    Select Case name
                        Case "GID"
                            rdatas(maxvar).GID = rs.Item("GID")

                        Case "HID"
                            rdatas(maxvar).HID = rs.Item("HID")

                        Case "Fugo"
                            rdatas(maxvar).Fugo = rs.Item("Fugo")

                        Case "Corner"
                            rdatas(maxvar).Corner = rs.Item("Corner")

                        Case "UpDown"
                            rdatas(maxvar).UpDown = rs.Item("UpDown")
                        Case "TableVersion"
                            rdatas(maxvar).TableVersion = CInt(rs.Item("TableVersion"))

                    End Select
                Next

                maxvar = maxvar + 1

            Loop
            ' The reader is closed before the point loop, so it is not held open while the point
            ' loads run.
            rs.Close()

            ' maxvar - 1 is the number of rows actually read; for example, two rows leave maxvar
            ' at 3 and the loop covers entries 1 and 2.
            If maxvar < 2 Then
                ret = 10000
            Else
                For ic = 1 To maxvar - 1
                    ' Only entries with Corner greater than 1 load points, keyed by GID. Any
                    ' nonzero status from the load is reduced to 10000 and stops the remaining
                    ' loads.
                    If rdatas(ic).Corner > 1 Then
                        ret = LoadLiveLoadHaiPoints(rdatas(ic).GID, rdatas(ic).Point)

                        If ret <> 0 Then
                            ret = 10000
                            Exit For
                        End If
                    End If
                Next
            End If

        Catch e4 As SQLiteException
            ret = e4.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try

        ' As in the other readers, failure is recorded in _succeeded before the connection is
        ' closed when AutoAccess is set.
        If ret <> 0 Then _succeeded = False

        If AutoAccess Then Close()

        Return ret

    End Function
#End Region

End Class
End Namespace
