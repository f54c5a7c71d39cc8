' Three private routines of the Database class each write one row of drawing-list data into a
' SQLite table, taking a FileFormat structure and a table-owner id. Each routine picks between two
' table names with the IsSekisan flag, assembles a parameterized INSERT, binds every structure
' field to the class's shared _command, executes it and folds the outcome into an integer status.
' The status convention is the same in all three routines: 0 for a stored row or a Nothing
' structure, the SQLite error code for a database failure, and 10000 for any other exception,
' whose message is kept in _lastErrorMessage. Because _command is shared, each routine resets its
' parameter collection before binding.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "変数"
#End Region

#Region "図面リスト(不透過鉄枠：WWW)"
    '---------------------------------------------------------------------
    '図面リスト(不透過鉄枠：WWW)をインサート
    '---------------------------------------------------------------------
    Private Function InsertEstZumenListWww(ByVal TblID As Integer, ByVal zdata As GarroLor.FileFormat.EstZumenListWWWxStructure, ByVal IsSekisan As Boolean) As Integer
        ' Starts at 0 so that the early return for a Nothing structure reports the same value as a
        ' successful insert.
        Dim ret As Integer = 0
        Dim sqlstr As String
        ' Only one of two fixed literals is ever placed here, so the concatenation into the SQL
        ' text below never carries caller-supplied text.
        Dim DbTable As String
        '見積・積算の判定
        If IsSekisan Then
            ' With IsSekisan True the row goes to TblEstZumenListWWW, otherwise to
            ' EstZumenListWWW, so both tables must have the identical column set listed below.
            DbTable = "TblEstZumenListWWW"
        Else
            DbTable = "EstZumenListWWW"
        End If

        '構造体のNullチェック
        If zdata Is Nothing Then
            ' Nothing is written and 0 is returned, so a caller cannot tell a skipped insert from
            ' a stored one by the return value alone.
            Return ret
        End If

        ' The column list and the VALUES list must stay in the same order and count, 32 entries
        ' each here; adding a column means adding it in both lists and binding a parameter of the
        ' same name.
        sqlstr = "INSERT INTO " & DbTable & "("
        ' TblID ties this row to the owning record; it comes from the argument, not from the
        ' structure.
        sqlstr &= "TblID,"
        ' This table has two title columns, while the WW2 and BWW variants below have a single
        ' Title column.
        sqlstr &= "TitleWWW,"
        sqlstr &= "TitleBWW,"
        sqlstr &= "Scale,"
        sqlstr &= "DrawHeight,"
        sqlstr &= "WakuWidth1,"
        sqlstr &= "WakuWidth2,"
        sqlstr &= "WakuWidth3,"
        sqlstr &= "WakuHeight1,"
        sqlstr &= "WakuHeight2,"
        sqlstr &= "WakuHeight3,"
        sqlstr &= "WakuHeight4,"
        sqlstr &= "ItemText1,"
        sqlstr &= "ItemText2,"
        sqlstr &= "ItemText3,"
        sqlstr &= "ItemText4,"
        sqlstr &= "ItemText5,"
        sqlstr &= "ItemText6,"
        sqlstr &= "ItemText7,"
        sqlstr &= "ItemText8,"
        sqlstr &= "ItemText9,"
        sqlstr &= "ItemText10,"
        sqlstr &= "ItemText11,"
        sqlstr &= "ItemText12,"
        sqlstr &= "ItemText13,"
        sqlstr &= "ItemText14,"
        sqlstr &= "ItemText15,"
        sqlstr &= "ItemText16,"
        sqlstr &= "ItemText17,"
        sqlstr &= "ItemText18,"
        sqlstr &= "ItemText19,"
        ' The column list ends here after ItemText20; its closing parenthesis must stay on the
        ' final entry.
        sqlstr &= "ItemText20)"

        ' The extra spaces after the opening parenthesis are ignored by SQLite and only affect the
        ' text of the statement.
        sqlstr &= " VALUES (  "
        ' Each placeholder here is matched by name to a parameter added in the Try block; a
        ' placeholder with no bound parameter would be sent as NULL or raise an error instead of
        ' storing the field.
        sqlstr &= "@TblID,"
        sqlstr &= "@TitleWWW,"
        sqlstr &= "@TitleBWW,"
        sqlstr &= "@Scale,"
        sqlstr &= "@DrawHeight,"
        sqlstr &= "@WakuWidth1,"
        sqlstr &= "@WakuWidth2,"
        sqlstr &= "@WakuWidth3,"
        sqlstr &= "@WakuHeight1,"
        sqlstr &= "@WakuHeight2,"
        sqlstr &= "@WakuHeight3,"
        sqlstr &= "@WakuHeight4,"
        sqlstr &= "@ItemText1,"
        sqlstr &= "@ItemText2,"
        sqlstr &= "@ItemText3,"
        sqlstr &= "@ItemText4,"
        sqlstr &= "@ItemText5,"
        sqlstr &= "@ItemText6,"
        sqlstr &= "@ItemText7,"
        sqlstr &= "@ItemText8,"
        sqlstr &= "@ItemText9,"
        sqlstr &= "@ItemText10,"
        sqlstr &= "@ItemText11,"
        sqlstr &= "@ItemText12,"
        sqlstr &= "@ItemText13,"
        sqlstr &= "@ItemText14,"
        sqlstr &= "@ItemText15,"
        sqlstr &= "@ItemText16,"
        sqlstr &= "@ItemText17,"
        sqlstr &= "@ItemText18,"
        sqlstr &= "@ItemText19,"
        ' The VALUES list closes after @ItemText20, mirroring the last column above.
        sqlstr &= "@ItemText20)"

        Try
            ' _command is a field shared by every insert in this class, so parameters from the
            ' previous statement are removed first; without this the collection would still hold
            ' names from an earlier table.
            _command.Parameters.Clear()
            ' TblID is declared Int16 here although the argument is an Integer.
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            ' String fields are bound as they are in the structure; a Nothing value is passed on
            ' as is and not replaced with an empty string.
            _command.Parameters.Add("@TitleWWW", DbType.String).Value = zdata.TitleWWW
            _command.Parameters.Add("@TitleBWW", DbType.String).Value = zdata.TitleBWW
            ' Scale, DrawHeight and the frame widths and heights are bound as Double, matching
            ' their use as dimensional values.
            _command.Parameters.Add("@Scale", DbType.Double).Value = zdata.Scale
            _command.Parameters.Add("@DrawHeight", DbType.Double).Value = zdata.DrawHeight
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = zdata.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = zdata.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = zdata.WakuWidth3
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = zdata.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = zdata.WakuHeight2
            _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = zdata.WakuHeight3
            _command.Parameters.Add("@WakuHeight4", DbType.Double).Value = zdata.WakuHeight4
            ' ItemText1 to ItemText20 are bound in numeric order; the order of Add calls does not
            ' have to match the SQL, since binding is by name.
            _command.Parameters.Add("@ItemText1", DbType.String).Value = zdata.ItemText1
            _command.Parameters.Add("@ItemText2", DbType.String).Value = zdata.ItemText2
            _command.Parameters.Add("@ItemText3", DbType.String).Value = zdata.ItemText3
            _command.Parameters.Add("@ItemText4", DbType.String).Value = zdata.ItemText4
            _command.Parameters.Add("@ItemText5", DbType.String).Value = zdata.ItemText5
            _command.Parameters.Add("@ItemText6", DbType.String).Value = zdata.ItemText6
            _command.Parameters.Add("@ItemText7", DbType.String).Value = zdata.ItemText7
            _command.Parameters.Add("@ItemText8", DbType.String).Value = zdata.ItemText8
            _command.Parameters.Add("@ItemText9", DbType.String).Value = zdata.ItemText9
            _command.Parameters.Add("@ItemText10", DbType.String).Value = zdata.ItemText10
            _command.Parameters.Add("@ItemText11", DbType.String).Value = zdata.ItemText11
            _command.Parameters.Add("@ItemText12", DbType.String).Value = zdata.ItemText12
            _command.Parameters.Add("@ItemText13", DbType.String).Value = zdata.ItemText13
            _command.Parameters.Add("@ItemText14", DbType.String).Value = zdata.ItemText14
            _command.Parameters.Add("@ItemText15", DbType.String).Value = zdata.ItemText15
            _command.Parameters.Add("@ItemText16", DbType.String).Value = zdata.ItemText16
            _command.Parameters.Add("@ItemText17", DbType.String).Value = zdata.ItemText17
            _command.Parameters.Add("@ItemText18", DbType.String).Value = zdata.ItemText18
            _command.Parameters.Add("@ItemText19", DbType.String).Value = zdata.ItemText19
            _command.Parameters.Add("@ItemText20", DbType.String).Value = zdata.ItemText20

            ' The SQL text is assigned after the parameters; it only has to be in place before
            ' ExecuteNonQuery runs.
            _command.CommandText = sqlstr
            ' ExecuteNonQuery returns the number of affected rows, which is 1 for a single-row
            ' INSERT.
            ret = _command.ExecuteNonQuery()
            ' A positive row count becomes 0, so success is always reported as 0; for example a
            ' return of 1 becomes 0, and a count of 0 also stays 0.
            If ret > 0 Then ret = 0
        Catch ex1 As SQLiteException
            ' Database failures return the SQLite error code of the exception and leave
            ' _lastErrorMessage as it was.
            ret = ex1.ErrorCode
        Catch ex2 As Exception
            ' Only non-SQLite exceptions record their message, so callers read _lastErrorMessage
            ' only when the status is 10000.
            _lastErrorMessage = ex2.Message
            ' 10000 is the fixed status for any exception that is not a SQLiteException, distinct
            ' from the SQLite error codes returned above.
            ret = 10000
        End Try
        ' The single exit returns 0, a SQLite error code or 10000, following the same convention
        ' as the other two routines.
        Return ret
    End Function
#End Region

#Region "図面リスト(不透過鉄枠：WW2)"
    '---------------------------------------------------------------------
    '図面リスト(不透過鉄枠：WW2)をインサート
    '---------------------------------------------------------------------
    Private Function InsertEstZumenListWw2(ByVal TblID As Integer, ByVal zdata As GarroLor.FileFormat.EstZumenListWW2xStructure, ByVal IsSekisan As Boolean) As Integer
        ' Same status convention as the WWW routine: 0 for a stored row or a Nothing structure.
        Dim ret As Integer = 0
        Dim sqlstr As String
        Dim DbTable As String
        '見積・積算の判定
        If IsSekisan Then
            ' IsSekisan True selects TblEstZumenListWW2, False selects EstZumenListWW2; both need
            ' the 53 columns listed below.
            DbTable = "TblEstZumenListWW2"
        Else
            DbTable = "EstZumenListWW2"
        End If

        '構造体のNullチェック
        If zdata Is Nothing Then
            ' A Nothing structure skips the insert and reports 0 like a successful write.
            Return ret
        End If

        ' This statement has 53 columns: TblID, Title, Scale, DrawHeight, three widths, three
        ' heights, eleven on/off flags, eleven order values, twenty texts and AutoCalcSize.
        sqlstr = "INSERT INTO " & DbTable & "("
        sqlstr &= "TblID,"
        sqlstr &= "Title,"
        sqlstr &= "Scale,"
        sqlstr &= "DrawHeight,"
        sqlstr &= "WakuWidth1,"
        sqlstr &= "WakuWidth2,"
        sqlstr &= "WakuWidth3,"
        sqlstr &= "WakuHeight1,"
        sqlstr &= "WakuHeight2,"
        sqlstr &= "WakuHeight3,"
        ' The eleven Item1OnOff columns come in numbered sequence and are followed by eleven
        ' Item1Order columns with the same numbering.
        sqlstr &= "Item1OnOff1,"
        sqlstr &= "Item1OnOff2,"
        sqlstr &= "Item1OnOff3,"
        sqlstr &= "Item1OnOff4,"
        sqlstr &= "Item1OnOff5,"
        sqlstr &= "Item1OnOff6,"
        sqlstr &= "Item1OnOff7,"
        sqlstr &= "Item1OnOff8,"
        sqlstr &= "Item1OnOff9,"
        sqlstr &= "Item1OnOff10,"
        sqlstr &= "Item1OnOff11,"
        ' Item1Order1 to Item1Order11 follow the flags, pairing by number with Item1OnOff1 to
        ' Item1OnOff11.
        sqlstr &= "Item1Order1,"
        sqlstr &= "Item1Order2,"
        sqlstr &= "Item1Order3,"
        sqlstr &= "Item1Order4,"
        sqlstr &= "Item1Order5,"
        sqlstr &= "Item1Order6,"
        sqlstr &= "Item1Order7,"
        sqlstr &= "Item1Order8,"
        sqlstr &= "Item1Order9,"
        sqlstr &= "Item1Order10,"
        sqlstr &= "Item1Order11,"
        ' Twenty text columns follow, as in the WWW table.
        sqlstr &= "ItemText1,"
        sqlstr &= "ItemText2,"
        sqlstr &= "ItemText3,"
        sqlstr &= "ItemText4,"
        sqlstr &= "ItemText5,"
        sqlstr &= "ItemText6,"
        sqlstr &= "ItemText7,"
        sqlstr &= "ItemText8,"
        sqlstr &= "ItemText9,"
        sqlstr &= "ItemText10,"
        sqlstr &= "ItemText11,"
        sqlstr &= "ItemText12,"
        sqlstr &= "ItemText13,"
        sqlstr &= "ItemText14,"
        sqlstr &= "ItemText15,"
        sqlstr &= "ItemText16,"
        sqlstr &= "ItemText17,"
        sqlstr &= "ItemText18,"
        sqlstr &= "ItemText19,"
        sqlstr &= "ItemText20,"
        ' AutoCalcSize is the last column, so it carries the closing parenthesis instead of a
        ' comma.
        sqlstr &= "AutoCalcSize)"

        sqlstr &= " VALUES (  "
        ' The placeholders repeat the column names with an @ prefix in the same order; a mismatch
        ' between the two lists would make SQLite fail the statement with an error code.
        sqlstr &= "@TblID,"
        sqlstr &= "@Title,"
        sqlstr &= "@Scale,"
        sqlstr &= "@DrawHeight,"
        sqlstr &= "@WakuWidth1,"
        sqlstr &= "@WakuWidth2,"
        sqlstr &= "@WakuWidth3,"
        sqlstr &= "@WakuHeight1,"
        sqlstr &= "@WakuHeight2,"
        sqlstr &= "@WakuHeight3,"
        sqlstr &= "@Item1OnOff1,"
        sqlstr &= "@Item1OnOff2,"
        sqlstr &= "@Item1OnOff3,"
        sqlstr &= "@Item1OnOff4,"
        sqlstr &= "@Item1OnOff5,"
        sqlstr &= "@Item1OnOff6,"
        sqlstr &= "@Item1OnOff7,"
        sqlstr &= "@Item1OnOff8,"
        sqlstr &= "@Item1OnOff9,"
        sqlstr &= "@Item1OnOff10,"
        sqlstr &= "@Item1OnOff11,"
        sqlstr &= "@Item1Order1,"
        sqlstr &= "@Item1Order2,"
        sqlstr &= "@Item1Order3,"
        sqlstr &= "@Item1Order4,"
        sqlstr &= "@Item1Order5,"
        sqlstr &= "@Item1Order6,"
        sqlstr &= "@Item1Order7,"
        sqlstr &= "@Item1Order8,"
        sqlstr &= "@Item1Order9,"
        sqlstr &= "@Item1Order10,"
        sqlstr &= "@Item1Order11,"
        sqlstr &= "@ItemText1,"
        sqlstr &= "@ItemText2,"
        sqlstr &= "@ItemText3,"
        sqlstr &= "@ItemText4,"
        sqlstr &= "@ItemText5,"
        sqlstr &= "@ItemText6,"
        sqlstr &= "@ItemText7,"
        sqlstr &= "@ItemText8,"
        sqlstr &= "@ItemText9,"
        sqlstr &= "@ItemText10,"
        sqlstr &= "@ItemText11,"
        sqlstr &= "@ItemText12,"
        sqlstr &= "@ItemText13,"
        sqlstr &= "@ItemText14,"
        sqlstr &= "@ItemText15,"
        sqlstr &= "@ItemText16,"
        sqlstr &= "@ItemText17,"
        sqlstr &= "@ItemText18,"
        sqlstr &= "@ItemText19,"
        sqlstr &= "@ItemText20,"
        ' @AutoCalcSize closes the VALUES list, matching the final column.
        sqlstr &= "@AutoCalcSize)"

        Try
            ' Clearing the shared parameter collection prevents leftover parameters from the
            ' previous insert from being sent with this statement.
            _command.Parameters.Clear()
            ' TblID comes from the argument, so every row written by one call carries the caller's
            ' id.
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = zdata.Title
            ' Dimensional values are bound as Double, the same way as in the WWW routine.
            _command.Parameters.Add("@Scale", DbType.Double).Value = zdata.Scale
            _command.Parameters.Add("@DrawHeight", DbType.Double).Value = zdata.DrawHeight
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = zdata.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = zdata.WakuWidth2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = zdata.WakuWidth3
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = zdata.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = zdata.WakuHeight2
            _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = zdata.WakuHeight3

            ' Each on/off flag is bound as Int16, so the structure values have to fit that type's
            ' range.
            _command.Parameters.Add("@Item1OnOff1", DbType.Int16).Value = zdata.Item1OnOff1
            _command.Parameters.Add("@Item1OnOff2", DbType.Int16).Value = zdata.Item1OnOff2
            _command.Parameters.Add("@Item1OnOff3", DbType.Int16).Value = zdata.Item1OnOff3
            _command.Parameters.Add("@Item1OnOff4", DbType.Int16).Value = zdata.Item1OnOff4
            _command.Parameters.Add("@Item1OnOff5", DbType.Int16).Value = zdata.Item1OnOff5
            _command.Parameters.Add("@Item1OnOff6", DbType.Int16).Value = zdata.Item1OnOff6
            _command.Parameters.Add("@Item1OnOff7", DbType.Int16).Value = zdata.Item1OnOff7
            _command.Parameters.Add("@Item1OnOff8", DbType.Int16).Value = zdata.Item1OnOff8
            _command.Parameters.Add("@Item1OnOff9", DbType.Int16).Value = zdata.Item1OnOff9
            _command.Parameters.Add("@Item1OnOff10", DbType.Int16).Value = zdata.Item1OnOff10
            _command.Parameters.Add("@Item1OnOff11", DbType.Int16).Value = zdata.Item1OnOff11
            ' The order values are also bound as Int16, one per on/off flag with the same index.
            _command.Parameters.Add("@Item1Order1", DbType.Int16).Value = zdata.Item1Order1
            _command.Parameters.Add("@Item1Order2", DbType.Int16).Value = zdata.Item1Order2
            _command.Parameters.Add("@Item1Order3", DbType.Int16).Value = zdata.Item1Order3
            _command.Parameters.Add("@Item1Order4", DbType.Int16).Value = zdata.Item1Order4
            _command.Parameters.Add("@Item1Order5", DbType.Int16).Value = zdata.Item1Order5
            _command.Parameters.Add("@Item1Order6", DbType.Int16).Value = zdata.Item1Order6
            _command.Parameters.Add("@Item1Order7", DbType.Int16).Value = zdata.Item1Order7
            _command.Parameters.Add("@Item1Order8", DbType.Int16).Value = zdata.Item1Order8
            _command.Parameters.Add("@Item1Order9", DbType.Int16).Value = zdata.Item1Order9
            _command.Parameters.Add("@Item1Order10", DbType.Int16).Value = zdata.Item1Order10
            _command.Parameters.Add("@Item1Order11", DbType.Int16).Value = zdata.Item1Order11
            ' Text fields are passed through unchanged, including Nothing values.
            _command.Parameters.Add("@ItemText1", DbType.String).Value = zdata.ItemText1
            _command.Parameters.Add("@ItemText2", DbType.String).Value = zdata.ItemText2
            _command.Parameters.Add("@ItemText3", DbType.String).Value = zdata.ItemText3
            _command.Parameters.Add("@ItemText4", DbType.String).Value = zdata.ItemText4
            _command.Parameters.Add("@ItemText5", DbType.String).Value = zdata.ItemText5
            _command.Parameters.Add("@ItemText6", DbType.String).Value = zdata.ItemText6
            _command.Parameters.Add("@ItemText7", DbType.String).Value = zdata.ItemText7
            _command.Parameters.Add("@ItemText8", DbType.String).Value = zdata.ItemText8
            _command.Parameters.Add("@ItemText9", DbType.String).Value = zdata.ItemText9
            _command.Parameters.Add("@ItemText10", DbType.String).Value = zdata.ItemText10
            _command.Parameters.Add("@ItemText11", DbType.String).Value = zdata.ItemText11
            _command.Parameters.Add("@ItemText12", DbType.String).Value = zdata.ItemText12
            _command.Parameters.Add("@ItemText13", DbType.String).Value = zdata.ItemText13
            _command.Parameters.Add("@ItemText14", DbType.String).Value = zdata.ItemText14
            _command.Parameters.Add("@ItemText15", DbType.String).Value = zdata.ItemText15
            _command.Parameters.Add("@ItemText16", DbType.String).Value = zdata.ItemText16
            _command.Parameters.Add("@ItemText17", DbType.String).Value = zdata.ItemText17
            _command.Parameters.Add("@ItemText18", DbType.String).Value = zdata.ItemText18
            _command.Parameters.Add("@ItemText19", DbType.String).Value = zdata.ItemText19
            _command.Parameters.Add("@ItemText20", DbType.String).Value = zdata.ItemText20
            ' AutoCalcSize is bound as Int16 like the flags, and it is the last of the 53
            ' parameters.
            _command.Parameters.Add("@AutoCalcSize", DbType.Int16).Value = zdata.AutoCalcSize

            ' Setting CommandText before ExecuteNonQuery is required; binding by name makes the
            ' order relative to the Add calls irrelevant.
            _command.CommandText = sqlstr
            ' For one inserted row this returns 1.
            ret = _command.ExecuteNonQuery()
            ' The row count is collapsed to 0 so that 0 alone means success to the caller.
            If ret > 0 Then ret = 0
        Catch ex1 As SQLiteException
            ' The SQLite error code becomes the return value, without updating _lastErrorMessage.
            ret = ex1.ErrorCode
        Catch ex2 As Exception
            ' The message of a non-SQLite exception is kept for the caller to read after a 10000
            ' status.
            _lastErrorMessage = ex2.Message
            ' Non-SQLite failures return the fixed value 10000.
            ret = 10000
        End Try
        ' Returns 0, a SQLite error code or 10000.
        Return ret
    End Function
#End Region

#Region "図面リスト(不透過鉄枠：囲い部)"
    '---------------------------------------------------------------------
    '図面リスト(不透過鉄枠：囲い部)をインサート
    '---------------------------------------------------------------------
    Private Function InsertEstZumenListBww(ByVal TblID As Integer, ByVal zdata As GarroLor.FileFormat.EstZumenListBWWxStructure, ByVal IsSekisan As Boolean) As Integer
        ' Initialized to 0 for the same reason as in the other routines, so a skipped insert
        ' returns 0.
        Dim ret As Integer = 0
        Dim sqlstr As String
        Dim DbTable As String
        '見積・積算の判定
        If IsSekisan Then
            ' IsSekisan True writes to TblEstZumenListBWW, False to EstZumenListBWW.
            DbTable = "TblEstZumenListBWW"
        Else
            DbTable = "EstZumenListBWW"
        End If

        '構造体のNullチェック
        If zdata Is Nothing Then
            ' Returns 0 without touching _command when there is no structure to store.
            Return ret
        End If

        ' This statement has 51 columns: TblID, Title, Scale, DrawHeight, two widths, four
        ' heights, MojiOnOff2, ten on/off flags, ten order values, nineteen texts and
        ' AutoCalcSize.
        sqlstr = "INSERT INTO " & DbTable & "("
        sqlstr &= "TblID,"
        sqlstr &= "Title,"
        sqlstr &= "Scale,"
        sqlstr &= "DrawHeight,"
        ' This table has two frame widths and four heights, where the WW2 table has three of each.
        sqlstr &= "WakuWidth1,"
        sqlstr &= "WakuWidth2,"
        sqlstr &= "WakuHeight1,"
        sqlstr &= "WakuHeight2,"
        sqlstr &= "WakuHeight3,"
        sqlstr &= "WakuHeight4,"
        ' MojiOnOff2 sits between the frame sizes and the numbered flag columns, and it has no
        ' counterpart in the WWW or WW2 tables.
        sqlstr &= "MojiOnOff2,"
        ' Only ten Item1OnOff flags exist here, one fewer than in WW2.
        sqlstr &= "Item1OnOff1,"
        sqlstr &= "Item1OnOff2,"
        sqlstr &= "Item1OnOff3,"
        sqlstr &= "Item1OnOff4,"
        sqlstr &= "Item1OnOff5,"
        sqlstr &= "Item1OnOff6,"
        sqlstr &= "Item1OnOff7,"
        sqlstr &= "Item1OnOff8,"
        sqlstr &= "Item1OnOff9,"
        sqlstr &= "Item1OnOff10,"
        ' Item1Order1 to Item1Order10 pair by number with the ten flags above.
        sqlstr &= "Item1Order1,"
        sqlstr &= "Item1Order2,"
        sqlstr &= "Item1Order3,"
        sqlstr &= "Item1Order4,"
        sqlstr &= "Item1Order5,"
        sqlstr &= "Item1Order6,"
        sqlstr &= "Item1Order7,"
        sqlstr &= "Item1Order8,"
        sqlstr &= "Item1Order9,"
        sqlstr &= "Item1Order10,"
        ' The text columns stop at ItemText19 in this table, so no ItemText20 is written.
        sqlstr &= "ItemText1,"
        sqlstr &= "ItemText2,"
        sqlstr &= "ItemText3,"
        sqlstr &= "ItemText4,"
        sqlstr &= "ItemText5,"
        sqlstr &= "ItemText6,"
        sqlstr &= "ItemText7,"
        sqlstr &= "ItemText8,"
        sqlstr &= "ItemText9,"
        sqlstr &= "ItemText10,"
        sqlstr &= "ItemText11,"
        sqlstr &= "ItemText12,"
        sqlstr &= "ItemText13,"
        sqlstr &= "ItemText14,"
        sqlstr &= "ItemText15,"
        sqlstr &= "ItemText16,"
        sqlstr &= "ItemText17,"
        sqlstr &= "ItemText18,"
        sqlstr &= "ItemText19,"
        ' AutoCalcSize closes the column list, as in WW2.
        sqlstr &= "AutoCalcSize)"

        sqlstr &= " VALUES (  "
        ' Placeholders follow the same 51-entry order as the columns; each one must have a
        ' parameter of the same name added below.
        sqlstr &= "@TblID,"
        sqlstr &= "@Title,"
        sqlstr &= "@Scale,"
        sqlstr &= "@DrawHeight,"
        sqlstr &= "@WakuWidth1,"
        sqlstr &= "@WakuWidth2,"
        sqlstr &= "@WakuHeight1,"
        sqlstr &= "@WakuHeight2,"
        sqlstr &= "@WakuHeight3,"
        sqlstr &= "@WakuHeight4,"
        ' @MojiOnOff2 holds the same position in the VALUES list as MojiOnOff2 in the column list.
        sqlstr &= "@MojiOnOff2,"
        sqlstr &= "@Item1OnOff1,"
        sqlstr &= "@Item1OnOff2,"
        sqlstr &= "@Item1OnOff3,"
        sqlstr &= "@Item1OnOff4,"
        sqlstr &= "@Item1OnOff5,"
        sqlstr &= "@Item1OnOff6,"
        sqlstr &= "@Item1OnOff7,"
        sqlstr &= "@Item1OnOff8,"
        sqlstr &= "@Item1OnOff9,"
        sqlstr &= "@Item1OnOff10,"
        sqlstr &= "@Item1Order1,"
        sqlstr &= "@Item1Order2,"
        sqlstr &= "@Item1Order3,"
        sqlstr &= "@Item1Order4,"
        sqlstr &= "@Item1Order5,"
        sqlstr &= "@Item1Order6,"
        sqlstr &= "@Item1Order7,"
        sqlstr &= "@Item1Order8,"
        sqlstr &= "@Item1Order9,"
        sqlstr &= "@Item1Order10,"
        sqlstr &= "@ItemText1,"
        sqlstr &= "@ItemText2,"
        sqlstr &= "@ItemText3,"
        sqlstr &= "@ItemText4,"
        sqlstr &= "@ItemText5,"
        sqlstr &= "@ItemText6,"
        sqlstr &= "@ItemText7,"
        sqlstr &= "@ItemText8,"
        sqlstr &= "@ItemText9,"
        sqlstr &= "@ItemText10,"
        sqlstr &= "@ItemText11,"
        sqlstr &= "@ItemText12,"
        sqlstr &= "@ItemText13,"
        sqlstr &= "@ItemText14,"
        sqlstr &= "@ItemText15,"
        sqlstr &= "@ItemText16,"
        sqlstr &= "@ItemText17,"
        sqlstr &= "@ItemText18,"
        sqlstr &= "@ItemText19,"
        ' @AutoCalcSize closes the VALUES list.
        sqlstr &= "@AutoCalcSize)"

        Try
            ' Parameters left over from the previous insert on the shared _command are removed
            ' before this statement's 51 values are added.
            _command.Parameters.Clear()
            ' TblID is taken from the argument and bound as Int16, as in the other two routines.
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TblID
            _command.Parameters.Add("@Title", DbType.String).Value = zdata.Title
            ' Scale, DrawHeight and the frame sizes are bound as Double.
            _command.Parameters.Add("@Scale", DbType.Double).Value = zdata.Scale
            _command.Parameters.Add("@DrawHeight", DbType.Double).Value = zdata.DrawHeight
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = zdata.WakuWidth1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = zdata.WakuWidth2
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = zdata.WakuHeight1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = zdata.WakuHeight2
            _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = zdata.WakuHeight3
            _command.Parameters.Add("@WakuHeight4", DbType.Double).Value = zdata.WakuHeight4
            ' MojiOnOff2 is bound as Double.
            _command.Parameters.Add("@MojiOnOff2", DbType.Double).Value = zdata.MojiOnOff2
            ' Flags and order values are bound as Int16, ten of each.
            _command.Parameters.Add("@Item1OnOff1", DbType.Int16).Value = zdata.Item1OnOff1
            _command.Parameters.Add("@Item1OnOff2", DbType.Int16).Value = zdata.Item1OnOff2
            _command.Parameters.Add("@Item1OnOff3", DbType.Int16).Value = zdata.Item1OnOff3
            _command.Parameters.Add("@Item1OnOff4", DbType.Int16).Value = zdata.Item1OnOff4
            _command.Parameters.Add("@Item1OnOff5", DbType.Int16).Value = zdata.Item1OnOff5
            _command.Parameters.Add("@Item1OnOff6", DbType.Int16).Value = zdata.Item1OnOff6
            _command.Parameters.Add("@Item1OnOff7", DbType.Int16).Value = zdata.Item1OnOff7
            _command.Parameters.Add("@Item1OnOff8", DbType.Int16).Value = zdata.Item1OnOff8
            _command.Parameters.Add("@Item1OnOff9", DbType.Int16).Value = zdata.Item1OnOff9
            _command.Parameters.Add("@Item1OnOff10", DbType.Int16).Value = zdata.Item1OnOff10
            _command.Parameters.Add("@Item1Order1", DbType.Int16).Value = zdata.Item1Order1
            _command.Parameters.Add("@Item1Order2", DbType.Int16).Value = zdata.Item1Order2
            _command.Parameters.Add("@Item1Order3", DbType.Int16).Value = zdata.Item1Order3
            _command.Parameters.Add("@Item1Order4", DbType.Int16).Value = zdata.Item1Order4
            _command.Parameters.Add("@Item1Order5", DbType.Int16).Value = zdata.Item1Order5
            _command.Parameters.Add("@Item1Order6", DbType.Int16).Value = zdata.Item1Order6
            _command.Parameters.Add("@Item1Order7", DbType.Int16).Value = zdata.Item1Order7
            _command.Parameters.Add("@Item1Order8", DbType.Int16).Value = zdata.Item1Order8
            _command.Parameters.Add("@Item1Order9", DbType.Int16).Value = zdata.Item1Order9
            _command.Parameters.Add("@Item1Order10", DbType.Int16).Value = zdata.Item1Order10
            ' ItemText1 to ItemText19 are bound; the structure's text fields go in unchanged.
            _command.Parameters.Add("@ItemText1", DbType.String).Value = zdata.ItemText1
            _command.Parameters.Add("@ItemText2", DbType.String).Value = zdata.ItemText2
            _command.Parameters.Add("@ItemText3", DbType.String).Value = zdata.ItemText3
            _command.Parameters.Add("@ItemText4", DbType.String).Value = zdata.ItemText4
            _command.Parameters.Add("@ItemText5", DbType.String).Value = zdata.ItemText5
            _command.Parameters.Add("@ItemText6", DbType.String).Value = zdata.ItemText6
            _command.Parameters.Add("@ItemText7", DbType.String).Value = zdata.ItemText7
            _command.Parameters.Add("@ItemText8", DbType.String).Value = zdata.ItemText8
            _command.Parameters.Add("@ItemText9", DbType.String).Value = zdata.ItemText9
            _command.Parameters.Add("@ItemText10", DbType.String).Value = zdata.ItemText10
            _command.Parameters.Add("@ItemText11", DbType.String).Value = zdata.ItemText11
            _command.Parameters.Add("@ItemText12", DbType.String).Value = zdata.ItemText12
            _command.Parameters.Add("@ItemText13", DbType.String).Value = zdata.ItemText13
            _command.Parameters.Add("@ItemText14", DbType.String).Value = zdata.ItemText14
            _command.Parameters.Add("@ItemText15", DbType.String).Value = zdata.ItemText15
            _command.Parameters.Add("@ItemText16", DbType.String).Value = zdata.ItemText16
            _command.Parameters.Add("@ItemText17", DbType.String).Value = zdata.ItemText17
            _command.Parameters.Add("@ItemText18", DbType.String).Value = zdata.ItemText18
            _command.Parameters.Add("@ItemText19", DbType.String).Value = zdata.ItemText19
            ' AutoCalcSize is bound as Int16 and is the last of the 51 parameters.
            _command.Parameters.Add("@AutoCalcSize", DbType.Int16).Value = zdata.AutoCalcSize

            ' The statement text is set just before execution, after all parameters are in place.
            _command.CommandText = sqlstr
            ' ExecuteNonQuery reports the number of inserted rows.
            ret = _command.ExecuteNonQuery()
            ' A count such as 1 is turned into 0, keeping 0 as the only success value.
            If ret > 0 Then ret = 0
        Catch ex1 As SQLiteException
            ' A SQLite failure returns its error code, and _lastErrorMessage is not updated.
            ret = ex1.ErrorCode
        Catch ex2 As Exception
            ' The message is saved so the caller can report it after receiving 10000.
            _lastErrorMessage = ex2.Message
            ' Any other failure returns the fixed status 10000.
            ret = 10000
        End Try
        ' The status follows the same convention as the two routines above, so callers can handle
        ' all three in the same way.
        Return ret
    End Function
#End Region

End Class
End Namespace
