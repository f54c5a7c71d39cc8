' Inserts one FileFormat.EstZumenListCCCxStructure record into SQLite, tagged with the caller's
' TblID, and writes it to one of two tables chosen by a Boolean flag. The SQL text is built as a
' fixed column list followed by a matching list of named placeholders. The values are then bound
' on the class's shared _command object, which is reused between calls, so its parameter
' collection is cleared before binding. The method returns a status code rather than a row count:
' 0 for a completed insert or a null record, the SQLiteException error code for a database error,
' and 10000 for any other exception, whose message is kept in _lastErrorMessage.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "コネクション"
    ''' <summary>
    ''' [EstZumenListCCC]にデータを追加
    ''' </summary>
    ''' <param name="TblID">TblID</param>
    ''' <param name="fdat">データ</param>
    Private Function InsertEstZumenListCCC(ByVal TblID As Integer, ByVal fdat As FileFormat.EstZumenListCCCxStructure, ByVal tblFlg As Boolean) As Integer
        InsertEstZumenListCCC = 0

        ' cnt holds the status that every exit path returns. It starts at 0, so the null-record
        ' exit below also reports 0.
        Dim cnt As Integer = 0

        ' strSQL gathers the whole INSERT statement. It is built fully before any parameter is
        ' bound, and it is assigned to the command only after binding.
        Dim strSQL As String
        Dim tblName As String
        ' Table names cannot be passed as SQL parameters, so the name is joined into the text. It
        ' can only be one of the two literals below. For example, tblFlg = True produces "INSERT
        ' INTO TblEstZumenListCCC(" and False produces "INSERT INTO EstZumenListCCC(".
        If tblFlg = True Then
            tblName = "TblEstZumenListCCC"
        Else
            tblName = "EstZumenListCCC"
        End If


        ' A missing record returns 0 without touching the database. A caller therefore cannot tell
        ' this case from a completed insert by the return value alone.
        If fdat Is Nothing Then
            Return cnt
        End If

        ' The column list below and the VALUES list after it must stay aligned position by
        ' position: 97 columns and 97 placeholders. Adding or removing a column means editing both
        ' lists and adding or removing the matching parameter in the Try block. A count mismatch
        ' makes SQLite reject the statement.
        strSQL = "INSERT INTO " & tblName & "("

        strSQL &= "TblID,"
        strSQL &= "TitleFCC,"
        strSQL &= "TitleCCC,"
        strSQL &= "TitlePPP,"
        strSQL &= "Scale,"
        strSQL &= "WakuWidth1,"
        strSQL &= "WakuWidth2,"
        strSQL &= "WakuWidth3,"
        strSQL &= "WakuHeight1,"
        strSQL &= "WakuHeight2,"
        strSQL &= "WakuHeight3,"
        strSQL &= "NoDataDraw,"
        strSQL &= "ItemText1,"
        strSQL &= "ItemText2,"
        strSQL &= "ItemText3,"
        strSQL &= "ItemText4,"
        strSQL &= "ItemText5,"
        strSQL &= "ItemText6,"
        strSQL &= "ItemText7,"
        strSQL &= "ItemText8,"
        strSQL &= "ItemText9,"
        strSQL &= "ItemText10,"
        strSQL &= "ItemText11,"
        strSQL &= "ItemText12,"
        ' These columns are not grouped by name. Item1OnOff1 sits among the MojiOnOff columns, and
        ' its partners Item1OnOff2 to 16 start in the next group. The placeholder list must repeat
        ' this exact order.
        strSQL &= "DanOnOff2,"
        strSQL &= "MojiOnOff2,"
        strSQL &= "WakuWidth4,"
        strSQL &= "Waku2,"
        strSQL &= "MojiOnOff14,"
        strSQL &= "MojiOnOff11,"
        strSQL &= "MojiOnOff16,"
        strSQL &= "Item1OnOff1,"
        strSQL &= "MojiOnOff15,"

        strSQL &= "Item1OnOff2,"
        strSQL &= "Item1OnOff3,"
        strSQL &= "Item1OnOff4,"
        strSQL &= "Item1OnOff5,"
        strSQL &= "Item1OnOff6,"
        strSQL &= "Item1OnOff7,"
        strSQL &= "Item1OnOff8,"
        strSQL &= "Item1OnOff9,"
        strSQL &= "Item1OnOff10,"
        strSQL &= "Item1OnOff11,"
        strSQL &= "Item1OnOff12,"
        strSQL &= "Item1OnOff13,"
        strSQL &= "Item1OnOff14,"
        strSQL &= "Item1OnOff15,"
        strSQL &= "Item1OnOff16,"

        ' Item1Order runs from 1 to 17, while the Item1OnOff group runs only from 1 to 16. The two
        ' sets have different lengths.
        strSQL &= "Item1Order1,"
        strSQL &= "Item1Order2,"
        strSQL &= "Item1Order3,"
        strSQL &= "Item1Order4,"
        strSQL &= "Item1Order5,"
        strSQL &= "Item1Order6,"
        strSQL &= "Item1Order7,"
        strSQL &= "Item1Order8,"
        strSQL &= "Item1Order9,"
        strSQL &= "Item1Order10,"
        strSQL &= "Item1Order11,"
        strSQL &= "Item1Order12,"
        strSQL &= "Item1Order13,"
        strSQL &= "Item1Order14,"
        strSQL &= "Item1Order15,"
        strSQL &= "Item1Order16,"
        strSQL &= "Item1Order17,"

        strSQL &= "ItemText13,"
        strSQL &= "ItemText14,"
        strSQL &= "ItemText15,"
        strSQL &= "ItemText16,"
        strSQL &= "ItemText17,"
        strSQL &= "ItemText18,"
        strSQL &= "ItemText19,"
        strSQL &= "ItemText20,"
        strSQL &= "ItemText21,"
        strSQL &= "ItemText22,"
        strSQL &= "ItemText23,"

        ' Rebar17 is placed among the DanOnOff columns, and those columns are not in numeric
        ' order. The VALUES list follows the same irregular order.
        strSQL &= "DanOnOff7,"
        strSQL &= "DanOnOff8,"
        strSQL &= "DanOnOff9,"
        strSQL &= "Rebar17,"
        strSQL &= "DanOnOff11,"
        strSQL &= "DanOnOff5,"
        strSQL &= "DanOnOff6,"

        ' AutoCalcSize closes the Zprm group in the column list. Its parameter is bound last in
        ' the Try block, which works because the values are matched by name.
        strSQL &= "Zprm11,"
        strSQL &= "Zprm12,"
        strSQL &= "Zprm13,"
        strSQL &= "Zprm14,"
        strSQL &= "Zprm15,"
        strSQL &= "Zprm16,"
        strSQL &= "Zprm17,"
        strSQL &= "Zprm18,"
        strSQL &= "AutoCalcSize,"

        strSQL &= "NoCountHosoKei,"
        strSQL &= "ShinTekkinSunpo,"
        strSQL &= "RebarNumberOnOff,"
        strSQL &= "ListHoopKaburi,"
        ' The closing parenthesis ends the column list. The text that follows opens the VALUES
        ' clause with the extra spaces kept as they stand, which SQLite ignores.
        strSQL &= "ListRebarInterval)"
        strSQL &= " VALUES (  "

        ' Each placeholder has the same name as its column with an @ prefix. Parameters are
        ' matched to placeholders by these names, not by the order of the Add calls.
        strSQL &= "@TblID,"
        strSQL &= "@TitleFCC,"
        strSQL &= "@TitleCCC,"
        strSQL &= "@TitlePPP,"
        strSQL &= "@Scale,"
        strSQL &= "@WakuWidth1,"
        strSQL &= "@WakuWidth2,"
        strSQL &= "@WakuWidth3,"
        strSQL &= "@WakuHeight1,"
        strSQL &= "@WakuHeight2,"
        strSQL &= "@WakuHeight3,"
        strSQL &= "@NoDataDraw,"
        strSQL &= "@ItemText1,"
        strSQL &= "@ItemText2,"
        strSQL &= "@ItemText3,"
        strSQL &= "@ItemText4,"
        strSQL &= "@ItemText5,"
        strSQL &= "@ItemText6,"
        strSQL &= "@ItemText7,"
        strSQL &= "@ItemText8,"
        strSQL &= "@ItemText9,"
        strSQL &= "@ItemText10,"
        strSQL &= "@ItemText11,"
        strSQL &= "@ItemText12,"
        strSQL &= "@DanOnOff2,"
        strSQL &= "@MojiOnOff2,"
        strSQL &= "@WakuWidth4,"
        strSQL &= "@Waku2,"
        strSQL &= "@MojiOnOff14,"
        strSQL &= "@MojiOnOff11,"
        strSQL &= "@MojiOnOff16,"
        strSQL &= "@Item1OnOff1,"
        strSQL &= "@MojiOnOff15,"

        strSQL &= "@Item1OnOff2,"
        strSQL &= "@Item1OnOff3,"
        strSQL &= "@Item1OnOff4,"
        strSQL &= "@Item1OnOff5,"
        strSQL &= "@Item1OnOff6,"
        strSQL &= "@Item1OnOff7,"
        strSQL &= "@Item1OnOff8,"
        strSQL &= "@Item1OnOff9,"
        strSQL &= "@Item1OnOff10,"
        strSQL &= "@Item1OnOff11,"
        strSQL &= "@Item1OnOff12,"
        strSQL &= "@Item1OnOff13,"
        strSQL &= "@Item1OnOff14,"
        strSQL &= "@Item1OnOff15,"
        strSQL &= "@Item1OnOff16,"

        strSQL &= "@Item1Order1,"
        strSQL &= "@Item1Order2,"
        strSQL &= "@Item1Order3,"
        strSQL &= "@Item1Order4,"
        strSQL &= "@Item1Order5,"
        strSQL &= "@Item1Order6,"
        strSQL &= "@Item1Order7,"
        strSQL &= "@Item1Order8,"
        strSQL &= "@Item1Order9,"
        strSQL &= "@Item1Order10,"
        strSQL &= "@Item1Order11,"
        strSQL &= "@Item1Order12,"
        strSQL &= "@Item1Order13,"
        strSQL &= "@Item1Order14,"
        strSQL &= "@Item1Order15,"
        strSQL &= "@Item1Order16,"
        strSQL &= "@Item1Order17,"

        strSQL &= "@ItemText13,"
        strSQL &= "@ItemText14,"
        strSQL &= "@ItemText15,"
        strSQL &= "@ItemText16,"
        strSQL &= "@ItemText17,"
        strSQL &= "@ItemText18,"
        strSQL &= "@ItemText19,"
        strSQL &= "@ItemText20,"
        strSQL &= "@ItemText21,"
        strSQL &= "@ItemText22,"
        strSQL &= "@ItemText23,"

        strSQL &= "@DanOnOff7,"
        strSQL &= "@DanOnOff8,"
        strSQL &= "@DanOnOff9,"
        strSQL &= "@Rebar17,"
        strSQL &= "@DanOnOff11,"
        strSQL &= "@DanOnOff5,"
        strSQL &= "@DanOnOff6,"

        ' The Zprm placeholders take mixed types: Zprm11 and Zprm15 are bound as Int16 and the
        ' others as Double, as set in the Try block.
        strSQL &= "@Zprm11,"
        strSQL &= "@Zprm12,"
        strSQL &= "@Zprm13,"
        strSQL &= "@Zprm14,"
        strSQL &= "@Zprm15,"
        strSQL &= "@Zprm16,"
        strSQL &= "@Zprm17,"
        strSQL &= "@Zprm18,"
        strSQL &= "@AutoCalcSize,"

        strSQL &= "@NoCountHosoKei,"
        strSQL &= "@ShinTekkinSunpo,"
        strSQL &= "@RebarNumberOnOff,"
        strSQL &= "@ListHoopKaburi,"
        ' This parenthesis closes the VALUES list. The finished statement is complete here and
        ' contains no data values, only placeholders.
        strSQL &= "@ListRebarInterval)"

        Try
            ' _command is shared with the class's other database methods. Clearing the parameters
            ' removes any bindings left by an earlier call, so stale or duplicate names cannot
            ' reach this statement.
            _command.Parameters.Clear()

            ' TblID comes from the method argument, not from the record. All other values are read
            ' from fdat fields.
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@TitleFCC", DbType.String).Value = fdat.TitleFCC
            _command.Parameters.Add("@TitleCCC", DbType.String).Value = fdat.TitleCCC
            _command.Parameters.Add("@TitlePPP", DbType.String).Value = fdat.TitlePPP
            ' Scale and the frame dimensions (WakuWidth and WakuHeight) are bound as Double. The
            ' switch-style fields that follow are bound as Int16.
            _command.Parameters.Add("@Scale", DbType.Double).Value = fdat.Scale
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = fdat.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = fdat.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = fdat.WakuWidth3
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = fdat.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = fdat.WakuHeight2
            _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = fdat.WakuHeight3
            _command.Parameters.Add("@NoDataDraw", DbType.Int16).Value = fdat.NoDataDraw

            ' The twelve ItemText values are bound as strings. ItemText13 to 23 are bound
            ' separately further down, matching their later position in the column list.
            _command.Parameters.Add("@ItemText1", DbType.String).Value = fdat.ItemText1
            _command.Parameters.Add("@ItemText2", DbType.String).Value = fdat.ItemText2
            _command.Parameters.Add("@ItemText3", DbType.String).Value = fdat.ItemText3
            _command.Parameters.Add("@ItemText4", DbType.String).Value = fdat.ItemText4
            _command.Parameters.Add("@ItemText5", DbType.String).Value = fdat.ItemText5
            _command.Parameters.Add("@ItemText6", DbType.String).Value = fdat.ItemText6
            _command.Parameters.Add("@ItemText7", DbType.String).Value = fdat.ItemText7
            _command.Parameters.Add("@ItemText8", DbType.String).Value = fdat.ItemText8
            _command.Parameters.Add("@ItemText9", DbType.String).Value = fdat.ItemText9
            _command.Parameters.Add("@ItemText10", DbType.String).Value = fdat.ItemText10
            _command.Parameters.Add("@ItemText11", DbType.String).Value = fdat.ItemText11
            _command.Parameters.Add("@ItemText12", DbType.String).Value = fdat.ItemText12

            ' This group mixes types. WakuWidth4 is Double, while the other fields here are Int16,
            ' following the column order of the matching SQL group.
            _command.Parameters.Add("@DanOnOff2", DbType.Int16).Value = fdat.DanOnOff2
            _command.Parameters.Add("@MojiOnOff2", DbType.Int16).Value = fdat.MojiOnOff2
            _command.Parameters.Add("@WakuWidth4", DbType.Double).Value = fdat.WakuWidth4
            _command.Parameters.Add("@Waku2", DbType.Int16).Value = fdat.Waku2
            _command.Parameters.Add("@MojiOnOff14", DbType.Int16).Value = fdat.MojiOnOff14
            _command.Parameters.Add("@MojiOnOff11", DbType.Int16).Value = fdat.MojiOnOff11
            _command.Parameters.Add("@MojiOnOff16", DbType.Int16).Value = fdat.MojiOnOff16
            _command.Parameters.Add("@Item1OnOff1", DbType.Int16).Value = fdat.Item1OnOff1
            _command.Parameters.Add("@MojiOnOff15", DbType.Int16).Value = fdat.MojiOnOff15

            ' The Item1OnOff values are bound as Int16, continuing from Item1OnOff1, which was
            ' bound in the previous group.
            _command.Parameters.Add("@Item1OnOff2", DbType.Int16).Value = fdat.Item1OnOff2
            _command.Parameters.Add("@Item1OnOff3", DbType.Int16).Value = fdat.Item1OnOff3
            _command.Parameters.Add("@Item1OnOff4", DbType.Int16).Value = fdat.Item1OnOff4
            _command.Parameters.Add("@Item1OnOff5", DbType.Int16).Value = fdat.Item1OnOff5
            _command.Parameters.Add("@Item1OnOff6", DbType.Int16).Value = fdat.Item1OnOff6
            _command.Parameters.Add("@Item1OnOff7", DbType.Int16).Value = fdat.Item1OnOff7
            _command.Parameters.Add("@Item1OnOff8", DbType.Int16).Value = fdat.Item1OnOff8
            _command.Parameters.Add("@Item1OnOff9", DbType.Int16).Value = fdat.Item1OnOff9
            _command.Parameters.Add("@Item1OnOff10", DbType.Int16).Value = fdat.Item1OnOff10
            _command.Parameters.Add("@Item1OnOff11", DbType.Int16).Value = fdat.Item1OnOff11
            _command.Parameters.Add("@Item1OnOff12", DbType.Int16).Value = fdat.Item1OnOff12
            _command.Parameters.Add("@Item1OnOff13", DbType.Int16).Value = fdat.Item1OnOff13
            _command.Parameters.Add("@Item1OnOff14", DbType.Int16).Value = fdat.Item1OnOff14
            _command.Parameters.Add("@Item1OnOff15", DbType.Int16).Value = fdat.Item1OnOff15
            _command.Parameters.Add("@Item1OnOff16", DbType.Int16).Value = fdat.Item1OnOff16

            ' The Item1Order values are also Int16. Whatever ordering they encode is stored
            ' exactly as given, with no range or duplicate check here.
            _command.Parameters.Add("@Item1Order1", DbType.Int16).Value = fdat.Item1Order1
            _command.Parameters.Add("@Item1Order2", DbType.Int16).Value = fdat.Item1Order2
            _command.Parameters.Add("@Item1Order3", DbType.Int16).Value = fdat.Item1Order3
            _command.Parameters.Add("@Item1Order4", DbType.Int16).Value = fdat.Item1Order4
            _command.Parameters.Add("@Item1Order5", DbType.Int16).Value = fdat.Item1Order5
            _command.Parameters.Add("@Item1Order6", DbType.Int16).Value = fdat.Item1Order6
            _command.Parameters.Add("@Item1Order7", DbType.Int16).Value = fdat.Item1Order7
            _command.Parameters.Add("@Item1Order8", DbType.Int16).Value = fdat.Item1Order8
            _command.Parameters.Add("@Item1Order9", DbType.Int16).Value = fdat.Item1Order9
            _command.Parameters.Add("@Item1Order10", DbType.Int16).Value = fdat.Item1Order10
            _command.Parameters.Add("@Item1Order11", DbType.Int16).Value = fdat.Item1Order11
            _command.Parameters.Add("@Item1Order12", DbType.Int16).Value = fdat.Item1Order12
            _command.Parameters.Add("@Item1Order13", DbType.Int16).Value = fdat.Item1Order13
            _command.Parameters.Add("@Item1Order14", DbType.Int16).Value = fdat.Item1Order14
            _command.Parameters.Add("@Item1Order15", DbType.Int16).Value = fdat.Item1Order15
            _command.Parameters.Add("@Item1Order16", DbType.Int16).Value = fdat.Item1Order16
            _command.Parameters.Add("@Item1Order17", DbType.Int16).Value = fdat.Item1Order17

            _command.Parameters.Add("@ItemText13", DbType.String).Value = fdat.ItemText13
            _command.Parameters.Add("@ItemText14", DbType.String).Value = fdat.ItemText14
            _command.Parameters.Add("@ItemText15", DbType.String).Value = fdat.ItemText15
            _command.Parameters.Add("@ItemText16", DbType.String).Value = fdat.ItemText16
            _command.Parameters.Add("@ItemText17", DbType.String).Value = fdat.ItemText17
            _command.Parameters.Add("@ItemText18", DbType.String).Value = fdat.ItemText18
            _command.Parameters.Add("@ItemText19", DbType.String).Value = fdat.ItemText19
            _command.Parameters.Add("@ItemText20", DbType.String).Value = fdat.ItemText20
            _command.Parameters.Add("@ItemText21", DbType.String).Value = fdat.ItemText21
            _command.Parameters.Add("@ItemText22", DbType.String).Value = fdat.ItemText22
            _command.Parameters.Add("@ItemText23", DbType.String).Value = fdat.ItemText23

            ' Rebar17 is bound as Int16 together with the DanOnOff fields, matching where it
            ' appears in the column list.
            _command.Parameters.Add("@DanOnOff7", DbType.Int16).Value = fdat.DanOnOff7
            _command.Parameters.Add("@DanOnOff8", DbType.Int16).Value = fdat.DanOnOff8
            _command.Parameters.Add("@DanOnOff9", DbType.Int16).Value = fdat.DanOnOff9
            _command.Parameters.Add("@Rebar17", DbType.Int16).Value = fdat.Rebar17
            _command.Parameters.Add("@DanOnOff11", DbType.Int16).Value = fdat.DanOnOff11
            _command.Parameters.Add("@DanOnOff5", DbType.Int16).Value = fdat.DanOnOff5
            _command.Parameters.Add("@DanOnOff6", DbType.Int16).Value = fdat.DanOnOff6

            ' The Int16 or Double type chosen for each Zprm value decides how the provider passes
            ' that value to SQLite. Changing a field's type in the record may call for changing
            ' its DbType here as well.
            _command.Parameters.Add("@Zprm11", DbType.Int16).Value = fdat.Zprm11
            _command.Parameters.Add("@Zprm12", DbType.Double).Value = fdat.Zprm12
            _command.Parameters.Add("@Zprm13", DbType.Double).Value = fdat.Zprm13
            _command.Parameters.Add("@Zprm14", DbType.Double).Value = fdat.Zprm14
            _command.Parameters.Add("@Zprm15", DbType.Int16).Value = fdat.Zprm15
            _command.Parameters.Add("@Zprm16", DbType.Double).Value = fdat.Zprm16
            _command.Parameters.Add("@Zprm17", DbType.Double).Value = fdat.Zprm17
            _command.Parameters.Add("@Zprm18", DbType.Double).Value = fdat.Zprm18
            ' NoCountHosoKei is bound as a string, unlike the numeric fields around it. Its value
            ' reaches the database as text.
            _command.Parameters.Add("@NoCountHosoKei", DbType.String).Value = fdat.NoCountHosoKei
            _command.Parameters.Add("@ShinTekkinSunpo", DbType.Int16).Value = fdat.ShinTekkinSunpo
            _command.Parameters.Add("@RebarNumberOnOff", DbType.Int16).Value = fdat.RebarNumberOnOff
            ' ListHoopKaburi and ListRebarInterval are Double values and fill the last two columns
            ' of the statement.
            _command.Parameters.Add("@ListHoopKaburi", DbType.Double).Value = fdat.ListHoopKaburi
            _command.Parameters.Add("@ListRebarInterval", DbType.Double).Value = fdat.ListRebarInterval
            ' AutoCalcSize is bound after every other parameter even though its column comes
            ' earlier. Because binding is by name, this order has no effect.
            _command.Parameters.Add("@AutoCalcSize", DbType.Int16).Value = fdat.AutoCalcSize

            ' The command text is set only after every parameter is in place. The statement then
            ' runs on whatever connection _command already holds.
            _command.CommandText = strSQL

            ' ExecuteNonQuery returns the number of rows affected. A successful single-row INSERT
            ' gives 1.
            cnt = _command.ExecuteNonQuery
            ' A positive row count is turned into the success code 0, so callers compare the
            ' result against 0 rather than against a row count. For example, 1 row inserted
            ' becomes cnt = 1, then 0 is returned.
            If cnt > 0 Then
                cnt = 0
            End If

        Catch ex As SQLiteException
            ' The SQLite-specific handler must come before the general Exception handler, or it
            ' could never be reached. Here the status becomes the exception's ErrorCode, and
            ' _lastErrorMessage is not updated, so it keeps any earlier message.
            cnt = ex.ErrorCode
        Catch ex As Exception
            ' Any failure that is not from SQLite, including one raised while binding the
            ' parameters, keeps its message for the caller to read. The method then returns the
            ' fixed status 10000.
            _lastErrorMessage = ex.Message
            cnt = 10000
        End Try
        ' The status is returned here for every case: 0, an SQLite error code, or 10000. The
        ' method never lets an exception pass to its caller.
        Return cnt
    End Function

#End Region

End Class
End Namespace
