' Writes one row per call into one of eight display-settings tables, each insert function copying
' the fields of one FileFormat structure into the matching columns under a given TblID. Every
' function takes the same three steps: it picks between a "Tbl"-prefixed and a plain table name
' from Flag_Tbl, builds a parameterised INSERT, then binds values on the shared _command and runs
' it. All the functions reuse that one _command object, so they must not run at the same time, and
' each clears its parameters before binding. The result is an integer code: 0 for a written row or
' a Nothing structure, the SQLite error code for database failures, and 10000 for any other
' exception, whose message is kept in _lastErrorMessage.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports SCVB1 = SCLib4.VB1
Imports SCVB2 = SCLib4.VB2

Namespace GarroLor
Partial Public Class Database

    '<TblEstMojiListの関連の処理>

    '数表タイトル欄かき込み

#Region "DBF TblEstMojiListへのデータ書込み"
    ''' <summary>
    ''' Inserts the title settings row (on/off flag, height, spacing and six KozaiMark strings) for
    ''' TblID; the caller reads 0 as success, so a non-zero return is the only sign the row was not
    ''' written.
    ''' </summary>
    Private Function InsertEstMojiListCommon(ByVal TblID As Integer, ByVal data As FileFormat.EstMojiListCommonxStructure, ByVal Flag_Tbl As Boolean) As Integer
        Dim ret As Integer = 0
        Dim SqlCmd As String
        Dim TblName As String

        ' Only two table names can result, both fixed literals, so the name spliced into the SQL
        ' below never comes from the data; for example, True gives "INSERT INTO
        ' TblEstMojiListCommon(" and False gives "INSERT INTO EstMojiListCommon(".
        If Flag_Tbl = True Then 'SBIMTblDb.DBを読む場合
            TblName = "TblEstMojiListCommon"
        Else
            TblName = "EstMojiListCommon"
        End If

        ' A missing structure is not treated as an error: the function returns 0 without touching
        ' the database, the same value a successful insert returns, so callers cannot tell the two
        ' apart from the result.
        If data Is Nothing Then
            InsertEstMojiListCommon = ret
            Exit Function
        End If

        'SQL文の作成
        SqlCmd = "INSERT INTO " & TblName & "("
        ' The column list and the VALUES list must keep the same order and count (ten entries
        ' here), and each placeholder name must match a parameter added in the Try block, or the
        ' statement fails when SQLite prepares or binds it.
        SqlCmd = SqlCmd & "TblID,"
        SqlCmd = SqlCmd & "TitleOnOff,"
        SqlCmd = SqlCmd & "TitleHeight,"
        SqlCmd = SqlCmd & "TitleAki,"
        SqlCmd = SqlCmd & "KozaiMark1,"
        SqlCmd = SqlCmd & "KozaiMark2,"
        SqlCmd = SqlCmd & "KozaiMark3,"
        SqlCmd = SqlCmd & "KozaiMark4,"
        SqlCmd = SqlCmd & "KozaiMark5,"
        SqlCmd = SqlCmd & "KozaiMark6)"
        SqlCmd = SqlCmd & " VALUES (  "
        SqlCmd = SqlCmd & "@TblID,"
        SqlCmd = SqlCmd & "@TitleOnOff,"
        SqlCmd = SqlCmd & "@TitleHeight,"
        SqlCmd = SqlCmd & "@TitleAki,"
        SqlCmd = SqlCmd & "@KozaiMark1,"
        SqlCmd = SqlCmd & "@KozaiMark2,"
        SqlCmd = SqlCmd & "@KozaiMark3,"
        SqlCmd = SqlCmd & "@KozaiMark4,"
        SqlCmd = SqlCmd & "@KozaiMark5,"
        SqlCmd = SqlCmd & "@KozaiMark6)"

        Try
            ' _command is shared by every insert in this class, so parameters left from the
            ' previous statement are removed first; without this, stale or duplicate names would
            ' still be attached when this statement is bound.
            _command.Parameters.Clear()
            ' The method's Integer TblID is bound with an Int16 parameter type, and the same
            ' pairing is used in every insert function.
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@TitleOnOff", DbType.Int16).Value = data.TitleOnOff
            ' Height and spacing are bound as Double, the flag above as Int16, and the six marks
            ' below as strings, so the column types in the target table need to accept these kinds
            ' of values.
            _command.Parameters.Add("@TitleHeight", DbType.Double).Value = data.TitleHeight
            _command.Parameters.Add("@TitleAki", DbType.Double).Value = data.TitleAki
            _command.Parameters.Add("@KozaiMark1", DbType.String).Value = data.KozaiMark1
            _command.Parameters.Add("@KozaiMark2", DbType.String).Value = data.KozaiMark2
            _command.Parameters.Add("@KozaiMark3", DbType.String).Value = data.KozaiMark3
            _command.Parameters.Add("@KozaiMark4", DbType.String).Value = data.KozaiMark4
            _command.Parameters.Add("@KozaiMark5", DbType.String).Value = data.KozaiMark5
            _command.Parameters.Add("@KozaiMark6", DbType.String).Value = data.KozaiMark6

            _command.CommandText = SqlCmd
            ' ExecuteNonQuery returns the number of rows changed, normally 1 for this single-row
            ' INSERT; any positive count is folded to 0 so the function's success code stays 0,
            ' while a value that is not above zero passes through unchanged.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then ret = 0

        Catch ex As System.Data.SQLite.SQLiteException
            ' For database-level failures such as a missing table or a constraint violation, the
            ' SQLite error code is returned directly; _lastErrorMessage is not updated on this
            ' path.
            ret = ex.ErrorCode
        Catch ex As Exception
            ' Any other exception (for example a failure while reading the structure's properties)
            ' records its message and returns the fixed code 10000, which keeps it apart from
            ' SQLite's error codes.
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        InsertEstMojiListCommon = ret

    End Function
    ''' <summary>
    ''' Inserts the name labels for positions along a member. The table uses short column names
    ''' while the structure uses descriptive properties, so the placeholders map A to WholeSection,
    ''' E2 to EndPart, C2 to CenterPart and so on.
    ''' </summary>
    Private Function InsertEstMojiListHariPosName(ByVal TblID As Integer, ByVal data As FileFormat.EstMojiListHariPosNamexStructure, ByVal Flag_Tbl As Boolean) As Integer
        Dim ret As Integer = 0
        Dim SqlCmd As String
        Dim TblName As String

        ' Flag_Tbl chooses the prefixed name TblEstMojiListHariPosName when True and
        ' EstMojiListHariPosName when False; both are constants, so only these two table names can
        ' appear in the statement.
        If Flag_Tbl = True Then 'SBIMTblDb.DBを読む場合
            TblName = "TblEstMojiListHariPosName"
        Else
            TblName = "EstMojiListHariPosName"
        End If

        ' A Nothing structure ends the call with 0 before any SQL is built, the same value as a
        ' successful insert.
        If data Is Nothing Then
            InsertEstMojiListHariPosName = ret
            Exit Function
        End If

        'SQL文の作成
        SqlCmd = "INSERT INTO " & TblName & "("
        ' There are seventeen columns here, TblID followed by sixteen label fields, and the order
        ' must match the seventeen placeholders in the VALUES list.
        SqlCmd = SqlCmd & "TblID,"
        SqlCmd = SqlCmd & "A,"
        SqlCmd = SqlCmd & "E2,"
        SqlCmd = SqlCmd & "C2,"
        SqlCmd = SqlCmd & "LL,"
        SqlCmd = SqlCmd & "CR,"
        SqlCmd = SqlCmd & "LC,"
        SqlCmd = SqlCmd & "RR,"
        SqlCmd = SqlCmd & "CantiBase,"
        SqlCmd = SqlCmd & "CantiTip,"
        SqlCmd = SqlCmd & "L3,"
        SqlCmd = SqlCmd & "C3,"
        SqlCmd = SqlCmd & "R3,"
        SqlCmd = SqlCmd & "OciO,"
        SqlCmd = SqlCmd & "OciC,"
        SqlCmd = SqlCmd & "OciI,"
        SqlCmd = SqlCmd & "Dan3TanbuType)"
        SqlCmd = SqlCmd & " VALUES (  "
        SqlCmd = SqlCmd & "@TblID,"
        SqlCmd = SqlCmd & "@A,"
        SqlCmd = SqlCmd & "@E2,"
        SqlCmd = SqlCmd & "@C2,"
        SqlCmd = SqlCmd & "@LL,"
        SqlCmd = SqlCmd & "@CR,"
        SqlCmd = SqlCmd & "@LC,"
        SqlCmd = SqlCmd & "@RR,"
        SqlCmd = SqlCmd & "@CantiBase,"
        SqlCmd = SqlCmd & "@CantiTip,"
        SqlCmd = SqlCmd & "@L3,"
        SqlCmd = SqlCmd & "@C3,"
        SqlCmd = SqlCmd & "@R3,"
        SqlCmd = SqlCmd & "@OciO,"
        SqlCmd = SqlCmd & "@OciC,"
        SqlCmd = SqlCmd & "@OciI,"
        SqlCmd = SqlCmd & "@Dan3TanbuType)"

        Try
            ' Clearing is needed because the previous insert on _command may have left parameters
            ' with other names, such as @TitleOnOff, which would otherwise stay attached to this
            ' statement.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            ' The mapping between placeholders and properties is set only here: @A takes
            ' WholeSection, @L3 takes LeftEndLabel, @OciO takes OuterEnd, @OciI takes InnerEnd.
            ' Renaming a column means editing the column list, the placeholder and this binding
            ' together.
            _command.Parameters.Add("@A", DbType.String).Value = data.WholeSection
            _command.Parameters.Add("@E2", DbType.String).Value = data.EndPart
            _command.Parameters.Add("@C2", DbType.String).Value = data.CenterPart
            _command.Parameters.Add("@LL", DbType.String).Value = data.LeftEnd
            _command.Parameters.Add("@CR", DbType.String).Value = data.CenterRightPart
            _command.Parameters.Add("@LC", DbType.String).Value = data.LeftCenterPart
            _command.Parameters.Add("@RR", DbType.String).Value = data.RightEnd
            _command.Parameters.Add("@CantiBase", DbType.String).Value = data.CantiBase
            _command.Parameters.Add("@CantiTip", DbType.String).Value = data.CantiTip
            _command.Parameters.Add("@L3", DbType.String).Value = data.LeftEndLabel
            _command.Parameters.Add("@C3", DbType.String).Value = data.CenterLabel
            _command.Parameters.Add("@R3", DbType.String).Value = data.RightEndLabel
            _command.Parameters.Add("@OciO", DbType.String).Value = data.OuterEnd
            _command.Parameters.Add("@OciC", DbType.String).Value = data.OciCenter
            _command.Parameters.Add("@OciI", DbType.String).Value = data.InnerEnd
            ' Dan3TanbuType is the only field in this table bound as Int16; every other field is
            ' bound as a string.
            _command.Parameters.Add("@Dan3TanbuType", DbType.Int16).Value = data.Dan3TanbuType

            _command.CommandText = SqlCmd
            ' For a single-row INSERT a count of 1 becomes 0, so 0 is the only success value
            ' returned by this function.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then ret = 0

        Catch ex As System.Data.SQLite.SQLiteException
            ' An SQLite failure returns the error code from the exception, and an unexpected one
            ' returns 10000 with its message kept in _lastErrorMessage.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        InsertEstMojiListHariPosName = ret

    End Function
    ''' <summary>
    ''' Inserts one row of bar name strings, one column per size key from D10 through D51 (twelve
    ''' keys), for the given TblID.
    ''' </summary>
    Private Function InsertEstMojiListTekkinName(ByVal TblID As Integer, ByVal data As FileFormat.EstMojiListTekkinNamexStructure, ByVal Flag_Tbl As Boolean) As Integer
        Dim ret As Integer = 0
        Dim SqlCmd As String
        Dim TblName As String

        ' True selects TblEstMojiListTekkinName and False selects EstMojiListTekkinName; no other
        ' table name can be produced.
        If Flag_Tbl = True Then 'SBIMTblDb.DBを読む場合
            TblName = "TblEstMojiListTekkinName"
        Else
            TblName = "EstMojiListTekkinName"
        End If

        ' With no structure the function returns 0 and writes nothing, so a caller that counts on
        ' the row existing afterwards must check for Nothing itself.
        If data Is Nothing Then
            InsertEstMojiListTekkinName = ret
            Exit Function
        End If

        'SQL文の作成
        SqlCmd = "INSERT INTO " & TblName & "("
        ' The thirteen column names and the thirteen placeholders below must stay in the same
        ' order; adding a size means adding an entry to both lists and a matching Parameters.Add
        ' call.
        SqlCmd = SqlCmd & "TblID,"
        SqlCmd = SqlCmd & "TekNameD10,"
        SqlCmd = SqlCmd & "TekNameD13,"
        SqlCmd = SqlCmd & "TekNameD16,"
        SqlCmd = SqlCmd & "TekNameD19,"
        SqlCmd = SqlCmd & "TekNameD22,"
        SqlCmd = SqlCmd & "TekNameD25,"
        SqlCmd = SqlCmd & "TekNameD29,"
        SqlCmd = SqlCmd & "TekNameD32,"
        SqlCmd = SqlCmd & "TekNameD35,"
        SqlCmd = SqlCmd & "TekNameD38,"
        SqlCmd = SqlCmd & "TekNameD41,"
        SqlCmd = SqlCmd & "TekNameD51)"

        SqlCmd = SqlCmd & " VALUES (  "
        SqlCmd = SqlCmd & "@TblID,"
        SqlCmd = SqlCmd & "@TekNameD10,"
        SqlCmd = SqlCmd & "@TekNameD13,"
        SqlCmd = SqlCmd & "@TekNameD16,"
        SqlCmd = SqlCmd & "@TekNameD19,"
        SqlCmd = SqlCmd & "@TekNameD22,"
        SqlCmd = SqlCmd & "@TekNameD25,"
        SqlCmd = SqlCmd & "@TekNameD29,"
        SqlCmd = SqlCmd & "@TekNameD32,"
        SqlCmd = SqlCmd & "@TekNameD35,"
        SqlCmd = SqlCmd & "@TekNameD38,"
        SqlCmd = SqlCmd & "@TekNameD41,"
        SqlCmd = SqlCmd & "@TekNameD51)"

        Try
            ' Parameters from earlier inserts on the shared _command are cleared so only the
            ' thirteen below are bound.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            ' Each size key is bound as a string straight from the structure property of the same
            ' name, so the column, the placeholder and the property all share the key, for example
            ' TekNameD25.
            _command.Parameters.Add("@TekNameD10", DbType.String).Value = data.TekNameD10
            _command.Parameters.Add("@TekNameD13", DbType.String).Value = data.TekNameD13
            _command.Parameters.Add("@TekNameD16", DbType.String).Value = data.TekNameD16
            _command.Parameters.Add("@TekNameD19", DbType.String).Value = data.TekNameD19
            _command.Parameters.Add("@TekNameD22", DbType.String).Value = data.TekNameD22
            _command.Parameters.Add("@TekNameD25", DbType.String).Value = data.TekNameD25
            _command.Parameters.Add("@TekNameD29", DbType.String).Value = data.TekNameD29
            _command.Parameters.Add("@TekNameD32", DbType.String).Value = data.TekNameD32
            _command.Parameters.Add("@TekNameD35", DbType.String).Value = data.TekNameD35
            _command.Parameters.Add("@TekNameD38", DbType.String).Value = data.TekNameD38
            _command.Parameters.Add("@TekNameD41", DbType.String).Value = data.TekNameD41
            _command.Parameters.Add("@TekNameD51", DbType.String).Value = data.TekNameD51

            _command.CommandText = SqlCmd
            ' A positive row count is turned into 0 to match the success code of the other insert
            ' functions.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then ret = 0

        Catch ex As System.Data.SQLite.SQLiteException
            ' The catch order matters: the SQLite-specific handler must come before the general
            ' Exception handler, or database errors would be reported as 10000 instead of their
            ' own code.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        InsertEstMojiListTekkinName = ret

    End Function
    ''' <summary>
    ''' Inserts the title strings, on/off flags, frame widths and heights and the ColBaseRows count
    ''' for one table, using fourteen columns including TblID.
    ''' </summary>
    Private Function InsertEstMojiListCCC(ByVal TblID As Integer, ByVal data As FileFormat.EstMojiListCCCxStructure, ByVal Flag_Tbl As Boolean) As Integer
        Dim ret As Integer = 0
        Dim SqlCmd As String
        Dim TblName As String

        ' Flag_Tbl gives TblEstMojiListCCC when True and EstMojiListCCC when False.
        If Flag_Tbl = True Then 'SBIMTblDb.DBを読む場合
            TblName = "TblEstMojiListCCC"
        Else
            TblName = "EstMojiListCCC"
        End If

        ' A Nothing structure returns 0 without running any SQL.
        If data Is Nothing Then
            InsertEstMojiListCCC = ret
            Exit Function
        End If

        'SQL文の作成
        SqlCmd = "INSERT INTO " & TblName & "("
        ' Three WakuWidth and four WakuHeight columns are listed; their order here and in the
        ' VALUES list must match one to one.
        SqlCmd = SqlCmd & "TblID,"
        SqlCmd = SqlCmd & "TitleCCC,"
        SqlCmd = SqlCmd & "TitlePPP,"
        SqlCmd = SqlCmd & "DanOnOff1,"
        SqlCmd = SqlCmd & "DanOnOff2,"
        SqlCmd = SqlCmd & "MatomeXY,"
        SqlCmd = SqlCmd & "WakuWidth1,"
        SqlCmd = SqlCmd & "WakuWidth2,"
        SqlCmd = SqlCmd & "WakuWidth3,"
        SqlCmd = SqlCmd & "WakuHeight1,"
        SqlCmd = SqlCmd & "WakuHeight2,"
        SqlCmd = SqlCmd & "WakuHeight3,"
        SqlCmd = SqlCmd & "WakuHeight4,"
        SqlCmd = SqlCmd & "ColBaseRows)"
        SqlCmd = SqlCmd & " VALUES (  "
        SqlCmd = SqlCmd & "@TblID,"
        SqlCmd = SqlCmd & "@TitleCCC,"
        SqlCmd = SqlCmd & "@TitlePPP,"
        SqlCmd = SqlCmd & "@DanOnOff1,"
        SqlCmd = SqlCmd & "@DanOnOff2,"
        SqlCmd = SqlCmd & "@MatomeXY,"
        SqlCmd = SqlCmd & "@WakuWidth1,"
        SqlCmd = SqlCmd & "@WakuWidth2,"
        SqlCmd = SqlCmd & "@WakuWidth3,"
        SqlCmd = SqlCmd & "@WakuHeight1,"
        SqlCmd = SqlCmd & "@WakuHeight2,"
        SqlCmd = SqlCmd & "@WakuHeight3,"
        SqlCmd = SqlCmd & "@WakuHeight4,"
        SqlCmd = SqlCmd & "@ColBaseRows)"

        Try
            ' Clearing removes parameters bound by whichever insert ran last on the shared
            ' _command.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@TitleCCC", DbType.String).Value = data.TitleCCC
            _command.Parameters.Add("@TitlePPP", DbType.String).Value = data.TitlePPP
            ' DanOnOff1, DanOnOff2, MatomeXY and ColBaseRows are bound as Int16, the two titles as
            ' strings, and the seven frame sizes as Double.
            _command.Parameters.Add("@DanOnOff1", DbType.Int16).Value = data.DanOnOff1
            _command.Parameters.Add("@DanOnOff2", DbType.Int16).Value = data.DanOnOff2
            _command.Parameters.Add("@MatomeXY", DbType.Int16).Value = data.MatomeXY
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = data.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = data.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = data.WakuWidth3
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = data.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = data.WakuHeight2
            _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = data.WakuHeight3
            _command.Parameters.Add("@WakuHeight4", DbType.Double).Value = data.WakuHeight4
            _command.Parameters.Add("@ColBaseRows", DbType.Int16).Value = data.ColBaseRows

            _command.CommandText = SqlCmd
            ' A successful single-row insert returns 1, which becomes 0 here.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then ret = 0

        Catch ex As System.Data.SQLite.SQLiteException
            ' Database errors return the SQLite code; any other exception stores its message in
            ' _lastErrorMessage and returns 10000.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        InsertEstMojiListCCC = ret

    End Function
    ''' <summary>
    ''' Inserts the largest row in this group, twenty columns: four title strings, two layout
    ''' integers, four first-frame sizes, two Int16 fields named Yobi and Bikou, five second-frame
    ''' widths and two second-frame heights.
    ''' </summary>
    Private Function InsertEstMojiListGGG(ByVal TblID As Integer, ByVal data As FileFormat.EstMojiListGGGxStructure, ByVal Flag_Tbl As Boolean) As Integer
        Dim ret As Integer = 0
        Dim SqlCmd As String
        Dim TblName As String

        ' True selects TblEstMojiListGGG and False selects EstMojiListGGG.
        If Flag_Tbl = True Then 'SBIMTblDb.DBを読む場合
            TblName = "TblEstMojiListGGG"
        Else
            TblName = "EstMojiListGGG"
        End If

        ' A Nothing structure returns the success value 0 and writes nothing.
        If data Is Nothing Then
            InsertEstMojiListGGG = ret
            Exit Function
        End If

        'SQL文の作成
        SqlCmd = "INSERT INTO " & TblName & "("
        ' The Waku1 columns come before the Waku2 columns, and the VALUES list repeats exactly the
        ' same order; a mismatch would still run but would store values in the wrong columns only
        ' if both the placeholder and the binding were moved together, so keep all three in step.
        SqlCmd = SqlCmd & "TblID,"
        SqlCmd = SqlCmd & "TitleGGG,"
        SqlCmd = SqlCmd & "TitleCGG,"
        SqlCmd = SqlCmd & "TitleBBB,"
        SqlCmd = SqlCmd & "TitleCBB,"
        SqlCmd = SqlCmd & "LayoutMode,"
        SqlCmd = SqlCmd & "Waku1DanRow,"
        SqlCmd = SqlCmd & "Waku1Width1,"
        SqlCmd = SqlCmd & "Waku1Width2,"
        SqlCmd = SqlCmd & "Waku1Height1,"
        SqlCmd = SqlCmd & "Waku1Height2,"
        SqlCmd = SqlCmd & "Waku2Yobi,"
        SqlCmd = SqlCmd & "Waku2Bikou,"
        SqlCmd = SqlCmd & "Waku2Width1,"
        SqlCmd = SqlCmd & "Waku2Width2,"
        SqlCmd = SqlCmd & "Waku2Width3,"
        SqlCmd = SqlCmd & "Waku2Width4,"
        SqlCmd = SqlCmd & "Waku2Width5,"
        SqlCmd = SqlCmd & "Waku2Height1,"
        SqlCmd = SqlCmd & "Waku2Height2)"
        SqlCmd = SqlCmd & " VALUES (  "
        SqlCmd = SqlCmd & "@TblID,"
        SqlCmd = SqlCmd & "@TitleGGG,"
        SqlCmd = SqlCmd & "@TitleCGG,"
        SqlCmd = SqlCmd & "@TitleBBB,"
        SqlCmd = SqlCmd & "@TitleCBB,"
        SqlCmd = SqlCmd & "@LayoutMode,"
        SqlCmd = SqlCmd & "@Waku1DanRow,"
        SqlCmd = SqlCmd & "@Waku1Width1,"
        SqlCmd = SqlCmd & "@Waku1Width2,"
        SqlCmd = SqlCmd & "@Waku1Height1,"
        SqlCmd = SqlCmd & "@Waku1Height2,"
        SqlCmd = SqlCmd & "@Waku2Yobi,"
        SqlCmd = SqlCmd & "@Waku2Bikou,"
        SqlCmd = SqlCmd & "@Waku2Width1,"
        SqlCmd = SqlCmd & "@Waku2Width2,"
        SqlCmd = SqlCmd & "@Waku2Width3,"
        SqlCmd = SqlCmd & "@Waku2Width4,"
        SqlCmd = SqlCmd & "@Waku2Width5,"
        SqlCmd = SqlCmd & "@Waku2Height1,"
        SqlCmd = SqlCmd & "@Waku2Height2)"

        Try
            ' The shared command's parameters are reset before the twenty bindings below are
            ' added.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@TitleGGG", DbType.String).Value = data.TitleGGG
            _command.Parameters.Add("@TitleCGG", DbType.String).Value = data.TitleCGG
            _command.Parameters.Add("@TitleBBB", DbType.String).Value = data.TitleBBB
            _command.Parameters.Add("@TitleCBB", DbType.String).Value = data.TitleCBB
            ' LayoutMode, Waku1DanRow, Waku2Yobi and Waku2Bikou are the Int16 fields; the other
            ' size fields are Double and the titles are strings.
            _command.Parameters.Add("@LayoutMode", DbType.Int16).Value = data.LayoutMode
            _command.Parameters.Add("@Waku1DanRow", DbType.Int16).Value = data.Waku1DanRow
            _command.Parameters.Add("@Waku1Width1", DbType.Double).Value = data.Waku1Width1
            _command.Parameters.Add("@Waku1Width2", DbType.Double).Value = data.Waku1Width2
            _command.Parameters.Add("@Waku1Height1", DbType.Double).Value = data.Waku1Height1
            _command.Parameters.Add("@Waku1Height2", DbType.Double).Value = data.Waku1Height2
            _command.Parameters.Add("@Waku2Yobi", DbType.Int16).Value = data.Waku2Yobi
            _command.Parameters.Add("@Waku2Bikou", DbType.Int16).Value = data.Waku2Bikou
            _command.Parameters.Add("@Waku2Width1", DbType.Double).Value = data.Waku2Width1
            _command.Parameters.Add("@Waku2Width2", DbType.Double).Value = data.Waku2Width2
            _command.Parameters.Add("@Waku2Width3", DbType.Double).Value = data.Waku2Width3
            _command.Parameters.Add("@Waku2Width4", DbType.Double).Value = data.Waku2Width4
            _command.Parameters.Add("@Waku2Width5", DbType.Double).Value = data.Waku2Width5
            _command.Parameters.Add("@Waku2Height1", DbType.Double).Value = data.Waku2Height1
            _command.Parameters.Add("@Waku2Height2", DbType.Double).Value = data.Waku2Height2

            _command.CommandText = SqlCmd
            ' Rows affected above zero become 0, so success is reported the same way as in the
            ' other inserts.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then ret = 0

        Catch ex As System.Data.SQLite.SQLiteException
            ' SQLite errors return their error code; other exceptions return 10000 and leave the
            ' message in _lastErrorMessage.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        InsertEstMojiListGGG = ret

    End Function
    ''' <summary>
    ''' Inserts the smallest row in this group: TblID, one title string and two frame widths and two
    ''' heights.
    ''' </summary>
    Private Function InsertEstMojiListBRA(ByVal TblID As Integer, ByVal data As FileFormat.EstMojiListBRAxStructure, ByVal Flag_Tbl As Boolean) As Integer
        Dim ret As Integer = 0
        Dim SqlCmd As String
        Dim TblName As String

        ' Flag_Tbl selects TblEstMojiListBRA when True and EstMojiListBRA when False.
        If Flag_Tbl = True Then 'SBIMTblDb.DBを読む場合
            TblName = "TblEstMojiListBRA"
        Else
            TblName = "EstMojiListBRA"
        End If

        ' Without a structure the function returns 0 and skips the insert.
        If data Is Nothing Then
            InsertEstMojiListBRA = ret
            Exit Function
        End If

        'SQL文の作成
        SqlCmd = "INSERT INTO " & TblName & "("
        ' For Flag_Tbl True the finished statement reads "INSERT INTO
        ' TblEstMojiListBRA(TblID,Title,WakuWidth1,WakuWidth2,WakuHeight1,WakuHeight2) VALUES (
        ' @TblID,@Title,@WakuWidth1,@WakuWidth2,@WakuHeight1,@WakuHeight2)".
        SqlCmd = SqlCmd & "TblID,"
        SqlCmd = SqlCmd & "Title,"
        SqlCmd = SqlCmd & "WakuWidth1,"
        SqlCmd = SqlCmd & "WakuWidth2,"
        SqlCmd = SqlCmd & "WakuHeight1,"
        SqlCmd = SqlCmd & "WakuHeight2)"
        SqlCmd = SqlCmd & " VALUES (  "
        SqlCmd = SqlCmd & "@TblID,"
        SqlCmd = SqlCmd & "@Title,"
        SqlCmd = SqlCmd & "@WakuWidth1,"
        SqlCmd = SqlCmd & "@WakuWidth2,"
        SqlCmd = SqlCmd & "@WakuHeight1,"
        SqlCmd = SqlCmd & "@WakuHeight2)"

        Try
            ' Only the six parameters below may be attached when the statement runs, so leftovers
            ' on _command are cleared first.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = data.Title
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = data.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = data.WakuWidth2
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = data.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = data.WakuHeight2

            _command.CommandText = SqlCmd
            ' A positive row count becomes the success code 0.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then ret = 0

        Catch ex As System.Data.SQLite.SQLiteException
            ' The SQLite error code is returned for database failures; 10000 with a stored message
            ' is returned for anything else.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        InsertEstMojiListBRA = ret

    End Function
    Private Function InsertEstMojiListWWW(ByVal TblID As Integer, ByVal data As FileFormat.EstMojiListWWWxStructure, ByVal Flag_Tbl As Boolean) As Integer
        Dim ret As Integer = 0
        Dim SqlCmd As String
        Dim TblName As String

        ' True selects TblEstMojiListWWW and False selects EstMojiListWWW.
        If Flag_Tbl = True Then 'SBIMTblDb.DBを読む場合
            TblName = "TblEstMojiListWWW"
        Else
            TblName = "EstMojiListWWW"
        End If

        ' A Nothing structure gives 0 with no write.
        If data Is Nothing Then
            InsertEstMojiListWWW = ret
            Exit Function
        End If

        'SQL文の作成
        SqlCmd = "INSERT INTO " & TblName & "("
        SqlCmd = SqlCmd & "TblID,"
        SqlCmd = SqlCmd & "Title,"
        ' Each Rows column is followed by its OnOff column (O, then I, then B), and the VALUES
        ' list keeps the same pairing.
        SqlCmd = SqlCmd & "RowsO,"
        SqlCmd = SqlCmd & "OnOffO,"
        SqlCmd = SqlCmd & "RowsI,"
        SqlCmd = SqlCmd & "OnOffI,"
        SqlCmd = SqlCmd & "RowsB,"
        SqlCmd = SqlCmd & "OnOffB,"
        SqlCmd = SqlCmd & "WakuWidth1,"
        SqlCmd = SqlCmd & "WakuWidth2,"
        SqlCmd = SqlCmd & "WakuWidth3,"
        SqlCmd = SqlCmd & "WakuWidth4,"
        SqlCmd = SqlCmd & "WakuWidth5,"
        SqlCmd = SqlCmd & "WakuWidth6,"
        SqlCmd = SqlCmd & "WakuWidth7,"
        SqlCmd = SqlCmd & "WakuWidth8,"
        SqlCmd = SqlCmd & "WakuWidth9,"
        SqlCmd = SqlCmd & "WakuHeight1,"
        SqlCmd = SqlCmd & "WakuHeight2)"
        SqlCmd = SqlCmd & " VALUES (  "
        SqlCmd = SqlCmd & "@TblID,"
        SqlCmd = SqlCmd & "@Title,"
        SqlCmd = SqlCmd & "@RowsO,"
        SqlCmd = SqlCmd & "@OnOffO,"
        SqlCmd = SqlCmd & "@RowsI,"
        SqlCmd = SqlCmd & "@OnOffI,"
        SqlCmd = SqlCmd & "@RowsB,"
        SqlCmd = SqlCmd & "@OnOffB,"
        SqlCmd = SqlCmd & "@WakuWidth1,"
        SqlCmd = SqlCmd & "@WakuWidth2,"
        SqlCmd = SqlCmd & "@WakuWidth3,"
        SqlCmd = SqlCmd & "@WakuWidth4,"
        SqlCmd = SqlCmd & "@WakuWidth5,"
        SqlCmd = SqlCmd & "@WakuWidth6,"
        SqlCmd = SqlCmd & "@WakuWidth7,"
        SqlCmd = SqlCmd & "@WakuWidth8,"
        SqlCmd = SqlCmd & "@WakuWidth9,"
        SqlCmd = SqlCmd & "@WakuHeight1,"
        SqlCmd = SqlCmd & "@WakuHeight2)"

        Try
            ' The parameter collection is emptied so that bindings from a previous insert with
            ' other names cannot remain attached.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = data.Title
            ' The six row and on/off fields are bound as Int16 and the eleven frame sizes as
            ' Double.
            _command.Parameters.Add("@RowsO", DbType.Int16).Value = data.RowsO
            _command.Parameters.Add("@OnOffO", DbType.Int16).Value = data.OnOffO
            _command.Parameters.Add("@RowsI", DbType.Int16).Value = data.RowsI
            _command.Parameters.Add("@OnOffI", DbType.Int16).Value = data.OnOffI
            _command.Parameters.Add("@RowsB", DbType.Int16).Value = data.RowsB
            _command.Parameters.Add("@OnOffB", DbType.Int16).Value = data.OnOffB
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = data.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = data.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = data.WakuWidth3
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = data.WakuWidth4
            _command.Parameters.Add("@WakuWidth5", DbType.Double).Value = data.WakuWidth5
            _command.Parameters.Add("@WakuWidth6", DbType.Double).Value = data.WakuWidth6
            _command.Parameters.Add("@WakuWidth7", DbType.Double).Value = data.WakuWidth7
            _command.Parameters.Add("@WakuWidth8", DbType.Double).Value = data.WakuWidth8
            _command.Parameters.Add("@WakuWidth9", DbType.Double).Value = data.WakuWidth9
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = data.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = data.WakuHeight2

            _command.CommandText = SqlCmd
            ' ExecuteNonQuery's row count of 1 for a successful insert is folded to 0.
            ret = _command.ExecuteNonQuery()
            If ret > 0 Then ret = 0

        Catch ex As System.Data.SQLite.SQLiteException
            ' Database failures return the SQLite error code; any other exception returns 10000
            ' and sets _lastErrorMessage.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        InsertEstMojiListWWW = ret

    End Function
    ''' <summary>
    ''' Inserts the same frame layout as the WWW table without the row-count and on/off pairs:
    ''' TblID, a title, nine widths and two heights, thirteen columns in all.
    ''' </summary>
    Private Function InsertEstMojiListBWW(ByVal TblID As Integer, ByVal data As FileFormat.EstMojiListBWWxStructure, ByVal Flag_Tbl As Boolean) As Integer
        Dim ret As Integer = 0
        Dim SqlCmd As String
        Dim TblName As String

        ' True selects TblEstMojiListBWW and False selects EstMojiListBWW.
        If Flag_Tbl = True Then 'SBIMTblDb.DBを読む場合
            TblName = "TblEstMojiListBWW"
        Else
            TblName = "EstMojiListBWW"
        End If

        ' A Nothing structure returns 0 and no row is written.
        If data Is Nothing Then
            InsertEstMojiListBWW = ret
            Exit Function
        End If

        'SQL文の作成
        SqlCmd = "INSERT INTO " & TblName & "("
        ' The thirteen columns and thirteen placeholders must stay aligned in order and in name.
        SqlCmd = SqlCmd & "TblID,"
        SqlCmd = SqlCmd & "Title,"
        SqlCmd = SqlCmd & "WakuWidth1,"
        SqlCmd = SqlCmd & "WakuWidth2,"
        SqlCmd = SqlCmd & "WakuWidth3,"
        SqlCmd = SqlCmd & "WakuWidth4,"
        SqlCmd = SqlCmd & "WakuWidth5,"
        SqlCmd = SqlCmd & "WakuWidth6,"
        SqlCmd = SqlCmd & "WakuWidth7,"
        SqlCmd = SqlCmd & "WakuWidth8,"
        SqlCmd = SqlCmd & "WakuWidth9,"
        SqlCmd = SqlCmd & "WakuHeight1,"
        SqlCmd = SqlCmd & "WakuHeight2)"
        SqlCmd = SqlCmd & " VALUES (  "
        SqlCmd = SqlCmd & "@TblID,"
        SqlCmd = SqlCmd & "@Title,"
        SqlCmd = SqlCmd & "@WakuWidth1,"
        SqlCmd = SqlCmd & "@WakuWidth2,"
        SqlCmd = SqlCmd & "@WakuWidth3,"
        SqlCmd = SqlCmd & "@WakuWidth4,"
        SqlCmd = SqlCmd & "@WakuWidth5,"
        SqlCmd = SqlCmd & "@WakuWidth6,"
        SqlCmd = SqlCmd & "@WakuWidth7,"
        SqlCmd = SqlCmd & "@WakuWidth8,"
        SqlCmd = SqlCmd & "@WakuWidth9,"
        SqlCmd = SqlCmd & "@WakuHeight1,"
        SqlCmd = SqlCmd & "@WakuHeight2)"

        Try
            ' Previous bindings on the shared _command are cleared before the thirteen parameters
            ' below are added.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = data.Title
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = data.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = data.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = data.WakuWidth3
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = data.WakuWidth4
            _command.Parameters.Add("@WakuWidth5", DbType.Double).Value = data.WakuWidth5
            _command.Parameters.Add("@WakuWidth6", DbType.Double).Value = data.WakuWidth6
            _command.Parameters.Add("@WakuWidth7", DbType.Double).Value = data.WakuWidth7
            _command.Parameters.Add("@WakuWidth8", DbType.Double).Value = data.WakuWidth8
            _command.Parameters.Add("@WakuWidth9", DbType.Double).Value = data.WakuWidth9
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = data.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = data.WakuHeight2

            _command.CommandText = SqlCmd
            ret = _command.ExecuteNonQuery()
            ' A positive count of affected rows becomes 0, matching every other insert in this
            ' class.
            If ret > 0 Then ret = 0

        Catch ex As System.Data.SQLite.SQLiteException
            ' SQLite exceptions return their error code; other exceptions record the message and
            ' return 10000.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = 10000
        End Try
        InsertEstMojiListBWW = ret

    End Function

#End Region
End Class
End Namespace
