' Writes one drawing-insert settings record into the SQLite table EstDrawInsertFuseJiku, first
' making sure the table exists and has every column of layout version 3. WriteEstEstDrawInsert
' opens the connection when AutoAccess is set and calls EnsureTableSchema. It then binds the
' record's fields to the shared _command and runs the INSERT. EnsureTableSchema reads the table to
' judge its layout version and issues CREATE TABLE IF NOT EXISTS. When that reports a negative
' count, it adds the columns later versions brought and deletes old rows for the given BaseKind.
' Results are integer codes, with 0 meaning success.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports SCConnection.DBConnection
Namespace GarroLor
Partial Public Class Database
    ''' <summary>
    ''' Returns 0 when at least one row was inserted, &amp;H2710 when none were or a non-SQLite
    ''' exception occurred, otherwise the SQLite error code or a negative count. Any nonzero result
    ''' sets _succeeded to False, and only a 0 result calls UpdateJobInfo.
    ''' </summary>
    Public Function WriteEstEstDrawInsert(ByVal BaseKind As Integer, ByVal wdata As FileFormat.EstDrawInsertFuseJikuxStructure) As Integer
        Dim errt As Integer
        Dim sql As String
        Dim table As String = "EstDrawInsertFuseJiku"
        errt = 0

        ' With AutoAccess the method manages the connection for this call: it opens here and
        ' closes on both return paths below.
        If AutoAccess Then
            Open()
        End If

        ' The schema check runs before the null test, so even a Nothing record still creates or
        ' upgrades the table and can delete the rows for BaseKind. Its Boolean result is not
        ' checked, so a failure there does not stop the insert.
        EnsureTableSchema(BaseKind)
        ' A Nothing record returns 0 without inserting anything and without calling UpdateJobInfo.
        If wdata Is Nothing Then
            If AutoAccess Then
                Close()
            End If
            Return errt
        End If

        ' The column list and the @-named values must stay in the same order and count (48 each)
        ' and match the 48 parameters added in the Try block. A column added in EnsureTableSchema
        ' needs an entry in all three places.
        sql = "INSERT INTO " & table & "("
        sql += "ID,"
        sql += "ZumenBaseKind,"
        sql += "Ipos,"
        sql += "Title1,"
        sql += "Title2,"
        sql += "Title3,"
        sql += "Xs,"
        sql += "Xe,"
        sql += "Ys,"
        sql += "Ye,"
        sql += "XXs,"
        sql += "XXe,"
        sql += "XYs,"
        sql += "XYe,"
        sql += "YXs,"
        sql += "YXe,"
        sql += "YYs,"
        sql += "YYe,"
        sql += "Zs,"
        sql += "Ze,"
        sql += "ViewRCZ,"
        sql += "ViewSZ,"
        sql += "Idst,"
        sql += "Ikyori,"
        sql += "Scale1,"
        sql += "Scale2,"
        sql += "ZumenOnOff1,"
        sql += "ZumenOnOff2,"
        sql += "ZumenOnOff3,"
        sql += "SpaceOnOffL,"
        sql += "SpaceOnOffD,"
        sql += "SpaceOnOffR,"
        sql += "SpaceOnOffU,"
        sql += "LevelOnOffFGG,"
        sql += "LevelOnOffFBB,"
        sql += "LevelOnOffGGG,"
        sql += "LevelOnOffBBB,"
        sql += "LevelOnOffFSS,"
        sql += "LevelOnOffSSS,"
        sql += "LevelFGG,"
        sql += "LevelFBB,"
        sql += "LevelGGG,"
        sql += "LevelBBB,"
        sql += "LevelFSS,"
        sql += "LevelSSS,"
        sql += "BoxROnOff,"
        sql += "NotDrawHidden,"
        sql += "TableVersion)"
        sql += " VALUES (  "
        sql += "@ID,"
        sql += "@ZumenBaseKind,"
        sql += "@Ipos,"
        sql += "@Title1,"
        sql += "@Title2,"
        sql += "@Title3,"
        sql += "@Xs,"
        sql += "@Xe,"
        sql += "@Ys,"
        sql += "@Ye,"
        sql += "@XXs,"
        sql += "@XXe,"
        sql += "@XYs,"
        sql += "@XYe,"
        sql += "@YXs,"
        sql += "@YXe,"
        sql += "@YYs,"
        sql += "@YYe,"
        sql += "@Zs,"
        sql += "@Ze,"
        sql += "@ViewRCZ,"
        sql += "@ViewSZ,"
        sql += "@Idst,"
        sql += "@Ikyori,"
        sql += "@Scale1,"
        sql += "@Scale2,"
        sql += "@ZumenOnOff1,"
        sql += "@ZumenOnOff2,"
        sql += "@ZumenOnOff3,"
        sql += "@SpaceOnOffL,"
        sql += "@SpaceOnOffD,"
        sql += "@SpaceOnOffR,"
        sql += "@SpaceOnOffU,"
        sql += "@LevelOnOffFGG,"
        sql += "@LevelOnOffFBB,"
        sql += "@LevelOnOffGGG,"
        sql += "@LevelOnOffBBB,"
        sql += "@LevelOnOffFSS,"
        sql += "@LevelOnOffSSS,"
        sql += "@LevelFGG,"
        sql += "@LevelFBB,"
        sql += "@LevelGGG,"
        sql += "@LevelBBB,"
        sql += "@LevelFSS,"
        sql += "@LevelSSS,"
        sql += "@BoxROnOff,"
        sql += "@NotDrawHidden,"
        sql += "@TableVersion)"

        Try
            ' _command is also used by EnsureTableSchema, so parameters left from an earlier
            ' command are cleared before binding.
            Me._command.Parameters.Clear()
            ' The ID column takes BaseKind, not a field of wdata. Together with ZumenBaseKind it
            ' forms the primary key, so inserting an existing pair fails with an SQLite constraint
            ' error whose code is returned.
            Me._command.Parameters.Add("@ID", DbType.Int16).Value = BaseKind
            Me._command.Parameters.Add("@ZumenBaseKind", DbType.Int16).Value = wdata.ZumenBaseKind
            Me._command.Parameters.Add("@Ipos", DbType.Int16).Value = wdata.Ipos
            Me._command.Parameters.Add("@Title1", DbType.String).Value = wdata.Title1
            Me._command.Parameters.Add("@Title2", DbType.String).Value = wdata.Title2
            Me._command.Parameters.Add("@Title3", DbType.String).Value = wdata.Title3
            Me._command.Parameters.Add("@Xs", DbType.Int16).Value = wdata.Xs
            Me._command.Parameters.Add("@Xe", DbType.Int16).Value = wdata.Xe
            Me._command.Parameters.Add("@Ys", DbType.Int16).Value = wdata.Ys
            Me._command.Parameters.Add("@Ye", DbType.Int16).Value = wdata.Ye
            Me._command.Parameters.Add("@XXs", DbType.Int16).Value = wdata.XXs
            Me._command.Parameters.Add("@XXe", DbType.Int16).Value = wdata.XXe
            Me._command.Parameters.Add("@XYs", DbType.Int16).Value = wdata.XYs
            Me._command.Parameters.Add("@XYe", DbType.Int16).Value = wdata.XYe
            Me._command.Parameters.Add("@YXs", DbType.Int16).Value = wdata.YXs
            Me._command.Parameters.Add("@YXe", DbType.Int16).Value = wdata.YXe
            Me._command.Parameters.Add("@YYs", DbType.Int16).Value = wdata.YYs
            Me._command.Parameters.Add("@YYe", DbType.Int16).Value = wdata.YYe
            Me._command.Parameters.Add("@Zs", DbType.Int16).Value = wdata.Zs
            Me._command.Parameters.Add("@Ze", DbType.Int16).Value = wdata.Ze
            Me._command.Parameters.Add("@ViewRCZ", DbType.Int16).Value = wdata.ViewRCZ
            Me._command.Parameters.Add("@ViewSZ", DbType.Int16).Value = wdata.ViewSZ
            Me._command.Parameters.Add("@Idst", DbType.Double).Value = wdata.Idst
            Me._command.Parameters.Add("@Ikyori", DbType.Double).Value = wdata.Ikyori
            Me._command.Parameters.Add("@Scale1", DbType.Double).Value = wdata.Scale1
            Me._command.Parameters.Add("@Scale2", DbType.Double).Value = wdata.Scale2
            Me._command.Parameters.Add("@ZumenOnOff1", DbType.Int16).Value = wdata.ZumenOnOff1
            Me._command.Parameters.Add("@ZumenOnOff2", DbType.Int16).Value = wdata.ZumenOnOff2
            Me._command.Parameters.Add("@ZumenOnOff3", DbType.Int16).Value = wdata.ZumenOnOff3
            Me._command.Parameters.Add("@SpaceOnOffL", DbType.Int16).Value = wdata.SpaceOnOffL
            Me._command.Parameters.Add("@SpaceOnOffD", DbType.Int16).Value = wdata.SpaceOnOffD
            Me._command.Parameters.Add("@SpaceOnOffR", DbType.Int16).Value = wdata.SpaceOnOffR
            Me._command.Parameters.Add("@SpaceOnOffU", DbType.Int16).Value = wdata.SpaceOnOffU
            Me._command.Parameters.Add("@LevelOnOffFGG", DbType.Int16).Value = wdata.LevelOnOffFGG
            Me._command.Parameters.Add("@LevelOnOffFBB", DbType.Int16).Value = wdata.LevelOnOffFBB
            Me._command.Parameters.Add("@LevelOnOffGGG", DbType.Int16).Value = wdata.LevelOnOffGGG
            Me._command.Parameters.Add("@LevelOnOffBBB", DbType.Int16).Value = wdata.LevelOnOffBBB
            Me._command.Parameters.Add("@LevelOnOffFSS", DbType.Int16).Value = wdata.LevelOnOffFSS
            Me._command.Parameters.Add("@LevelOnOffSSS", DbType.Int16).Value = wdata.LevelOnOffSSS
            Me._command.Parameters.Add("@LevelFGG", DbType.Double).Value = wdata.LevelFGG
            Me._command.Parameters.Add("@LevelFBB", DbType.Double).Value = wdata.LevelFBB
            Me._command.Parameters.Add("@LevelGGG", DbType.Double).Value = wdata.LevelGGG
            Me._command.Parameters.Add("@LevelBBB", DbType.Double).Value = wdata.LevelBBB
            Me._command.Parameters.Add("@LevelFSS", DbType.Double).Value = wdata.LevelFSS
            Me._command.Parameters.Add("@LevelSSS", DbType.Double).Value = wdata.LevelSSS
            Me._command.Parameters.Add("@BoxROnOff", DbType.Int16).Value = wdata.BoxROnOff
            Me._command.Parameters.Add("@NotDrawHidden", DbType.Int16).Value = wdata.NotDrawHidden
            ' TableVersion is always written as 3, the value EnsureTableSchema treats as the
            ' current layout, so the next version check reads these rows as fully upgraded.
            Me._command.Parameters.Add("@TableVersion", DbType.Int16).Value = 3
            Me._command.CommandText = sql
            errt = Me._command.ExecuteNonQuery()

            ' ExecuteNonQuery gives the affected row count. A normal insert of 1 row becomes 0
            ' (success) and 0 rows becomes &H2710. A negative count is kept as it is and is
            ' treated as failure below.
            If errt > 0 Then
                errt = 0
            ElseIf errt = 0 Then
                errt = &H2710

            End If

        Catch es As SQLiteException
            ' SQLite errors return the provider's error code directly and leave _lastErrorMessage
            ' unchanged.
            errt = es.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message
            errt = &H2710

        End Try

        ' This method only ever sets _succeeded to False, never back to True.
        If errt <> 0 Then
            _succeeded = False
        End If

        If AutoAccess Then
            Close()
        End If

        ' UpdateJobInfo runs only for a successful insert, and after the connection has already
        ' been closed when AutoAccess is set.
        If errt = 0 Then
            UpdateJobInfo()
        End If

        Return errt

    End Function

    ''' <summary>
    ''' Returns False only when the CREATE statement or one of the later upgrade or delete calls
    ''' throws. A failed version read is absorbed and still returns True.
    ''' </summary>
    Private Function EnsureTableSchema(ByVal BaseKind As Integer) As Boolean
        Dim rtncd As Boolean
        Dim sql As String
        Dim table As String = "EstDrawInsertFuseJiku"
        rtncd = True

        ' The CREATE statement describes the full version 3 layout. IF NOT EXISTS leaves an
        ' existing table as it is, so an older table's missing columns are added one by one
        ' further down.
        sql = "CREATE TABLE  IF NOT EXISTS " & table & "( "
        sql += "ID INTEGER(4),"
        sql += "ZumenBaseKind INTEGER(3) ,"
        sql += "Ipos INTEGER(1) ,"
        sql += "Title1 TEXT(50) ,"
        sql += "Title2 TEXT(50) ,"
        sql += "Title3 TEXT(50) ,"
        sql += "Xs INTEGER(3) ,"
        sql += "Xe INTEGER(3) ,"
        sql += "Ys INTEGER(3) ,"
        sql += "Ye INTEGER(3) ,"
        sql += "XXs INTEGER(3) ,"
        sql += "XXe INTEGER(3) ,"
        sql += "XYs INTEGER(3) ,"
        sql += "XYe INTEGER(3) ,"
        sql += "YXs INTEGER(3) ,"
        sql += "YXe INTEGER(3) ,"
        sql += "YYs INTEGER(3) ,"
        sql += "YYe INTEGER(3) ,"
        sql += "Zs INTEGER(3) ,"
        sql += "Ze INTEGER(3) ,"
        sql += "ViewRCZ INTEGER(3) ,"
        sql += "ViewSZ INTEGER(3) ,"
        sql += "Idst REAL ,"
        sql += "Ikyori REAL ,"
        sql += "Scale1 REAL ,"
        sql += "Scale2 REAL ,"
        sql += "ZumenOnOff1 INTEGER(1) ,"
        sql += "ZumenOnOff2 INTEGER(1) ,"
        sql += "ZumenOnOff3 INTEGER(1) ,"
        sql += "SpaceOnOffL INTEGER(1) ,"
        sql += "SpaceOnOffD INTEGER(1) ,"
        sql += "SpaceOnOffR INTEGER(1) ,"
        sql += "SpaceOnOffU INTEGER(1) ,"
        sql += "LevelOnOffFGG INTEGER(1) ,"
        sql += "LevelOnOffFBB INTEGER(1) ,"
        sql += "LevelOnOffGGG INTEGER(1) ,"
        sql += "LevelOnOffBBB INTEGER(1) ,"
        sql += "LevelOnOffFSS INTEGER(1) ,"
        sql += "LevelOnOffSSS INTEGER(1) ,"
        sql += "LevelFGG REAL ,"
        sql += "LevelFBB REAL ,"
        sql += "LevelGGG REAL ,"
        sql += "LevelBBB REAL ,"
        sql += "LevelFSS REAL ,"
        sql += "LevelSSS REAL ,"
        sql += "BoxROnOff INTEGER(1) ,"
        sql += "NotDrawHidden INTEGER(1) ,"
        sql += "TableVersion INTEGER(3) ,"
        sql += "Primary Key(ID,ZumenBaseKind) )"

        Dim DefaultVersion As Integer = 3

        ' The table is read only to learn its layout version. DefaultVersion 3 matches the
        ' TableVersion value written by WriteEstEstDrawInsert.
        Dim sql0 As String = "Select * FROM " & table
        Me._command.CommandText = sql0
        Dim tableVersion As Integer = DefaultVersion
        Dim srec As Boolean = False
        Try
            Dim dr As SQLiteDataReader
            dr = _command.ExecuteReader()
            ' Once the reader opens, the version starts at 0, the oldest layout. A table whose
            ' first row has no readable TableVersion therefore gets every later column added.
            tableVersion = 0
            ' Only the first row is inspected, and its TableVersion stands for the whole table.
            dr.Read()
            If dr.HasRows Then
                For i As Integer = 0 To dr.FieldCount - 1
                    ' Null columns are skipped, so a first row whose TableVersion is null leaves
                    ' the version at 0.
                    If dr.IsDBNull(i) Then
                        Continue For
                    End If
                    Dim kL As String = dr.GetName(i)

                    If kL = "TableVersion" Then
                        tableVersion = CInt(dr("TableVersion"))
                        Exit For
                    End If
                Next
                srec = True
            Else
                ' An empty table has no version value, so the layout is judged from its columns.
                Dim hasVer As Boolean = False
                Dim hasBox As Boolean = False
                Dim hasHid As Boolean = False
                For i As Integer = 0 To dr.FieldCount - 1
                    Select Case dr.GetName(i)
                        Case "TableVersion"
                            hasVer = True
                        Case "BoxROnOff"
                            hasBox = True
                        Case "NotDrawHidden"
                            hasHid = True
                    End Select
                Next
                ' The checks go from oldest to newest. For example, a table with TableVersion and
                ' BoxROnOff columns but no NotDrawHidden column is judged version 2, so only
                ' NotDrawHidden is added.
                If Not hasVer Then
                    tableVersion = 0
                ElseIf Not hasBox Then
                    tableVersion = 1
                ElseIf Not hasHid Then
                    tableVersion = 2
                Else
                    tableVersion = DefaultVersion
                End If
                srec = True
            End If
            dr.Close()
        Catch ex As Exception
            ' This 0 is replaced by DefaultVersion below, because srec is still False when the
            ' reader fails before either branch sets it.
            tableVersion = 0

        End Try
        ' With a failed read such as a missing table, there is nothing to upgrade. The
        ' version is assumed current (3), so no columns are added.
        If Not srec Then
            tableVersion = DefaultVersion
        End If
        Try
            Me._command.CommandText = sql
            ' The upgrade and the deletion run only when ExecuteNonQuery reports a negative count.
            ' A zero or positive result leaves columns and rows untouched.
            Dim errt As Integer = Me._command.ExecuteNonQuery()

            If errt < 0 Then
                ' The thresholds add up. Version 0 gets all the columns below, version 1 gets
                ' BoxROnOff and NotDrawHidden, and version 2 gets NotDrawHidden only.
                If tableVersion < 1 Then
                    AddColumn(table, "LevelOnOffFGG", "INTEGER(1)")
                    AddColumn(table, "LevelOnOffFBB", "INTEGER(1)")
                    AddColumn(table, "LevelOnOffGGG", "INTEGER(1)")
                    AddColumn(table, "LevelOnOffBBB", "INTEGER(1)")
                    AddColumn(table, "LevelOnOffFSS", "INTEGER(1)")
                    AddColumn(table, "LevelOnOffSSS", "INTEGER(1)")
                    AddColumn(table, "LevelFGG", "REAL")
                    AddColumn(table, "LevelFBB", "REAL")
                    AddColumn(table, "LevelGGG", "REAL")
                    AddColumn(table, "LevelBBB", "REAL")
                    AddColumn(table, "LevelFSS", "REAL")
                    AddColumn(table, "LevelSSS", "REAL")
                    AddColumn(table, "TableVersion", "Integer(3)")
                End If
                If tableVersion < 2 Then
                    AddColumn(table, "BoxROnOff", "INTEGER(1)")
                End If
                If tableVersion < 3 Then
                    AddColumn(table, "NotDrawHidden", "INTEGER(1)")
                End If

                ' BaseKind 0 empties the whole table. Any other value deletes only rows whose
                ' ZumenBaseKind equals it, e.g. BaseKind 2 removes rows with ZumenBaseKind 2, and
                ' the Integer is placed straight into the condition text.
                If BaseKind = 0 Then
                    ClearTable(table)
                Else
                    DeleteRows(table, "ZumenBaseKind = " & BaseKind)
                End If


            End If

        Catch ex As Exception
            ' If any step in this block throws, the remaining steps are skipped and the failure
            ' shows only as the False result.
            rtncd = False

        End Try


        Return rtncd
    End Function


End Class
End Namespace
