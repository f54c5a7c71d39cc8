' Inserts one font-settings record into one of two SQLite tables, pairing a caller-supplied TblID
' with 80 values read from the record. The values come from ten display groups (Title, Scale,
' ToriSunpo, ToriFugo, KaiFugo, BuzaiFugo, BuzaiSunpo, BuzaiHyoji, ItemHyoji, Comment), each split
' into Kanji and AN halves of FontName, Style, UnderLine and Strikethrough. The statement text and
' its named parameters are placed on the class's shared _command, so the method clears that
' command's parameters first and leaves its own parameters and CommandText on it afterward.
' Outcomes come back as an integer status instead of an exception: 0 for success or a Nothing
' record, the SQLiteException's ErrorCode for a database error, and 10000 for anything else, with
' only that last case writing _lastErrorMessage.
Option Strict On
Option Explicit On

Imports System.Data.SQLite
Imports FileFormat

Namespace GarroLor
    Partial Public Class Database

        ''' <summary>
        ''' Tid becomes the TblID column and tbl picks the target table. The return value is a
        ''' status code, not a row count or row id: a positive rows-affected count is collapsed to
        ''' 0, so callers can read 0 as success and any other value as coming from one of the two
        ''' catch blocks.
        ''' </summary>
        Private Function InsertFontRecord(ByVal Tid As Integer, ByVal wData As FileFormat.ScadDwMfontxStructure _
                                            , ByVal tbl As Boolean) As Integer
            ' Starting at 0 means the early Nothing exit below reports the same value as a
            ' successful insert.
            Dim ret As Integer = 0
            Dim tableName As String = ""

            Dim sql As String = ""
            ' A Nothing record is turned away before any SQL is built or _command is touched, so
            ' the command keeps the parameters and text from its last use.
            If wData Is Nothing Then
                Return ret
            End If

            ' The table name is joined into the SQL text, not bound, because parameters can only
            ' stand for values. It can only be one of these two literal names, so nothing from
            ' wData reaches the statement text itself. Both tables need the same 81 columns, since
            ' one column list serves either choice.
            If tbl Then
                tableName = "TblScadDwMfont"

            Else
                tableName = "ScadDwMfont"

            End If

            ' The column list below and the VALUES list that follows pair up by position, not by
            ' name: the first column TblID takes @TblID, the third column Title_Kanji_Style takes
            ' the third placeholder @Title_Kanji_Style, and so on through all 81. Adding, removing
            ' or reordering a column means editing both lists at the same spot, or values land in
            ' the wrong columns or the statement fails on a count mismatch.
            sql = "INSERT INTO " & tableName & "("
            sql = sql & "TblID ,"
            ' From here the columns follow one fixed pattern: group, then Kanji or AN, then the
            ' four properties. The placeholders and the parameter bindings below repeat that same
            ' order.
            sql = sql & "Title_Kanji_FontName ,"
            sql = sql & "Title_Kanji_Style ,"
            sql = sql & "Title_Kanji_UnderLine ,"
            sql = sql & "Title_Kanji_Strikethrough ,"
            sql = sql & "Title_AN_FontName ,"
            sql = sql & "Title_AN_Style ,"
            sql = sql & "Title_AN_UnderLine ,"
            sql = sql & "Title_AN_Strikethrough ,"
            sql = sql & "Scale_Kanji_FontName ,"
            sql = sql & "Scale_Kanji_Style ,"
            sql = sql & "Scale_Kanji_UnderLine ,"
            sql = sql & "Scale_Kanji_Strikethrough ,"
            sql = sql & "Scale_AN_FontName ,"
            sql = sql & "Scale_AN_Style ,"
            sql = sql & "Scale_AN_UnderLine ,"
            sql = sql & "Scale_AN_Strikethrough ,"
            sql = sql & "ToriSunpo_Kanji_FontName ,"
            sql = sql & "ToriSunpo_Kanji_Style ,"
            sql = sql & "ToriSunpo_Kanji_UnderLine ,"
            sql = sql & "ToriSunpo_Kanji_Strikethrough ,"
            sql = sql & "ToriSunpo_AN_FontName ,"
            sql = sql & "ToriSunpo_AN_Style ,"
            sql = sql & "ToriSunpo_AN_UnderLine ,"
            sql = sql & "ToriSunpo_AN_Strikethrough ,"
            sql = sql & "ToriFugo_Kanji_FontName ,"
            sql = sql & "ToriFugo_Kanji_Style ,"
            sql = sql & "ToriFugo_Kanji_UnderLine ,"
            sql = sql & "ToriFugo_Kanji_Strikethrough ,"
            sql = sql & "ToriFugo_AN_FontName ,"
            sql = sql & "ToriFugo_AN_Style ,"
            sql = sql & "ToriFugo_AN_UnderLine ,"
            sql = sql & "ToriFugo_AN_Strikethrough ,"
            sql = sql & "KaiFugo_Kanji_FontName ,"
            sql = sql & "KaiFugo_Kanji_Style ,"
            sql = sql & "KaiFugo_Kanji_UnderLine ,"
            sql = sql & "KaiFugo_Kanji_Strikethrough ,"
            sql = sql & "KaiFugo_AN_FontName ,"
            sql = sql & "KaiFugo_AN_Style ,"
            sql = sql & "KaiFugo_AN_UnderLine ,"
            sql = sql & "KaiFugo_AN_Strikethrough ,"
            sql = sql & "BuzaiFugo_Kanji_FontName ,"
            sql = sql & "BuzaiFugo_Kanji_Style ,"
            sql = sql & "BuzaiFugo_Kanji_UnderLine ,"
            sql = sql & "BuzaiFugo_Kanji_Strikethrough ,"
            sql = sql & "BuzaiFugo_AN_FontName ,"
            sql = sql & "BuzaiFugo_AN_Style ,"
            sql = sql & "BuzaiFugo_AN_UnderLine ,"
            sql = sql & "BuzaiFugo_AN_Strikethrough ,"
            sql = sql & "BuzaiSunpo_Kanji_FontName ,"
            sql = sql & "BuzaiSunpo_Kanji_Style ,"
            sql = sql & "BuzaiSunpo_Kanji_UnderLine ,"
            sql = sql & "BuzaiSunpo_Kanji_Strikethrough ,"
            sql = sql & "BuzaiSunpo_AN_FontName ,"
            sql = sql & "BuzaiSunpo_AN_Style ,"
            sql = sql & "BuzaiSunpo_AN_UnderLine ,"
            sql = sql & "BuzaiSunpo_AN_Strikethrough ,"
            sql = sql & "BuzaiHyoji_Kanji_FontName ,"
            sql = sql & "BuzaiHyoji_Kanji_Style ,"
            sql = sql & "BuzaiHyoji_Kanji_UnderLine ,"
            sql = sql & "BuzaiHyoji_Kanji_Strikethrough ,"
            sql = sql & "BuzaiHyoji_AN_FontName ,"
            sql = sql & "BuzaiHyoji_AN_Style ,"
            sql = sql & "BuzaiHyoji_AN_UnderLine ,"
            sql = sql & "BuzaiHyoji_AN_Strikethrough ,"
            sql = sql & "ItemHyoji_Kanji_FontName ,"
            sql = sql & "ItemHyoji_Kanji_Style ,"
            sql = sql & "ItemHyoji_Kanji_UnderLine ,"
            sql = sql & "ItemHyoji_Kanji_Strikethrough ,"
            sql = sql & "ItemHyoji_AN_FontName ,"
            sql = sql & "ItemHyoji_AN_Style ,"
            sql = sql & "ItemHyoji_AN_UnderLine ,"
            sql = sql & "ItemHyoji_AN_Strikethrough ,"
            sql = sql & "Comment_Kanji_FontName ,"
            sql = sql & "Comment_Kanji_Style ,"
            sql = sql & "Comment_Kanji_UnderLine ,"
            sql = sql & "Comment_Kanji_Strikethrough ,"
            sql = sql & "Comment_AN_FontName ,"
            sql = sql & "Comment_AN_Style ,"
            sql = sql & "Comment_AN_UnderLine ,"
            ' Only this last column closes the list with ")" instead of a trailing comma, so a
            ' column appended after it must take over that parenthesis.
            sql = sql & "Comment_AN_Strikethrough )"

            ' The leading space keeps VALUES apart from the closing parenthesis of the column list
            ' when the two strings are joined.
            sql = sql & " VALUES (  "
            sql = sql & "@TblID ,"
            sql = sql & "@Title_Kanji_FontName ,"
            sql = sql & "@Title_Kanji_Style ,"
            sql = sql & "@Title_Kanji_UnderLine ,"
            sql = sql & "@Title_Kanji_Strikethrough ,"
            sql = sql & "@Title_AN_FontName ,"
            sql = sql & "@Title_AN_Style ,"
            sql = sql & "@Title_AN_UnderLine ,"
            sql = sql & "@Title_AN_Strikethrough ,"
            sql = sql & "@Scale_Kanji_FontName ,"
            sql = sql & "@Scale_Kanji_Style ,"
            sql = sql & "@Scale_Kanji_UnderLine ,"
            sql = sql & "@Scale_Kanji_Strikethrough ,"
            sql = sql & "@Scale_AN_FontName ,"
            sql = sql & "@Scale_AN_Style ,"
            sql = sql & "@Scale_AN_UnderLine ,"
            sql = sql & "@Scale_AN_Strikethrough ,"
            sql = sql & "@ToriSunpo_Kanji_FontName ,"
            sql = sql & "@ToriSunpo_Kanji_Style ,"
            sql = sql & "@ToriSunpo_Kanji_UnderLine ,"
            sql = sql & "@ToriSunpo_Kanji_Strikethrough ,"
            sql = sql & "@ToriSunpo_AN_FontName ,"
            sql = sql & "@ToriSunpo_AN_Style ,"
            sql = sql & "@ToriSunpo_AN_UnderLine ,"
            sql = sql & "@ToriSunpo_AN_Strikethrough ,"
            sql = sql & "@ToriFugo_Kanji_FontName ,"
            sql = sql & "@ToriFugo_Kanji_Style ,"
            sql = sql & "@ToriFugo_Kanji_UnderLine ,"
            sql = sql & "@ToriFugo_Kanji_Strikethrough ,"
            sql = sql & "@ToriFugo_AN_FontName ,"
            sql = sql & "@ToriFugo_AN_Style ,"
            sql = sql & "@ToriFugo_AN_UnderLine ,"
            sql = sql & "@ToriFugo_AN_Strikethrough ,"
            sql = sql & "@KaiFugo_Kanji_FontName ,"
            sql = sql & "@KaiFugo_Kanji_Style ,"
            sql = sql & "@KaiFugo_Kanji_UnderLine ,"
            sql = sql & "@KaiFugo_Kanji_Strikethrough ,"
            sql = sql & "@KaiFugo_AN_FontName ,"
            sql = sql & "@KaiFugo_AN_Style ,"
            sql = sql & "@KaiFugo_AN_UnderLine ,"
            sql = sql & "@KaiFugo_AN_Strikethrough ,"
            sql = sql & "@BuzaiFugo_Kanji_FontName ,"
            sql = sql & "@BuzaiFugo_Kanji_Style ,"
            sql = sql & "@BuzaiFugo_Kanji_UnderLine ,"
            sql = sql & "@BuzaiFugo_Kanji_Strikethrough ,"
            sql = sql & "@BuzaiFugo_AN_FontName ,"
            sql = sql & "@BuzaiFugo_AN_Style ,"
            sql = sql & "@BuzaiFugo_AN_UnderLine ,"
            sql = sql & "@BuzaiFugo_AN_Strikethrough ,"
            sql = sql & "@BuzaiSunpo_Kanji_FontName ,"
            sql = sql & "@BuzaiSunpo_Kanji_Style ,"
            sql = sql & "@BuzaiSunpo_Kanji_UnderLine ,"
            sql = sql & "@BuzaiSunpo_Kanji_Strikethrough ,"
            sql = sql & "@BuzaiSunpo_AN_FontName ,"
            sql = sql & "@BuzaiSunpo_AN_Style ,"
            sql = sql & "@BuzaiSunpo_AN_UnderLine ,"
            sql = sql & "@BuzaiSunpo_AN_Strikethrough ,"
            sql = sql & "@BuzaiHyoji_Kanji_FontName ,"
            sql = sql & "@BuzaiHyoji_Kanji_Style ,"
            sql = sql & "@BuzaiHyoji_Kanji_UnderLine ,"
            sql = sql & "@BuzaiHyoji_Kanji_Strikethrough ,"
            sql = sql & "@BuzaiHyoji_AN_FontName ,"
            sql = sql & "@BuzaiHyoji_AN_Style ,"
            sql = sql & "@BuzaiHyoji_AN_UnderLine ,"
            sql = sql & "@BuzaiHyoji_AN_Strikethrough ,"
            sql = sql & "@ItemHyoji_Kanji_FontName ,"
            sql = sql & "@ItemHyoji_Kanji_Style ,"
            sql = sql & "@ItemHyoji_Kanji_UnderLine ,"
            sql = sql & "@ItemHyoji_Kanji_Strikethrough ,"
            sql = sql & "@ItemHyoji_AN_FontName ,"
            sql = sql & "@ItemHyoji_AN_Style ,"
            sql = sql & "@ItemHyoji_AN_UnderLine ,"
            sql = sql & "@ItemHyoji_AN_Strikethrough ,"
            sql = sql & "@Comment_Kanji_FontName ,"
            sql = sql & "@Comment_Kanji_Style ,"
            sql = sql & "@Comment_Kanji_UnderLine ,"
            sql = sql & "@Comment_Kanji_Strikethrough ,"
            sql = sql & "@Comment_AN_FontName ,"
            sql = sql & "@Comment_AN_Style ,"
            sql = sql & "@Comment_AN_UnderLine ,"
            ' As with the column list, only the final placeholder carries the closing parenthesis.
            sql = sql & "@Comment_AN_Strikethrough )"
            ' Every step that touches _command sits inside the Try, so a failure while binding, as
            ' well as one while executing, becomes a status code instead of propagating to the
            ' caller.
            Try
                ' _command is shared by the class, so parameters from whatever statement it last
                ' ran must be removed first. Otherwise they would still be attached when this
                ' insert runs.
                _command.Parameters.Clear()
                ' Named parameters bind by name, so these Add calls need not follow the
                ' placeholder order. Each name must match its placeholder in the SQL exactly,
                ' including the @ prefix.
                _command.Parameters.Add("@TblID", DbType.Int32).Value = Tid

                ' FontName is bound as a string and the other three properties of each half as
                ' Int32. This four-type shape repeats for every group below, so a new group needs
                ' its own eight Add lines in the same form.
                _command.Parameters.Add("@Title_Kanji_FontName", DbType.String).Value = wData.Title.Kanji.FontName
                _command.Parameters.Add("@Title_Kanji_Style", DbType.Int32).Value = wData.Title.Kanji.Style
                _command.Parameters.Add("@Title_Kanji_UnderLine", DbType.Int32).Value = wData.Title.Kanji.UnderLine
                _command.Parameters.Add("@Title_Kanji_Strikethrough", DbType.Int32).Value = wData.Title.Kanji.Strikethrough
                _command.Parameters.Add("@Title_AN_FontName", DbType.String).Value = wData.Title.AN.FontName
                _command.Parameters.Add("@Title_AN_Style", DbType.Int32).Value = wData.Title.AN.Style
                _command.Parameters.Add("@Title_AN_UnderLine", DbType.Int32).Value = wData.Title.AN.UnderLine
                _command.Parameters.Add("@Title_AN_Strikethrough", DbType.Int32).Value = wData.Title.AN.Strikethrough
                _command.Parameters.Add("@Scale_Kanji_FontName", DbType.String).Value = wData.Scale.Kanji.FontName
                _command.Parameters.Add("@Scale_Kanji_Style", DbType.Int32).Value = wData.Scale.Kanji.Style
                _command.Parameters.Add("@Scale_Kanji_UnderLine", DbType.Int32).Value = wData.Scale.Kanji.UnderLine
                _command.Parameters.Add("@Scale_Kanji_Strikethrough", DbType.Int32).Value = wData.Scale.Kanji.Strikethrough
                _command.Parameters.Add("@Scale_AN_FontName", DbType.String).Value = wData.Scale.AN.FontName
                _command.Parameters.Add("@Scale_AN_Style", DbType.Int32).Value = wData.Scale.AN.Style
                _command.Parameters.Add("@Scale_AN_UnderLine", DbType.Int32).Value = wData.Scale.AN.UnderLine
                _command.Parameters.Add("@Scale_AN_Strikethrough", DbType.Int32).Value = wData.Scale.AN.Strikethrough
                ' Each group binds its Kanji half first and then its AN half, reading both through
                ' the same group member of wData.
                _command.Parameters.Add("@ToriSunpo_Kanji_FontName", DbType.String).Value = wData.ToriSunpo.Kanji.FontName
                _command.Parameters.Add("@ToriSunpo_Kanji_Style", DbType.Int32).Value = wData.ToriSunpo.Kanji.Style
                _command.Parameters.Add("@ToriSunpo_Kanji_UnderLine", DbType.Int32).Value = wData.ToriSunpo.Kanji.UnderLine
                _command.Parameters.Add("@ToriSunpo_Kanji_Strikethrough", DbType.Int32).Value = wData.ToriSunpo.Kanji.Strikethrough
                _command.Parameters.Add("@ToriSunpo_AN_FontName", DbType.String).Value = wData.ToriSunpo.AN.FontName
                _command.Parameters.Add("@ToriSunpo_AN_Style", DbType.Int32).Value = wData.ToriSunpo.AN.Style
                _command.Parameters.Add("@ToriSunpo_AN_UnderLine", DbType.Int32).Value = wData.ToriSunpo.AN.UnderLine
                _command.Parameters.Add("@ToriSunpo_AN_Strikethrough", DbType.Int32).Value = wData.ToriSunpo.AN.Strikethrough
                _command.Parameters.Add("@ToriFugo_Kanji_FontName", DbType.String).Value = wData.ToriFugo.Kanji.FontName
                _command.Parameters.Add("@ToriFugo_Kanji_Style", DbType.Int32).Value = wData.ToriFugo.Kanji.Style
                _command.Parameters.Add("@ToriFugo_Kanji_UnderLine", DbType.Int32).Value = wData.ToriFugo.Kanji.UnderLine
                _command.Parameters.Add("@ToriFugo_Kanji_Strikethrough", DbType.Int32).Value = wData.ToriFugo.Kanji.Strikethrough
                _command.Parameters.Add("@ToriFugo_AN_FontName", DbType.String).Value = wData.ToriFugo.AN.FontName
                _command.Parameters.Add("@ToriFugo_AN_Style", DbType.Int32).Value = wData.ToriFugo.AN.Style
                _command.Parameters.Add("@ToriFugo_AN_UnderLine", DbType.Int32).Value = wData.ToriFugo.AN.UnderLine
                _command.Parameters.Add("@ToriFugo_AN_Strikethrough", DbType.Int32).Value = wData.ToriFugo.AN.Strikethrough
                _command.Parameters.Add("@KaiFugo_Kanji_FontName", DbType.String).Value = wData.KaiFugo.Kanji.FontName
                _command.Parameters.Add("@KaiFugo_Kanji_Style", DbType.Int32).Value = wData.KaiFugo.Kanji.Style
                _command.Parameters.Add("@KaiFugo_Kanji_UnderLine", DbType.Int32).Value = wData.KaiFugo.Kanji.UnderLine
                _command.Parameters.Add("@KaiFugo_Kanji_Strikethrough", DbType.Int32).Value = wData.KaiFugo.Kanji.Strikethrough
                _command.Parameters.Add("@KaiFugo_AN_FontName", DbType.String).Value = wData.KaiFugo.AN.FontName
                _command.Parameters.Add("@KaiFugo_AN_Style", DbType.Int32).Value = wData.KaiFugo.AN.Style
                _command.Parameters.Add("@KaiFugo_AN_UnderLine", DbType.Int32).Value = wData.KaiFugo.AN.UnderLine
                _command.Parameters.Add("@KaiFugo_AN_Strikethrough", DbType.Int32).Value = wData.KaiFugo.AN.Strikethrough
                _command.Parameters.Add("@BuzaiFugo_Kanji_FontName", DbType.String).Value = wData.BuzaiFugo.Kanji.FontName
                _command.Parameters.Add("@BuzaiFugo_Kanji_Style", DbType.Int32).Value = wData.BuzaiFugo.Kanji.Style
                _command.Parameters.Add("@BuzaiFugo_Kanji_UnderLine", DbType.Int32).Value = wData.BuzaiFugo.Kanji.UnderLine
                _command.Parameters.Add("@BuzaiFugo_Kanji_Strikethrough", DbType.Int32).Value = wData.BuzaiFugo.Kanji.Strikethrough
                _command.Parameters.Add("@BuzaiFugo_AN_FontName", DbType.String).Value = wData.BuzaiFugo.AN.FontName
                _command.Parameters.Add("@BuzaiFugo_AN_Style", DbType.Int32).Value = wData.BuzaiFugo.AN.Style
                _command.Parameters.Add("@BuzaiFugo_AN_UnderLine", DbType.Int32).Value = wData.BuzaiFugo.AN.UnderLine
                _command.Parameters.Add("@BuzaiFugo_AN_Strikethrough", DbType.Int32).Value = wData.BuzaiFugo.AN.Strikethrough
                _command.Parameters.Add("@BuzaiSunpo_Kanji_FontName", DbType.String).Value = wData.BuzaiSunpo.Kanji.FontName
                _command.Parameters.Add("@BuzaiSunpo_Kanji_Style", DbType.Int32).Value = wData.BuzaiSunpo.Kanji.Style
                _command.Parameters.Add("@BuzaiSunpo_Kanji_UnderLine", DbType.Int32).Value = wData.BuzaiSunpo.Kanji.UnderLine
                _command.Parameters.Add("@BuzaiSunpo_Kanji_Strikethrough", DbType.Int32).Value = wData.BuzaiSunpo.Kanji.Strikethrough
                _command.Parameters.Add("@BuzaiSunpo_AN_FontName", DbType.String).Value = wData.BuzaiSunpo.AN.FontName
                _command.Parameters.Add("@BuzaiSunpo_AN_Style", DbType.Int32).Value = wData.BuzaiSunpo.AN.Style
                _command.Parameters.Add("@BuzaiSunpo_AN_UnderLine", DbType.Int32).Value = wData.BuzaiSunpo.AN.UnderLine
                _command.Parameters.Add("@BuzaiSunpo_AN_Strikethrough", DbType.Int32).Value = wData.BuzaiSunpo.AN.Strikethrough
                _command.Parameters.Add("@BuzaiHyoji_Kanji_FontName", DbType.String).Value = wData.BuzaiHyoji.Kanji.FontName
                _command.Parameters.Add("@BuzaiHyoji_Kanji_Style", DbType.Int32).Value = wData.BuzaiHyoji.Kanji.Style
                _command.Parameters.Add("@BuzaiHyoji_Kanji_UnderLine", DbType.Int32).Value = wData.BuzaiHyoji.Kanji.UnderLine
                _command.Parameters.Add("@BuzaiHyoji_Kanji_Strikethrough", DbType.Int32).Value = wData.BuzaiHyoji.Kanji.Strikethrough
                _command.Parameters.Add("@BuzaiHyoji_AN_FontName", DbType.String).Value = wData.BuzaiHyoji.AN.FontName
                _command.Parameters.Add("@BuzaiHyoji_AN_Style", DbType.Int32).Value = wData.BuzaiHyoji.AN.Style
                _command.Parameters.Add("@BuzaiHyoji_AN_UnderLine", DbType.Int32).Value = wData.BuzaiHyoji.AN.UnderLine
                _command.Parameters.Add("@BuzaiHyoji_AN_Strikethrough", DbType.Int32).Value = wData.BuzaiHyoji.AN.Strikethrough
                _command.Parameters.Add("@ItemHyoji_Kanji_FontName", DbType.String).Value = wData.ItemHyoji.Kanji.FontName
                _command.Parameters.Add("@ItemHyoji_Kanji_Style", DbType.Int32).Value = wData.ItemHyoji.Kanji.Style
                _command.Parameters.Add("@ItemHyoji_Kanji_UnderLine", DbType.Int32).Value = wData.ItemHyoji.Kanji.UnderLine
                _command.Parameters.Add("@ItemHyoji_Kanji_Strikethrough", DbType.Int32).Value = wData.ItemHyoji.Kanji.Strikethrough
                _command.Parameters.Add("@ItemHyoji_AN_FontName", DbType.String).Value = wData.ItemHyoji.AN.FontName
                _command.Parameters.Add("@ItemHyoji_AN_Style", DbType.Int32).Value = wData.ItemHyoji.AN.Style
                _command.Parameters.Add("@ItemHyoji_AN_UnderLine", DbType.Int32).Value = wData.ItemHyoji.AN.UnderLine
                _command.Parameters.Add("@ItemHyoji_AN_Strikethrough", DbType.Int32).Value = wData.ItemHyoji.AN.Strikethrough
                ' Comment is the tenth and final group; its eight bindings complete the 80 values
                ' after TblID, matching the 81 columns listed above.
                _command.Parameters.Add("@Comment_Kanji_FontName", DbType.String).Value = wData.Comment.Kanji.FontName
                _command.Parameters.Add("@Comment_Kanji_Style", DbType.Int32).Value = wData.Comment.Kanji.Style
                _command.Parameters.Add("@Comment_Kanji_UnderLine", DbType.Int32).Value = wData.Comment.Kanji.UnderLine
                _command.Parameters.Add("@Comment_Kanji_Strikethrough", DbType.Int32).Value = wData.Comment.Kanji.Strikethrough
                _command.Parameters.Add("@Comment_AN_FontName", DbType.String).Value = wData.Comment.AN.FontName
                _command.Parameters.Add("@Comment_AN_Style", DbType.Int32).Value = wData.Comment.AN.Style
                _command.Parameters.Add("@Comment_AN_UnderLine", DbType.Int32).Value = wData.Comment.AN.UnderLine
                _command.Parameters.Add("@Comment_AN_Strikethrough", DbType.Int32).Value = wData.Comment.AN.Strikethrough
                ' CommandText is set after the parameters; the order between the two does not
                ' matter as long as both are in place before ExecuteNonQuery runs.
                _command.CommandText = sql

                ' ExecuteNonQuery returns the number of rows affected, so a single-row INSERT that
                ' succeeds gives 1.
                ret = _command.ExecuteNonQuery()
                ' The positive count is folded into 0 so success shares the code used by the early
                ' Nothing exit. For example, 1 row inserted becomes 0, and the count never reaches
                ' the caller.
                If ret > 0 Then
                    ret = 0
                End If
            Catch ex As System.Data.SQLite.SQLiteException
                ' A database error returns the exception's ErrorCode as the status.
                ' _lastErrorMessage is not updated on this path, so it may still hold text from an
                ' earlier failure.
                ret = ex.ErrorCode

            Catch ex As Exception
                _lastErrorMessage = ex.Message
                ' Any other exception, for example one thrown while reading a nested member of
                ' wData, has its message stored in _lastErrorMessage and is reported as the fixed
                ' code 10000.
                ret = 10000
            End Try
            ' Every path ends with a single status: 0, an SQLite error code, or 10000.
            Return ret
        End Function

    End Class
End Namespace
