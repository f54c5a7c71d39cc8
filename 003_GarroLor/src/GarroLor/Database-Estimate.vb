' Loads and saves two groups of settings in SQLite tables through the shared _command object: a
' list-drawing selection table and the DXF output tables (control, settings, layer). Each reader
' counts rows with GetRecordNumber, sizes a 1-based array with slot 0 unused, then fills it column
' by column by name; on failure it hands back the DefaultDataSet values and clears _succeeded.
' Each writer first runs an Ensure method that creates the tables or adds columns, then inserts
' elements from index 1 and finishes with WriteSystemInfo. With AutoAccess set, every public
' method opens and closes the connection itself, so Ensure and ReadEstOutDxf2 run on the already
' open connection.
Option Strict Off
Imports System.Data.SQLite
Namespace GarroLor
Partial Public Class Database

    '----------------------------//結果出力　一覧図
    ''' <summary>
    ''' 一覧図選択保持ファイルを読み込む
    ''' </summary>
    ''' <param name="DrawSelect">読み込み先</param>
    ''' <returns>終了コード  0=正常終了</returns>
    ''' <remarks></remarks>
    Public Function ReadEstDrawListSelect(ByRef DrawSelect() As FileFormat.EstDrawListSelectxStructure) As Integer

        ' The same table name is used by the writer and by EnsureEstDrawListSelectTable, so all
        ' three must agree.
        Dim TableName As String = "EstDrawListSelect"
        ' Defaults are fetched up front so that the empty-table path and every error path return
        ' them instead of a partly filled array.
        Dim IniData() As FileFormat.EstDrawListSelectxStructure = DefaultDataSet.GetDefaultDrawListSelects()
        If AutoAccess Then Open()

        ' A count below one means there is nothing to read; the defaults are returned with code 0,
        ' so the caller cannot tell stored data from defaults by the return value.
        Dim Rc As Integer = GetRecordNumber(TableName, "")
        If Rc < 1 Then
            If AutoAccess Then Close()
            DrawSelect = IniData
            ReadEstDrawListSelect = 0
            Exit Function
        End If

        '配列再定義
        ReDim DrawSelect(Rc)
        ' The array was just redimensioned to 0..Rc; only slots 1..Rc are filled, matching the
        ' writer, which also starts at index 1.
        Dim iX As Integer
        For iX = 1 To Rc
            DrawSelect(iX) = New FileFormat.EstDrawListSelectxStructure
        Next

        Dim errno As Integer
        Dim strsql As String
        strsql = "Select * FROM " & TableName
        Dim reader As SQLiteDataReader = Nothing
        Try
            _command.CommandText = strsql
            reader = _command.ExecuteReader()
            ' Rc is reused as the 1-based slot for each row read, e.g. the first row goes into
            ' DrawSelect(1) and the third into DrawSelect(3).
            Rc = 0
            While True

                reader.Read()
                If reader.HasRows = False Then Exit While

                Rc += 1

                ' Columns are matched by name, so column order does not matter, unknown columns
                ' are ignored, and a NULL column leaves that field at its initial value.
                For ix = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(ix) = False Then
                        'レコードを取り出す
                        Dim name As String = reader.GetName(ix)
                        Select Case name
                            Case "SelectZumenKey" : DrawSelect(Rc).SelectZumenKey = CType(reader("SelectZumenKey"), String)
                            Case "TableVersion" : DrawSelect(Rc).TableVersion = CType(reader("TableVersion"), Integer)
                            ' The stored columns Kai1 and Kai2 map to FirstLevel and SecondLevel.
                            Case "Kai1" : DrawSelect(Rc).FirstLevel = CType(reader("Kai1"), Integer)
                            Case "Kai2" : DrawSelect(Rc).SecondLevel = CType(reader("Kai2"), Integer)
                            Case "CantiFlag" : DrawSelect(Rc).CantiFlag = CType(reader("CantiFlag"), Boolean)

                        End Select
                    End If
                Next
            End While

            reader.Close()

            ' Reading no rows after a positive count is reported with 10000, the same code used
            ' for non-SQLite exceptions.
            If Rc = 0 Then errno = 10000 Else errno = 0

            reader.Close()

        Catch e As SQLiteException
            ' The SQLite error code is returned unchanged, which lets a caller tell it apart from
            ' the generic 10000.
            errno = e.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errno = 10000
        Finally
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        ' Any nonzero code throws away what was read and substitutes the defaults; _succeeded is
        ' only ever cleared here, never set.
        If errno <> 0 Then
            DrawSelect = IniData
            _succeeded = False
        End If
        If AutoAccess Then Close()
        Return errno

    End Function

    ''' <summary>
    ''' 一覧図選択保持ファイルに書き出す
    ''' </summary>
    ''' <param name="DrawSelect">読み込み元</param>
    ''' <returns>終了コード  0=正常終了</returns>
    ''' <remarks></remarks>
    Public Function WriteEstDrawListSelect(ByVal DrawSelect() As FileFormat.EstDrawListSelectxStructure) As Integer

        ' Starting at 0 makes an empty or missing input array report success.
        Dim errno As Integer = 0
        Dim strsql As String
        Dim TableName As String = "EstDrawListSelect"
        If AutoAccess Then Open()
        ' The table is created or migrated before the input is checked, so even a call with
        ' nothing to write leaves the table in place.
        EnsureEstDrawListSelectTable()

        ' An upper bound below 1 means there is at most the unused slot 0; this early return also
        ' skips WriteSystemInfo.
        If DrawSelect Is Nothing OrElse UBound(DrawSelect) < 1 Then
            If AutoAccess Then Close()
            WriteEstDrawListSelect = errno
            Exit Function
        End If

        '書き込み
        strsql = "INSERT INTO " & TableName & "("
        ' The column list must stay in the same order as the parameter names that follow.
        strsql &= "SelectZumenKey,"
        strsql &= "TableVersion,"
        strsql &= "Kai1,"
        strsql &= "Kai2,"
        strsql &= "CantiFlag)"
        strsql &= " VALUES (  "

        strsql &= "@SelectZumenKey,"
        strsql &= "@TableVersion,"
        strsql &= "@Kai1,"
        strsql &= "@Kai2,"
        strsql &= "@CantiFlag)"

        Try
            ' This method deletes nothing itself; each element is appended to whatever rows the
            ' table already holds.
            For ix = 1 To UBound(DrawSelect)
                ' Parameters are cleared on every pass because the command object is shared and
                ' Add would otherwise pile up duplicate names.
                _command.Parameters.Clear()
                _command.Parameters.Add("@SelectZumenKey", DbType.String).Value = DrawSelect(ix).SelectZumenKey
                ' TableVersion is always stored as 1, whatever the element holds; the Ensure
                ' method reads this value back to decide on migration.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = 1
                _command.Parameters.Add("@Kai1", DbType.Int16).Value = DrawSelect(ix).FirstLevel
                _command.Parameters.Add("@Kai2", DbType.Int16).Value = DrawSelect(ix).SecondLevel
                _command.Parameters.Add("@CantiFlag", DbType.Boolean).Value = DrawSelect(ix).CantiFlag

                _command.CommandText = strsql
                ' ExecuteNonQuery returns the affected row count, so one inserted row gives 1,
                ' which the next line maps to 0. An exception ends the loop, and rows inserted
                ' before it stay in the table.
                errno = _command.ExecuteNonQuery()
                If errno > 0 Then errno = 0
            Next

        Catch e As SQLiteException
            errno = e.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errno = 10000
        End Try

        If errno <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        ' System info is written after closing, whether or not the inserts succeeded.
        WriteSystemInfo(False)
        WriteEstDrawListSelect = errno
    End Function

    ''' <summary>
    ''' Creates the selection table when absent, and on the migration branch clears it and adds the
    ''' later columns. Returns False only when the create or migration step throws.
    ''' </summary>
    Private Function EnsureEstDrawListSelectTable() As Boolean
        Dim strsql As String
        Dim rtn As Boolean = True

        Dim TableName As String = "EstDrawListSelect"
        strsql = "CREATE TABLE  If Not EXISTS " & TableName & "( "
        strsql &= "SelectZumenKey TEXT(20),"
        strsql &= "TableVersion Integer(4),"
        strsql &= "Kai1 Integer(3),"
        strsql &= "Kai2 Integer(3),"
        strsql &= "CantiFlag Bool)"

        Dim lastVersion As Integer = 1
        Dim flgTable As Boolean = False
        Dim reader As SQLiteDataReader = Nothing
        Try
            ' The first row is probed for its stored version; if the select throws, for example
            ' because the table does not exist, lastVersion becomes 0.
            _command.CommandText = "Select * FROM " & TableName
            reader = _command.ExecuteReader()
            ' 0 marks "table present, version unknown" and stays 0 when the first row's
            ' TableVersion is NULL or absent.
            lastVersion = 0
            reader.Read()
            If reader.HasRows = True Then
                For ix = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(ix) = False Then
                        'レコードを取り出す
                        Dim name As String = reader.GetName(ix)
                        If name = "TableVersion" Then
                            lastVersion = CType(reader("TableVersion"), Integer)
                            Exit For
                        End If
                    End If
                Next
                flgTable = True
            End If
            reader.Close()
        Catch ex As Exception
            lastVersion = 0
        Finally
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try
        ' With no rows or a failed select the table counts as new, version 1, so no columns are
        ' added. Example: an existing but empty table gives lastVersion 1 and no migration.
        If flgTable = False Then lastVersion = 1 'テーブル自体の新規作成

        Try
            _command.CommandText = strsql
            ' The migration branch runs only when ExecuteNonQuery reports a negative count; it
            ' empties the table, and if the version was found to be 0 it adds TableVersion, Kai1,
            ' Kai2 and CantiFlag.
            If _command.ExecuteNonQuery() < 0 Then

                ClearTable(TableName)
                If lastVersion < 1 Then 'バージョンフィールドの追加
                    AddColumn(TableName, "TableVersion", "INTEGER(4)")
                    AddColumn(TableName, "Kai1", "INTEGER(3)")
                    AddColumn(TableName, "Kai2", "INTEGER(3)")
                    AddColumn(TableName, "CantiFlag", "Bool")
                End If
            End If
        Catch ex As Exception
            rtn = False
        End Try


        Return rtn
    End Function



    ''------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' EstOutDxf　読み込み処理（構造体一括）
    ''' </summary>
    ''' <param name="EstOutDxfCtrl">読み込み先</param>
    ''' <returns>終了コード  0=正常終了</returns>
    ''' <remarks></remarks>
    Public Function ReadEstOutDxfAll(ByRef EstOutDxfCtrl() As FileFormat.EstOutDxfCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer
        Dim TableName As String
        ' Defaults are used when the control table is empty and whenever any step fails.
        Dim IniData() As FileFormat.EstOutDxfCtrlxStructure = DefaultDataSet.SetDefaultEstOutDxf()
        ReDim EstOutDxfCtrl(0)

        ' SystemFlag switches to the Tbl-prefixed tables and, when DBname is empty or lacks
        ' ".sirSys", points DBname at BasicTool.TableFile before opening; that new DBname stays
        ' set after the call.
        If SystemFlag Then TableName = "TblEstOutDxfCtrl" Else TableName = "EstOutDxfCtrl"
        If SystemFlag AndAlso (Me.DBname = "" Or Not DBname.Contains(".sirSys")) Then DBname = BasicTool.TableFile

        If AutoAccess Then Open()

        Dim Rc As Integer = GetRecordNumber(TableName, "")
        ' An empty control table returns the defaults with code 0.
        If Rc < 1 Then
            If AutoAccess Then Close()
            EstOutDxfCtrl = IniData
            ReadEstOutDxfAll = 0
            Exit Function
        End If

        '配列再定義
        ReDim EstOutDxfCtrl(Rc)
        Dim ix As Integer
        For ix = 1 To Rc
            EstOutDxfCtrl(ix) = New FileFormat.EstOutDxfCtrlxStructure
        Next

        Dim errno As Integer
        Dim strsql As String
        strsql = "Select * FROM " & TableName
        Dim reader As SQLiteDataReader = Nothing
        Try
            _command.CommandText = strsql
            reader = _command.ExecuteReader()
            ' As in the selection reader, Rc becomes the 1-based slot of each control row read.
            Rc = 0
            While True

                reader.Read()
                If reader.HasRows = False Then Exit While

                Rc += 1

                For ix = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(ix) = False Then
                        'レコードを取り出す
                        Dim name As String = reader.GetName(ix)
                        Select Case name
                            ' TblID is kept as TableId because the second phase below uses it to
                            ' look up each row's DXF settings.
                            Case "TblID" : EstOutDxfCtrl(Rc).TableId = CType(reader("TblID"), Integer)
                            Case "TableName" : EstOutDxfCtrl(Rc).TableName = CType(reader("TableName"), String)
                            Case "UseFlag" : EstOutDxfCtrl(Rc).UseFlag = CType(reader("UseFlag"), String)
                            Case "TableVersion" : EstOutDxfCtrl(Rc).TableVersion = CType(reader("TableVersion"), Integer)

                        End Select
                    End If
                Next
            End While

            reader.Close()

            ' Rows are read in two phases: control rows first, with the reader closed, then
            ' per-row settings, so the shared command is free for ReadEstOutDxf2.
            If Rc = 0 Then
                errno = 10000
            Else
                errno = 0
                For ix = 1 To Rc
                    ' Each control row's settings are loaded by its TableId. The loop stops at the
                    ' first row that fails, and that row's code is returned.
                    errno = ReadEstOutDxf2(EstOutDxfCtrl(ix).TableId, EstOutDxfCtrl(ix).DxfSettings, SystemFlag)
                    If errno <> 0 Then Exit For
                Next
            End If

        Catch e As SQLiteException
            errno = e.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errno = 10000
        Finally
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        ' A failure in either phase replaces the whole array with defaults, including rows that
        ' had loaded.
        If errno <> 0 Then
            EstOutDxfCtrl = IniData
            _succeeded = False
        End If
        If AutoAccess Then Close()
        Return errno

    End Function

    ''' <summary>
    ''' EstOutDxf　読み込み処理（使用中のテーブル）
    ''' </summary>
    ''' <param name="EstOutDxf">読み込み先</param>
    ''' <returns>終了コード  0=正常終了</returns>
    ''' <remarks></remarks>
    Public Function ReadEstOutDxf(ByRef EstOutDxf As FileFormat.EstOutDxfCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer
        Dim errno As Integer
        Dim strsql As String
        Dim TableName As String
        Dim TblID As Integer = 0
        Dim flgFound As Boolean = False
        Dim IniData() As FileFormat.EstOutDxfCtrlxStructure = DefaultDataSet.SetDefaultEstOutDxf()

        ' Table and database selection follow the same SystemFlag rule as ReadEstOutDxfAll.
        If SystemFlag Then TableName = "TblEstOutDxfCtrl" Else TableName = "EstOutDxfCtrl"
        If SystemFlag AndAlso (Me.DBname = "" Or Not DBname.Contains(".sirSys")) Then DBname = BasicTool.TableFile

        If AutoAccess Then Open()

        ' Only rows flagged UseFlag '1' are selected, and only the first of them is read.
        strsql = "Select * FROM " & TableName
        strsql &= " WHERE UseFlag='1'"
        Dim reader As SQLiteDataReader = Nothing
        Try
            _command.CommandText = strsql
            reader = _command.ExecuteReader()
            reader.Read()
            If reader.HasRows = True Then
                Dim ix As Integer
                ' Only the TblID column is looked for; the other control fields of EstOutDxf are
                ' not filled from this row.
                For ix = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(ix) = False Then
                        'レコードを取り出す
                        Dim name As String = reader.GetName(ix)
                        If name = "TblID" Then
                            TblID = CType(reader("TblID"), Integer)
                            Exit For
                        End If
                    End If
                Next
                flgFound = True
            End If
            reader.Close()

            ' No active row, or a TblID of 0, counts as not found; the writer numbers ids from 1,
            ' so 0 never names a written row.
            If flgFound = False Or TblID = 0 Then
                errno = 10000
            Else
                errno = ReadEstOutDxf2(TblID, EstOutDxf.DxfSettings, SystemFlag)
            End If

        Catch e As SQLiteException
            errno = e.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errno = 10000
        Finally
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try

        If errno <> 0 Then
            ' On failure the first default entry, IniData(1), replaces the whole structure, so the
            ' default set must have at least slots 0 and 1.
            EstOutDxf = IniData(1)
            _succeeded = False
        End If
        If AutoAccess Then Close()
        Return errno
    End Function

    ''------------------------------------------------------------------------------------------------


    '結果出力設定
    ''' <summary>
    ''' Dxfーイニシャルの作成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EnsureEstOutDxfTables(SystemFlag As Boolean) As Boolean
        ' Three CREATE statements are built in slots 1 to 3 of arrays sized TableType + 1, slot 0
        ' unused.
        Dim ix As Integer
        Dim TableType As Integer = 3 'テーブルの数
        Dim strsql(TableType) As String
        Dim rtn As Boolean = True
        Dim TableName(TableType) As String
        'テーブル名

        Dim ct As Integer = 0
        ' Slot 1 is the control table, 2 the settings table, 3 the layer table; the statement
        ' array uses the same slots.
        If SystemFlag Then
            ct += 1 : TableName(ct) = "TblEstOutDxfCtrl"
            ct += 1 : TableName(ct) = "TblEstOutDxf"
            ct += 1 : TableName(ct) = "TblEstOutDxfLayer"
        Else
            ct += 1 : TableName(ct) = "EstOutDxfCtrl"
            ct += 1 : TableName(ct) = "EstOutDxf"
            ct += 1 : TableName(ct) = "EstOutDxfLayer"
        End If


        ' The counter is reset so each statement lands in the slot of the table name it uses.
        ct = 0
        'EstOutDxfCtrlテーブル
        ct += 1
        strsql(ct) = "CREATE TABLE  If Not EXISTS " & TableName(ct) & "( "
        strsql(ct) &= "TblID Integer(4) Primary Key,"
        strsql(ct) &= "TableName TEXT(50) ,"
        strsql(ct) &= "UseFlag TEXT(1) ,"
        strsql(ct) &= "TableVersion Integer(4) )"

        'EstOutDxfテーブル
        ct += 1
        strsql(ct) = "CREATE TABLE  If Not EXISTS " & TableName(ct) & "( "
        strsql(ct) &= "TblID Integer(4) Primary Key,"
        strsql(ct) &= "LTYPEname1 TEXT(50) ,"
        strsql(ct) &= "LTYPEname2 TEXT(50) ,"
        strsql(ct) &= "LTYPEname3 TEXT(50) ,"
        strsql(ct) &= "LTYPEname4 TEXT(50) ,"
        strsql(ct) &= "LTYPEname5 TEXT(50) ,"
        strsql(ct) &= "FullCharScale REAL ,"
        strsql(ct) &= "HalfCharScale REAL ,"
        strsql(ct) &= "TextType INTEGER(1) ,"
        strsql(ct) &= "StyleName TEXT(50) ,"
        strsql(ct) &= "TextFont TEXT(50) ,"
        strsql(ct) &= "BigFont TEXT(50) ,"
        strsql(ct) &= "SunpoType INTEGER(1) ,"
        strsql(ct) &= "ByLayerFlag INTEGER(1) ,"
        strsql(ct) &= "SunpoMaruD REAL  )"

        'EstOutDxfLayerテーブル
        ct += 1
        ' The layer table is keyed by (TblID, ID), so one settings id can own several layer rows.
        strsql(ct) = "CREATE TABLE  If Not EXISTS " & TableName(ct) & "( "
        strsql(ct) &= "TblID Integer(4) ,"
        strsql(ct) &= "ID INTEGER(4) ,"
        strsql(ct) &= "ItemName TEXT(50) ,"
        strsql(ct) &= "LayerName TEXT(50) ,"
        strsql(ct) &= "ColorNo INTEGER(3) ,"
        strsql(ct) &= "LineNo INTEGER(1) ,"
        strsql(ct) &= "LineWidth REAL ,"
        strsql(ct) &= "Primary Key(TblID,ID))"

        'テーブルのバージョン（過去との互換性を確保するため）
        Dim lastVersion As Integer = 1
        Dim flgTable As Boolean = False
        Dim reader As SQLiteDataReader = Nothing
        ' The version is probed only from the active control row (UseFlag '1'); a control table
        ' with no active row counts as new.
        Try
            Dim strComm As String
            strComm = "Select * FROM " & TableName(1)
            strComm &= " WHERE UseFlag='1'"
            _command.CommandText = strComm
            reader = _command.ExecuteReader()
            lastVersion = 0
            reader.Read()
            If reader.HasRows = True Then
                For ix = 0 To reader.FieldCount - 1
                    If reader.IsDBNull(ix) = False Then
                        'レコードを取り出す
                        Dim name As String = reader.GetName(ix)
                        If name = "TableVersion" Then
                            lastVersion = CType(reader("TableVersion"), Integer)
                            Exit For
                        End If
                    End If
                Next
                flgTable = True
            End If
            reader.Close()
        Catch ex As Exception
            lastVersion = 0
        Finally
            If reader IsNot Nothing AndAlso Not reader.IsClosed Then reader.Close()
        End Try
        ' The same rule as in EnsureEstDrawListSelectTable: no readable row means version 1 and no
        ' column changes.
        If flgTable = False Then lastVersion = 1 'テーブル自体の新規作成


        Try
            For ix = 1 To TableType

                _command.CommandText = strsql(ix)

                ' On the migration branch each table is emptied; when the version was 0 the
                ' control table gains TableVersion and the settings table gains SunpoMaruD, while
                ' the layer table is only emptied. An exception skips any tables still left in the
                ' loop.
                If _command.ExecuteNonQuery() < 0 Then

                    ClearTable(TableName(ix))
                    If lastVersion < 1 Then 'バージョンフィールドの追加
                        If TableName(ix).Equals("EstOutDxfCtrl") Or TableName(ix).Equals("TblEstOutDxfCtrl") Then
                            AddColumn(TableName(ix), "TableVersion", "INTEGER(4)")
                        ElseIf TableName(ix).Equals("EstOutDxf") Or TableName(ix).Equals("TblEstOutDxf") Then
                            AddColumn(TableName(ix), "SunpoMaruD", "REAL")
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            rtn = False
        End Try

        Return rtn
    End Function

    ''------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' EstOutDxf　書き込み処理（構造体一括）
    ''' </summary>
    ''' <param name="EstOutDxfCtrl">書き込み元</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteEstOutDxfAll(ByRef EstOutDxfCtrl() As FileFormat.EstOutDxfCtrlxStructure, Optional SystemFlag As Boolean = False) As Integer
        Dim ix As Integer
        Dim errno As Integer = 0
        Dim strsql As String
        Dim TableName As String

        ' Table and database selection follow the same SystemFlag rule as the readers.
        If SystemFlag Then TableName = "TblEstOutDxfCtrl" Else TableName = "EstOutDxfCtrl"
        If SystemFlag AndAlso (Me.DBname = "" Or Not DBname.Contains(".sirSys")) Then DBname = BasicTool.TableFile

        If AutoAccess Then Open()
        ' The return value is ignored, so insert errors here surface only through the insert codes
        ' below.
        EnsureEstOutDxfTables(SystemFlag)

        ' Nothing to write returns 0 without calling WriteSystemInfo.
        If EstOutDxfCtrl Is Nothing OrElse UBound(EstOutDxfCtrl) < 1 Then
            If AutoAccess Then Close()
            WriteEstOutDxfAll = errno
            Exit Function
        End If

        '書き込み
        strsql = "INSERT INTO " & TableName & "("
        strsql &= "TblID,"
        strsql &= "TableName,"
        strsql &= "UseFlag,"
        strsql &= "TableVersion)"
        strsql &= " VALUES (  "

        strsql &= "@TblID,"
        strsql &= "@TableName,"
        strsql &= "@UseFlag,"
        strsql &= "@TableVersion)"

        Try

            For ix = 1 To UBound(EstOutDxfCtrl)

                _command.Parameters.Clear()
                ' TblID comes from the array index, not from the element's TableId, so three
                ' elements are stored as ids 1, 2 and 3; the same index is passed to
                ' InsertEstOutDxf so the settings rows share that id.
                _command.Parameters.Add("@TblID", DbType.Int16).Value = ix
                _command.Parameters.Add("@TableName", DbType.String).Value = EstOutDxfCtrl(ix).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = EstOutDxfCtrl(ix).UseFlag
                ' TableVersion is always written as 1, the value the Ensure step later reads.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = 1


                _command.CommandText = strsql
                ' The control insert's count is mapped to 0 and then overwritten by
                ' InsertEstOutDxf's result; the loop stops at the first nonzero code, and earlier
                ' rows stay written.
                errno = _command.ExecuteNonQuery()
                If errno > 0 Then errno = 0

                errno = InsertEstOutDxf(ix, EstOutDxfCtrl(ix).DxfSettings, SystemFlag)
                If errno <> 0 Then Exit For

            Next

        Catch e As SQLiteException
            errno = e.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errno = 10000
        End Try

        If errno <> 0 Then _succeeded = False
        If AutoAccess Then Close()
        ' System info is written with the same SystemFlag after closing, even when an insert
        ' failed.
        WriteSystemInfo(SystemFlag)
        WriteEstOutDxfAll = errno
    End Function


End Class
End Namespace
