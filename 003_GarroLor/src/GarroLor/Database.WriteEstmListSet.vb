' Creates the estimate-settings tables in SQLite and inserts one estimate-list settings row into
' the EstmListSet table. CreateEstmTable builds a CREATE TABLE IF NOT EXISTS statement under one
' of two table names and reports success as a Boolean. WriteEstmListSet opens the connection when
' AutoAccess is set and ensures its table exists. It then binds each field of the passed structure
' as a named parameter on the shared _command and runs a single INSERT. Failures are recorded in
' _succeeded and _lastErrorMessage, the connection is closed again under AutoAccess, and
' UpdateJobInfo runs only after an insert that returned 0.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "EstmSet"
    ''' <summary>
    ''' Both names get the identical column layout; only the table name changes. The result is False
    ''' only when building or executing the statement throws.
    ''' </summary>
    Private Function CreateEstmTable(ByVal bJobTable As Boolean) As Boolean
        Dim sql As String
        Dim bflg As Boolean
        Dim sTblName As String

        ' Example: bJobTable = True creates "TblEstmSet", and False creates "EstmSet". The chosen
        ' name is also what ClearTable receives below.
        If bJobTable = True Then
            sTblName = "TblEstmSet"
        Else
            sTblName = "EstmSet"
        End If

        bflg = True

        'SQL文の作成 
        sql = "CREATE TABLE  If Not EXISTS " & sTblName & "( "
        ' Most columns come in pairs: an Integer(1) flag followed by a REAL area or volume. SQLite
        ' applies type affinity and does not enforce the (1) or (3) sizes, so those sizes do not
        ' limit stored values.
        sql += "Conc_Hasi_HariDuplicateFlag Integer(1) ,"
        sql += "Conc_Hasi_HariDuplicateArea REAL ,"

        sql += "Conc_Hasi_KabeDuplicateFlag Integer(1) ,"
        sql += "Conc_Hasi_KabeDuplicateArea REAL ,"

        sql += "Conc_Hari_KabeDuplicateFlag Integer(1) ,"
        sql += "Conc_Hari_KabeDuplicateArea REAL ,"

        sql += "Conc_Hari_SlabDuplicateFlag Integer(1) ,"
        sql += "Conc_Hari_SlabDuplicateArea REAL ,"

        sql += "Conc_KabeFormwork_OpenFlag Integer(1) ,"
        sql += "Conc_KabeFormwork_OpenArea REAL ,"

        sql += "Conc_KabeVolume_OpenFlag Integer(1) ,"
        sql += "Conc_KabeVolume_OpenVolume REAL ,"

        sql += "Rebar_Teishaku_KEI TEXT(3) ,"
        sql += "Rebar_Teishaku_Length1 REAL ,"
        sql += "Rebar_Teishaku_Length2 REAL ,"

        sql += "Rebar_HoopStpType Integer(1) ,"

        ' The Default, GGG and FGG groups each have eight columns. The BBB and FBB groups further
        ' down have only five, without OneNum, LengLength and LengNum, so code reading these
        ' columns must not assume the groups match.
        sql += "Rebar_Tugite_Default_OneNum REAL ,"
        sql += "Rebar_Tugite_Default_LengLength REAL ,"
        sql += "Rebar_Tugite_Default_LengNum REAL ,"
        sql += "Rebar_Tugite_Default_FutoKEI TEXT(3) ,"
        sql += "Rebar_Tugite_Default_FutoLength REAL ,"
        sql += "Rebar_Tugite_Default_FutoNum REAL ,"
        sql += "Rebar_Tugite_Default_HosoLength REAL ,"
        sql += "Rebar_Tugite_Default_HosoNum REAL ,"

        sql += "Rebar_Tugite_GGG_OneNum REAL ,"
        sql += "Rebar_Tugite_GGG_LengLength REAL ,"
        sql += "Rebar_Tugite_GGG_LengNum REAL ,"
        sql += "Rebar_Tugite_GGG_FutoKEI TEXT(3) ,"
        sql += "Rebar_Tugite_GGG_FutoLength REAL ,"
        sql += "Rebar_Tugite_GGG_FutoNum REAL ,"
        sql += "Rebar_Tugite_GGG_HosoLength REAL ,"
        sql += "Rebar_Tugite_GGG_HosoNum REAL ,"

        sql += "Rebar_Tugite_FGG_OneNum REAL ,"
        sql += "Rebar_Tugite_FGG_LengLength REAL ,"
        sql += "Rebar_Tugite_FGG_LengNum REAL ,"
        sql += "Rebar_Tugite_FGG_FutoKEI TEXT(3) ,"
        sql += "Rebar_Tugite_FGG_FutoLength REAL ,"
        sql += "Rebar_Tugite_FGG_FutoNum REAL ,"
        sql += "Rebar_Tugite_FGG_HosoLength REAL ,"
        sql += "Rebar_Tugite_FGG_HosoNum REAL ,"

        sql += "Rebar_Tugite_BBB_FutoKEI TEXT(3) ,"
        sql += "Rebar_Tugite_BBB_FutoLength REAL ,"
        sql += "Rebar_Tugite_BBB_FutoNum REAL ,"
        sql += "Rebar_Tugite_BBB_HosoLength REAL ,"
        sql += "Rebar_Tugite_BBB_HosoNum REAL ,"

        sql += "Rebar_Tugite_FBB_FutoKEI TEXT(3) ,"
        sql += "Rebar_Tugite_FBB_FutoLength REAL ,"
        sql += "Rebar_Tugite_FBB_FutoNum REAL ,"
        sql += "Rebar_Tugite_FBB_HosoLength REAL ,"
        sql += "Rebar_Tugite_FBB_HosoNum REAL ,"

        sql += " Steel_HariOsae Integer(1) ,"
        sql += " Steel_KobariOsae Integer(1) ,"

        ' The last column closes the parenthesis with no trailing comma, because a trailing comma
        ' before ")" is a syntax error in SQLite. Any column added after it must move the ")" with
        ' it.
        sql += " Rebar_CapUseType Integer(1) )"

        Try
            _command.CommandText = sql
            ' ClearTable runs only when the call reports a negative count. A result of zero or
            ' more leaves any existing rows in place.
            If _command.ExecuteNonQuery() < 0 Then
                Call ClearTable(sTblName)
            End If
        Catch ex As Exception
            ' Every exception becomes False and its message is discarded; neither _succeeded nor
            ' _lastErrorMessage is touched here.
            bflg = False
        End Try

        Return bflg
    End Function

    ''' <summary>
    ''' The result is 0 on success, 10000 when no row was inserted or a non-SQLite exception
    ''' occurred, and the SQLite error code when an SQLiteException is raised. A Nothing argument
    ''' also returns 0.
    ''' </summary>
    Public Function WriteEstmListSet(ByVal EstmListSet As FileFormat.EstmListSetxStructure) As Integer
        Dim iRet As Integer
        Dim sql As String
        Dim sTblName As String
        iRet = 0

        sTblName = "EstmListSet"
        'オープン
        If AutoAccess = True Then
            ' Without AutoAccess the caller must have opened the connection before calling,
            ' because _command is used directly.
            Open()
        End If
        ' Table creation runs before the Nothing check, so even an empty call leaves the table in
        ' place. Its return value is not checked, so a failure here shows up only as an insert
        ' error.
        CreateEstmListSetTable()

        ' A Nothing argument returns 0, the same value as a successful insert, but exits before
        ' UpdateJobInfo. A caller cannot tell the two cases apart from the return value.
        If EstmListSet Is Nothing Then
            If AutoAccess Then
                Close()
            End If
            WriteEstmListSet = iRet
            Exit Function
        End If

        'SQL文の作成 
        sql = "INSERT INTO " & sTblName & "("
        'Flag
        sql += "FirstFlag,"
        ' The column list and the VALUES list below must name the same 47 columns in the same
        ' order. Each @name is bound by name, so the order of the Parameters.Add calls does not
        ' matter.
        sql += "Title,"
        sql += "KozoKind,"
        sql += "KozoType,"
        sql += "Kaisu,"
        sql += "AvrHeight,"
        sql += "BuildArea,"
        sql += "FloorArea,"
        sql += "FoundArea,"
        sql += "UnderArea,"
        sql += "GroundArea,"
        sql += "SpanName,"
        sql += "FoundType,"
        sql += "FoundDepth,"
        sql += "KUIType,"
        sql += "HirituTableType,"
        sql += "SheetOnOff1,"
        sql += "SheetOnOff2,"
        sql += "SheetOnOff3,"
        sql += "SheetOnOff4,"
        sql += "SheetOnOff5,"
        sql += "SheetOnOff6,"
        sql += "SheetOnOff7,"
        sql += "SheetOnOff8,"
        sql += "SheetOnOff9,"
        sql += "SheetOnOff10,"
        sql += "SheetOnOff11,"
        sql += "SheetOnOff12,"
        sql += "SheetOnOff13,"
        sql += "SheetOnOff14,"
        sql += "SheetOnOff15,"
        sql += "SheetOnOff16,"
        ' The Conc, Rebar and Steel sheet flags continue straight after SheetOnOff16, and each is
        ' bound as Int16 below.
        sql += "SheetOnOffConc1,"
        sql += "SheetOnOffConc2,"
        sql += "SheetOnOffConc3,"
        sql += "SheetOnOffRebar1,"
        sql += "SheetOnOffRebar2,"
        sql += "SheetOnOffRebar3,"
        sql += "SheetOnOffSteel1,"
        sql += "SheetOnOffSteel2,"
        sql += "SheetOnOffSteel3,"
        sql += "SheetOnOffSteel4,"
        sql += "SheetOnOffSteel5,"
        sql += "SheetOnOffSteel6,"
        sql += "SheetOnOffSteel7,"
        sql += "SheetOnOffSteel8,"
        sql += "SheetOnOffSteel9)"
        sql += " VALUES (  "
        ' Each placeholder here must have a matching Parameters.Add with the exact same name; an
        ' unbound placeholder is sent as NULL by SQLite.
        sql += "@FirstFlag,"
        sql += "@Title,"
        sql += "@KozoKind,"
        sql += "@KozoType,"
        sql += "@Kaisu,"
        sql += "@AvrHeight,"
        sql += "@BuildArea,"
        sql += "@FloorArea,"
        sql += "@FoundArea,"
        sql += "@UnderArea,"
        sql += "@GroundArea,"
        sql += "@SpanName,"
        sql += "@FoundType,"
        sql += "@FoundDepth,"
        sql += "@KUIType,"
        sql += "@HirituTableType,"
        sql += "@SheetOnOff1,"
        sql += "@SheetOnOff2,"
        sql += "@SheetOnOff3,"
        sql += "@SheetOnOff4,"
        sql += "@SheetOnOff5,"
        sql += "@SheetOnOff6,"
        sql += "@SheetOnOff7,"
        sql += "@SheetOnOff8,"
        sql += "@SheetOnOff9,"
        sql += "@SheetOnOff10,"
        sql += "@SheetOnOff11,"
        sql += "@SheetOnOff12,"
        sql += "@SheetOnOff13,"
        sql += "@SheetOnOff14,"
        sql += "@SheetOnOff15,"
        sql += "@SheetOnOff16,"
        sql += "@SheetOnOffConc1,"
        sql += "@SheetOnOffConc2,"
        sql += "@SheetOnOffConc3,"
        sql += "@SheetOnOffRebar1,"
        sql += "@SheetOnOffRebar2,"
        sql += "@SheetOnOffRebar3,"
        sql += "@SheetOnOffSteel1,"
        sql += "@SheetOnOffSteel2,"
        sql += "@SheetOnOffSteel3,"
        sql += "@SheetOnOffSteel4,"
        sql += "@SheetOnOffSteel5,"
        sql += "@SheetOnOffSteel6,"
        sql += "@SheetOnOffSteel7,"
        sql += "@SheetOnOffSteel8,"
        sql += "@SheetOnOffSteel9)"

        Try
            ' _command is shared across the Database class, so earlier parameters are removed
            ' first. Otherwise names from a previous statement would stay attached to this insert.
            _command.Parameters.Clear()
            'Flag
            _command.Parameters.Add("@FirstFlag", DbType.Int16).Value = EstmListSet.FirstFlag
            _command.Parameters.Add("@Title", DbType.String).Value = EstmListSet.Title
            _command.Parameters.Add("@KozoKind", DbType.String).Value = EstmListSet.KozoKind
            _command.Parameters.Add("@KozoType", DbType.String).Value = EstmListSet.KozoType
            ' Kaisu, AvrHeight, FoundDepth and the other String-typed parameters are sent as text,
            ' whatever the structure field holds. Changing a DbType here changes what is stored.
            _command.Parameters.Add("@Kaisu", DbType.String).Value = EstmListSet.Kaisu
            _command.Parameters.Add("@AvrHeight", DbType.String).Value = EstmListSet.AvrHeight
            ' The five area values are bound as Double, matching their treatment as real numbers
            ' rather than text.
            _command.Parameters.Add("@BuildArea", DbType.Double).Value = EstmListSet.BuildArea
            _command.Parameters.Add("@FloorArea", DbType.Double).Value = EstmListSet.FloorArea
            _command.Parameters.Add("@FoundArea", DbType.Double).Value = EstmListSet.FoundArea
            _command.Parameters.Add("@UnderArea", DbType.Double).Value = EstmListSet.UnderArea
            _command.Parameters.Add("@GroundArea", DbType.Double).Value = EstmListSet.GroundArea
            _command.Parameters.Add("@SpanName", DbType.String).Value = EstmListSet.SpanName
            _command.Parameters.Add("@FoundType", DbType.String).Value = EstmListSet.FoundType
            _command.Parameters.Add("@FoundDepth", DbType.String).Value = EstmListSet.FoundDepth
            _command.Parameters.Add("@KUIType", DbType.String).Value = EstmListSet.KUIType
            ' HirituTableType and all SheetOnOff flags use Int16, the same type as FirstFlag.
            _command.Parameters.Add("@HirituTableType", DbType.Int16).Value = EstmListSet.HirituTableType
            _command.Parameters.Add("@SheetOnOff1", DbType.Int16).Value = EstmListSet.SheetOnOff1
            _command.Parameters.Add("@SheetOnOff2", DbType.Int16).Value = EstmListSet.SheetOnOff2
            _command.Parameters.Add("@SheetOnOff3", DbType.Int16).Value = EstmListSet.SheetOnOff3
            _command.Parameters.Add("@SheetOnOff4", DbType.Int16).Value = EstmListSet.SheetOnOff4
            _command.Parameters.Add("@SheetOnOff5", DbType.Int16).Value = EstmListSet.SheetOnOff5
            _command.Parameters.Add("@SheetOnOff6", DbType.Int16).Value = EstmListSet.SheetOnOff6
            _command.Parameters.Add("@SheetOnOff7", DbType.Int16).Value = EstmListSet.SheetOnOff7
            _command.Parameters.Add("@SheetOnOff8", DbType.Int16).Value = EstmListSet.SheetOnOff8
            _command.Parameters.Add("@SheetOnOff9", DbType.Int16).Value = EstmListSet.SheetOnOff9
            _command.Parameters.Add("@SheetOnOff10", DbType.Int16).Value = EstmListSet.SheetOnOff10
            _command.Parameters.Add("@SheetOnOff11", DbType.Int16).Value = EstmListSet.SheetOnOff11
            _command.Parameters.Add("@SheetOnOff12", DbType.Int16).Value = EstmListSet.SheetOnOff12
            _command.Parameters.Add("@SheetOnOff13", DbType.Int16).Value = EstmListSet.SheetOnOff13
            _command.Parameters.Add("@SheetOnOff14", DbType.Int16).Value = EstmListSet.SheetOnOff14
            _command.Parameters.Add("@SheetOnOff15", DbType.Int16).Value = EstmListSet.SheetOnOff15
            _command.Parameters.Add("@SheetOnOff16", DbType.Int16).Value = EstmListSet.SheetOnOff16
            _command.Parameters.Add("@SheetOnOffConc1", DbType.Int16).Value = EstmListSet.SheetOnOffConc1
            _command.Parameters.Add("@SheetOnOffConc2", DbType.Int16).Value = EstmListSet.SheetOnOffConc2
            _command.Parameters.Add("@SheetOnOffConc3", DbType.Int16).Value = EstmListSet.SheetOnOffConc3
            _command.Parameters.Add("@SheetOnOffRebar1", DbType.Int16).Value = EstmListSet.SheetOnOffRebar1
            _command.Parameters.Add("@SheetOnOffRebar2", DbType.Int16).Value = EstmListSet.SheetOnOffRebar2
            _command.Parameters.Add("@SheetOnOffRebar3", DbType.Int16).Value = EstmListSet.SheetOnOffRebar3
            _command.Parameters.Add("@SheetOnOffSteel1", DbType.Int16).Value = EstmListSet.SheetOnOffSteel1
            _command.Parameters.Add("@SheetOnOffSteel2", DbType.Int16).Value = EstmListSet.SheetOnOffSteel2
            _command.Parameters.Add("@SheetOnOffSteel3", DbType.Int16).Value = EstmListSet.SheetOnOffSteel3
            _command.Parameters.Add("@SheetOnOffSteel4", DbType.Int16).Value = EstmListSet.SheetOnOffSteel4
            _command.Parameters.Add("@SheetOnOffSteel5", DbType.Int16).Value = EstmListSet.SheetOnOffSteel5
            _command.Parameters.Add("@SheetOnOffSteel6", DbType.Int16).Value = EstmListSet.SheetOnOffSteel6
            _command.Parameters.Add("@SheetOnOffSteel7", DbType.Int16).Value = EstmListSet.SheetOnOffSteel7
            _command.Parameters.Add("@SheetOnOffSteel8", DbType.Int16).Value = EstmListSet.SheetOnOffSteel8
            _command.Parameters.Add("@SheetOnOffSteel9", DbType.Int16).Value = EstmListSet.SheetOnOffSteel9

            ' CommandText is set after the parameters; the statement and its bound values are
            ' combined only when ExecuteNonQuery runs.
            _command.CommandText = sql
            iRet = _command.ExecuteNonQuery()
            ' A single-row INSERT normally reports 1, which is turned into 0. Example: a result of
            ' 1 gives iRet = 0, while 0 gives iRet = 10000 and _succeeded = False.
            If iRet <= 0 Then
                _succeeded = False
                iRet = 10000
            Else
                iRet = 0
            End If

        Catch ex As SQLiteException
            ' This handler must stay before the general Exception handler, because SQLiteException
            ' derives from Exception and the first matching Catch wins. Only the error code is
            ' kept; _lastErrorMessage is not set in this branch.
            iRet = ex.ErrorCode
            _succeeded = False
        Catch ex As Exception
            ' Non-SQLite failures, such as a conversion error while assigning a parameter value,
            ' keep their message and map to the fixed code 10000.
            _lastErrorMessage = ex.Message
            iRet = 10000
            _succeeded = False
        End Try

        ' Close runs after both success and failure, so a connection opened under AutoAccess is
        ' not left open by an error.
        If AutoAccess Then
            Close()
        End If

        ' UpdateJobInfo runs only when the insert returned 0, and under AutoAccess it runs after
        ' the connection has already been closed.
        If iRet = 0 Then
            'Flag Update
            UpdateJobInfo()
        End If
        ' Assigning to the function name sets the return value; iRet is 0, 10000 or a SQLite error
        ' code at this point.
        WriteEstmListSet = iRet
    End Function
#End Region
End Class
End Namespace
