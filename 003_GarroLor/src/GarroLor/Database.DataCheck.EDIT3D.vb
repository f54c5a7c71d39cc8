' Creates and uses three SQLite settings tables (VIEW3D, DataCheck and EDIT3D) through the shared
' _command, moving data between them and FileFormat structures. Each Write method opens the
' connection when AutoAccess is set, creates its table, appends one parameterised row, turns the
' outcome into a result code and closes again. Each Read method resets the caller's structure,
' counts rows, then walks every row, copying non-null columns by name. Results are 0 for success,
' the SQLite error code, or 10000 for other failures; any nonzero result clears _succeeded. Option
' Strict Off lets Integer results be tested as Booleans and Object column values be assigned to
' typed fields.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    '3D用
    Private Function CreateView3DTable() As Boolean
        ' Returns True unless the statement throws, so the result reports only whether an
        ' exception occurred.
        CreateView3DTable = True

        Dim SQL As String

        ' SQLite ignores the sizes in INTEGER(3) or TEXT(256) and uses the type names only for
        ' affinity, so these lengths do not limit what is stored.
        SQL = "CREATE TABLE " & _
                " IF NOT EXISTS VIEW3D( "
        SQL = SQL & "ViewApp INTEGER(1) ,"
        SQL = SQL & "ViewArea INTEGER(1) ,"
        SQL = SQL & "ViewXs INTEGER(3) ,"
        SQL = SQL & "ViewXe INTEGER(3) ,"
        SQL = SQL & "ViewYs INTEGER(3) ,"
        SQL = SQL & "ViewYe INTEGER(3) ,"
        SQL = SQL & "ViewZs INTEGER(3) ,"
        SQL = SQL & "ViewZe INTEGER(3) ,"
        ' A column declared as Boolean gets NUMERIC affinity in SQLite.
        SQL = SQL & "DrawFlagTori Boolean ,"
        SQL = SQL & "DrawFlagRC Boolean ,"
        SQL = SQL & "DrawFlagS Boolean ,"
        SQL = SQL & "DrawFlagTekkin Boolean ,"
        SQL = SQL & "DrawFlagPlateBolt Boolean ,"
        SQL = SQL & "SegFlagRC Boolean ,"
        SQL = SQL & "SegFlagS Boolean ,"
        SQL = SQL & "SegFlagTekkin Boolean ,"
        SQL = SQL & "DrawFlagSinTekkin Boolean ,"
        SQL = SQL & "UseFlagMechRebar Boolean ,"
        SQL = SQL & "DrawFlagMechRebar Boolean ,"
        SQL = SQL & "SegFlagPlateBolt Boolean ,"
        SQL = SQL & "TransparentRC REAL ,"
        SQL = SQL & "TransparentWall REAL ,"
        SQL = SQL & "TransparentSlab REAL ,"
        SQL = SQL & "RateKui REAL ,"
        SQL = SQL & "RateTekkin REAL ,"
        SQL = SQL & "XvlApp TEXT(256) ,"
        SQL = SQL & "XvlCircleDiv INTEGER(4) ,"
        SQL = SQL & "FileNameVRML TEXT(256) ,"
        SQL = SQL & "FileNameXVL TEXT(256) ,"
        SQL = SQL & "FileNameSCviewer TEXT(256) ,"
        SQL = SQL & "FileName3DDXF TEXT(256) )"

        ' Because of IF NOT EXISTS, a repeat call leaves an existing table and its rows unchanged.
        Try
            ' SQL作成 (ADD SQL文の設定)
            _command.CommandText = SQL
            '追加クエリの実行
            If _command.ExecuteNonQuery() < 0 Then
                ' ClearTable is reached only when ExecuteNonQuery reports a negative count.
                Me.ClearTable("VIEW3D")
            End If

        Catch ex As Exception
            ' The exception is swallowed, so the caller sees only False and neither _succeeded nor
            ' _lastErrorMessage is touched.
            CreateView3DTable = False

        End Try

    End Function

    ''' <summary>
    ''' DataCheckレコードへ書き込み (更新はなし常に追加)
    ''' </summary>
    ''' <param name="DataCheckData">入力待ちの作成データの構造体</param>
    Public Function WriteDataCheck(ByVal DataCheckData As FileFormat.DataCheckxStructure) As Integer
        ' 0 means success; a nonzero value is either a SQLite error code or 10000 for any other
        ' exception.
        WriteDataCheck = 0
        '自動オープン時
        If AutoAccess Then Open()

        'テーブル生成
        CreateDataCheckTable()

        'データが無
        If DataCheckData Is Nothing Then
            ' When the input is Nothing, the table has still been created. The method returns 0
            ' without inserting and without changing _succeeded, closing first so Open and Close
            ' stay paired.
            If AutoAccess Then Close()
            Return WriteDataCheck
        End If

        Dim SQL As String

        ' Each call appends a row and earlier rows remain. ReadDataCheck later merges all of them
        ' into one structure.
        SQL = "INSERT INTO DataCheck("
        SQL = SQL & "CheckExport,"
        SQL = SQL & "Check3D,"
        SQL = SQL & "CheckDraw,"
        SQL = SQL & "CheckEstm)"
        SQL = SQL & " VALUES (  "
        SQL = SQL & "@CheckExport,"
        SQL = SQL & "@Check3D,"
        SQL = SQL & "@CheckDraw,"
        SQL = SQL & "@CheckEstm)"
        ' Parameters are cleared first because _command is shared, and a previous call's
        ' parameters would otherwise stay attached. Every value is bound as Int16.
        Try
            'Sqlシェル
            _command.Parameters.Clear()

            'パラメータ
            _command.Parameters.Add("@CheckExport", DbType.Int16).Value = DataCheckData.CheckExport
            _command.Parameters.Add("@Check3D", DbType.Int16).Value = DataCheckData.Check3D
            _command.Parameters.Add("@CheckDraw", DbType.Int16).Value = DataCheckData.CheckDraw
            _command.Parameters.Add("@CheckEstm", DbType.Int16).Value = DataCheckData.CheckEstm

            ' 追加SQL作成 
            _command.CommandText = SQL

            '追加クエリの実行
            WriteDataCheck = _command.ExecuteNonQuery()

            ' A positive row count (normally 1) becomes 0, so a successful insert reports 0. A
            ' zero or negative count passes through unchanged.
            If WriteDataCheck > 0 Then 'EXECUTE=1 AFFECTED=0
                WriteDataCheck = 0
            End If

        Catch ex As System.Data.SQLite.SQLiteException
            ' The SQLite error code is returned as is, and _lastErrorMessage is set only for
            ' non-SQLite exceptions.
            WriteDataCheck = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message()
            WriteDataCheck = 10000

        End Try

        ' With Option Strict Off, any nonzero result, negative ones included, counts as True and
        ' clears _succeeded. Success never sets it back to True.
        If WriteDataCheck Then _succeeded = False

        '自動クローズ時
        If AutoAccess Then Close()

    End Function

    ''' <summary>
    ''' DataCheckレコードから読み込み (複数回は不可)
    ''' </summary>
    ''' <param name="DataCheckData">読込みデータの構造体</param>
    Public Function ReadDataCheck(ByRef DataCheckData As FileFormat.DataCheckxStructure) As Integer
        Dim SQL As String
        Dim Dr As SQLiteDataReader = Nothing
        Dim s As Integer
        ReadDataCheck = 0

        ' The ByRef argument is replaced before anything else, so the caller gets a fresh default
        ' structure even on an early return or a failure.
        DataCheckData = New FileFormat.DataCheckxStructure
        '自動オープン時
        If AutoAccess Then Open()

        'レコード数確認(初期化のため)
        s = Me.GetRecordNumber("DataCheck", "")
        ' A count below 1 returns 0 with the default structure; an empty table is not treated as
        ' an error.
        If s < 1 Then
            If AutoAccess Then Close()
            Return ReadDataCheck
        End If

        'SQL文作成
        SQL = "SELECT * FROM DataCheck"
        Try
            _command.CommandText = SQL
            '読込みクエリーの実行
            Dr = _command.ExecuteReader()

            ' s counts rows actually read. It starts at 1 and gains 1 per row, so two rows leave s
            ' at 3, and it stays 1 only if the first pass finds nothing.
            s = 1
            Do
                ' The Boolean from Read is ignored. The loop ends only when HasRows reports false
                ' or an exception is thrown.
                Dr.Read()
                If Dr.HasRows Then
                    For s2 As Integer = 0 To Dr.FieldCount - 1
                        ' NULL columns are skipped, so a field keeps its value from an earlier row
                        ' or its default. Later rows overwrite: rows (1,0,…) then (2,NULL,…) give
                        ' CheckExport 2 and Check3D 0.
                        If Not Dr.IsDBNull(s2) Then
                            Select Case Dr.GetName(s2)
                                Case "CheckExport"
                                    ' Dr(...) returns Object, which is converted implicitly to the
                                    ' field's type. A failed conversion lands in the general Catch
                                    ' and yields 10000.
                                    DataCheckData.CheckExport = Dr("CheckExport")
                                Case "Check3D"
                                    DataCheckData.Check3D = Dr("Check3D")
                                Case "CheckDraw"
                                    DataCheckData.CheckDraw = Dr("CheckDraw")
                                Case "CheckEstm"
                                    DataCheckData.CheckEstm = Dr("CheckEstm")
                            End Select
                        End If
                    Next s2
                Else
                    Exit Do
                End If
                s = s + 1
            Loop

            ' The count said rows exist, but none were read, so this case reports 10000.
            If s < 2 Then
                ReadDataCheck = 10000
            End If
            Dr.Close()
        Catch ex As System.Data.SQLite.SQLiteException
            ReadDataCheck = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message()
            ReadDataCheck = 10000

        Finally
            ' Closes the reader when an exception skipped the Close above, so no reader is left
            ' open before the connection is closed.
            If Dr IsNot Nothing AndAlso Not Dr.IsClosed Then Dr.Close()
        End Try

        If ReadDataCheck Then _succeeded = False

        '自動クローズ時
        If AutoAccess Then Close()

    End Function

    'DataCheckテーブル作成
    Private Function CreateDataCheckTable() As Boolean
        ' Runs at the start of every WriteDataCheck, which ignores its Boolean result.
        CreateDataCheckTable = True

        Dim SQL As String

        SQL = "CREATE TABLE " & _
                " IF NOT EXISTS DataCheck( "
        SQL = SQL & "CheckExport INTEGER(1) ,"
        SQL = SQL & "Check3D INTEGER(1) ,"
        SQL = SQL & "CheckDraw INTEGER(1) ,"
        SQL = SQL & "CheckEstm INTEGER(1) )"

        Try
            ' SQL作成 (ADD SQL文の設定)
            _command.CommandText = SQL
            '追加クエリの実行
            If _command.ExecuteNonQuery() < 0 Then
                ' A negative count clears DataCheck. CreateEdit3DTable uses the opposite test and
                ' clears EDIT3D on a count of zero or more.
                Me.ClearTable("DataCheck")
            End If

        Catch ex As Exception
            CreateDataCheckTable = False

        End Try

    End Function

    ''' <summary>
    ''' EDIT3Dテーブルへ書き込み (更新はなし常に追加)
    ''' </summary>
    ''' <param name="EDIT3Ddata">入力待ちの作成データの構造体</param>
    Public Function WriteEDIT3D(ByVal EDIT3Ddata As FileFormat.EDIT3DxStructure) As Integer
        ' Follows the same result-code convention as WriteDataCheck.
        WriteEDIT3D = 0
        '自動オープン時
        If AutoAccess Then Open()

        'テーブル生成
        CreateEdit3DTable()

        'データが無
        If EDIT3Ddata Is Nothing Then
            If AutoAccess Then Close()
            Return WriteEDIT3D
        End If

        Dim SQL As String

        ' The column list and the VALUES list must keep the same 18 names in the same order. Each
        ' @ name must match a parameter added below.
        SQL = "INSERT INTO EDIT3D("
        SQL = SQL & "ViewArea,"
        SQL = SQL & "ViewXs,"
        SQL = SQL & "ViewXe,"
        SQL = SQL & "ViewYs,"
        SQL = SQL & "ViewYe,"
        SQL = SQL & "ViewZs,"
        SQL = SQL & "ViewZe,"
        SQL = SQL & "TransparentRC,"
        SQL = SQL & "TransparentWall,"
        SQL = SQL & "TransparentSlab,"
        SQL = SQL & "RebarFlag,"
        SQL = SQL & "RebarViewArea,"
        SQL = SQL & "RebarViewXs,"
        SQL = SQL & "RebarViewXe,"
        SQL = SQL & "RebarViewYs,"
        SQL = SQL & "RebarViewYe,"
        SQL = SQL & "RebarViewZs,"
        SQL = SQL & "RebarViewZe)"
        SQL = SQL & " VALUES (  "
        SQL = SQL & "@ViewArea,"
        SQL = SQL & "@ViewXs,"
        SQL = SQL & "@ViewXe,"
        SQL = SQL & "@ViewYs,"
        SQL = SQL & "@ViewYe,"
        SQL = SQL & "@ViewZs,"
        SQL = SQL & "@ViewZe,"
        SQL = SQL & "@TransparentRC,"
        SQL = SQL & "@TransparentWall,"
        SQL = SQL & "@TransparentSlab,"
        SQL = SQL & "@RebarFlag,"
        SQL = SQL & "@RebarViewArea,"
        SQL = SQL & "@RebarViewXs,"
        SQL = SQL & "@RebarViewXe,"
        SQL = SQL & "@RebarViewYs,"
        SQL = SQL & "@RebarViewYe,"
        SQL = SQL & "@RebarViewZs,"
        SQL = SQL & "@RebarViewZe)"
        Try
            'Sqlシェル
            _command.Parameters.Clear()

            'パラメータ
            _command.Parameters.Add("@ViewArea", DbType.Int16).Value = EDIT3Ddata.ViewArea
            _command.Parameters.Add("@ViewXs", DbType.Int16).Value = EDIT3Ddata.ViewXs
            _command.Parameters.Add("@ViewXe", DbType.Int16).Value = EDIT3Ddata.ViewXe
            _command.Parameters.Add("@ViewYs", DbType.Int16).Value = EDIT3Ddata.ViewYs
            _command.Parameters.Add("@ViewYe", DbType.Int16).Value = EDIT3Ddata.ViewYe
            _command.Parameters.Add("@ViewZs", DbType.Int16).Value = EDIT3Ddata.ViewZs
            _command.Parameters.Add("@ViewZe", DbType.Int16).Value = EDIT3Ddata.ViewZe
            ' The transparency values are bound as Int16, matching the INTEGER(3) columns of
            ' EDIT3D, whereas VIEW3D declares its transparency columns REAL.
            _command.Parameters.Add("@TransparentRC", DbType.Int16).Value = EDIT3Ddata.TransparentRC
            _command.Parameters.Add("@TransparentWall", DbType.Int16).Value = EDIT3Ddata.TransparentWall
            _command.Parameters.Add("@TransparentSlab", DbType.Int16).Value = EDIT3Ddata.TransparentSlab
            ' The Rebar columns are added to older tables by CreateEdit3DTable, which WriteEDIT3D
            ' calls before this insert.
            _command.Parameters.Add("@RebarFlag", DbType.Int16).Value = EDIT3Ddata.RebarFlag
            _command.Parameters.Add("@RebarViewArea", DbType.Int16).Value = EDIT3Ddata.RebarViewArea
            _command.Parameters.Add("@RebarViewXs", DbType.Int16).Value = EDIT3Ddata.RebarViewXs
            _command.Parameters.Add("@RebarViewXe", DbType.Int16).Value = EDIT3Ddata.RebarViewXe
            _command.Parameters.Add("@RebarViewYs", DbType.Int16).Value = EDIT3Ddata.RebarViewYs
            _command.Parameters.Add("@RebarViewYe", DbType.Int16).Value = EDIT3Ddata.RebarViewYe
            _command.Parameters.Add("@RebarViewZs", DbType.Int16).Value = EDIT3Ddata.RebarViewZs
            _command.Parameters.Add("@RebarViewZe", DbType.Int16).Value = EDIT3Ddata.RebarViewZe
            ' 追加SQL作成 
            _command.CommandText = SQL

            '追加クエリの実行
            WriteEDIT3D = _command.ExecuteNonQuery()

            ' As in WriteDataCheck, a positive affected count is reported as 0.
            If WriteEDIT3D > 0 Then 'EXECUTE=1 AFFECTED=0
                WriteEDIT3D = 0
            End If

        Catch ex As System.Data.SQLite.SQLiteException
            WriteEDIT3D = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message()
            WriteEDIT3D = 10000

        End Try

        ' A nonzero result clears _succeeded through the implicit Integer-to-Boolean test.
        If WriteEDIT3D Then _succeeded = False

        '自動クローズ時
        If AutoAccess Then Close()

    End Function

    ''' <summary>
    ''' EDIT3Dテーブルから読み込み(複数回読み込み不可)
    ''' </summary>
    ''' <param name="EDIT3Ddata">読込みデータの構造体</param>
    Public Function ReadEDIT3D(ByRef EDIT3Ddata As FileFormat.EDIT3DxStructure) As Integer
        Dim SQL As String
        Dim Dr As SQLiteDataReader = Nothing
        Dim s, s2 As Integer
        ReadEDIT3D = 0

        '自動オープン時
        If AutoAccess Then Open()

        ' Replaced after Open but before the count check, so early returns still hand back default
        ' values.
        EDIT3Ddata = New FileFormat.EDIT3DxStructure

        'レコード数確認(初期化のため)
        s = Me.GetRecordNumber("EDIT3D", "")
        If s < 1 Then
            If AutoAccess Then Close()
            Return ReadEDIT3D
        End If

        'SQL文作成
        SQL = "SELECT * FROM EDIT3D"
        Try
            _command.CommandText = SQL
            '読込みクエリーの実行
            Dr = _command.ExecuteReader()

            s = 1
            Do
                Dr.Read()
                If Dr.HasRows Then
                    For s2 = 0 To Dr.FieldCount - 1
                        ' Columns are matched by name. A column missing from an older file never
                        ' matches, so its field keeps its default, and unknown columns are
                        ' ignored.
                        If Not Dr.IsDBNull(s2) Then 'NULLは読み込まない
                            Select Case Dr.GetName(s2)
                                Case "ViewArea"
                                    EDIT3Ddata.ViewArea = Dr("ViewArea")
                                Case "ViewXs"
                                    EDIT3Ddata.ViewXs = Dr("ViewXs")
                                Case "ViewXe"
                                    EDIT3Ddata.ViewXe = Dr("ViewXe")
                                Case "ViewYs"
                                    EDIT3Ddata.ViewYs = Dr("ViewYs")
                                Case "ViewYe"
                                    EDIT3Ddata.ViewYe = Dr("ViewYe")
                                Case "ViewZs"
                                    EDIT3Ddata.ViewZs = Dr("ViewZs")
                                Case "ViewZe"
                                    EDIT3Ddata.ViewZe = Dr("ViewZe")
                                Case "TransparentRC"
                                    EDIT3Ddata.TransparentRC = Dr("TransparentRC")
                                Case "TransparentWall"
                                    EDIT3Ddata.TransparentWall = Dr("TransparentWall")
                                Case "TransparentSlab"
                                    EDIT3Ddata.TransparentSlab = Dr("TransparentSlab")
                                Case "RebarFlag"
                                    EDIT3Ddata.RebarFlag = Dr("RebarFlag")
                                Case "RebarViewArea"
                                    EDIT3Ddata.RebarViewArea = Dr("RebarViewArea")
                                Case "RebarViewXs"
                                    EDIT3Ddata.RebarViewXs = Dr("RebarViewXs")
                                Case "RebarViewXe"
                                    EDIT3Ddata.RebarViewXe = Dr("RebarViewXe")
                                Case "RebarViewYs"
                                    EDIT3Ddata.RebarViewYs = Dr("RebarViewYs")
                                Case "RebarViewYe"
                                    EDIT3Ddata.RebarViewYe = Dr("RebarViewYe")
                                Case "RebarViewZs"
                                    EDIT3Ddata.RebarViewZs = Dr("RebarViewZs")
                                Case "RebarViewZe"
                                    EDIT3Ddata.RebarViewZe = Dr("RebarViewZe")
                            End Select
                        End If
                    Next s2
                Else
                    Exit Do
                End If
                s = s + 1
            Loop

            ' s still 1 means no row was processed although the count was at least 1, which is
            ' reported as 10000.
            If s < 2 Then
                ReadEDIT3D = 10000
            End If
            Dr.Close()

        Catch ex As System.Data.SQLite.SQLiteException
            ReadEDIT3D = ex.ErrorCode

        Catch ex As Exception
            _lastErrorMessage = ex.Message()
            ReadEDIT3D = 10000

        Finally
            If Dr IsNot Nothing AndAlso Not Dr.IsClosed Then Dr.Close()
        End Try

        If ReadEDIT3D Then _succeeded = False

        '自動クローズ時
        If AutoAccess Then Close()

    End Function

    'EDIT3Dテーブル作成 
    Private Function CreateEdit3DTable() As Boolean
        ' Runs at the start of every WriteEDIT3D, so its ClearTable step happens before each
        ' insert.
        CreateEdit3DTable = True

        Dim SQL As String

        SQL = "CREATE TABLE " & _
                " IF NOT EXISTS EDIT3D( "
        SQL = SQL & "ViewArea INTEGER(1) ,"
        SQL = SQL & "ViewXs INTEGER(3) ,"
        SQL = SQL & "ViewXe INTEGER(3) ,"
        SQL = SQL & "ViewYs INTEGER(3) ,"
        SQL = SQL & "ViewYe INTEGER(3) ,"
        SQL = SQL & "ViewZs INTEGER(3) ,"
        SQL = SQL & "ViewZe INTEGER(3) ,"
        SQL = SQL & "TransparentRC INTEGER(3) ,"
        SQL = SQL & "TransparentWall INTEGER(3) ,"
        SQL = SQL & "TransparentSlab INTEGER(3) ,"
        SQL = SQL & "RebarFlag INTEGER(1) ,"            '1005 add
        SQL = SQL & "RebarViewArea INTEGER(1) ,"        '1005 add
        SQL = SQL & "RebarViewXs INTEGER(3) ,"          '1005 add
        SQL = SQL & "RebarViewXe INTEGER(3) ,"          '1005 add
        SQL = SQL & "RebarViewYs INTEGER(3) ,"          '1005 add
        SQL = SQL & "RebarViewYe INTEGER(3) ,"          '1005 add
        SQL = SQL & "RebarViewZs INTEGER(3) ,"          '1005 add
        SQL = SQL & "RebarViewZe INTEGER(3) )"          '1005 add


        Try
            ' SQL作成 (ADD SQL文の設定)
            _command.CommandText = SQL
            '追加クエリの実行
            If _command.ExecuteNonQuery() >= 0 Then
                ' IF NOT EXISTS keeps an existing table's old column set, so the Rebar columns are
                ' added to the table separately here.
                Dim TableName As String = "EDIT3D"
                ' Any exception from AddColumn is swallowed, which skips the remaining AddColumn
                ' calls, but ClearTable below still runs.
                Try  '1005 add
                    'カラム追加 複数回追加 1005 add
                    'カラム追加( テーブル名, コラム名, タイプ ) 
                    AddColumn(TableName, "RebarFlag", "INTEGER(1)")
                    AddColumn(TableName, "RebarViewArea", "INTEGER(1)")
                    AddColumn(TableName, "RebarViewXs", "INTEGER(3)")
                    AddColumn(TableName, "RebarViewXe", "INTEGER(3)")
                    AddColumn(TableName, "RebarViewYs", "INTEGER(3)")
                    AddColumn(TableName, "RebarViewYe", "INTEGER(3)")
                    AddColumn(TableName, "RebarViewZs", "INTEGER(3)")
                    AddColumn(TableName, "RebarViewZe", "INTEGER(3)")

                Catch ex2 As Exception 'ver2 upd
                End Try '1005 add
                ' Reached whenever the CREATE statement reports a count of zero or more, including
                ' when the table already existed.
                Me.ClearTable(TableName)
            End If

        Catch ex As Exception
            ' Only exceptions from the CREATE statement or from ClearTable reach here; WriteEDIT3D
            ' does not check this result.
            CreateEdit3DTable = False

        End Try

    End Function

End Class
End Namespace
