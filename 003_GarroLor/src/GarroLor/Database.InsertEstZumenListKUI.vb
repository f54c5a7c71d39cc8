' Inserts one row of the estimate-list (pile) drawing settings into a SQLite table, using either
' the work table or the permanent table. The method builds a parameterized INSERT with a fixed
' column list and binds each field of the passed structure to a named parameter. It runs the
' statement on the class-level _command shared with the rest of Database. The result is a status
' code: 0 on success or when there is nothing to insert, the SQLite error code on a database
' error, and 10000 for any other exception, whose message is left in _lastErrorMessage.
Option Strict Off
Option Explicit On

Imports FileFormat

Imports System.Data
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "変数"

#End Region

#Region "見積り書一覧（杭）テーブル要素"

    ''' <summary>
    ''' Writes one settings record under the list number tblID and returns a status code, where 0
    ''' means success; no exception escapes the method, because both catch blocks turn failures into
    ''' return codes.
    ''' </summary>
    Private Function InsertEstZumenListKUI(tblID As Integer _
                        , st As EstZumenListKUIxStructure _
                        , IsTempTable As Boolean) As Integer

        ' Starts at 0, so the early return for a missing structure reports the same value as a
        ' successful insert.
        Dim sts As Integer = 0
        Dim sql As String
        Dim strTableName As String

        ' The table name is joined straight into the SQL text, but it can only be one of these two
        ' literals; passing True writes to "TblEstZumenListKUI" and False writes to
        ' "EstZumenListKUI".
        If IsTempTable = True Then
            strTableName = "TblEstZumenListKUI"
        Else
            strTableName = "EstZumenListKUI"
        End If

        ' With no structure nothing is written and 0 is returned, so a caller cannot tell a
        ' skipped insert from a completed one by the code alone.
        If st Is Nothing Then
            ' Both the function-name assignment and the Return carry the same value, 0, at this
            ' point.
            InsertEstZumenListKUI = sts
            Return sts
        End If

        ' The column list below and the placeholder list after VALUES must match one-to-one in
        ' order and count. Adding a column means editing three places: the column name, its
        ' @placeholder, and the Parameters.Add in the Try block.
        sql = "INSERT INTO " & strTableName & "("
        'フィールドセット
        sql += "TblID,"
        sql += "Title,"
        sql += "Scale,"
        sql += "WakuWidth1,"
        sql += "WakuWidth2,"
        sql += "WakuWidth3,"
        sql += "WakuHeight1,"
        sql += "WakuHeight2,"
        sql += "WakuHeight3,"
        sql += "ItemText1,"
        sql += "ItemText2,"
        sql += "ItemText3,"
        sql += "ItemText4,"
        sql += "ItemText5,"
        sql += "ItemText6,"
        sql += "ItemText7,"
        sql += "ItemText8,"
        sql += "KuiKeiMark,"
        sql += "Waku1,"
        sql += "Item1OnOff2,"
        sql += "Item1OnOff3,"
        sql += "Item1OnOff4,"
        sql += "Item1OnOff5,"
        sql += "Item1OnOff6,"
        sql += "Item1OnOff7,"
        sql += "Item1OnOff8,"
        sql += "Item1OnOff9,"
        sql += "Item1OnOff10,"
        sql += "Item1OnOff11,"
        sql += "Item1Order2,"
        sql += "Item1Order3,"
        sql += "Item1Order4,"
        sql += "Item1Order5,"
        sql += "Item1Order6,"
        sql += "Item1Order7,"
        sql += "Item1Order8,"
        sql += "Item1Order9,"
        sql += "Item1Order10,"
        sql += "Item1Order11,"
        sql += "Item1Text2,"
        sql += "Item1Text3,"
        sql += "Item1Text4,"
        sql += "Item1Text5,"
        sql += "Item1Text6,"
        sql += "Item2OnOff2,"
        sql += "Item2OnOff3,"
        sql += "Item2OnOff4,"
        sql += "Item2OnOff5,"
        sql += "Item2OnOff6,"
        sql += "Item2OnOff7,"
        sql += "Item2OnOff8,"
        sql += "Item2OnOff9,"
        sql += "Item2OnOff10,"
        sql += "Item2OnOff11,"
        sql += "Item2OnOff12,"
        sql += "Item2OnOff13,"
        sql += "Item2Order2,"
        sql += "Item2Order3,"
        sql += "Item2Order4,"
        sql += "Item2Order5,"
        sql += "Item2Order6,"
        sql += "Item2Order7,"
        sql += "Item2Order8,"
        sql += "Item2Order9,"
        sql += "Item2Order10,"
        sql += "Item2Order11,"
        sql += "Item2Order12,"
        sql += "Item2Order13,"
        sql += "Item2Text2,"
        sql += "Item2Text3,"
        sql += "Item2Text4,"
        sql += "Item2Text5,"
        sql += "Item2Text6,"
        ' AutoCalcSize and DrawBottomType are the last two columns; the closing parenthesis of the
        ' column list is attached to DrawBottomType.
        sql += "AutoCalcSize,"
        sql += "DrawBottomType)"
        ' From here on, each placeholder name must match the name used in the matching
        ' Parameters.Add call, or execution fails with an unbound parameter.
        sql += " VALUES (  "
        'フィールド値セット
        sql += "@TblID,"
        sql += "@Title,"
        sql += "@Scale,"
        sql += "@WakuWidth1,"
        sql += "@WakuWidth2,"
        sql += "@WakuWidth3,"
        sql += "@WakuHeight1,"
        sql += "@WakuHeight2,"
        sql += "@WakuHeight3,"
        sql += "@ItemText1,"
        sql += "@ItemText2,"
        sql += "@ItemText3,"
        sql += "@ItemText4,"
        sql += "@ItemText5,"
        sql += "@ItemText6,"
        sql += "@ItemText7,"
        sql += "@ItemText8,"
        sql += "@KuiKeiMark,"
        sql += "@Waku1,"
        sql += "@Item1OnOff2,"
        sql += "@Item1OnOff3,"
        sql += "@Item1OnOff4,"
        sql += "@Item1OnOff5,"
        sql += "@Item1OnOff6,"
        sql += "@Item1OnOff7,"
        sql += "@Item1OnOff8,"
        sql += "@Item1OnOff9,"
        sql += "@Item1OnOff10,"
        sql += "@Item1OnOff11,"
        sql += "@Item1Order2,"
        sql += "@Item1Order3,"
        sql += "@Item1Order4,"
        sql += "@Item1Order5,"
        sql += "@Item1Order6,"
        sql += "@Item1Order7,"
        sql += "@Item1Order8,"
        sql += "@Item1Order9,"
        sql += "@Item1Order10,"
        sql += "@Item1Order11,"
        sql += "@Item1Text2,"
        sql += "@Item1Text3,"
        sql += "@Item1Text4,"
        sql += "@Item1Text5,"
        sql += "@Item1Text6,"
        sql += "@Item2OnOff2,"
        sql += "@Item2OnOff3,"
        sql += "@Item2OnOff4,"
        sql += "@Item2OnOff5,"
        sql += "@Item2OnOff6,"
        sql += "@Item2OnOff7,"
        sql += "@Item2OnOff8,"
        sql += "@Item2OnOff9,"
        sql += "@Item2OnOff10,"
        sql += "@Item2OnOff11,"
        sql += "@Item2OnOff12,"
        sql += "@Item2OnOff13,"
        sql += "@Item2Order2,"
        sql += "@Item2Order3,"
        sql += "@Item2Order4,"
        sql += "@Item2Order5,"
        sql += "@Item2Order6,"
        sql += "@Item2Order7,"
        sql += "@Item2Order8,"
        sql += "@Item2Order9,"
        sql += "@Item2Order10,"
        sql += "@Item2Order11,"
        sql += "@Item2Order12,"
        sql += "@Item2Order13,"
        sql += "@Item2Text2,"
        sql += "@Item2Text3,"
        sql += "@Item2Text4,"
        sql += "@Item2Text5,"
        sql += "@Item2Text6,"
        sql += "@AutoCalcSize,"
        ' The closing parenthesis here ends the VALUES list; without it the statement is not valid
        ' SQL.
        sql += "@DrawBottomType)"

        Try
            ' _command belongs to the class and is reused by other statements, so the parameters
            ' left by an earlier call are removed first; otherwise they would stay attached next
            ' to the ones added below.
            _command.Parameters.Clear()
            'リストパラメータセット
            _command.Parameters.Add("@TblID", DbType.Int16).Value = tblID            'リストテーブルの何枚目かセット
            _command.Parameters.Add("@Title", DbType.String).Value = st.Title        '見出し
            _command.Parameters.Add("@Scale", DbType.Double).Value = st.Scale        '縮尺
            _command.Parameters.Add("@WakuWidth1", DbType.Double).Value = st.WakuWidth1        '枠幅1
            _command.Parameters.Add("@WakuWidth2", DbType.Double).Value = st.WakuWidth2        '枠幅2
            _command.Parameters.Add("@WakuWidth3", DbType.Double).Value = st.WakuWidth3        '枠幅3
            _command.Parameters.Add("@WakuHeight1", DbType.Double).Value = st.WakuHeight1        '枠高さ1
            _command.Parameters.Add("@WakuHeight2", DbType.Double).Value = st.WakuHeight2        '枠高さ2
            _command.Parameters.Add("@WakuHeight3", DbType.Double).Value = st.WakuHeight3        '枠高さ3
            _command.Parameters.Add("@ItemText1", DbType.String).Value = st.ItemText1           '欄項目テキスト1
            _command.Parameters.Add("@ItemText2", DbType.String).Value = st.ItemText2           '欄項目テキスト2
            _command.Parameters.Add("@ItemText3", DbType.String).Value = st.ItemText3           '欄項目テキスト3
            _command.Parameters.Add("@ItemText4", DbType.String).Value = st.ItemText4           '欄項目テキスト4
            _command.Parameters.Add("@ItemText5", DbType.String).Value = st.ItemText5           '欄項目テキスト5
            _command.Parameters.Add("@ItemText6", DbType.String).Value = st.ItemText6           '欄項目テキスト6
            _command.Parameters.Add("@ItemText7", DbType.String).Value = st.ItemText7           '欄項目テキスト7
            _command.Parameters.Add("@ItemText8", DbType.String).Value = st.ItemText8           '欄項目テキスト8
            ' KuiKeiMark is bound as text with no conversion, taken directly from the structure.
            _command.Parameters.Add("@KuiKeiMark", DbType.String).Value = st.KuiKeiMark
            ' Waku1 is a single on/off value for the table frame, bound as Int16 like the item
            ' flags below.
            _command.Parameters.Add("@Waku1", DbType.Int16).Value = st.Waku1                  'ﾃｰﾌﾞﾙ枠ON/OFF

            ' The field suffixes start at 2 while the item numbers in the comments start at 1, so
            ' the suffix is one higher than the item number. For example, Item1OnOff2 is header
            ' item 1 and Item1OnOff11 is header item 10.
            _command.Parameters.Add("@Item1OnOff2", DbType.Int16).Value = st.Item1OnOff2       '見出し項目ON/OFF.1
            _command.Parameters.Add("@Item1OnOff3", DbType.Int16).Value = st.Item1OnOff3       '見出し項目ON/OFF.2
            _command.Parameters.Add("@Item1OnOff4", DbType.Int16).Value = st.Item1OnOff4       '見出し項目ON/OFF.3
            _command.Parameters.Add("@Item1OnOff5", DbType.Int16).Value = st.Item1OnOff5       '見出し項目ON/OFF.4
            _command.Parameters.Add("@Item1OnOff6", DbType.Int16).Value = st.Item1OnOff6       '見出し項目ON/OFF.5
            _command.Parameters.Add("@Item1OnOff7", DbType.Int16).Value = st.Item1OnOff7       '見出し項目ON/OFF.6
            _command.Parameters.Add("@Item1OnOff8", DbType.Int16).Value = st.Item1OnOff8       '見出し項目ON/OFF.7
            _command.Parameters.Add("@Item1OnOff9", DbType.Int16).Value = st.Item1OnOff9       '見出し項目ON/OFF.8
            _command.Parameters.Add("@Item1OnOff10", DbType.Int16).Value = st.Item1OnOff10       '見出し項目ON/OFF.9
            _command.Parameters.Add("@Item1OnOff11", DbType.Int16).Value = st.Item1OnOff11       '見出し項目ON/OFF.10
            ' The order fields use the same offset as the on/off flags: Item1Order5 holds the
            ' position of header item 4.
            _command.Parameters.Add("@Item1Order2", DbType.Int16).Value = st.Item1Order2       '見出し項目並び順.1
            _command.Parameters.Add("@Item1Order3", DbType.Int16).Value = st.Item1Order3       '見出し項目並び順.2
            _command.Parameters.Add("@Item1Order4", DbType.Int16).Value = st.Item1Order4       '見出し項目並び順.3
            _command.Parameters.Add("@Item1Order5", DbType.Int16).Value = st.Item1Order5       '見出し項目並び順.4
            _command.Parameters.Add("@Item1Order6", DbType.Int16).Value = st.Item1Order6       '見出し項目並び順.5
            _command.Parameters.Add("@Item1Order7", DbType.Int16).Value = st.Item1Order7       '見出し項目並び順.6
            _command.Parameters.Add("@Item1Order8", DbType.Int16).Value = st.Item1Order8       '見出し項目並び順.7
            _command.Parameters.Add("@Item1Order9", DbType.Int16).Value = st.Item1Order9       '見出し項目並び順.8
            _command.Parameters.Add("@Item1Order10", DbType.Int16).Value = st.Item1Order10       '見出し項目並び順.9
            _command.Parameters.Add("@Item1Order11", DbType.Int16).Value = st.Item1Order11       '見出し項目並び順.10
            ' Only five header name texts (suffixes 2–6) are stored, although there are ten on/off
            ' and order fields; items 6–10 have no name column in this table.
            _command.Parameters.Add("@Item1Text2", DbType.String).Value = st.Item1Text2          '見出し項目名称.1
            _command.Parameters.Add("@Item1Text3", DbType.String).Value = st.Item1Text3          '見出し項目名称.2
            _command.Parameters.Add("@Item1Text4", DbType.String).Value = st.Item1Text4          '見出し項目名称.3
            _command.Parameters.Add("@Item1Text5", DbType.String).Value = st.Item1Text5          '見出し項目名称.4
            _command.Parameters.Add("@Item1Text6", DbType.String).Value = st.Item1Text6          '見出し項目名称.5

            ' The Item2 suffixes cover two groups, according to the comments. Suffixes 2–6 are
            ' group 1, items 1–5, and suffixes 7–13 are group 2, items 1–7. For example,
            ' Item2OnOff9 is 9 − 7 + 1 = item 3 of group 2, matching its "2-3" comment.
            _command.Parameters.Add("@Item2OnOff2", DbType.Int16).Value = st.Item2OnOff2         '項目名称ON/OFF.1-1
            _command.Parameters.Add("@Item2OnOff3", DbType.Int16).Value = st.Item2OnOff3         '項目名称ON/OFF.1-2
            _command.Parameters.Add("@Item2OnOff4", DbType.Int16).Value = st.Item2OnOff4         '項目名称ON/OFF.1-3
            _command.Parameters.Add("@Item2OnOff5", DbType.Int16).Value = st.Item2OnOff5         '項目名称ON/OFF.1-4
            _command.Parameters.Add("@Item2OnOff6", DbType.Int16).Value = st.Item2OnOff6         '項目名称ON/OFF.1-5
            _command.Parameters.Add("@Item2OnOff7", DbType.Int16).Value = st.Item2OnOff7         '項目名称ON/OFF.2-1
            _command.Parameters.Add("@Item2OnOff8", DbType.Int16).Value = st.Item2OnOff8         '項目名称ON/OFF.2-2
            _command.Parameters.Add("@Item2OnOff9", DbType.Int16).Value = st.Item2OnOff9         '項目名称ON/OFF.2-3
            _command.Parameters.Add("@Item2OnOff10", DbType.Int16).Value = st.Item2OnOff10         '項目名称ON/OFF.2-4
            _command.Parameters.Add("@Item2OnOff11", DbType.Int16).Value = st.Item2OnOff11         '項目名称ON/OFF.2-5
            _command.Parameters.Add("@Item2OnOff12", DbType.Int16).Value = st.Item2OnOff12         '項目名称ON/OFF.2-6
            _command.Parameters.Add("@Item2OnOff13", DbType.Int16).Value = st.Item2OnOff13         '項目名称ON/OFF.2-7

            ' The order fields follow the same split: Item2Order12 maps to group 2, item 6.
            _command.Parameters.Add("@Item2Order2", DbType.Int16).Value = st.Item2Order2       '項目名称並び順.1-1
            _command.Parameters.Add("@Item2Order3", DbType.Int16).Value = st.Item2Order3       '項目名称並び順.1-2
            _command.Parameters.Add("@Item2Order4", DbType.Int16).Value = st.Item2Order4       '項目名称並び順.1-3
            _command.Parameters.Add("@Item2Order5", DbType.Int16).Value = st.Item2Order5       '項目名称並び順.1-4
            _command.Parameters.Add("@Item2Order6", DbType.Int16).Value = st.Item2Order6       '項目名称並び順.1-5
            _command.Parameters.Add("@Item2Order7", DbType.Int16).Value = st.Item2Order7       '項目名称並び順.2-1
            _command.Parameters.Add("@Item2Order8", DbType.Int16).Value = st.Item2Order8       '項目名称並び順.2-2
            _command.Parameters.Add("@Item2Order9", DbType.Int16).Value = st.Item2Order9       '項目名称並び順.2-3
            _command.Parameters.Add("@Item2Order10", DbType.Int16).Value = st.Item2Order10       '項目名称並び順.2-4
            _command.Parameters.Add("@Item2Order11", DbType.Int16).Value = st.Item2Order11       '項目名称並び順.2-5
            _command.Parameters.Add("@Item2Order12", DbType.Int16).Value = st.Item2Order12       '項目名称並び順.2-6
            _command.Parameters.Add("@Item2Order13", DbType.Int16).Value = st.Item2Order13       '項目名称並び順.2-7


            ' Name texts exist only for suffixes 2–6, which are the five group 1 entries; the
            ' seven group 2 entries have flags and orders but no stored name.
            _command.Parameters.Add("@Item2Text2", DbType.String).Value = st.Item2Text2          '項目名称.1-1
            _command.Parameters.Add("@Item2Text3", DbType.String).Value = st.Item2Text3          '項目名称.1-2
            _command.Parameters.Add("@Item2Text4", DbType.String).Value = st.Item2Text4          '項目名称.1-3
            _command.Parameters.Add("@Item2Text5", DbType.String).Value = st.Item2Text5          '項目名称.1-4
            _command.Parameters.Add("@Item2Text6", DbType.String).Value = st.Item2Text6          '項目名称.1-5

            ' These two fields have no comment in the code; they are stored as Int16 and fill the
            ' last two placeholders.
            _command.Parameters.Add("@AutoCalcSize", DbType.Int16).Value = st.AutoCalcSize
            _command.Parameters.Add("@DrawBottomType", DbType.Int16).Value = st.DrawBottomType

            ' CommandText is assigned after the parameters are bound; both must be in place before
            ' ExecuteNonQuery, but their order relative to each other does not matter.
            _command.CommandText = sql
            ' For this single-row INSERT, ExecuteNonQuery returns the number of rows affected, so
            ' a successful run returns 1.
            sts = _command.ExecuteNonQuery()
            ' Any positive row count is changed to 0 so that 0 means success for callers; a count
            ' of 0 is already 0 and passes through unchanged.
            If sts > 0 Then sts = 0


        Catch ex As SQLiteException
            ' Database errors return the SQLite error code itself. _lastErrorMessage is not set on
            ' this path, so it may still hold an older message.
            sts = ex.ErrorCode
        Catch ex As Exception
            ' Any other exception is reported as the fixed code 10000, with its message saved for
            ' the caller to read.
            _lastErrorMessage = ex.Message
            sts = 10000
        End Try
        ' Exactly one of three outcomes reaches this point: 0, a SQLite error code, or 10000.
        Return sts

    End Function

#End Region

End Class
End Namespace
