' Writes one estimate drawing-list record to the database as a single INSERT. Two overloads of
' WriteDBData are chosen by the structure type passed in: the GGG structure, with its many titles,
' frame sizes, item texts, flags, orders and parameters, and the smaller BRA structure. Each
' overload picks a template table or a working table from EstTmplateFlg, builds a column list and
' a matching placeholder list, then clears and refills the parameters of the shared _command field
' and executes it. Both return 0 on success or for a skipped Nothing record, the SQLite error code
' for a database error, and 10000 for any other exception.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SQLite
Imports FileFormat
Imports SCD

Namespace GarroLor
Partial Public Class Database

#Region "DBにデータを登録"
    Private Function WriteDBData(ByVal TblID As Integer,
                                 ByVal EstZumen As FileFormat.EstZumenListGGGxStructure,
                                 ByVal EstTmplateFlg As Boolean) As Integer
        '戻り値
        Dim retCode As Integer = 0

        ' The statement is built by appending one fragment per column, so each column is easy to
        ' add or remove, but every edit must be mirrored in the placeholder list and in the
        ' parameter block below.
        Dim SQL As String
        Dim tblName As String

        ' The table name is the only text concatenated into the SQL, and it can only be one of
        ' these two literals: the Tbl-prefixed table when the caller is saving a template, and the
        ' plain table otherwise.
        If EstTmplateFlg Then
            tblName = "TblEstZumenListGGG"
        Else
            tblName = "EstZumenListGGG"
        End If

        '------------------------------------------------------------
        'データをEstZumenListGGGに登録
        '------------------------------------------------------------
        If EstZumen Is Nothing Then
            ' A Nothing record is skipped without touching the database and returns 0, the same
            ' value as a successful insert, so callers cannot tell a skip from a write by the
            ' return code alone.
            Return retCode
        End If

        'SQL文をセット
        SQL = "INSERT INTO " & tblName & "("
        ' The column names here pair with the placeholders after VALUES by position, so the nth
        ' column receives the nth placeholder. Inserting a column in the middle of one list but
        ' not the other silently stores values in the wrong columns.
        SQL &= "TblID,"
        SQL &= "TitleFGG,"
        SQL &= "TitleCFG,"
        SQL &= "TitleGGG,"
        SQL &= "TitleCGG,"
        SQL &= "TitleFBB,"
        SQL &= "TitleCFB,"
        SQL &= "TitleBBB,"
        SQL &= "TitleCBB,"
        SQL &= "Scale,"
        SQL &= "SlabAtuGGG,"
        SQL &= "SlabAtuFGU,"
        SQL &= "SlabAtuFGD,"
        SQL &= "SuteAtu,"
        SQL &= "GuriAtu,"
        SQL &= "SlabSuteGuriDeLength,"
        SQL &= "WakuWidth1,"
        SQL &= "WakuWidth2,"
        SQL &= "WakuHeight1,"
        SQL &= "WakuHeight2,"
        SQL &= "WakuHeight3,"
        SQL &= "WakuHeight4,"
        SQL &= "NoDataDraw,"
        SQL &= "ItemText1,"
        SQL &= "ItemText2,"
        SQL &= "ItemText3,"
        SQL &= "ItemText4,"
        SQL &= "ItemText5,"
        SQL &= "ItemText6,"
        SQL &= "ItemText7,"
        SQL &= "ItemText8,"
        SQL &= "ItemText9,"
        SQL &= "ItemText10,"
        SQL &= "Item1OnOff1,"
        SQL &= "Item1OnOff2,"
        SQL &= "Item1OnOff3,"
        SQL &= "Item1OnOff4,"
        SQL &= "Item1OnOff5,"
        SQL &= "Item1OnOff6,"
        SQL &= "Item1OnOff7,"
        SQL &= "Item1OnOff8,"
        SQL &= "Item1OnOff9,"
        SQL &= "Item1OnOff10,"
        SQL &= "Item1OnOff11,"
        SQL &= "Item1OnOff12,"
        SQL &= "Item1Order1,"
        SQL &= "Item1Order2,"
        SQL &= "Item1Order3,"
        SQL &= "Item1Order4,"
        SQL &= "Item1Order5,"
        SQL &= "Item1Order6,"
        SQL &= "Item1Order7,"
        SQL &= "Item1Order8,"
        SQL &= "Item1Order9,"
        SQL &= "Item1Order10,"
        SQL &= "Item1Order11,"
        SQL &= "Item1Order12,"
        SQL &= "ItemText11,"
        SQL &= "ItemText12,"
        SQL &= "ItemText13,"
        SQL &= "ItemText14,"
        SQL &= "ItemText15,"
        SQL &= "DanOnOff5,"
        SQL &= "DanOnOff6,"
        SQL &= "DanOnOff8,"
        SQL &= "DanOnOff20,"
        SQL &= "FGZprm11,"
        SQL &= "FGZprm12,"
        SQL &= "FGZprm13,"
        SQL &= "FGZprm14,"
        SQL &= "FGZprm15,"
        SQL &= "FGZprm16,"
        SQL &= "FGZprm17,"
        SQL &= "FGZprm18,"
        SQL &= "GZprm11,"
        SQL &= "GZprm12,"
        SQL &= "GZprm13,"
        SQL &= "GZprm14,"
        SQL &= "GZprm15,"
        SQL &= "GZprm16,"
        SQL &= "GZprm17,"
        SQL &= "GZprm18,"
        SQL &= "AutoCalcSize,"
        SQL &= "WakuWidth2A,"
        SQL &= "WakuWidth2B,"
        SQL &= "WakuHeight3A,"
        SQL &= "WakuHeight3B,"
        SQL &= "MainRebarListType,"
        SQL &= "SuteGuriSunpo,"
        SQL &= "RebarNumberOnOff,"
        SQL &= "ItiRanAllFloor,"
        SQL &= "ListStirrupKaubriUD,"
        SQL &= "ListStirrupKaubriLR,"
        SQL &= "ListRebarInterval,"
        SQL &= "MojiOnOff2,"
        SQL &= "MojiOnOff18,"
        ' The closing parenthesis of the column list sits on the last column, so a column added
        ' after WakuWidth4 needs this fragment's ")" moved and a comma added.
        SQL &= "WakuWidth4)"
        ' The leading space keeps "VALUES" separate from the ")" that closes the column list, and
        ' the extra spaces inside the parenthesis are harmless to the SQL parser.
        SQL &= " VALUES (  "
        ' Each @name placeholder must have a parameter of exactly the same name added below. A
        ' placeholder without a matching Add call, or a misspelled name, makes the execute fail,
        ' and that failure surfaces as a nonzero return code rather than an exception.
        SQL &= "@TblID,"
        SQL &= "@TitleFGG,"
        SQL &= "@TitleCFG,"
        SQL &= "@TitleGGG,"
        SQL &= "@TitleCGG,"
        SQL &= "@TitleFBB,"
        SQL &= "@TitleCFB,"
        SQL &= "@TitleBBB,"
        SQL &= "@TitleCBB,"
        SQL &= "@Scale,"
        SQL &= "@SlabAtuGGG,"
        SQL &= "@SlabAtuFGU,"
        SQL &= "@SlabAtuFGD,"
        SQL &= "@SuteAtu,"
        SQL &= "@GuriAtu,"
        SQL &= "@SlabSuteGuriDeLength,"
        SQL &= "@WakuWidth1,"
        SQL &= "@WakuWidth2,"
        SQL &= "@WakuHeight1,"
        SQL &= "@WakuHeight2,"
        SQL &= "@WakuHeight3,"
        SQL &= "@WakuHeight4,"
        SQL &= "@NoDataDraw,"
        SQL &= "@ItemText1,"
        SQL &= "@ItemText2,"
        SQL &= "@ItemText3,"
        SQL &= "@ItemText4,"
        SQL &= "@ItemText5,"
        SQL &= "@ItemText6,"
        SQL &= "@ItemText7,"
        SQL &= "@ItemText8,"
        SQL &= "@ItemText9,"
        SQL &= "@ItemText10,"
        SQL &= "@Item1OnOff1,"
        SQL &= "@Item1OnOff2,"
        SQL &= "@Item1OnOff3,"
        SQL &= "@Item1OnOff4,"
        SQL &= "@Item1OnOff5,"
        SQL &= "@Item1OnOff6,"
        SQL &= "@Item1OnOff7,"
        SQL &= "@Item1OnOff8,"
        SQL &= "@Item1OnOff9,"
        SQL &= "@Item1OnOff10,"
        SQL &= "@Item1OnOff11,"
        SQL &= "@Item1OnOff12,"
        SQL &= "@Item1Order1,"
        SQL &= "@Item1Order2,"
        SQL &= "@Item1Order3,"
        SQL &= "@Item1Order4,"
        SQL &= "@Item1Order5,"
        SQL &= "@Item1Order6,"
        SQL &= "@Item1Order7,"
        SQL &= "@Item1Order8,"
        SQL &= "@Item1Order9,"
        SQL &= "@Item1Order10,"
        SQL &= "@Item1Order11,"
        SQL &= "@Item1Order12,"
        SQL &= "@ItemText11,"
        SQL &= "@ItemText12,"
        SQL &= "@ItemText13,"
        SQL &= "@ItemText14,"
        SQL &= "@ItemText15,"
        SQL &= "@DanOnOff5,"
        SQL &= "@DanOnOff6,"
        SQL &= "@DanOnOff8,"
        SQL &= "@DanOnOff20,"
        SQL &= "@FGZprm11,"
        SQL &= "@FGZprm12,"
        SQL &= "@FGZprm13,"
        SQL &= "@FGZprm14,"
        SQL &= "@FGZprm15,"
        SQL &= "@FGZprm16,"
        SQL &= "@FGZprm17,"
        SQL &= "@FGZprm18,"
        SQL &= "@GZprm11,"
        SQL &= "@GZprm12,"
        SQL &= "@GZprm13,"
        SQL &= "@GZprm14,"
        SQL &= "@GZprm15,"
        SQL &= "@GZprm16,"
        SQL &= "@GZprm17,"
        SQL &= "@GZprm18,"
        SQL &= "@AutoCalcSize,"
        SQL &= "@WakuWidth2A,"
        SQL &= "@WakuWidth2B,"
        SQL &= "@WakuHeight3A,"
        SQL &= "@WakuHeight3B,"
        SQL &= "@MainRebarListType,"
        SQL &= "@SuteGuriSunpo,"
        SQL &= "@RebarNumberOnOff,"
        SQL &= "@ItiRanAllFloor,"
        SQL &= "@ListStirrupKaubriUD,"
        SQL &= "@ListStirrupKaubriLR,"
        SQL &= "@ListRebarInterval,"
        SQL &= "@MojiOnOff2,"
        SQL &= "@MojiOnOff18,"
        ' Like the column list, the placeholder list ends here with its own ")", so both lists
        ' must gain an entry at the same position when the table grows.
        SQL &= "@WakuWidth4)"
        ' Any exception from building parameters or executing is caught below and turned into a
        ' return code, so this method never throws to its caller for database problems. The
        ' parameters are cleared first because _command is shared, and values left from an earlier
        ' insert into another table would otherwise still be attached.
        Try
            '変数をクリア
            _command.Parameters.Clear()
            'パラメータ設定
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            ' Titles and item texts are bound as strings straight from the structure fields. The
            ' SQL text never contains these values, so quotes or other special characters in a
            ' title are stored as they are.
            _command.Parameters.Add("@TitleFGG", DbType.String).Value = EstZumen.TitleFGG
            _command.Parameters.Add("@TitleCFG", DbType.String).Value = EstZumen.TitleCFG
            _command.Parameters.Add("@TitleGGG", DbType.String).Value = EstZumen.TitleGGG
            _command.Parameters.Add("@TitleCGG", DbType.String).Value = EstZumen.TitleCGG
            _command.Parameters.Add("@TitleFBB", DbType.String).Value = EstZumen.TitleFBB
            _command.Parameters.Add("@TitleCFB", DbType.String).Value = EstZumen.TitleCFB
            _command.Parameters.Add("@TitleBBB", DbType.String).Value = EstZumen.TitleBBB
            _command.Parameters.Add("@TitleCBB", DbType.String).Value = EstZumen.TitleCBB
            ' Scale, slab and layer thicknesses, and frame widths and heights are bound as Double,
            ' so fractional values such as a scale of 0.5 keep their decimals.
            _command.Parameters.Add("@Scale", DbType.Double).Value = EstZumen.Scale
            _command.Parameters.Add("@SlabAtuGGG", DbType.Double).Value = EstZumen.SlabAtuGGG
            _command.Parameters.Add("@SlabAtuFGU", DbType.Double).Value = EstZumen.SlabAtuFGU
            _command.Parameters.Add("@SlabAtuFGD", DbType.Double).Value = EstZumen.SlabAtuFGD
            _command.Parameters.Add("@SuteAtu", DbType.Double).Value = EstZumen.SuteAtu
            _command.Parameters.Add("@GuriAtu", DbType.Double).Value = EstZumen.GuriAtu
            _command.Parameters.Add("@SlabSuteGuriDeLength", DbType.Double).Value = EstZumen.SlabSuteGuriDeLength
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = EstZumen.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = EstZumen.WakuWidth2
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = EstZumen.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = EstZumen.WakuHeight2
            _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = EstZumen.WakuHeight3
            _command.Parameters.Add("@WakuHeight4", DbType.Double).Value = EstZumen.WakuHeight4
            ' Flag-like fields such as NoDataDraw and the OnOff and Order groups are bound as
            ' Int16, matching the small integer values the structure carries for switches and sort
            ' positions.
            _command.Parameters.Add("@NoDataDraw", DbType.Int16).Value = EstZumen.NoDataDraw
            _command.Parameters.Add("@ItemText1", DbType.String).Value = EstZumen.ItemText1
            _command.Parameters.Add("@ItemText2", DbType.String).Value = EstZumen.ItemText2
            _command.Parameters.Add("@ItemText3", DbType.String).Value = EstZumen.ItemText3
            _command.Parameters.Add("@ItemText4", DbType.String).Value = EstZumen.ItemText4
            _command.Parameters.Add("@ItemText5", DbType.String).Value = EstZumen.ItemText5
            _command.Parameters.Add("@ItemText6", DbType.String).Value = EstZumen.ItemText6
            _command.Parameters.Add("@ItemText7", DbType.String).Value = EstZumen.ItemText7
            _command.Parameters.Add("@ItemText8", DbType.String).Value = EstZumen.ItemText8
            _command.Parameters.Add("@ItemText9", DbType.String).Value = EstZumen.ItemText9
            _command.Parameters.Add("@ItemText10", DbType.String).Value = EstZumen.ItemText10
            ' The twelve Item1OnOff flags and the twelve Item1Order values are separate columns
            ' rather than a list, so raising the item count means adding columns here, in both SQL
            ' lists, and in the structure.
            _command.Parameters.Add("@Item1OnOff1", DbType.Int16).Value = EstZumen.Item1OnOff1
            _command.Parameters.Add("@Item1OnOff2", DbType.Int16).Value = EstZumen.Item1OnOff2
            _command.Parameters.Add("@Item1OnOff3", DbType.Int16).Value = EstZumen.Item1OnOff3
            _command.Parameters.Add("@Item1OnOff4", DbType.Int16).Value = EstZumen.Item1OnOff4
            _command.Parameters.Add("@Item1OnOff5", DbType.Int16).Value = EstZumen.Item1OnOff5
            _command.Parameters.Add("@Item1OnOff6", DbType.Int16).Value = EstZumen.Item1OnOff6
            _command.Parameters.Add("@Item1OnOff7", DbType.Int16).Value = EstZumen.Item1OnOff7
            _command.Parameters.Add("@Item1OnOff8", DbType.Int16).Value = EstZumen.Item1OnOff8
            _command.Parameters.Add("@Item1OnOff9", DbType.Int16).Value = EstZumen.Item1OnOff9
            _command.Parameters.Add("@Item1OnOff10", DbType.Int16).Value = EstZumen.Item1OnOff10
            _command.Parameters.Add("@Item1OnOff11", DbType.Int16).Value = EstZumen.Item1OnOff11
            _command.Parameters.Add("@Item1OnOff12", DbType.Int16).Value = EstZumen.Item1OnOff12
            _command.Parameters.Add("@Item1Order1", DbType.Int16).Value = EstZumen.Item1Order1
            _command.Parameters.Add("@Item1Order2", DbType.Int16).Value = EstZumen.Item1Order2
            _command.Parameters.Add("@Item1Order3", DbType.Int16).Value = EstZumen.Item1Order3
            _command.Parameters.Add("@Item1Order4", DbType.Int16).Value = EstZumen.Item1Order4
            _command.Parameters.Add("@Item1Order5", DbType.Int16).Value = EstZumen.Item1Order5
            _command.Parameters.Add("@Item1Order6", DbType.Int16).Value = EstZumen.Item1Order6
            _command.Parameters.Add("@Item1Order7", DbType.Int16).Value = EstZumen.Item1Order7
            _command.Parameters.Add("@Item1Order8", DbType.Int16).Value = EstZumen.Item1Order8
            _command.Parameters.Add("@Item1Order9", DbType.Int16).Value = EstZumen.Item1Order9
            _command.Parameters.Add("@Item1Order10", DbType.Int16).Value = EstZumen.Item1Order10
            _command.Parameters.Add("@Item1Order11", DbType.Int16).Value = EstZumen.Item1Order11
            _command.Parameters.Add("@Item1Order12", DbType.Int16).Value = EstZumen.Item1Order12
            _command.Parameters.Add("@ItemText11", DbType.String).Value = EstZumen.ItemText11
            _command.Parameters.Add("@ItemText12", DbType.String).Value = EstZumen.ItemText12
            _command.Parameters.Add("@ItemText13", DbType.String).Value = EstZumen.ItemText13
            _command.Parameters.Add("@ItemText14", DbType.String).Value = EstZumen.ItemText14
            _command.Parameters.Add("@ItemText15", DbType.String).Value = EstZumen.ItemText15
            _command.Parameters.Add("@DanOnOff5", DbType.Int16).Value = EstZumen.DanOnOff5
            _command.Parameters.Add("@DanOnOff6", DbType.Int16).Value = EstZumen.DanOnOff6
            _command.Parameters.Add("@DanOnOff8", DbType.Int16).Value = EstZumen.DanOnOff8
            _command.Parameters.Add("@DanOnOff20", DbType.Int16).Value = EstZumen.DanOnOff20
            ' Within each parameter group, FGZprm11 and FGZprm15 are bound as Int16 and the rest
            ' as Double, and the GZprm group below repeats this pattern. A new member of either
            ' group should take the type its structure field actually holds.
            _command.Parameters.Add("@FGZprm11", DbType.Int16).Value = EstZumen.FGZprm11
            _command.Parameters.Add("@FGZprm12", DbType.Double).Value = EstZumen.FGZprm12
            _command.Parameters.Add("@FGZprm13", DbType.Double).Value = EstZumen.FGZprm13
            _command.Parameters.Add("@FGZprm14", DbType.Double).Value = EstZumen.FGZprm14
            _command.Parameters.Add("@FGZprm15", DbType.Int16).Value = EstZumen.FGZprm15
            _command.Parameters.Add("@FGZprm16", DbType.Double).Value = EstZumen.FGZprm16
            _command.Parameters.Add("@FGZprm17", DbType.Double).Value = EstZumen.FGZprm17
            _command.Parameters.Add("@FGZprm18", DbType.Double).Value = EstZumen.FGZprm18
            _command.Parameters.Add("@GZprm11", DbType.Int16).Value = EstZumen.GZprm11
            _command.Parameters.Add("@GZprm12", DbType.Double).Value = EstZumen.GZprm12
            _command.Parameters.Add("@GZprm13", DbType.Double).Value = EstZumen.GZprm13
            _command.Parameters.Add("@GZprm14", DbType.Double).Value = EstZumen.GZprm14
            _command.Parameters.Add("@GZprm15", DbType.Int16).Value = EstZumen.GZprm15
            _command.Parameters.Add("@GZprm16", DbType.Double).Value = EstZumen.GZprm16
            _command.Parameters.Add("@GZprm17", DbType.Double).Value = EstZumen.GZprm17
            _command.Parameters.Add("@GZprm18", DbType.Double).Value = EstZumen.GZprm18
            ' AutoCalcSize and the A/B frame variants follow the original frame fields, but they
            ' are still bound by name, so their place in this block does not need to match their
            ' place in the column list.
            _command.Parameters.Add("@AutoCalcSize", DbType.Int16).Value = EstZumen.AutoCalcSize
            _command.Parameters.Add("@WakuWidth2A", DbType.Double).Value = EstZumen.WakuWidth2A
            _command.Parameters.Add("@WakuWidth2B", DbType.Double).Value = EstZumen.WakuWidth2B
            _command.Parameters.Add("@WakuHeight3A", DbType.Double).Value = EstZumen.WakuHeight3A
            _command.Parameters.Add("@WakuHeight3B", DbType.Double).Value = EstZumen.WakuHeight3B
            _command.Parameters.Add("@MainRebarListType", DbType.Int16).Value = EstZumen.MainRebarListType
            _command.Parameters.Add("@SuteGuriSunpo", DbType.Int16).Value = EstZumen.SuteGuriSunpo
            _command.Parameters.Add("@RebarNumberOnOff", DbType.Int16).Value = EstZumen.RebarNumberOnOff
            _command.Parameters.Add("@ItiRanAllFloor", DbType.Int16).Value = EstZumen.ItiRanAllFloor
            ' The stirrup cover and rebar interval values are bound as Double like the other
            ' lengths, while MainRebarListType, SuteGuriSunpo and the OnOff switches around them
            ' stay Int16.
            _command.Parameters.Add("@ListStirrupKaubriUD", DbType.Double).Value = EstZumen.ListStirrupKaubriUD
            _command.Parameters.Add("@ListStirrupKaubriLR", DbType.Double).Value = EstZumen.ListStirrupKaubriLR
            _command.Parameters.Add("@ListRebarInterval", DbType.Double).Value = EstZumen.ListRebarInterval
            _command.Parameters.Add("@MojiOnOff2", DbType.Int16).Value = EstZumen.MojiOnOff2
            _command.Parameters.Add("@MojiOnOff18", DbType.Int16).Value = EstZumen.MojiOnOff18
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = EstZumen.WakuWidth4
            'SQL実行
            _command.CommandText = SQL
            ' CommandText is set only after all parameters exist, and ExecuteNonQuery returns the
            ' number of rows inserted, which is 1 for this single-row INSERT.
            retCode = _command.ExecuteNonQuery()
            ' The row count is collapsed into the success code: a result of 1 becomes 0, and a
            ' result of 0 also stays 0. A positive count therefore never reaches the caller.
            If retCode > 0 Then retCode = 0
        Catch sqlite_ex As SQLiteException
            ' A database-level failure, such as a duplicate key or a missing table, returns
            ' SQLite's result code, for example 19 for a constraint violation. _lastErrorMessage
            ' is not written in this branch, so it keeps any earlier message.
            retCode = sqlite_ex.ErrorCode
        Catch ex As Exception
            ' Any other exception, such as an invalid cast while assigning a parameter value,
            ' records its message for the caller to read through _lastErrorMessage.
            _lastErrorMessage = ex.Message
            ' 10000 is the fixed code for a non-SQLite exception, so callers can tell it apart
            ' from the success value 0 by testing the return value.
            retCode = 10000
        End Try

        ' A single exit point returns 0, the SQLite error code, or 10000, depending on which path
        ' above set retCode.
        Return retCode
    End Function
    ''' <summary>
    ''' The BRA overload follows the same flow as the GGG one: it picks a table, skips a Nothing
    ''' record, builds matching column and placeholder lists, rebinds the shared _command and maps
    ''' the outcome to 0, an SQLite code, or 10000. The compiler selects this overload when the
    ''' caller passes an EstZumenListBRAxStructure.
    ''' </summary>
    Private Function WriteDBData(ByVal TblID As Integer,
                                 ByVal EstZumen As FileFormat.EstZumenListBRAxStructure,
                                 ByVal EstTmplateFlg As Boolean) As Integer
        '戻り値
        Dim retCode As Integer = 0

        Dim SQL As String
        Dim tblName As String

        ' As in the GGG overload, the flag chooses between the template table TblEstZumenListBRA
        ' and the working table EstZumenListBRA, and these are the only two names that can reach
        ' the SQL.
        If EstTmplateFlg Then
            tblName = "TblEstZumenListBRA"
        Else
            tblName = "EstZumenListBRA"
        End If

        '------------------------------------------------------------
        'データをEstZumenListBRAに登録
        '------------------------------------------------------------
        If EstZumen Is Nothing Then
            ' A Nothing BRA record also returns 0 without any database call, so a missing record
            ' looks like a successful insert to the caller.
            Return retCode
        End If

        'SQL文をセット
        SQL = "INSERT INTO " & tblName & "("
        ' The BRA row has a single Title instead of the eight title columns of GGG, and seven
        ' OnOff/Order pairs instead of twelve. The column list and the VALUES list below must stay
        ' in the same order.
        SQL &= "TblID,"
        SQL &= "Title,"
        SQL &= "Scale,"
        SQL &= "WakuWidth1,"
        SQL &= "WakuWidth2,"
        SQL &= "WakuHeight1,"
        SQL &= "WakuHeight2,"
        SQL &= "WakuHeight3,"
        SQL &= "ItemText1,"
        SQL &= "ItemText2,"
        SQL &= "ItemText3,"
        SQL &= "Item1OnOff1,"
        SQL &= "Item1OnOff2,"
        SQL &= "Item1OnOff3,"
        SQL &= "Item1OnOff4,"
        SQL &= "Item1OnOff5,"
        SQL &= "Item1OnOff6,"
        SQL &= "Item1OnOff7,"
        SQL &= "Item1Order1,"
        SQL &= "Item1Order2,"
        SQL &= "Item1Order3,"
        SQL &= "Item1Order4,"
        SQL &= "Item1Order5,"
        SQL &= "Item1Order6,"
        SQL &= "Item1Order7,"
        ' ItemText4 through ItemText8 come after the Order columns rather than next to ItemText1
        ' to ItemText3. That ordering is fine as long as the placeholder list repeats it exactly.
        SQL &= "ItemText4,"
        SQL &= "ItemText5,"
        SQL &= "ItemText6,"
        SQL &= "ItemText7,"
        SQL &= "ItemText8,"
        ' AutoCalcSize closes the column list, so a new last column must take over this ")".
        SQL &= "AutoCalcSize)"
        SQL &= " VALUES (  "
        SQL &= "@TblID,"
        SQL &= "@Title,"
        SQL &= "@Scale,"
        SQL &= "@WakuWidth1,"
        SQL &= "@WakuWidth2,"
        SQL &= "@WakuHeight1,"
        SQL &= "@WakuHeight2,"
        SQL &= "@WakuHeight3,"
        SQL &= "@ItemText1,"
        SQL &= "@ItemText2,"
        SQL &= "@ItemText3,"
        SQL &= "@Item1OnOff1,"
        SQL &= "@Item1OnOff2,"
        SQL &= "@Item1OnOff3,"
        SQL &= "@Item1OnOff4,"
        SQL &= "@Item1OnOff5,"
        SQL &= "@Item1OnOff6,"
        SQL &= "@Item1OnOff7,"
        SQL &= "@Item1Order1,"
        SQL &= "@Item1Order2,"
        SQL &= "@Item1Order3,"
        SQL &= "@Item1Order4,"
        SQL &= "@Item1Order5,"
        SQL &= "@Item1Order6,"
        SQL &= "@Item1Order7,"
        SQL &= "@ItemText4,"
        SQL &= "@ItemText5,"
        SQL &= "@ItemText6,"
        SQL &= "@ItemText7,"
        SQL &= "@ItemText8,"
        ' The placeholder list mirrors the column list one for one and ends with the same
        ' AutoCalcSize entry.
        SQL &= "@AutoCalcSize)"
        Try
            '変数をクリア
            _command.Parameters.Clear()
            'パラメータ設定
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            ' As in the GGG overload, parameters are matched to placeholders by name, and the
            ' Clear call just before this block drops any parameters left over from a previous
            ' insert on the shared command.
            _command.Parameters.Add("@Title", DbType.String).Value = EstZumen.Title
            _command.Parameters.Add("@Scale", DbType.Double).Value = EstZumen.Scale
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = EstZumen.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = EstZumen.WakuWidth2
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = EstZumen.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = EstZumen.WakuHeight2
            _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = EstZumen.WakuHeight3
            _command.Parameters.Add("@ItemText1", DbType.String).Value = EstZumen.ItemText1
            _command.Parameters.Add("@ItemText2", DbType.String).Value = EstZumen.ItemText2
            _command.Parameters.Add("@ItemText3", DbType.String).Value = EstZumen.ItemText3
            _command.Parameters.Add("@Item1OnOff1", DbType.Int16).Value = EstZumen.Item1OnOff1
            _command.Parameters.Add("@Item1OnOff2", DbType.Int16).Value = EstZumen.Item1OnOff2
            _command.Parameters.Add("@Item1OnOff3", DbType.Int16).Value = EstZumen.Item1OnOff3
            _command.Parameters.Add("@Item1OnOff4", DbType.Int16).Value = EstZumen.Item1OnOff4
            _command.Parameters.Add("@Item1OnOff5", DbType.Int16).Value = EstZumen.Item1OnOff5
            _command.Parameters.Add("@Item1OnOff6", DbType.Int16).Value = EstZumen.Item1OnOff6
            _command.Parameters.Add("@Item1OnOff7", DbType.Int16).Value = EstZumen.Item1OnOff7
            _command.Parameters.Add("@Item1Order1", DbType.Int16).Value = EstZumen.Item1Order1
            _command.Parameters.Add("@Item1Order2", DbType.Int16).Value = EstZumen.Item1Order2
            _command.Parameters.Add("@Item1Order3", DbType.Int16).Value = EstZumen.Item1Order3
            _command.Parameters.Add("@Item1Order4", DbType.Int16).Value = EstZumen.Item1Order4
            _command.Parameters.Add("@Item1Order5", DbType.Int16).Value = EstZumen.Item1Order5
            _command.Parameters.Add("@Item1Order6", DbType.Int16).Value = EstZumen.Item1Order6
            _command.Parameters.Add("@Item1Order7", DbType.Int16).Value = EstZumen.Item1Order7
            _command.Parameters.Add("@ItemText4", DbType.String).Value = EstZumen.ItemText4
            _command.Parameters.Add("@ItemText5", DbType.String).Value = EstZumen.ItemText5
            _command.Parameters.Add("@ItemText6", DbType.String).Value = EstZumen.ItemText6
            _command.Parameters.Add("@ItemText7", DbType.String).Value = EstZumen.ItemText7
            _command.Parameters.Add("@ItemText8", DbType.String).Value = EstZumen.ItemText8
            ' AutoCalcSize is bound as Int16 here as in the GGG table, so both tables store this
            ' switch with the same type.
            _command.Parameters.Add("@AutoCalcSize", DbType.Int16).Value = EstZumen.AutoCalcSize
            'SQL実行
            _command.CommandText = SQL
            ' A successful single-row insert returns 1 from ExecuteNonQuery.
            retCode = _command.ExecuteNonQuery()
            ' The row count of 1 is mapped to 0, so callers of both overloads can check for
            ' success with the same test.
            If retCode > 0 Then retCode = 0
        Catch sqlite_ex As SQLiteException
            ' Database errors return the SQLite result code directly, and as in the GGG overload
            ' the message is not stored.
            retCode = sqlite_ex.ErrorCode
        Catch ex As Exception
            ' Only non-SQLite exceptions update _lastErrorMessage, so callers should read it only
            ' after a 10000 result.
            _lastErrorMessage = ex.Message
            retCode = 10000
        End Try

        ' The caller receives 0 for success or a skipped record, the SQLite code, or 10000, the
        ' same set of outcomes as the GGG overload.
        Return retCode
    End Function
#End Region

End Class
End Namespace
