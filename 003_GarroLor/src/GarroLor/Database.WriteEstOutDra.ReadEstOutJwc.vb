' Writes an array of EstOutDraCtrl entries into three SQLite tables (control, record and layer
' rows) that are joined by TblID, and reads EstOutJwc control rows back, handing each row's detail
' to LoadEstOutJwcad. SystemFlag switches every method to the Tbl-prefixed tables and may repoint
' DBname at BasicTool.TableFile. All statements run one after another on the class's shared
' _command, wrapped in Open/Close when AutoAccess is set. Results are integer codes: 0 for
' success, the SQLiteException ErrorCode, or 10000 for any other exception with its message kept
' in _lastErrorMessage; a nonzero code also clears _succeeded.
Imports System.Data.SQLite
Imports SCLib
Imports SCLib.clsBcDialog
Imports SCLib.sdtSqlite
Imports SBIMCommon.dbFmtCommon
Imports SBIMCommon.dbCacCommon
Imports SBIMCommon.dbRepCommon
Imports SBIMCommon.dbSbeesCommon


Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Stores control entries from index 1 upward, leaving element 0 unused. Each entry's TblID is
    ''' its array index, and the same index goes to the record and layer writers so the three tables
    ''' line up on TblID. For example, a 4-element array (UBound 3) yields TblIDs 1, 2 and 3. The
    ''' first nonzero result stops the loop, and entries written before it are kept.
    ''' </summary>
    Public Function WriteEstOutDraAll(ByRef EstOutDraCtrl() As FileFormat.EstOutDraCtrlxStructure, _
                                      Optional ByVal SystemFlag As Boolean = False) As Integer
        Dim er As Integer = 0

        Dim strSQL As String, TableName As String
        If SystemFlag Then
            TableName = "TblEstOutDracadCtrl"
        Else
            TableName = "EstOutDracadCtrl"
        End If

        ' With SystemFlag set, DBname is replaced by BasicTool.TableFile unless it already
        ' contains ".sirSys". The change stays on the instance for later calls.
        If SystemFlag Then
            If DBname = "" Or DBname.Contains(".sirSys") = False Then
                DBname = BasicTool.TableFile
            End If
        End If
        ' The connection has to be open before CreateEstOutDracadTables, because that method runs its
        ' statements on the shared _command.
        If AutoAccess Then Open()
        CreateEstOutDracadTables(SystemFlag)

        If EstOutDraCtrl Is Nothing Then
            If AutoAccess Then Close()
            Return er
        End If
        ' An array holding only element 0 counts as empty. The tables have been created by this
        ' point, but nothing is inserted and WriteSystemInfo is skipped.
        If UBound(EstOutDraCtrl) < 1 Then
            If AutoAccess Then Close()
            Return er
        End If

        strSQL = "INSERT INTO " & TableName & "("
        strSQL = strSQL & "TblID,"
        strSQL = strSQL & "TableName,"
        strSQL = strSQL & "UseFlag,"
        strSQL = strSQL & "TableVersion)"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@TblID,"
        strSQL = strSQL & "@TableName,"
        strSQL = strSQL & "@UseFlag,"
        strSQL = strSQL & "@TableVersion)"

        Try
            For i As Integer = 1 To UBound(EstOutDraCtrl)

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@TableName", DbType.String).Value = EstOutDraCtrl(i).TableName
                _command.Parameters.Add("@UseFlag", DbType.String).Value = EstOutDraCtrl(i).UseFlag
                ' Always stored as version 1. CreateEstOutDracadTables adds the later columns only when the
                ' stored version reads below 1.
                _command.Parameters.Add("@TableVersion", DbType.Int16).Value = 1
                _command.CommandText = strSQL
                er = _command.ExecuteNonQuery
                ' ExecuteNonQuery returns the affected row count, so a positive count is folded to
                ' 0. The next line overwrites er anyway, so only an exception from this insert can
                ' end the loop.
                If er > 0 Then er = 0

                ' The record and its layers go in under the same TblID as the control row just
                ' inserted.
                er = WriteEstOutDraRecord(i, EstOutDraCtrl(i).OutDra, SystemFlag)
                If er <> 0 Then Exit For

            Next i
        Catch ex As SQLiteException
            er = ex.ErrorCode
        Catch ex2 As Exception
            _lastErrorMessage = ex2.Message
            er = 10000
        End Try
        ' _succeeded is only cleared here. A successful call does not set it back to True.
        If er <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then Close()
        ' WriteSystemInfo runs after Close and whatever er holds, but only when the early returns
        ' above were not taken.
        WriteSystemInfo(SystemFlag)
        Return er
    End Function

    ''' <summary>
    ''' Inserts one record row keyed by TblID = i, then writes that record's layers with the same i.
    ''' A Nothing record writes nothing and returns 0. The layer writer's result replaces the
    ''' insert's row count, so a failure here only shows up through an exception.
    ''' </summary>
    Private Function WriteEstOutDraRecord(ByVal i As Integer, _
                                      ByVal EstOutDra As FileFormat.EstOutDraxStructure, _
                                      ByVal SystemFlag As Boolean) As Integer
        Dim er As Integer = 0

        Dim strSQL As String, TableName As String
        If SystemFlag Then
            TableName = "TblEstOutDracad"
        Else
            TableName = "EstOutDracad"
        End If

        If EstOutDra Is Nothing Then
            Return er
        End If

        ' Values map to columns by position, so the VALUES list must keep the same order as this
        ' column list. The Parameters.Add calls below bind by name and may come in any order.
        strSQL = "INSERT INTO " & TableName & "("
        strSQL = strSQL & "TblID,"
        strSQL = strSQL & "PARAM1,"
        strSQL = strSQL & "PARAM2,"
        strSQL = strSQL & "PARAM3,"
        strSQL = strSQL & "PARAM8,"
        strSQL = strSQL & "PARAM9,"
        strSQL = strSQL & "PARAM10,"
        strSQL = strSQL & "PARAM6,"
        strSQL = strSQL & "PARAM5,"
        strSQL = strSQL & "PARAM7,"
        strSQL = strSQL & "PARAM12,"
        strSQL = strSQL & "LinePit0,"
        strSQL = strSQL & "LinePit1,"
        strSQL = strSQL & "LinePit2,"
        strSQL = strSQL & "LinePit3,"
        strSQL = strSQL & "LinePit4,"
        strSQL = strSQL & "LinePit5,"
        strSQL = strSQL & "LinePit6,"
        strSQL = strSQL & "LinePit7,"
        strSQL = strSQL & "LinePit8,"
        strSQL = strSQL & "LinePit9,"
        strSQL = strSQL & "LinePit10,"
        strSQL = strSQL & "LinePit11,"
        strSQL = strSQL & "LinePit12,"
        strSQL = strSQL & "LinePit13,"
        strSQL = strSQL & "LinePit14,"
        strSQL = strSQL & "LinePit15,"
        strSQL = strSQL & "LinePit16,"
        strSQL = strSQL & "LinePit17,"
        strSQL = strSQL & "LinePit18,"
        strSQL = strSQL & "LinePit19,"
        strSQL = strSQL & "SunpoMaruD)"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@TblID,"
        strSQL = strSQL & "@PARAM1,"
        strSQL = strSQL & "@PARAM2,"
        strSQL = strSQL & "@PARAM3,"
        strSQL = strSQL & "@PARAM8,"
        strSQL = strSQL & "@PARAM9,"
        strSQL = strSQL & "@PARAM10,"
        strSQL = strSQL & "@PARAM6,"
        strSQL = strSQL & "@PARAM5,"
        strSQL = strSQL & "@PARAM7,"
        strSQL = strSQL & "@PARAM12,"
        strSQL = strSQL & "@LinePit0,"
        strSQL = strSQL & "@LinePit1,"
        strSQL = strSQL & "@LinePit2,"
        strSQL = strSQL & "@LinePit3,"
        strSQL = strSQL & "@LinePit4,"
        strSQL = strSQL & "@LinePit5,"
        strSQL = strSQL & "@LinePit6,"
        strSQL = strSQL & "@LinePit7,"
        strSQL = strSQL & "@LinePit8,"
        strSQL = strSQL & "@LinePit9,"
        strSQL = strSQL & "@LinePit10,"
        strSQL = strSQL & "@LinePit11,"
        strSQL = strSQL & "@LinePit12,"
        strSQL = strSQL & "@LinePit13,"
        strSQL = strSQL & "@LinePit14,"
        strSQL = strSQL & "@LinePit15,"
        strSQL = strSQL & "@LinePit16,"
        strSQL = strSQL & "@LinePit17,"
        strSQL = strSQL & "@LinePit18,"
        strSQL = strSQL & "@LinePit19,"
        strSQL = strSQL & "@SunpoMaruD)"

        Try

            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = i
            With EstOutDra
                _command.Parameters.Add("@PARAM1", DbType.Double).Value = .PARAM1
                _command.Parameters.Add("@PARAM2", DbType.Double).Value = .PARAM2
                _command.Parameters.Add("@PARAM3", DbType.Double).Value = .PARAM3
                _command.Parameters.Add("@PARAM8", DbType.Double).Value = .PARAM8
                _command.Parameters.Add("@PARAM9", DbType.Double).Value = .PARAM9
                _command.Parameters.Add("@PARAM10", DbType.Double).Value = .PARAM10
                ' PARAM6, PARAM5, PARAM7 and PARAM12 are bound as Int16 to match their INTEGER(1)
                ' columns; the other fields are doubles for REAL columns.
                _command.Parameters.Add("@PARAM6", DbType.Int16).Value = .PARAM6
                _command.Parameters.Add("@PARAM5", DbType.Int16).Value = .PARAM5
                _command.Parameters.Add("@PARAM7", DbType.Int16).Value = .PARAM7
                _command.Parameters.Add("@PARAM12", DbType.Int16).Value = .PARAM12
                _command.Parameters.Add("@LinePit0", DbType.Double).Value = .LinePit0
                _command.Parameters.Add("@LinePit1", DbType.Double).Value = .LinePit1
                _command.Parameters.Add("@LinePit2", DbType.Double).Value = .LinePit2
                _command.Parameters.Add("@LinePit3", DbType.Double).Value = .LinePit3
                _command.Parameters.Add("@LinePit4", DbType.Double).Value = .LinePit4
                _command.Parameters.Add("@LinePit5", DbType.Double).Value = .LinePit5
                _command.Parameters.Add("@LinePit6", DbType.Double).Value = .LinePit6
                _command.Parameters.Add("@LinePit7", DbType.Double).Value = .LinePit7
                _command.Parameters.Add("@LinePit8", DbType.Double).Value = .LinePit8
                _command.Parameters.Add("@LinePit9", DbType.Double).Value = .LinePit9
                _command.Parameters.Add("@LinePit10", DbType.Double).Value = .LinePit10
                _command.Parameters.Add("@LinePit11", DbType.Double).Value = .LinePit11
                _command.Parameters.Add("@LinePit12", DbType.Double).Value = .LinePit12
                _command.Parameters.Add("@LinePit13", DbType.Double).Value = .LinePit13
                _command.Parameters.Add("@LinePit14", DbType.Double).Value = .LinePit14
                _command.Parameters.Add("@LinePit15", DbType.Double).Value = .LinePit15
                _command.Parameters.Add("@LinePit16", DbType.Double).Value = .LinePit16
                _command.Parameters.Add("@LinePit17", DbType.Double).Value = .LinePit17
                _command.Parameters.Add("@LinePit18", DbType.Double).Value = .LinePit18
                _command.Parameters.Add("@LinePit19", DbType.Double).Value = .LinePit19
                _command.Parameters.Add("@SunpoMaruD", DbType.Double).Value = .SunpoMaruD
            End With
            _command.CommandText = strSQL
            er = _command.ExecuteNonQuery
            If er > 0 Then er = 0

            er = WriteEstOutDraLayers(i, EstOutDra.Layer, SystemFlag)

        Catch ex As SQLiteException
            er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            er = 10000
        End Try

        Return er
    End Function

    ''' <summary>
    ''' Inserts layer rows for j = 1 to UBound, skipping element 0. Each row is keyed by (TblID = i,
    ''' ID = j), which is the layer table's composite primary key. Writing the same i and j again
    ''' without clearing the table violates that key and returns the SQLite error code. The
    ''' exception leaves the loop, so the first failing row stops the rest.
    ''' </summary>
    Private Function WriteEstOutDraLayers(ByVal i As Integer, _
                                      ByVal EstOutDraLayer() As FileFormat.EstOutDraLayerxStructure, _
                                      ByVal SystemFlag As Boolean) As Integer
        Dim er As Integer = 0

        Dim strSQL As String, TableName As String
        If SystemFlag Then
            TableName = "TblEstOutDracadLayer"
        Else
            TableName = "EstOutDracadLayer"
        End If

        If EstOutDraLayer Is Nothing Then
            Return er
        End If
        If UBound(EstOutDraLayer) < 1 Then
            Return er
        End If


        strSQL = "INSERT INTO " & TableName & "("
        strSQL = strSQL & "TblID,"
        strSQL = strSQL & "ID,"
        strSQL = strSQL & "ItemName,"
        strSQL = strSQL & "LayerName,"
        strSQL = strSQL & "ColorNo,"
        strSQL = strSQL & "LineNo)"
        strSQL = strSQL & " VALUES (  "
        strSQL = strSQL & "@TblID,"
        strSQL = strSQL & "@ID,"
        strSQL = strSQL & "@ItemName,"
        strSQL = strSQL & "@LayerName,"
        strSQL = strSQL & "@ColorNo,"
        strSQL = strSQL & "@LineNo)"

        Try
            For j As Integer = 1 To UBound(EstOutDraLayer)

                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = i
                _command.Parameters.Add("@ID", DbType.Int16).Value = j
                _command.Parameters.Add("@ItemName", DbType.String).Value = EstOutDraLayer(j).ItemName
                _command.Parameters.Add("@LayerName", DbType.String).Value = EstOutDraLayer(j).LayerName
                _command.Parameters.Add("@ColorNo", DbType.Int16).Value = EstOutDraLayer(j).ColorNo
                _command.Parameters.Add("@LineNo", DbType.Int16).Value = EstOutDraLayer(j).LineNo
                _command.CommandText = strSQL
                er = _command.ExecuteNonQuery
                If er > 0 Then er = 0

            Next j
        Catch ex As SQLiteException
            er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            er = 10000
        End Try

        Return er
    End Function

    ''' <summary>
    ''' Runs CREATE TABLE IF NOT EXISTS for the control, record and layer tables, in that order.
    ''' When ExecuteNonQuery on a CREATE statement returns a negative count, that table is cleared,
    ''' and if the stored version is below 1, the later columns are added. Returns False if any step
    ''' throws; WriteEstOutDraAll ignores the result.
    ''' </summary>
    Private Function CreateEstOutDracadTables(ByVal SystemFlag As Boolean) As Boolean
        ' The arrays are sized 0 to 3 and used from index 1. TableName(k) and strSQL(k) therefore
        ' describe the same table for k = 1 to 3.
        Dim MyTable As Integer = 3
        Dim strSQL(MyTable) As String
        Dim success As Boolean = True
        Dim TableName(MyTable) As String
        Dim num As Integer = 0
        If SystemFlag Then
            num = num + 1 : TableName(num) = "TblEstOutDracadCtrl"
            num = num + 1 : TableName(num) = "TblEstOutDracad"
            num = num + 1 : TableName(num) = "TblEstOutDracadLayer"
        Else
            num = num + 1 : TableName(num) = "EstOutDracadCtrl"
            num = num + 1 : TableName(num) = "EstOutDracad"
            num = num + 1 : TableName(num) = "EstOutDracadLayer"
        End If

        ' num restarts so that each CREATE statement lands at the index of the table name it uses.
        num = 0
        num = num + 1
        strSQL(num) = "CREATE TABLE  If Not EXISTS " & TableName(num) & "( "
        strSQL(num) &= "TblID Integer(4) Primary Key,"
        strSQL(num) &= "TableName TEXT(50) ,"
        strSQL(num) &= "UseFlag TEXT(1) ,"
        strSQL(num) &= "TableVersion Integer(4) )"

        num = num + 1
        strSQL(num) = "CREATE TABLE  If Not EXISTS " & TableName(num) & "( "
        strSQL(num) &= "TblID Integer(4) Primary Key,"
        strSQL(num) &= "PARAM1 REAL  ,"
        strSQL(num) &= "PARAM2 REAL  ,"
        strSQL(num) &= "PARAM3 REAL  ,"
        strSQL(num) &= "PARAM8 REAL  ,"
        strSQL(num) &= "PARAM9 REAL  ,"
        strSQL(num) &= "PARAM10 REAL  ,"
        strSQL(num) &= "PARAM6  INTEGER(1) ,"
        strSQL(num) &= "PARAM5  INTEGER(1) ,"
        strSQL(num) &= "PARAM7  INTEGER(1) ,"
        strSQL(num) &= "PARAM12  INTEGER(1) ,"
        strSQL(num) &= "LinePit0 REAL  ,"
        strSQL(num) &= "LinePit1 REAL  ,"
        strSQL(num) &= "LinePit2 REAL  ,"
        strSQL(num) &= "LinePit3 REAL  ,"
        strSQL(num) &= "LinePit4 REAL  ,"
        strSQL(num) &= "LinePit5 REAL  ,"
        strSQL(num) &= "LinePit6 REAL  ,"
        strSQL(num) &= "LinePit7 REAL  ,"
        strSQL(num) &= "LinePit8 REAL  ,"
        strSQL(num) &= "LinePit9 REAL  ,"
        strSQL(num) &= "LinePit10 REAL  ,"
        strSQL(num) &= "LinePit11 REAL  ,"
        strSQL(num) &= "LinePit12 REAL  ,"
        strSQL(num) &= "LinePit13 REAL  ,"
        strSQL(num) &= "LinePit14 REAL  ,"
        strSQL(num) &= "LinePit15 REAL  ,"
        strSQL(num) &= "LinePit16 REAL  ,"
        strSQL(num) &= "LinePit17 REAL  ,"
        strSQL(num) &= "LinePit18 REAL  ,"
        strSQL(num) &= "LinePit19 REAL  ,"
        strSQL(num) &= "SunpoMaruD REAL  )"

        num = num + 1
        strSQL(num) = "CREATE TABLE  If Not EXISTS " & TableName(num) & "( "
        strSQL(num) &= "TblID Integer(4) ,"
        strSQL(num) &= "ID INTEGER(4) ,"
        strSQL(num) &= "ItemName TEXT(50) ,"
        strSQL(num) &= "LayerName TEXT(50) ,"
        strSQL(num) &= "ColorNo INTEGER(3) ,"
        strSQL(num) &= "LineNo INTEGER(1) ,"
        strSQL(num) &= "Primary Key(TblID,ID))"

        Dim MyVersion As Integer = 1
        Dim flagExit As Boolean = False
        Try

            ' Reads the first control row with UseFlag '1' to find the stored TableVersion.
            ' Because this runs before the CREATE statements, the table may not exist yet; the
            ' resulting exception is caught.
            Dim onStr As String = "Select * FROM " & TableName(1)
            onStr = onStr & " WHERE UseFlag='1'"
            _command.CommandText = onStr
            Dim dR As SQLiteDataReader = _command.ExecuteReader
            MyVersion = 0
            dR.Read()
            If dR.HasRows Then
                For jj As Integer = 0 To dR.FieldCount - 1
                    If dR.IsDBNull(jj) = False Then
                        Dim ColumnName As String = dR.GetName(jj)
                        If ColumnName = "TableVersion" Then
                            MyVersion = dR("TableVersion")
                            Exit For
                        End If
                    End If
                Next jj
                flagExit = True
            End If
            dR.Close()
        Catch ex As Exception
            MyVersion = 0
        End Try
        ' MyVersion ends below 1 only when a UseFlag '1' row was found but TableVersion was 0,
        ' null or absent as a column. A missing table, no matching row or a failed read all give
        ' version 1. For example, an old control table without a TableVersion column still returns
        ' a row, the loop finds no such column, MyVersion stays 0, and both later columns are
        ' added below.
        If flagExit = False Then
            MyVersion = 1
        End If

        Try
            For j As Integer = 1 To MyTable
                _command.CommandText = strSQL(j)
                If _command.ExecuteNonQuery < 0 Then
                    ' The table is cleared before any column is added, and it is cleared for every
                    ' table whose CREATE reports a negative count, whatever the version.
                    ClearTable(TableName(j))
                    If MyVersion < 1 Then
                        If TableName(j).Equals("EstOutDracadCtrl") Or _
                        TableName(j).Equals("TblEstOutDracadCtrl") Then
                            AddColumn(TableName(j), "TableVersion", "INTEGER(4)")
                        ElseIf TableName(j).Equals("EstOutDracad") Or _
                        TableName(j).Equals("TblEstOutDracad") Then
                            ' Only the control and record tables get extra columns. The layer
                            ' table has none to add.
                            AddColumn(TableName(j), "SunpoMaruD", "REAL")

                        End If
                    End If
                End If
            Next j
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Reads every control row into a 1-based array, then fills each entry's OutputJwc through
    ''' LoadEstOutJwcad using that row's TblID. An empty table returns 0 with the defaults from
    ''' DefaultDataSet.SetDefaultEstOutjwc. Any error returns its code and also swaps those defaults
    ''' in.
    ''' </summary>
    Public Function ReadEstOutJwcAll(ByRef EstOutJwcCtrl() As FileFormat.EstOutJwcCtrlxStructure, _
                                    Optional ByVal SystemFlag As Boolean = False) As Integer
        Dim er As Integer
        Dim RecNum As Integer

        Dim TableName As String, strSQL As String
        Dim dR As SQLiteDataReader

        Dim OutJwcCtrl() As FileFormat.EstOutJwcCtrlxStructure
        OutJwcCtrl = DefaultDataSet.SetDefaultEstOutjwc()

        ' The ByRef array is reset to a single unused element, which discards whatever the caller
        ' passed in.
        ReDim EstOutJwcCtrl(0)

        If SystemFlag Then
            TableName = "TblEstOutJwcadCtrl"
        Else
            TableName = "EstOutJwcadCtrl"
        End If
        If SystemFlag Then
            If DBname = "" Or DBname.Contains(".sirSys") = False Then
                DBname = BasicTool.TableFile
            End If
        End If
        If AutoAccess Then Open()

        RecNum = GetRecordNumber(TableName, "")
        If RecNum < 1 Then
            If AutoAccess Then Close()
            EstOutJwcCtrl = OutJwcCtrl
            Return 0
        End If

        ' The array is sized from GetRecordNumber, and RecNum is then reused to count the rows
        ' actually read. If the reader returns more rows than that count, the index runs out of
        ' range and the generic handler returns 10000.
        ReDim EstOutJwcCtrl(RecNum)
        For i As Integer = 1 To RecNum
            EstOutJwcCtrl(i) = New FileFormat.EstOutJwcCtrlxStructure
        Next i

        strSQL = "Select * FROM " & TableName
        Try
            _command.CommandText = strSQL
            dR = _command.ExecuteReader
            RecNum = 0

            Do
                If dR.Read() = False Then Exit Do
                RecNum = RecNum + 1
                For i As Integer = 0 To dR.FieldCount - 1
                    ' Null columns are skipped, so the field keeps the value from the New
                    ' structure; column names not listed below are ignored.
                    If dR.IsDBNull(i) = False Then
                        Select Case dR.GetName(i)
                            Case "TblID"
                                EstOutJwcCtrl(RecNum).TableId = dR("TblID")
                            Case "TableName"
                                EstOutJwcCtrl(RecNum).TableName = dR("TableName")
                            Case "UseFlag"
                                EstOutJwcCtrl(RecNum).UseFlag = dR("UseFlag")
                            Case "TableVersion"
                                EstOutJwcCtrl(RecNum).TableVersion = dR("TableVersion")
                        End Select
                    End If
                Next i

            Loop
            dR.Close()

            ' GetRecordNumber reported rows, but the reader returned none, which is treated as an
            ' error.
            If RecNum = 0 Then
                er = 10000
            Else
                er = 0
                For i As Integer = 1 To RecNum
                    ' For example, rows with TblIDs 1, 2 and 3 trigger three loads in read order,
                    ' stopping at the first nonzero result.
                    er = LoadEstOutJwcad(EstOutJwcCtrl(i).TableId, EstOutJwcCtrl(i).OutputJwc, SystemFlag)
                    If er <> 0 Then Exit For
                Next i
            End If

        Catch ex As SQLiteException
            er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            er = 10000
        End Try
        If er <> 0 Then
            EstOutJwcCtrl = OutJwcCtrl
            _succeeded = False
        End If
        If AutoAccess Then Close()

        Return er
    End Function

    ''' <summary>
    ''' Finds the control row with UseFlag '1' and loads its data into EstOutJwc.OutputJwc. The
    ''' other fields of EstOutJwc are not taken from the row. Only the first matching row is read,
    ''' and a missing row or a TblID of 0 yields 10000.
    ''' </summary>
    Public Function ReadEstOutJwc(ByRef EstOutJwc As FileFormat.EstOutJwcCtrlxStructure, _
                                 Optional ByVal SystemFlag As Boolean = False) As Integer
        Dim er As Integer
        Dim No As Integer = 0
        Dim FlagRead As Boolean = False
        Dim defStr As FileFormat.EstOutJwcCtrlxStructure() = DefaultDataSet.SetDefaultEstOutjwc()
        Dim TableName As String, strSQL As String
        Dim dR As SQLiteDataReader
        If SystemFlag Then
            TableName = "TblEstOutJwcadCtrl"
        Else
            TableName = "EstOutJwcadCtrl"
        End If
        If SystemFlag Then
            If DBname = "" Or DBname.Contains(".sirSys") = False Then
                DBname = BasicTool.TableFile
            End If
        End If
        If AutoAccess Then Open()

        strSQL = "Select * FROM " & TableName
        strSQL = strSQL & " WHERE UseFlag='1'"
        Try
            _command.CommandText = strSQL
            dR = _command.ExecuteReader
            dR.Read()
            If dR.HasRows Then

                For i As Integer = 0 To dR.FieldCount - 1
                    If dR.IsDBNull(i) = False Then
                        Select Case dR.GetName(i)
                            Case "TblID"
                                ' Only TblID is needed, so the scan stops as soon as it is found.
                                No = dR("TblID")
                                Exit For
                        End Select
                    End If
                Next i
                FlagRead = True
            End If
            dR.Close()

            If (FlagRead = False) Or (No = 0) Then
                er = 10000
            Else
                er = LoadEstOutJwcad(No, EstOutJwc.OutputJwc, SystemFlag)
            End If

        Catch ex As SQLiteException
            er = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            er = 10000
        End Try
        If er <> 0 Then
            ' On failure the caller's structure becomes element 1 of the default set, following
            ' the 1-based convention of these arrays.
            EstOutJwc = defStr(1)
            _succeeded = False
        End If
        If AutoAccess Then Close()
        Return er
    End Function

End Class
End Namespace
