' Reads and creates the SQLite tables behind a building-standard settings store, using the shared
' `_command` object and the `_succeeded` / `_lastErrorMessage` status fields of the `Database`
' class. `ReadBLDSTD` turns each `BLDSTD` row, a name/value/type triple, into a call to
' `ApplyStructureValue` that fills a fresh `FileFormat.BLDSTDxStructure`. The two `Create`
' functions issue `CREATE TABLE IF NOT EXISTS` statements, one for the four-column `BLDSTD` table
' and one for the wide `BLDSTDLIST` table. `InsertBldstdItem` adds one `BLDSTD` row through named
' parameters. Integer results use 0 for success, the `SQLiteException` error code for SQLite
' failures and 10000 for any other exception.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "ReadBase"
    ''' <summary>
    ''' Returns 0 on success, including when the table is empty, or an error code otherwise. Either
    ''' way `rdata` has been replaced, so callers always get a new structure rather than their old
    ''' values.
    ''' </summary>
    Public Function ReadBLDSTD(ByRef rdata As FileFormat.BLDSTDxStructure) As Integer
        Dim ret As Integer = 0
        Dim SqlStr As String
        Dim reccnt As Integer
        ' These three hold their values across rows, so a NULL column in one row reuses the value
        ' from the previous row. For example, after a row with `Value` "5", a row with `Value`
        ' NULL is applied with "5".
        Dim wItemName As String = ""
        Dim wValue As String = ""
        Dim wValueType As String = ""


        rdata = New FileFormat.BLDSTDxStructure

        ' With `AutoAccess` set, the method opens and closes the connection itself. Every return
        ' path below closes it again.
        If AutoAccess Then Open()

        ' An empty or missing-count table returns 0 before any query is run, leaving `rdata` as
        ' the freshly constructed default.
        If GetRecordNumber("BLDSTD", "") < 1 Then
            If AutoAccess Then Call Close()
            Return 0
        End If

        SqlStr = "SELECT * FROM BLDSTD"

        Try


            _command.CommandText = SqlStr
            Dim R As SQLiteDataReader = _command.ExecuteReader()

            Do
                R.Read()
                If R.HasRows = False Then Exit Do
                ' Under the `CreateBldstdTable` schema, `SELECT *` yields four columns, so `i` is
                ' 3. The `Comment` column matches no case and is ignored.
                Dim i As Integer = R.FieldCount - 1

                For reccnt = 0 To i
                    If R.IsDBNull(reccnt) = False Then
                        ' Columns are matched by name, not position, so a change in the table's
                        ' column order does not affect the read.
                        Select Case R.GetName(reccnt)
                            Case "ItemName"
                                wItemName = CType(R("ItemName"), String)
                            Case "Value"
                                wValue = CType(R("Value"), String)
                            Case "ValueType"
                                wValueType = CType(R("ValueType"), String)
                        End Select
                    End If
                Next
                ' Called once per row. `ApplyStructureValue` decides from the name and type
                ' strings which member of `rdata` receives the value.
                Call ApplyStructureValue(wItemName, wValue, wValueType, rdata)

            Loop

            R.Close()

        Catch sqlEx As SQLiteException
            ' SQLite failures return the driver's error code and leave `_lastErrorMessage`
            ' unchanged. Only other exceptions record a message and return 10000.
            ret = sqlEx.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
            _succeeded = False
        End Try


        If AutoAccess Then Call Close()
        Return ret
    End Function

#End Region
#Region "Create"
    ''' <summary>
    ''' Returns False only when executing the statement throws. Because of `IF NOT EXISTS`, an
    ''' existing `BLDSTD` table is kept with its rows, and its columns are not checked.
    ''' </summary>
    Private Function CreateBldstdTable() As Boolean

        Dim SqlStr As String
        Dim ret As Boolean = True


        ' The column sizes in `TEXT(n)` are declared types only. SQLite does not enforce these
        ' lengths.
        SqlStr = "CREATE TABLE " & " IF NOT EXISTS BLDSTD( "
        SqlStr = SqlStr & "ItemName" & " TEXT(50) ,"
        SqlStr = SqlStr & "Value" & " TEXT(10) ,"
        SqlStr = SqlStr & "ValueType" & " TEXT(8) ,"
        SqlStr = SqlStr & "Comment" & " TEXT(40) )"

        'SQL文実行
        Try
            _command.CommandText = SqlStr
            ' A negative result from `ExecuteNonQuery` leads to `ClearTable("")`. Whether it does
            ' is decided by the count the driver returns for this statement.
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("")
            End If

        Catch ex As Exception
            ret = False
        End Try

        CreateBldstdTable = ret

    End Function
    ''' <summary>
    ''' Builds a single statement with one typed column per setting. Booleans, `INTEGER(n)`, `REAL`
    ''' and `TEXT(1)` columns are mixed. Like `CreateBldstdTable`, it never calls `Open` or `Close`
    ''' and relies on the connection `_command` already has.
    ''' </summary>
    Private Function CreateBldstdListTable() As Boolean

        Dim SqlStr As String
        Dim ret As Boolean = True


        SqlStr = "CREATE TABLE " & " IF NOT EXISTS BLDSTDLIST( "
        SqlStr = SqlStr & "Kutai_WallStretch" & " boolean ,"
        SqlStr = SqlStr & "Kutai_PileStretch_Girder" & " boolean ,"
        SqlStr = SqlStr & "Kutai_PileStretch_Beam" & " boolean ,"
        SqlStr = SqlStr & "Kutai_PileStretch_Slab" & " boolean ,"
        SqlStr = SqlStr & "Kutai_Diaphragm" & " boolean ,"
        SqlStr = SqlStr & "Kutai_PinAki" & " INTEGER ,"
        SqlStr = SqlStr & "Kutai_Chihanryoku" & " INTEGER(1) ,"
        SqlStr = SqlStr & "Kutai_BuzaiConnectDist" & " REAL ,"
        SqlStr = SqlStr & "Rebar_SiguHoop_Pitch" & " REAL ,"
        SqlStr = SqlStr & "Rebar_SiguHoop_Mate" & " TEXT ,"
        SqlStr = SqlStr & "Rebar_GBtmAnchor" & " INTEGER(1) ,"
        SqlStr = SqlStr & "Rebar_CTopHook" & " INTEGER(1) ,"
        '柱定着
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_MinKei" & " INTEGER(3) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_U1" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_U2" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_D1" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_D2" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_L1" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_L2" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_R1" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_R2" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_ColumnTeichaku_Cir" & " TEXT(1) ,"
        '梁定着
        SqlStr = SqlStr & "Rebar_GirderTeichaku_MinKei" & " INTEGER(3) ,"
        SqlStr = SqlStr & "Rebar_GirderTeichaku_U1" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_GirderTeichaku_U2" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_GirderTeichaku_U3" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_GirderTeichaku_D1" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_GirderTeichaku_D2" & " TEXT(1) ,"
        SqlStr = SqlStr & "Rebar_GirderTeichaku_D3" & " TEXT(1) ,"
        ' The anchorage groups end with integer columns where the other group members are
        ' single-character text columns.
        SqlStr = SqlStr & "Rebar_GirderTeichaku_Top" & " INTEGER(1) ,"
        SqlStr = SqlStr & "Rebar_GirderTeichaku_Btm" & " INTEGER(1) ,"

        SqlStr = SqlStr & "Rebar_TeichakuType" & " INTEGER(1) ,"

        SqlStr = SqlStr & "Kaburi_ListZu_Hoop" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_ListZu_StpU" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_ListZu_StpD" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_ListZu_StpLR" & " REAL ,"

        SqlStr = SqlStr & "Kaburi_Hoop" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_GStpX_U" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_GStpX_D" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_GStpX_L" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_GStpX_R" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_GStpY_U" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_GStpY_D" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_GStpY_L" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_GStpY_R" & " REAL ,"

        SqlStr = SqlStr & "Kaburi_FGStpX_U" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_FGStpX_D" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_FGStpX_L" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_FGStpX_R" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_FGStpY_U" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_FGStpY_D" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_FGStpY_L" & " REAL ,"
        SqlStr = SqlStr & "Kaburi_FGStpY_R" & " REAL ,"

        SqlStr = SqlStr & "ColumnFukasi_Hokyo_Atu1" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_Atu2" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_Kei1" & " INTEGER(3) ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_Pitch1" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_Kei2" & " INTEGER(3) ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_Pitch2" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_Kei3" & " INTEGER(3) ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_Pitch3" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_TeiType" & " INTEGER(1) ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_TeiD" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hokyo_TeiMM" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hoop_KeiFlag" & " INTEGER(1) ,"
        SqlStr = SqlStr & "ColumnFukasi_Hoop_Kei" & " INTEGER(3) ,"
        SqlStr = SqlStr & "ColumnFukasi_Hoop_PitchFlag" & " INTEGER(1) ,"
        SqlStr = SqlStr & "ColumnFukasi_Hoop_Pitch" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hoop_TeiType" & " INTEGER(1) ,"
        SqlStr = SqlStr & "ColumnFukasi_Hoop_TeiD" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hoop_TeiMM" & " REAL ,"
        SqlStr = SqlStr & "ColumnFukasi_Hoop_Kaburi" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_Atu1" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_Atu2" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_Kei1" & " INTEGER(3) ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_Pitch1" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_Kei2" & " INTEGER(3) ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_Pitch2" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_Kei3" & " INTEGER(3) ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_Pitch3" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_TeiType" & " INTEGER(1) ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_TeiD" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Hokyo_TeiMM" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Stp_KeiFlag" & " INTEGER(1) ,"
        SqlStr = SqlStr & "GirderFukasi_Stp_Kei" & " INTEGER(3) ,"
        SqlStr = SqlStr & "GirderFukasi_Stp_PitchFlag" & " INTEGER(1) ,"
        SqlStr = SqlStr & "GirderFukasi_Stp_Pitch" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Stp_TeiType" & " INTEGER(1) ,"
        SqlStr = SqlStr & "GirderFukasi_Stp_TeiD" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Stp_TeiMM" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Stp_Kaburi" & " REAL ,"
        SqlStr = SqlStr & "GirderFukasi_Hara_KeiFlag" & " INTEGER(1) ,"
        SqlStr = SqlStr & "GirderFukasi_Hara_Kei" & " INTEGER(3) ,"

        SqlStr = SqlStr & "BarJoint_Kei1" & " INTEGER(3) ,"
        SqlStr = SqlStr & "BarJoint_Kei2" & " INTEGER(3) ,"

        SqlStr = SqlStr & "GBtmAnc_Top" & " INTEGER(1) ,"

        SqlStr = SqlStr & "GBtmAnc_Btm" & " INTEGER(1) ,"

        ' The last column closes the parenthesis instead of adding a comma. A new column added
        ' after it must move the `)` to the new last entry.
        SqlStr = SqlStr & "PlateNutUse" & " INTEGER(1) )"

        'SQL文実行
        Try
            _command.CommandText = SqlStr
            If _command.ExecuteNonQuery() < 0 Then
                ClearTable("")
            End If

        Catch ex As Exception
            ret = False
        End Try

        CreateBldstdListTable = ret

    End Function

#End Region

    ''' <summary>
    ''' Returns 0 when at least one row is inserted, 8 when none is, the `SQLiteException` error
    ''' code, or 10000 with `_lastErrorMessage` set. It does not open the connection itself.
    ''' </summary>
    Private Function InsertBldstdItem(ItemName As String, Value As String, ValueType As String, Comment As String) As Integer

        Dim ret As Integer = 0
        Dim SqlStr As String


        SqlStr = "INSERT INTO BLDSTD("
        SqlStr = SqlStr & "ItemName,"
        SqlStr = SqlStr & "Value,"
        SqlStr = SqlStr & "ValueType,"
        SqlStr = SqlStr & "Comment)"

        ' Values go in as named parameters, not concatenated text, so quotes or other SQL
        ' characters in `ItemName` or `Comment` are stored as data.
        SqlStr = SqlStr & " VALUES (  "

        SqlStr = SqlStr & "@ItemName,"
        SqlStr = SqlStr & "@Value,"
        SqlStr = SqlStr & "@ValueType,"
        SqlStr = SqlStr & "@Comment)"

        'SQL文実行
        Try
            ' Parameters are added to the shared `_command` before its `CommandText` is set.
            ' Binding only happens at execution, so this order is harmless.
            _command.Parameters.Add("@ItemName", DbType.String).Value = ItemName
            _command.Parameters.Add("@Value", DbType.String).Value = Value
            _command.Parameters.Add("@ValueType", DbType.String).Value = ValueType
            _command.Parameters.Add("@Comment", DbType.String).Value = Comment

            _command.CommandText = SqlStr

            ' `ExecuteNonQuery` returns the number of inserted rows. For example, 1 is mapped to 0
            ' (success) and 0 is mapped to code 8.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then
                ret = 0
            Else
                _succeeded = False
                ret = 8 '0件更新
            End If

        Catch sqlEx As SQLiteException
            ret = sqlEx.ErrorCode
            _succeeded = False
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
            _succeeded = False
        End Try

        InsertBldstdItem = ret

    End Function

End Class
End Namespace
