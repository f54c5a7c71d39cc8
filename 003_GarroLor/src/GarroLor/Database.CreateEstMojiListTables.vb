' Creates, when missing, the fourteen SQLite tables of the EstMojiList group, whose columns hold
' titles, on/off flags, row counts and frame widths and heights, and brings older copies up to the
' current column set. EnsureTables first fills two parallel arrays that share one index running 1
' to 14: table names, and CREATE TABLE IF NOT EXISTS statements. It then reads the stored schema
' version from the control table at index 1. Finally it runs every statement through the class's
' shared _command field, and calls ClearTable and AddColumn depending on that version and on each
' statement's reported count.
Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Returns True unless a statement in the creation loop throws; a failure while reading the
    ''' version is absorbed and does not change the result. withTblPrefix chooses between names
    ''' beginning with "Tbl" and the same names without it, so the two choices address distinct sets
    ''' of tables.
    ''' </summary>
    Private Function EnsureTables(ByVal withTblPrefix As Boolean) As Boolean
        '================================================================================
        'テーブルの作成
        'Create Table
        '--------------------------------------================================
        Dim tableCount As Integer = 14
        Dim sqls(tableCount) As String
        Dim result As Boolean
        result = True
        Dim tableNames(tableCount) As String

        Dim idx As Integer
        idx = 0
        ' Each name is stored after incrementing idx, so the first name lands in slot 1. Both
        ' branches must list the tables in the same order as the statements below, because
        ' sqls(idx) takes its name from tableNames(idx). For example, with the prefix, slot 3 is
        ' TblEstMojiListHariPosName, and its statement begins "CREATE TABLE  If Not EXISTS
        ' TblEstMojiListHariPosName( TblID ...".
        If withTblPrefix Then
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListCtrl"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListCommon"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListHariPosName"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListTekkinName"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListCCC"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListGGG"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListBRA"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListWWW"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListBWW"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListSSS"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListKUI"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListKUS"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListCJJ"
            idx = idx + 1
            tableNames(idx) = "TblEstMojiListGJJ"
        Else
            idx = idx + 1
            tableNames(idx) = "EstMojiListCtrl"
            idx = idx + 1
            tableNames(idx) = "EstMojiListCommon"
            idx = idx + 1
            tableNames(idx) = "EstMojiListHariPosName"
            idx = idx + 1
            tableNames(idx) = "EstMojiListTekkinName"
            idx = idx + 1
            tableNames(idx) = "EstMojiListCCC"
            idx = idx + 1
            tableNames(idx) = "EstMojiListGGG"
            idx = idx + 1
            tableNames(idx) = "EstMojiListBRA"
            idx = idx + 1
            tableNames(idx) = "EstMojiListWWW"
            idx = idx + 1
            tableNames(idx) = "EstMojiListBWW"
            idx = idx + 1
            tableNames(idx) = "EstMojiListSSS"
            idx = idx + 1
            tableNames(idx) = "EstMojiListKUI"
            idx = idx + 1
            tableNames(idx) = "EstMojiListKUS"
            idx = idx + 1
            tableNames(idx) = "EstMojiListCJJ"
            idx = idx + 1
            tableNames(idx) = "EstMojiListGJJ"

        End If

        'TblEstMojiListCtrl
        idx = 0
        ' Restarting idx at zero lets each block below claim the next slot in step with the name
        ' array. The Ctrl table must stay first, because the version query reads slot 1.
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        ' Its UseFlag and TableVersion columns are the ones the version query below filters on and
        ' reads.
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "TableName TEXT(50) ,"
        sqls(idx) &= "UseFlag TEXT(1) ,"
        sqls(idx) &= "TableVersion Integer(4) )"

        'TblEstMojiListCommon
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "TitleOnOff Integer(1) ,"
        sqls(idx) &= "TitleHeight REAL ,"
        sqls(idx) &= "TitleAki REAL ,"
        sqls(idx) &= "KozaiMark1 TEXT(100) ,"
        sqls(idx) &= "KozaiMark2 TEXT(100) ,"
        sqls(idx) &= "KozaiMark3 TEXT(100) ,"
        sqls(idx) &= "KozaiMark4 TEXT(100) ,"
        sqls(idx) &= "KozaiMark5 TEXT(100) ,"
        sqls(idx) &= "KozaiMark6 TEXT(100) )"

        'TblEstMojiListHariPosName
        idx = idx + 1
        ' This statement already contains OciO, OciC and OciI; the AddColumn calls further down
        ' add them only when the stored version is below 2.
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "A TEXT(20) ,"
        sqls(idx) &= "E2 TEXT(20) ,"
        sqls(idx) &= "C2 TEXT(20) ,"
        sqls(idx) &= "LL TEXT(20) ,"
        sqls(idx) &= "CR TEXT(20) ,"
        sqls(idx) &= "LC TEXT(20) ,"
        sqls(idx) &= "RR TEXT(20) ,"
        sqls(idx) &= "CantiBase TEXT(20) ,"
        sqls(idx) &= "CantiTip TEXT(20) ,"
        sqls(idx) &= "L3 TEXT(20) ,"
        sqls(idx) &= "C3 TEXT(20) ,"
        sqls(idx) &= "R3 TEXT(20) ,"
        sqls(idx) &= "OciO TEXT(20) ,"
        sqls(idx) &= "OciC TEXT(20) ,"
        sqls(idx) &= "OciI TEXT(20) ,"
        sqls(idx) &= "Dan3TanbuType Integer(1) )"

        'TblEstMojiListTekkinName
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "TekNameD10 TEXT(20) ,"
        sqls(idx) &= "TekNameD13 TEXT(20) ,"
        sqls(idx) &= "TekNameD16 TEXT(20) ,"
        sqls(idx) &= "TekNameD19 TEXT(20) ,"
        sqls(idx) &= "TekNameD22 TEXT(20) ,"
        sqls(idx) &= "TekNameD25 TEXT(20) ,"
        sqls(idx) &= "TekNameD29 TEXT(20) ,"
        sqls(idx) &= "TekNameD32 TEXT(20) ,"
        sqls(idx) &= "TekNameD35 TEXT(20) ,"
        sqls(idx) &= "TekNameD38 TEXT(20) ,"
        sqls(idx) &= "TekNameD41 TEXT(20) ,"
        sqls(idx) &= "TekNameD51 TEXT(20) )"

        'TblEstMojiListCCC
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "TitleCCC TEXT(50) ,"
        sqls(idx) &= "TitlePPP TEXT(50) ,"
        sqls(idx) &= "DanOnOff1 INTEGER(1) ,"
        sqls(idx) &= "DanOnOff2 INTEGER(1) ,"
        sqls(idx) &= "MatomeXY INTEGER(1) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuWidth3 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL ,"
        sqls(idx) &= "WakuHeight3 REAL ,"
        sqls(idx) &= "WakuHeight4 REAL ,"
        sqls(idx) &= "ColBaseRows INTEGER(1) )"
        'TblEstMojiListGGG
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "TitleGGG TEXT(50) ,"
        sqls(idx) &= "TitleCGG TEXT(50) ,"
        sqls(idx) &= "TitleBBB TEXT(50) ,"
        sqls(idx) &= "TitleCBB TEXT(50) ,"
        sqls(idx) &= "LayoutMode INTEGER(1) ,"
        sqls(idx) &= "Waku1DanRow INTEGER(1) ,"
        sqls(idx) &= "Waku1Width1 REAL ,"
        sqls(idx) &= "Waku1Width2 REAL ,"
        sqls(idx) &= "Waku1Height1 REAL ,"
        sqls(idx) &= "Waku1Height2 REAL ,"
        sqls(idx) &= "Waku2Yobi INTEGER(1) ,"
        sqls(idx) &= "Waku2Bikou INTEGER(1) ,"
        sqls(idx) &= "Waku2Width1 REAL ,"
        sqls(idx) &= "Waku2Width2 REAL ,"
        sqls(idx) &= "Waku2Width3 REAL ,"
        sqls(idx) &= "Waku2Width4 REAL ,"
        sqls(idx) &= "Waku2Width5 REAL ,"
        sqls(idx) &= "Waku2Height1 REAL ,"
        sqls(idx) &= "Waku2Height2 REAL )"
        'TblEstMojiListBRA
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "Title TEXT(50) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL )"
        'TblEstMojiListWWW
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "Title TEXT(50) ,"
        sqls(idx) &= "RowsO INTEGER(2) ,"
        sqls(idx) &= "OnOffO INTEGER(1) ,"
        sqls(idx) &= "RowsI INTEGER(2) ,"
        sqls(idx) &= "OnOffI INTEGER(1) ,"
        sqls(idx) &= "RowsB INTEGER(2) ,"
        sqls(idx) &= "OnOffB INTEGER(1) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuWidth3 REAL ,"
        sqls(idx) &= "WakuWidth4 REAL ,"
        sqls(idx) &= "WakuWidth5 REAL ,"
        sqls(idx) &= "WakuWidth6 REAL ,"
        sqls(idx) &= "WakuWidth7 REAL ,"
        sqls(idx) &= "WakuWidth8 REAL ,"
        sqls(idx) &= "WakuWidth9 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL )"
        'TblEstMojiListBWW
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "Title TEXT(50) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuWidth3 REAL ,"
        sqls(idx) &= "WakuWidth4 REAL ,"
        sqls(idx) &= "WakuWidth5 REAL ,"
        sqls(idx) &= "WakuWidth6 REAL ,"
        sqls(idx) &= "WakuWidth7 REAL ,"
        sqls(idx) &= "WakuWidth8 REAL ,"
        sqls(idx) &= "WakuWidth9 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL )"
        'TblEstMojiListSSS
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "Title TEXT(50) ,"
        sqls(idx) &= "AxAyOnOff INTEGER(1) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuWidth3 REAL ,"
        sqls(idx) &= "WakuWidth4 REAL ,"
        sqls(idx) &= "WakuWidth5 REAL ,"
        sqls(idx) &= "WakuWidth6 REAL ,"
        sqls(idx) &= "WakuWidth7 REAL ,"
        sqls(idx) &= "WakuWidth8 REAL ,"
        sqls(idx) &= "WakuWidth9 REAL ,"
        sqls(idx) &= "WakuWidth10 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL )"
        'TblEstMojiListKUI
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "Title TEXT(50) ,"
        sqls(idx) &= "YobiWaku INTEGER(2) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuWidth3 REAL ,"
        sqls(idx) &= "WakuWidth4 REAL ,"
        sqls(idx) &= "WakuWidth5 REAL ,"
        sqls(idx) &= "WakuWidth6 REAL ,"
        sqls(idx) &= "WakuWidth7 REAL ,"
        sqls(idx) &= "WakuWidth8 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL )"
        'TblEstMojiListKUS
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "Title TEXT(50) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuWidth3 REAL ,"
        sqls(idx) &= "WakuWidth4 REAL ,"
        sqls(idx) &= "WakuWidth5 REAL ,"
        sqls(idx) &= "WakuWidth6 REAL ,"
        sqls(idx) &= "WakuWidth7 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL )"
        'TblEstMojiListCJJ
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "Title TEXT(50) ,"
        sqls(idx) &= "KubiOnOff Integer(1) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuWidth3 REAL ,"
        sqls(idx) &= "WakuWidth4 REAL ,"
        sqls(idx) &= "WakuWidth5 REAL ,"
        sqls(idx) &= "WakuWidth6 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL )"
        'TblEstMojiListGJJ
        idx = idx + 1
        sqls(idx) = "CREATE TABLE  If Not EXISTS " & tableNames(idx) & "( "
        sqls(idx) &= "TblID Integer(4) Primary Key,"
        sqls(idx) &= "Title TEXT(50) ,"
        sqls(idx) &= "KubiOnOff Integer(1) ,"
        sqls(idx) &= "WakuWidth1 REAL ,"
        sqls(idx) &= "WakuWidth2 REAL ,"
        sqls(idx) &= "WakuWidth3 REAL ,"
        sqls(idx) &= "WakuWidth4 REAL ,"
        sqls(idx) &= "WakuWidth5 REAL ,"
        sqls(idx) &= "WakuHeight1 REAL ,"
        sqls(idx) &= "WakuHeight2 REAL )"

        Dim tableVersion As Integer
        Dim hasRecord As Boolean

        ' tableVersion starts at 2, the newest level handled here, and hasRecord tracks whether a
        ' control row was actually read; together they decide which upgrade steps run.
        tableVersion = 2
        hasRecord = False
        Try
            'TblEstMojiListCtrl.TableVersionを取得
            Dim sql As String
            ' Queries the control table in slot 1 for rows with UseFlag '1'. The CREATE statements
            ' run only later, so on a fresh database this table may not exist yet; the query can
            ' then throw, and the Catch below handles it.
            sql = "Select * FROM " & tableNames(1)
            sql &= " WHERE UseFlag='1'"

            ' This overwrites _command.CommandText; the creation loop sets it again for each
            ' statement.
            _command.CommandText = sql
            Dim reader As SQLite.SQLiteDataReader
            reader = _command.ExecuteReader
            ' Reset to 0 so that a matching row without a usable TableVersion value counts as the
            ' oldest schema.
            tableVersion = 0
            ' The result of Read is ignored; HasRows decides, and only the first matching row is
            ' examined.
            reader.Read()
            If reader.HasRows Then
                ' Columns are scanned by name rather than by position, skipping nulls. A row from
                ' a table lacking the TableVersion column, or holding null there, therefore leaves
                ' tableVersion at 0, while a row with TableVersion 1 sets it to 1.
                For jj As Integer = 0 To reader.FieldCount - 1
                    If Not reader.IsDBNull(jj) Then
                        Dim fieldName As String = reader.GetName(jj)
                        If fieldName = "TableVersion" Then
                            tableVersion = CInt(reader.Item("TableVersion"))
                            Exit For
                        End If
                    End If
                Next
                hasRecord = True
            End If
            reader.Close()

        Catch ex As Exception
            'DBの中の各テーブルのVersionチェック時（テーブルが無いとき）
            tableVersion = 0
        End Try
        ' When no row was read, whether the table was empty, had no UseFlag '1' row, or the query
        ' threw, the version is taken as 2 and no upgrade step runs. The 0 assigned in the Catch
        ' is therefore overwritten here.
        If hasRecord = False Then
            'レコードが無いときはバージョン2として扱う
            tableVersion = 2
        End If

        Try
            ' Runs the fourteen statements in index order; IF NOT EXISTS leaves an already
            ' existing table's columns as they are.
            For idx = 1 To tableCount
                _command.CommandText = sqls(idx)
                ' The clearing and upgrade steps run only when ExecuteNonQuery reports a negative
                ' count for this statement; a count of zero or more skips them for that table.
                If _command.ExecuteNonQuery() < 0 Then
                    'テーブル作成
                    Call ClearTable(tableNames(idx))

                    ' A version below 1 adds TableVersion to the Ctrl table only. InStr returns
                    ' the 1-based position of the substring, or 0 when it is absent, so > 0
                    ' matches the name with or without the Tbl prefix.
                    If tableVersion < 1 Then
                        If InStr(tableNames(idx), "Ctrl") > 0 Then
                            Call AddColumn(tableNames(idx), "TableVersion", "INTEGER(4)")
                        End If
                    End If
                    ' A version below 2 adds the three Oci columns to the HariPosName table. The
                    ' checks are cumulative: version 0 gets both steps, while a stored
                    ' TableVersion of 1 gets OciO, OciC and OciI but not TableVersion.
                    If tableVersion < 2 Then
                        If InStr(tableNames(idx), "HariPosName") > 0 Then
                            Call AddColumn(tableNames(idx), "OciO", "TEXT(20)")
                            Call AddColumn(tableNames(idx), "OciC", "TEXT(20)")
                            Call AddColumn(tableNames(idx), "OciI", "TEXT(20)")
                        End If
                    End If

                End If
            Next
        Catch ex As Exception
            ' Any exception ends the loop at the failing table. Tables handled before it stay in
            ' place, later ones are not attempted, and the caller sees only False.
            result = False
        End Try

        Return result
    End Function


End Class
End Namespace
