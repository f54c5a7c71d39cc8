' Stores one character-size settings object as a single row in an SQLite table, linked to another
' record through TblID. The settings arrive as nested groups (Title, Scale, ToriSunpo and so on,
' each split by section and by Kanji or AN) whose leaves are three Double values Tate, Aida and
' Hi, plus three HopStp fields at the top level. InsertScadDwMsize picks one of two tables, builds
' a 139-column INSERT with one named placeholder per column, binds every leaf value onto the
' class-wide _command, and runs it. Its integer result is 0 on success or an error code;
' non-SQLite failures also leave their message in the shared _lastErrorMessage field for the
' caller.
Option Explicit On

Imports System.Data.SQLite
Imports SCADlib
Imports SCADlib.FileFormat

Namespace GarroLor
Partial Public Class Database

#Region "プロパティと定数"
#End Region

#Region "Read処理関数"

#End Region

#Region "INSERTレコード処理関数"

    ''' <summary>
    ''' ScadDwMsizeテーブルへデータをレコード追加（INSERT）
    ''' </summary>
    ''' <param name="TblID">INFテーブルのID (INFテーブルのIDにて結合)</param>
    ''' <param name="msize">登録する文字サイズ設定</param>
    ''' <param name="UseTmp">True:TblScadDwMsizeへ登録 False:ScadDwMsizeへ登録</param>
    ''' <returns>0:正常 それ以外:エラー番号</returns>
    Private Function InsertScadDwMsize(ByVal TblID As Integer, ByVal msize As ScadDwMsizexStructure,
                                       ByVal UseTmp As Boolean) As Integer
        ' ret starts at 0, so the early exit on a missing settings object reports the same value
        ' as a successful insert.
        Dim ret As Integer = 0
        '登録テーブル名の決定
        Dim tblName As String = ""
        ' sqlstr is built in two halves, first the column list and then the VALUES list of
        ' placeholders, and is handed to the command only after all parameters are bound.
        Dim sqlstr As String = ""
        ' A Nothing settings object writes no row and still returns 0, so callers cannot tell this
        ' case apart from a successful insert by the return value alone.
        If msize Is Nothing Then Return ret

        ' UseTmp only switches the target table name; the column list, placeholders and bound
        ' values are identical for both tables, so any column added here must exist in both
        ' tables.
        If UseTmp = True Then
            ' The table name is joined into the SQL text rather than bound as a parameter, because
            ' SQLite cannot bind identifiers; it is always one of these two literals, never a
            ' caller-supplied string.
            tblName = "TblScadDwMsize"
        Else
            ' Reached when UseTmp is False; there is no third target table.
            tblName = "ScadDwMsize"
        End If

        'SQLの準備
        sqlstr = "INSERT INTO " & tblName & "("
        ' The column order must match the VALUES list below position by position, because SQLite
        ' pairs them by index; swapping two names here without swapping their placeholders stores
        ' values in the wrong columns. Each entry ends in " ," and the last one closes the list
        ' with " )".
        sqlstr &= "TblID ,"
        ' The Title_Fuse_kanji_* columns use a lowercase "kanji", unlike the other Kanji columns;
        ' the matching placeholders and Parameters.Add names repeat that exact spelling, so keep
        ' all three in step when renaming.
        sqlstr &= "Title_Fuse_kanji_Tate ,"
        sqlstr &= "Title_Fuse_kanji_Aida ,"
        sqlstr &= "Title_Fuse_kanji_Hi ,"
        sqlstr &= "Title_Jiku_Kanji_Tate ,"
        sqlstr &= "Title_Jiku_Kanji_Aida ,"
        sqlstr &= "Title_Jiku_Kanji_Hi ,"
        sqlstr &= "Title_FuseColumn_Kanji_Tate ,"
        sqlstr &= "Title_FuseColumn_Kanji_Aida ,"
        sqlstr &= "Title_FuseColumn_Kanji_Hi ,"
        sqlstr &= "Title_JikuDetail_Kanji_Tate ,"
        sqlstr &= "Title_JikuDetail_Kanji_Aida ,"
        sqlstr &= "Title_JikuDetail_Kanji_Hi ,"
        sqlstr &= "Title_List_Kanji_Tate ,"
        sqlstr &= "Title_List_Kanji_Aida ,"
        sqlstr &= "Title_List_Kanji_Hi ,"
        ' The AN columns follow the same five-section pattern as the Kanji block above (Fuse,
        ' Jiku, FuseColumn, JikuDetail, List), three values each, which gives 15 columns per
        ' block.
        sqlstr &= "Title_Fuse_AN_Tate ,"
        sqlstr &= "Title_Fuse_AN_Aida ,"
        sqlstr &= "Title_Fuse_AN_Hi ,"
        sqlstr &= "Title_Jiku_AN_Tate ,"
        sqlstr &= "Title_Jiku_AN_Aida ,"
        sqlstr &= "Title_Jiku_AN_Hi ,"
        sqlstr &= "Title_FuseColumn_AN_Tate ,"
        sqlstr &= "Title_FuseColumn_AN_Aida ,"
        sqlstr &= "Title_FuseColumn_AN_Hi ,"
        sqlstr &= "Title_JikuDetail_AN_Tate ,"
        sqlstr &= "Title_JikuDetail_AN_Aida ,"
        sqlstr &= "Title_JikuDetail_AN_Hi ,"
        sqlstr &= "Title_List_AN_Tate ,"
        sqlstr &= "Title_List_AN_Aida ,"
        sqlstr &= "Title_List_AN_Hi ,"
        ' Scale has only AN columns, covering all five sections (15 columns); there is no Scale
        ' Kanji group.
        sqlstr &= "Scale_Fuse_AN_Tate ,"
        sqlstr &= "Scale_Fuse_AN_Aida ,"
        sqlstr &= "Scale_Fuse_AN_Hi ,"
        sqlstr &= "Scale_Jiku_AN_Tate ,"
        sqlstr &= "Scale_Jiku_AN_Aida ,"
        sqlstr &= "Scale_Jiku_AN_Hi ,"
        sqlstr &= "Scale_FuseColumn_AN_Tate ,"
        sqlstr &= "Scale_FuseColumn_AN_Aida ,"
        sqlstr &= "Scale_FuseColumn_AN_Hi ,"
        sqlstr &= "Scale_JikuDetail_AN_Tate ,"
        sqlstr &= "Scale_JikuDetail_AN_Aida ,"
        sqlstr &= "Scale_JikuDetail_AN_Hi ,"
        sqlstr &= "Scale_List_AN_Tate ,"
        sqlstr &= "Scale_List_AN_Aida ,"
        sqlstr &= "Scale_List_AN_Hi ,"
        ' ToriSunpo and ToriFugo each cover four sections without List, which gives 12 columns
        ' apiece.
        sqlstr &= "ToriSunpo_Fuse_AN_Tate ,"
        sqlstr &= "ToriSunpo_Fuse_AN_Aida ,"
        sqlstr &= "ToriSunpo_Fuse_AN_Hi ,"
        sqlstr &= "ToriSunpo_Jiku_AN_Tate ,"
        sqlstr &= "ToriSunpo_Jiku_AN_Aida ,"
        sqlstr &= "ToriSunpo_Jiku_AN_Hi ,"
        sqlstr &= "ToriSunpo_FuseColumn_AN_Tate ,"
        sqlstr &= "ToriSunpo_FuseColumn_AN_Aida ,"
        sqlstr &= "ToriSunpo_FuseColumn_AN_Hi ,"
        sqlstr &= "ToriSunpo_JikuDetail_AN_Tate ,"
        sqlstr &= "ToriSunpo_JikuDetail_AN_Aida ,"
        sqlstr &= "ToriSunpo_JikuDetail_AN_Hi ,"
        sqlstr &= "ToriFugo_Fuse_AN_Tate ,"
        sqlstr &= "ToriFugo_Fuse_AN_Aida ,"
        sqlstr &= "ToriFugo_Fuse_AN_Hi ,"
        sqlstr &= "ToriFugo_Jiku_AN_Tate ,"
        sqlstr &= "ToriFugo_Jiku_AN_Aida ,"
        sqlstr &= "ToriFugo_Jiku_AN_Hi ,"
        sqlstr &= "ToriFugo_FuseColumn_AN_Tate ,"
        sqlstr &= "ToriFugo_FuseColumn_AN_Aida ,"
        sqlstr &= "ToriFugo_FuseColumn_AN_Hi ,"
        sqlstr &= "ToriFugo_JikuDetail_AN_Tate ,"
        sqlstr &= "ToriFugo_JikuDetail_AN_Aida ,"
        sqlstr &= "ToriFugo_JikuDetail_AN_Hi ,"
        ' KaiFugo mixes groups: List in Kanji, then Jiku, JikuDetail and List in AN, for 12
        ' columns in total. It has no Fuse or FuseColumn entries.
        sqlstr &= "KaiFugo_List_Kanji_Tate ,"
        sqlstr &= "KaiFugo_List_Kanji_Aida ,"
        sqlstr &= "KaiFugo_List_Kanji_Hi ,"
        sqlstr &= "KaiFugo_Jiku_AN_Tate ,"
        sqlstr &= "KaiFugo_Jiku_AN_Aida ,"
        sqlstr &= "KaiFugo_Jiku_AN_Hi ,"
        sqlstr &= "KaiFugo_JikuDetail_AN_Tate ,"
        sqlstr &= "KaiFugo_JikuDetail_AN_Aida ,"
        sqlstr &= "KaiFugo_JikuDetail_AN_Hi ,"
        sqlstr &= "KaiFugo_List_AN_Tate ,"
        sqlstr &= "KaiFugo_List_AN_Aida ,"
        sqlstr &= "KaiFugo_List_AN_Hi ,"
        ' BuzaiFugo and BuzaiSunpo each cover all five sections in AN only, 15 columns apiece.
        sqlstr &= "BuzaiFugo_Fuse_AN_Tate ,"
        sqlstr &= "BuzaiFugo_Fuse_AN_Aida ,"
        sqlstr &= "BuzaiFugo_Fuse_AN_Hi ,"
        sqlstr &= "BuzaiFugo_Jiku_AN_Tate ,"
        sqlstr &= "BuzaiFugo_Jiku_AN_Aida ,"
        sqlstr &= "BuzaiFugo_Jiku_AN_Hi ,"
        sqlstr &= "BuzaiFugo_FuseColumn_AN_Tate ,"
        sqlstr &= "BuzaiFugo_FuseColumn_AN_Aida ,"
        sqlstr &= "BuzaiFugo_FuseColumn_AN_Hi ,"
        sqlstr &= "BuzaiFugo_JikuDetail_AN_Tate ,"
        sqlstr &= "BuzaiFugo_JikuDetail_AN_Aida ,"
        sqlstr &= "BuzaiFugo_JikuDetail_AN_Hi ,"
        sqlstr &= "BuzaiFugo_List_AN_Tate ,"
        sqlstr &= "BuzaiFugo_List_AN_Aida ,"
        sqlstr &= "BuzaiFugo_List_AN_Hi ,"
        sqlstr &= "BuzaiSunpo_Fuse_AN_Tate ,"
        sqlstr &= "BuzaiSunpo_Fuse_AN_Aida ,"
        sqlstr &= "BuzaiSunpo_Fuse_AN_Hi ,"
        sqlstr &= "BuzaiSunpo_Jiku_AN_Tate ,"
        sqlstr &= "BuzaiSunpo_Jiku_AN_Aida ,"
        sqlstr &= "BuzaiSunpo_Jiku_AN_Hi ,"
        sqlstr &= "BuzaiSunpo_FuseColumn_AN_Tate ,"
        sqlstr &= "BuzaiSunpo_FuseColumn_AN_Aida ,"
        sqlstr &= "BuzaiSunpo_FuseColumn_AN_Hi ,"
        sqlstr &= "BuzaiSunpo_JikuDetail_AN_Tate ,"
        sqlstr &= "BuzaiSunpo_JikuDetail_AN_Aida ,"
        sqlstr &= "BuzaiSunpo_JikuDetail_AN_Hi ,"
        sqlstr &= "BuzaiSunpo_List_AN_Tate ,"
        sqlstr &= "BuzaiSunpo_List_AN_Aida ,"
        sqlstr &= "BuzaiSunpo_List_AN_Hi ,"
        ' BuzaiHyoji covers the FuseColumn, JikuDetail and List sections in both Kanji and AN,
        ' with Kanji listed first, for 18 columns.
        sqlstr &= "BuzaiHyoji_FuseColumn_Kanji_Tate ,"
        sqlstr &= "BuzaiHyoji_FuseColumn_Kanji_Aida ,"
        sqlstr &= "BuzaiHyoji_FuseColumn_Kanji_Hi ,"
        sqlstr &= "BuzaiHyoji_JikuDetail_Kanji_Tate ,"
        sqlstr &= "BuzaiHyoji_JikuDetail_Kanji_Aida ,"
        sqlstr &= "BuzaiHyoji_JikuDetail_Kanji_Hi ,"
        sqlstr &= "BuzaiHyoji_List_Kanji_Tate ,"
        sqlstr &= "BuzaiHyoji_List_Kanji_Aida ,"
        sqlstr &= "BuzaiHyoji_List_Kanji_Hi ,"
        sqlstr &= "BuzaiHyoji_FuseColumn_AN_Tate ,"
        sqlstr &= "BuzaiHyoji_FuseColumn_AN_Aida ,"
        sqlstr &= "BuzaiHyoji_FuseColumn_AN_Hi ,"
        sqlstr &= "BuzaiHyoji_JikuDetail_AN_Tate ,"
        sqlstr &= "BuzaiHyoji_JikuDetail_AN_Aida ,"
        sqlstr &= "BuzaiHyoji_JikuDetail_AN_Hi ,"
        sqlstr &= "BuzaiHyoji_List_AN_Tate ,"
        sqlstr &= "BuzaiHyoji_List_AN_Aida ,"
        sqlstr &= "BuzaiHyoji_List_AN_Hi ,"
        ' ItemHyoji covers only the List section, Kanji then AN, for 6 columns.
        sqlstr &= "ItemHyoji_List_Kanji_Tate ,"
        sqlstr &= "ItemHyoji_List_Kanji_Aida ,"
        sqlstr &= "ItemHyoji_List_Kanji_Hi ,"
        sqlstr &= "ItemHyoji_List_AN_Tate ,"
        sqlstr &= "ItemHyoji_List_AN_Aida ,"
        sqlstr &= "ItemHyoji_List_AN_Hi ,"
        ' The last three columns are single top-level fields rather than Tate/Aida/Hi triples.
        ' Counting all blocks gives 1 + 30 + 15 + 12 + 12 + 12 + 15 + 15 + 18 + 6 + 3 = 139
        ' columns.
        sqlstr &= "HopStpMarkW ,"
        sqlstr &= "HopStpMarkH ,"
        ' This entry closes the column list with " )"; adding a column after it means moving the "
        ' )" to the new last entry and changing this one to " ,".
        sqlstr &= "HopStpType2 )"

        ' The VALUES list starts here. It must hold exactly as many placeholders as there are
        ' columns above (139), or SQLite rejects the statement and the failure comes back through
        ' the SQLiteException branch.
        sqlstr &= " VALUES (  "
        ' Each placeholder name must exactly match a name given to Parameters.Add below, since
        ' that name is the only link between a value and its slot.
        sqlstr &= "@TblID ,"
        sqlstr &= "@Title_Fuse_kanji_Tate ,"
        sqlstr &= "@Title_Fuse_kanji_Aida ,"
        sqlstr &= "@Title_Fuse_kanji_Hi ,"
        sqlstr &= "@Title_Jiku_Kanji_Tate ,"
        sqlstr &= "@Title_Jiku_Kanji_Aida ,"
        sqlstr &= "@Title_Jiku_Kanji_Hi ,"
        sqlstr &= "@Title_FuseColumn_Kanji_Tate ,"
        sqlstr &= "@Title_FuseColumn_Kanji_Aida ,"
        sqlstr &= "@Title_FuseColumn_Kanji_Hi ,"
        sqlstr &= "@Title_JikuDetail_Kanji_Tate ,"
        sqlstr &= "@Title_JikuDetail_Kanji_Aida ,"
        sqlstr &= "@Title_JikuDetail_Kanji_Hi ,"
        sqlstr &= "@Title_List_Kanji_Tate ,"
        sqlstr &= "@Title_List_Kanji_Aida ,"
        sqlstr &= "@Title_List_Kanji_Hi ,"
        sqlstr &= "@Title_Fuse_AN_Tate ,"
        sqlstr &= "@Title_Fuse_AN_Aida ,"
        sqlstr &= "@Title_Fuse_AN_Hi ,"
        sqlstr &= "@Title_Jiku_AN_Tate ,"
        sqlstr &= "@Title_Jiku_AN_Aida ,"
        sqlstr &= "@Title_Jiku_AN_Hi ,"
        sqlstr &= "@Title_FuseColumn_AN_Tate ,"
        sqlstr &= "@Title_FuseColumn_AN_Aida ,"
        sqlstr &= "@Title_FuseColumn_AN_Hi ,"
        sqlstr &= "@Title_JikuDetail_AN_Tate ,"
        sqlstr &= "@Title_JikuDetail_AN_Aida ,"
        sqlstr &= "@Title_JikuDetail_AN_Hi ,"
        sqlstr &= "@Title_List_AN_Tate ,"
        sqlstr &= "@Title_List_AN_Aida ,"
        sqlstr &= "@Title_List_AN_Hi ,"
        sqlstr &= "@Scale_Fuse_AN_Tate ,"
        sqlstr &= "@Scale_Fuse_AN_Aida ,"
        sqlstr &= "@Scale_Fuse_AN_Hi ,"
        sqlstr &= "@Scale_Jiku_AN_Tate ,"
        sqlstr &= "@Scale_Jiku_AN_Aida ,"
        sqlstr &= "@Scale_Jiku_AN_Hi ,"
        sqlstr &= "@Scale_FuseColumn_AN_Tate ,"
        sqlstr &= "@Scale_FuseColumn_AN_Aida ,"
        sqlstr &= "@Scale_FuseColumn_AN_Hi ,"
        sqlstr &= "@Scale_JikuDetail_AN_Tate ,"
        sqlstr &= "@Scale_JikuDetail_AN_Aida ,"
        sqlstr &= "@Scale_JikuDetail_AN_Hi ,"
        sqlstr &= "@Scale_List_AN_Tate ,"
        sqlstr &= "@Scale_List_AN_Aida ,"
        sqlstr &= "@Scale_List_AN_Hi ,"
        sqlstr &= "@ToriSunpo_Fuse_AN_Tate ,"
        sqlstr &= "@ToriSunpo_Fuse_AN_Aida ,"
        sqlstr &= "@ToriSunpo_Fuse_AN_Hi ,"
        sqlstr &= "@ToriSunpo_Jiku_AN_Tate ,"
        sqlstr &= "@ToriSunpo_Jiku_AN_Aida ,"
        sqlstr &= "@ToriSunpo_Jiku_AN_Hi ,"
        sqlstr &= "@ToriSunpo_FuseColumn_AN_Tate ,"
        sqlstr &= "@ToriSunpo_FuseColumn_AN_Aida ,"
        sqlstr &= "@ToriSunpo_FuseColumn_AN_Hi ,"
        sqlstr &= "@ToriSunpo_JikuDetail_AN_Tate ,"
        sqlstr &= "@ToriSunpo_JikuDetail_AN_Aida ,"
        sqlstr &= "@ToriSunpo_JikuDetail_AN_Hi ,"
        sqlstr &= "@ToriFugo_Fuse_AN_Tate ,"
        sqlstr &= "@ToriFugo_Fuse_AN_Aida ,"
        sqlstr &= "@ToriFugo_Fuse_AN_Hi ,"
        sqlstr &= "@ToriFugo_Jiku_AN_Tate ,"
        sqlstr &= "@ToriFugo_Jiku_AN_Aida ,"
        sqlstr &= "@ToriFugo_Jiku_AN_Hi ,"
        sqlstr &= "@ToriFugo_FuseColumn_AN_Tate ,"
        sqlstr &= "@ToriFugo_FuseColumn_AN_Aida ,"
        sqlstr &= "@ToriFugo_FuseColumn_AN_Hi ,"
        sqlstr &= "@ToriFugo_JikuDetail_AN_Tate ,"
        sqlstr &= "@ToriFugo_JikuDetail_AN_Aida ,"
        sqlstr &= "@ToriFugo_JikuDetail_AN_Hi ,"
        sqlstr &= "@KaiFugo_List_Kanji_Tate ,"
        sqlstr &= "@KaiFugo_List_Kanji_Aida ,"
        sqlstr &= "@KaiFugo_List_Kanji_Hi ,"
        sqlstr &= "@KaiFugo_Jiku_AN_Tate ,"
        sqlstr &= "@KaiFugo_Jiku_AN_Aida ,"
        sqlstr &= "@KaiFugo_Jiku_AN_Hi ,"
        sqlstr &= "@KaiFugo_JikuDetail_AN_Tate ,"
        sqlstr &= "@KaiFugo_JikuDetail_AN_Aida ,"
        sqlstr &= "@KaiFugo_JikuDetail_AN_Hi ,"
        sqlstr &= "@KaiFugo_List_AN_Tate ,"
        sqlstr &= "@KaiFugo_List_AN_Aida ,"
        sqlstr &= "@KaiFugo_List_AN_Hi ,"
        sqlstr &= "@BuzaiFugo_Fuse_AN_Tate ,"
        sqlstr &= "@BuzaiFugo_Fuse_AN_Aida ,"
        sqlstr &= "@BuzaiFugo_Fuse_AN_Hi ,"
        sqlstr &= "@BuzaiFugo_Jiku_AN_Tate ,"
        sqlstr &= "@BuzaiFugo_Jiku_AN_Aida ,"
        sqlstr &= "@BuzaiFugo_Jiku_AN_Hi ,"
        sqlstr &= "@BuzaiFugo_FuseColumn_AN_Tate ,"
        sqlstr &= "@BuzaiFugo_FuseColumn_AN_Aida ,"
        sqlstr &= "@BuzaiFugo_FuseColumn_AN_Hi ,"
        sqlstr &= "@BuzaiFugo_JikuDetail_AN_Tate ,"
        sqlstr &= "@BuzaiFugo_JikuDetail_AN_Aida ,"
        sqlstr &= "@BuzaiFugo_JikuDetail_AN_Hi ,"
        sqlstr &= "@BuzaiFugo_List_AN_Tate ,"
        sqlstr &= "@BuzaiFugo_List_AN_Aida ,"
        sqlstr &= "@BuzaiFugo_List_AN_Hi ,"
        sqlstr &= "@BuzaiSunpo_Fuse_AN_Tate ,"
        sqlstr &= "@BuzaiSunpo_Fuse_AN_Aida ,"
        sqlstr &= "@BuzaiSunpo_Fuse_AN_Hi ,"
        sqlstr &= "@BuzaiSunpo_Jiku_AN_Tate ,"
        sqlstr &= "@BuzaiSunpo_Jiku_AN_Aida ,"
        sqlstr &= "@BuzaiSunpo_Jiku_AN_Hi ,"
        sqlstr &= "@BuzaiSunpo_FuseColumn_AN_Tate ,"
        sqlstr &= "@BuzaiSunpo_FuseColumn_AN_Aida ,"
        sqlstr &= "@BuzaiSunpo_FuseColumn_AN_Hi ,"
        sqlstr &= "@BuzaiSunpo_JikuDetail_AN_Tate ,"
        sqlstr &= "@BuzaiSunpo_JikuDetail_AN_Aida ,"
        sqlstr &= "@BuzaiSunpo_JikuDetail_AN_Hi ,"
        sqlstr &= "@BuzaiSunpo_List_AN_Tate ,"
        sqlstr &= "@BuzaiSunpo_List_AN_Aida ,"
        sqlstr &= "@BuzaiSunpo_List_AN_Hi ,"
        sqlstr &= "@BuzaiHyoji_FuseColumn_Kanji_Tate ,"
        sqlstr &= "@BuzaiHyoji_FuseColumn_Kanji_Aida ,"
        sqlstr &= "@BuzaiHyoji_FuseColumn_Kanji_Hi ,"
        sqlstr &= "@BuzaiHyoji_JikuDetail_Kanji_Tate ,"
        sqlstr &= "@BuzaiHyoji_JikuDetail_Kanji_Aida ,"
        sqlstr &= "@BuzaiHyoji_JikuDetail_Kanji_Hi ,"
        sqlstr &= "@BuzaiHyoji_List_Kanji_Tate ,"
        sqlstr &= "@BuzaiHyoji_List_Kanji_Aida ,"
        sqlstr &= "@BuzaiHyoji_List_Kanji_Hi ,"
        sqlstr &= "@BuzaiHyoji_FuseColumn_AN_Tate ,"
        sqlstr &= "@BuzaiHyoji_FuseColumn_AN_Aida ,"
        sqlstr &= "@BuzaiHyoji_FuseColumn_AN_Hi ,"
        sqlstr &= "@BuzaiHyoji_JikuDetail_AN_Tate ,"
        sqlstr &= "@BuzaiHyoji_JikuDetail_AN_Aida ,"
        sqlstr &= "@BuzaiHyoji_JikuDetail_AN_Hi ,"
        sqlstr &= "@BuzaiHyoji_List_AN_Tate ,"
        sqlstr &= "@BuzaiHyoji_List_AN_Aida ,"
        sqlstr &= "@BuzaiHyoji_List_AN_Hi ,"
        sqlstr &= "@ItemHyoji_List_Kanji_Tate ,"
        sqlstr &= "@ItemHyoji_List_Kanji_Aida ,"
        sqlstr &= "@ItemHyoji_List_Kanji_Hi ,"
        sqlstr &= "@ItemHyoji_List_AN_Tate ,"
        sqlstr &= "@ItemHyoji_List_AN_Aida ,"
        sqlstr &= "@ItemHyoji_List_AN_Hi ,"
        ' Placeholders for the three top-level HopStp fields, in the same order as their columns.
        sqlstr &= "@HopStpMarkW ,"
        sqlstr &= "@HopStpMarkH ,"
        ' This closing parenthesis ends the whole statement; no semicolon follows.
        sqlstr &= "@HopStpType2 )"

        '挿入処理
        Try
            ' _command is a class field reused across calls, so parameters left from an earlier
            ' statement must be removed first; otherwise Add would append to the old collection
            ' and the earlier names would remain alongside the new ones.
            _command.Parameters.Clear()
            ' TblID is bound as Int32 and ties this row to the other table's record; it comes from
            ' the argument, not from msize.
            _command.Parameters.Add("@TblID", DbType.Int32).Value = TblID
            ' Parameters are matched to placeholders by name, so these Add calls do not have to
            ' follow the column order; only the names must agree. Each leaf of msize is bound as
            ' Double, so msize.Title.Fuse.Kanji.Tate ends up in column Title_Fuse_kanji_Tate.
            _command.Parameters.Add("@Title_Fuse_kanji_Tate", DbType.Double).Value = msize.Title.Fuse.Kanji.Tate
            _command.Parameters.Add("@Title_Fuse_kanji_Aida", DbType.Double).Value = msize.Title.Fuse.Kanji.Aida
            _command.Parameters.Add("@Title_Fuse_kanji_Hi", DbType.Double).Value = msize.Title.Fuse.Kanji.Hi
            _command.Parameters.Add("@Title_Jiku_Kanji_Tate", DbType.Double).Value = msize.Title.Jiku.Kanji.Tate
            _command.Parameters.Add("@Title_Jiku_Kanji_Aida", DbType.Double).Value = msize.Title.Jiku.Kanji.Aida
            _command.Parameters.Add("@Title_Jiku_Kanji_Hi", DbType.Double).Value = msize.Title.Jiku.Kanji.Hi
            _command.Parameters.Add("@Title_FuseColumn_Kanji_Tate", DbType.Double).Value = msize.Title.FuseColumn.Kanji.Tate
            _command.Parameters.Add("@Title_FuseColumn_Kanji_Aida", DbType.Double).Value = msize.Title.FuseColumn.Kanji.Aida
            _command.Parameters.Add("@Title_FuseColumn_Kanji_Hi", DbType.Double).Value = msize.Title.FuseColumn.Kanji.Hi
            _command.Parameters.Add("@Title_JikuDetail_Kanji_Tate", DbType.Double).Value = msize.Title.JikuDetail.Kanji.Tate
            _command.Parameters.Add("@Title_JikuDetail_Kanji_Aida", DbType.Double).Value = msize.Title.JikuDetail.Kanji.Aida
            _command.Parameters.Add("@Title_JikuDetail_Kanji_Hi", DbType.Double).Value = msize.Title.JikuDetail.Kanji.Hi
            _command.Parameters.Add("@Title_List_Kanji_Tate", DbType.Double).Value = msize.Title.List.Kanji.Tate
            _command.Parameters.Add("@Title_List_Kanji_Aida", DbType.Double).Value = msize.Title.List.Kanji.Aida
            _command.Parameters.Add("@Title_List_Kanji_Hi", DbType.Double).Value = msize.Title.List.Kanji.Hi
            ' Reading any of these nested paths throws if an intermediate group is Nothing.
            ' Because this code is inside Try, that case ends in the general Exception branch with
            ' result 10000, and ExecuteNonQuery is never reached, so no row is written.
            _command.Parameters.Add("@Title_Fuse_AN_Tate", DbType.Double).Value = msize.Title.Fuse.AN.Tate
            _command.Parameters.Add("@Title_Fuse_AN_Aida", DbType.Double).Value = msize.Title.Fuse.AN.Aida
            _command.Parameters.Add("@Title_Fuse_AN_Hi", DbType.Double).Value = msize.Title.Fuse.AN.Hi
            _command.Parameters.Add("@Title_Jiku_AN_Tate", DbType.Double).Value = msize.Title.Jiku.AN.Tate
            _command.Parameters.Add("@Title_Jiku_AN_Aida", DbType.Double).Value = msize.Title.Jiku.AN.Aida
            _command.Parameters.Add("@Title_Jiku_AN_Hi", DbType.Double).Value = msize.Title.Jiku.AN.Hi
            _command.Parameters.Add("@Title_FuseColumn_AN_Tate", DbType.Double).Value = msize.Title.FuseColumn.AN.Tate
            _command.Parameters.Add("@Title_FuseColumn_AN_Aida", DbType.Double).Value = msize.Title.FuseColumn.AN.Aida
            _command.Parameters.Add("@Title_FuseColumn_AN_Hi", DbType.Double).Value = msize.Title.FuseColumn.AN.Hi
            _command.Parameters.Add("@Title_JikuDetail_AN_Tate", DbType.Double).Value = msize.Title.JikuDetail.AN.Tate
            _command.Parameters.Add("@Title_JikuDetail_AN_Aida", DbType.Double).Value = msize.Title.JikuDetail.AN.Aida
            _command.Parameters.Add("@Title_JikuDetail_AN_Hi", DbType.Double).Value = msize.Title.JikuDetail.AN.Hi
            _command.Parameters.Add("@Title_List_AN_Tate", DbType.Double).Value = msize.Title.List.AN.Tate
            _command.Parameters.Add("@Title_List_AN_Aida", DbType.Double).Value = msize.Title.List.AN.Aida
            _command.Parameters.Add("@Title_List_AN_Hi", DbType.Double).Value = msize.Title.List.AN.Hi
            ' The Scale bindings read only the AN branch of each section, matching the AN-only
            ' Scale columns.
            _command.Parameters.Add("@Scale_Fuse_AN_Tate", DbType.Double).Value = msize.Scale.Fuse.AN.Tate
            _command.Parameters.Add("@Scale_Fuse_AN_Aida", DbType.Double).Value = msize.Scale.Fuse.AN.Aida
            _command.Parameters.Add("@Scale_Fuse_AN_Hi", DbType.Double).Value = msize.Scale.Fuse.AN.Hi
            _command.Parameters.Add("@Scale_Jiku_AN_Tate", DbType.Double).Value = msize.Scale.Jiku.AN.Tate
            _command.Parameters.Add("@Scale_Jiku_AN_Aida", DbType.Double).Value = msize.Scale.Jiku.AN.Aida
            _command.Parameters.Add("@Scale_Jiku_AN_Hi", DbType.Double).Value = msize.Scale.Jiku.AN.Hi
            _command.Parameters.Add("@Scale_FuseColumn_AN_Tate", DbType.Double).Value = msize.Scale.FuseColumn.AN.Tate
            _command.Parameters.Add("@Scale_FuseColumn_AN_Aida", DbType.Double).Value = msize.Scale.FuseColumn.AN.Aida
            _command.Parameters.Add("@Scale_FuseColumn_AN_Hi", DbType.Double).Value = msize.Scale.FuseColumn.AN.Hi
            _command.Parameters.Add("@Scale_JikuDetail_AN_Tate", DbType.Double).Value = msize.Scale.JikuDetail.AN.Tate
            _command.Parameters.Add("@Scale_JikuDetail_AN_Aida", DbType.Double).Value = msize.Scale.JikuDetail.AN.Aida
            _command.Parameters.Add("@Scale_JikuDetail_AN_Hi", DbType.Double).Value = msize.Scale.JikuDetail.AN.Hi
            _command.Parameters.Add("@Scale_List_AN_Tate", DbType.Double).Value = msize.Scale.List.AN.Tate
            _command.Parameters.Add("@Scale_List_AN_Aida", DbType.Double).Value = msize.Scale.List.AN.Aida
            _command.Parameters.Add("@Scale_List_AN_Hi", DbType.Double).Value = msize.Scale.List.AN.Hi
            ' The ToriSunpo and ToriFugo bindings skip the List section, matching their 12 columns
            ' each.
            _command.Parameters.Add("@ToriSunpo_Fuse_AN_Tate", DbType.Double).Value = msize.ToriSunpo.Fuse.AN.Tate
            _command.Parameters.Add("@ToriSunpo_Fuse_AN_Aida", DbType.Double).Value = msize.ToriSunpo.Fuse.AN.Aida
            _command.Parameters.Add("@ToriSunpo_Fuse_AN_Hi", DbType.Double).Value = msize.ToriSunpo.Fuse.AN.Hi
            _command.Parameters.Add("@ToriSunpo_Jiku_AN_Tate", DbType.Double).Value = msize.ToriSunpo.Jiku.AN.Tate
            _command.Parameters.Add("@ToriSunpo_Jiku_AN_Aida", DbType.Double).Value = msize.ToriSunpo.Jiku.AN.Aida
            _command.Parameters.Add("@ToriSunpo_Jiku_AN_Hi", DbType.Double).Value = msize.ToriSunpo.Jiku.AN.Hi
            _command.Parameters.Add("@ToriSunpo_FuseColumn_AN_Tate", DbType.Double).Value = msize.ToriSunpo.FuseColumn.AN.Tate
            _command.Parameters.Add("@ToriSunpo_FuseColumn_AN_Aida", DbType.Double).Value = msize.ToriSunpo.FuseColumn.AN.Aida
            _command.Parameters.Add("@ToriSunpo_FuseColumn_AN_Hi", DbType.Double).Value = msize.ToriSunpo.FuseColumn.AN.Hi
            _command.Parameters.Add("@ToriSunpo_JikuDetail_AN_Tate", DbType.Double).Value = msize.ToriSunpo.JikuDetail.AN.Tate
            _command.Parameters.Add("@ToriSunpo_JikuDetail_AN_Aida", DbType.Double).Value = msize.ToriSunpo.JikuDetail.AN.Aida
            _command.Parameters.Add("@ToriSunpo_JikuDetail_AN_Hi", DbType.Double).Value = msize.ToriSunpo.JikuDetail.AN.Hi
            _command.Parameters.Add("@ToriFugo_Fuse_AN_Tate", DbType.Double).Value = msize.ToriFugo.Fuse.AN.Tate
            _command.Parameters.Add("@ToriFugo_Fuse_AN_Aida", DbType.Double).Value = msize.ToriFugo.Fuse.AN.Aida
            _command.Parameters.Add("@ToriFugo_Fuse_AN_Hi", DbType.Double).Value = msize.ToriFugo.Fuse.AN.Hi
            _command.Parameters.Add("@ToriFugo_Jiku_AN_Tate", DbType.Double).Value = msize.ToriFugo.Jiku.AN.Tate
            _command.Parameters.Add("@ToriFugo_Jiku_AN_Aida", DbType.Double).Value = msize.ToriFugo.Jiku.AN.Aida
            _command.Parameters.Add("@ToriFugo_Jiku_AN_Hi", DbType.Double).Value = msize.ToriFugo.Jiku.AN.Hi
            _command.Parameters.Add("@ToriFugo_FuseColumn_AN_Tate", DbType.Double).Value = msize.ToriFugo.FuseColumn.AN.Tate
            _command.Parameters.Add("@ToriFugo_FuseColumn_AN_Aida", DbType.Double).Value = msize.ToriFugo.FuseColumn.AN.Aida
            _command.Parameters.Add("@ToriFugo_FuseColumn_AN_Hi", DbType.Double).Value = msize.ToriFugo.FuseColumn.AN.Hi
            _command.Parameters.Add("@ToriFugo_JikuDetail_AN_Tate", DbType.Double).Value = msize.ToriFugo.JikuDetail.AN.Tate
            _command.Parameters.Add("@ToriFugo_JikuDetail_AN_Aida", DbType.Double).Value = msize.ToriFugo.JikuDetail.AN.Aida
            _command.Parameters.Add("@ToriFugo_JikuDetail_AN_Hi", DbType.Double).Value = msize.ToriFugo.JikuDetail.AN.Hi
            ' KaiFugo binds List.Kanji first and then its AN groups, following the same mix as its
            ' columns.
            _command.Parameters.Add("@KaiFugo_List_Kanji_Tate", DbType.Double).Value = msize.KaiFugo.List.Kanji.Tate
            _command.Parameters.Add("@KaiFugo_List_Kanji_Aida", DbType.Double).Value = msize.KaiFugo.List.Kanji.Aida
            _command.Parameters.Add("@KaiFugo_List_Kanji_Hi", DbType.Double).Value = msize.KaiFugo.List.Kanji.Hi
            _command.Parameters.Add("@KaiFugo_Jiku_AN_Tate", DbType.Double).Value = msize.KaiFugo.Jiku.AN.Tate
            _command.Parameters.Add("@KaiFugo_Jiku_AN_Aida", DbType.Double).Value = msize.KaiFugo.Jiku.AN.Aida
            _command.Parameters.Add("@KaiFugo_Jiku_AN_Hi", DbType.Double).Value = msize.KaiFugo.Jiku.AN.Hi
            _command.Parameters.Add("@KaiFugo_JikuDetail_AN_Tate", DbType.Double).Value = msize.KaiFugo.JikuDetail.AN.Tate
            _command.Parameters.Add("@KaiFugo_JikuDetail_AN_Aida", DbType.Double).Value = msize.KaiFugo.JikuDetail.AN.Aida
            _command.Parameters.Add("@KaiFugo_JikuDetail_AN_Hi", DbType.Double).Value = msize.KaiFugo.JikuDetail.AN.Hi
            _command.Parameters.Add("@KaiFugo_List_AN_Tate", DbType.Double).Value = msize.KaiFugo.List.AN.Tate
            _command.Parameters.Add("@KaiFugo_List_AN_Aida", DbType.Double).Value = msize.KaiFugo.List.AN.Aida
            _command.Parameters.Add("@KaiFugo_List_AN_Hi", DbType.Double).Value = msize.KaiFugo.List.AN.Hi
            ' BuzaiFugo and BuzaiSunpo bind all five AN sections each.
            _command.Parameters.Add("@BuzaiFugo_Fuse_AN_Tate", DbType.Double).Value = msize.BuzaiFugo.Fuse.AN.Tate
            _command.Parameters.Add("@BuzaiFugo_Fuse_AN_Aida", DbType.Double).Value = msize.BuzaiFugo.Fuse.AN.Aida
            _command.Parameters.Add("@BuzaiFugo_Fuse_AN_Hi", DbType.Double).Value = msize.BuzaiFugo.Fuse.AN.Hi
            _command.Parameters.Add("@BuzaiFugo_Jiku_AN_Tate", DbType.Double).Value = msize.BuzaiFugo.Jiku.AN.Tate
            _command.Parameters.Add("@BuzaiFugo_Jiku_AN_Aida", DbType.Double).Value = msize.BuzaiFugo.Jiku.AN.Aida
            _command.Parameters.Add("@BuzaiFugo_Jiku_AN_Hi", DbType.Double).Value = msize.BuzaiFugo.Jiku.AN.Hi
            _command.Parameters.Add("@BuzaiFugo_FuseColumn_AN_Tate", DbType.Double).Value = msize.BuzaiFugo.FuseColumn.AN.Tate
            _command.Parameters.Add("@BuzaiFugo_FuseColumn_AN_Aida", DbType.Double).Value = msize.BuzaiFugo.FuseColumn.AN.Aida
            _command.Parameters.Add("@BuzaiFugo_FuseColumn_AN_Hi", DbType.Double).Value = msize.BuzaiFugo.FuseColumn.AN.Hi
            _command.Parameters.Add("@BuzaiFugo_JikuDetail_AN_Tate", DbType.Double).Value = msize.BuzaiFugo.JikuDetail.AN.Tate
            _command.Parameters.Add("@BuzaiFugo_JikuDetail_AN_Aida", DbType.Double).Value = msize.BuzaiFugo.JikuDetail.AN.Aida
            _command.Parameters.Add("@BuzaiFugo_JikuDetail_AN_Hi", DbType.Double).Value = msize.BuzaiFugo.JikuDetail.AN.Hi
            _command.Parameters.Add("@BuzaiFugo_List_AN_Tate", DbType.Double).Value = msize.BuzaiFugo.List.AN.Tate
            _command.Parameters.Add("@BuzaiFugo_List_AN_Aida", DbType.Double).Value = msize.BuzaiFugo.List.AN.Aida
            _command.Parameters.Add("@BuzaiFugo_List_AN_Hi", DbType.Double).Value = msize.BuzaiFugo.List.AN.Hi
            _command.Parameters.Add("@BuzaiSunpo_Fuse_AN_Tate", DbType.Double).Value = msize.BuzaiSunpo.Fuse.AN.Tate
            _command.Parameters.Add("@BuzaiSunpo_Fuse_AN_Aida", DbType.Double).Value = msize.BuzaiSunpo.Fuse.AN.Aida
            _command.Parameters.Add("@BuzaiSunpo_Fuse_AN_Hi", DbType.Double).Value = msize.BuzaiSunpo.Fuse.AN.Hi
            _command.Parameters.Add("@BuzaiSunpo_Jiku_AN_Tate", DbType.Double).Value = msize.BuzaiSunpo.Jiku.AN.Tate
            _command.Parameters.Add("@BuzaiSunpo_Jiku_AN_Aida", DbType.Double).Value = msize.BuzaiSunpo.Jiku.AN.Aida
            _command.Parameters.Add("@BuzaiSunpo_Jiku_AN_Hi", DbType.Double).Value = msize.BuzaiSunpo.Jiku.AN.Hi
            _command.Parameters.Add("@BuzaiSunpo_FuseColumn_AN_Tate", DbType.Double).Value = msize.BuzaiSunpo.FuseColumn.AN.Tate
            _command.Parameters.Add("@BuzaiSunpo_FuseColumn_AN_Aida", DbType.Double).Value = msize.BuzaiSunpo.FuseColumn.AN.Aida
            _command.Parameters.Add("@BuzaiSunpo_FuseColumn_AN_Hi", DbType.Double).Value = msize.BuzaiSunpo.FuseColumn.AN.Hi
            _command.Parameters.Add("@BuzaiSunpo_JikuDetail_AN_Tate", DbType.Double).Value = msize.BuzaiSunpo.JikuDetail.AN.Tate
            _command.Parameters.Add("@BuzaiSunpo_JikuDetail_AN_Aida", DbType.Double).Value = msize.BuzaiSunpo.JikuDetail.AN.Aida
            _command.Parameters.Add("@BuzaiSunpo_JikuDetail_AN_Hi", DbType.Double).Value = msize.BuzaiSunpo.JikuDetail.AN.Hi
            _command.Parameters.Add("@BuzaiSunpo_List_AN_Tate", DbType.Double).Value = msize.BuzaiSunpo.List.AN.Tate
            _command.Parameters.Add("@BuzaiSunpo_List_AN_Aida", DbType.Double).Value = msize.BuzaiSunpo.List.AN.Aida
            _command.Parameters.Add("@BuzaiSunpo_List_AN_Hi", DbType.Double).Value = msize.BuzaiSunpo.List.AN.Hi
            ' BuzaiHyoji binds its Kanji triples before its AN triples for the FuseColumn,
            ' JikuDetail and List sections.
            _command.Parameters.Add("@BuzaiHyoji_FuseColumn_Kanji_Tate", DbType.Double).Value = msize.BuzaiHyoji.FuseColumn.Kanji.Tate
            _command.Parameters.Add("@BuzaiHyoji_FuseColumn_Kanji_Aida", DbType.Double).Value = msize.BuzaiHyoji.FuseColumn.Kanji.Aida
            _command.Parameters.Add("@BuzaiHyoji_FuseColumn_Kanji_Hi", DbType.Double).Value = msize.BuzaiHyoji.FuseColumn.Kanji.Hi
            _command.Parameters.Add("@BuzaiHyoji_JikuDetail_Kanji_Tate", DbType.Double).Value = msize.BuzaiHyoji.JikuDetail.Kanji.Tate
            _command.Parameters.Add("@BuzaiHyoji_JikuDetail_Kanji_Aida", DbType.Double).Value = msize.BuzaiHyoji.JikuDetail.Kanji.Aida
            _command.Parameters.Add("@BuzaiHyoji_JikuDetail_Kanji_Hi", DbType.Double).Value = msize.BuzaiHyoji.JikuDetail.Kanji.Hi
            _command.Parameters.Add("@BuzaiHyoji_List_Kanji_Tate", DbType.Double).Value = msize.BuzaiHyoji.List.Kanji.Tate
            _command.Parameters.Add("@BuzaiHyoji_List_Kanji_Aida", DbType.Double).Value = msize.BuzaiHyoji.List.Kanji.Aida
            _command.Parameters.Add("@BuzaiHyoji_List_Kanji_Hi", DbType.Double).Value = msize.BuzaiHyoji.List.Kanji.Hi
            _command.Parameters.Add("@BuzaiHyoji_FuseColumn_AN_Tate", DbType.Double).Value = msize.BuzaiHyoji.FuseColumn.AN.Tate
            _command.Parameters.Add("@BuzaiHyoji_FuseColumn_AN_Aida", DbType.Double).Value = msize.BuzaiHyoji.FuseColumn.AN.Aida
            _command.Parameters.Add("@BuzaiHyoji_FuseColumn_AN_Hi", DbType.Double).Value = msize.BuzaiHyoji.FuseColumn.AN.Hi
            _command.Parameters.Add("@BuzaiHyoji_JikuDetail_AN_Tate", DbType.Double).Value = msize.BuzaiHyoji.JikuDetail.AN.Tate
            _command.Parameters.Add("@BuzaiHyoji_JikuDetail_AN_Aida", DbType.Double).Value = msize.BuzaiHyoji.JikuDetail.AN.Aida
            _command.Parameters.Add("@BuzaiHyoji_JikuDetail_AN_Hi", DbType.Double).Value = msize.BuzaiHyoji.JikuDetail.AN.Hi
            _command.Parameters.Add("@BuzaiHyoji_List_AN_Tate", DbType.Double).Value = msize.BuzaiHyoji.List.AN.Tate
            _command.Parameters.Add("@BuzaiHyoji_List_AN_Aida", DbType.Double).Value = msize.BuzaiHyoji.List.AN.Aida
            _command.Parameters.Add("@BuzaiHyoji_List_AN_Hi", DbType.Double).Value = msize.BuzaiHyoji.List.AN.Hi
            ' ItemHyoji binds the List section only, Kanji then AN.
            _command.Parameters.Add("@ItemHyoji_List_Kanji_Tate", DbType.Double).Value = msize.ItemHyoji.List.Kanji.Tate
            _command.Parameters.Add("@ItemHyoji_List_Kanji_Aida", DbType.Double).Value = msize.ItemHyoji.List.Kanji.Aida
            _command.Parameters.Add("@ItemHyoji_List_Kanji_Hi", DbType.Double).Value = msize.ItemHyoji.List.Kanji.Hi
            _command.Parameters.Add("@ItemHyoji_List_AN_Tate", DbType.Double).Value = msize.ItemHyoji.List.AN.Tate
            _command.Parameters.Add("@ItemHyoji_List_AN_Aida", DbType.Double).Value = msize.ItemHyoji.List.AN.Aida
            ' This completes 45 Tate/Aida/Hi triples, or 135 Double parameters. Together with
            ' TblID and the three HopStp fields, that makes 139 parameters, one per placeholder.
            _command.Parameters.Add("@ItemHyoji_List_AN_Hi", DbType.Double).Value = msize.ItemHyoji.List.AN.Hi

            ' HopStpMarkW and HopStpMarkH sit directly on msize and are bound as Double, like the
            ' size triples.
            _command.Parameters.Add("@HopStpMarkW", DbType.Double).Value = msize.HopStpMarkW
            _command.Parameters.Add("@HopStpMarkH", DbType.Double).Value = msize.HopStpMarkH
            ' HopStpType2 is the only msize value bound as Int32, and its value is passed on
            ' without any range check here.
            _command.Parameters.Add("@HopStpType2", DbType.Int32).Value = msize.HopStpType2


            ' CommandText is set only after binding. The command uses the text and the parameters
            ' together only when ExecuteNonQuery runs, so both just need to be in place by then.
            _command.CommandText = sqlstr
            ' ExecuteNonQuery returns the number of rows affected; a single-row INSERT like this
            ' one yields 1.
            ret = _command.ExecuteNonQuery()
            ' The row count is mapped onto the 0-means-success convention: 1 affected row gives
            ' ret = 1, which becomes 0. A count of 0 already equals 0 and passes through
            ' unchanged.
            If ret > 0 Then ret = 0
        Catch ex As SQLiteException
            ' SQLite failures, such as a missing table or a constraint violation, return the
            ' exception's ErrorCode as the result. This branch does not set _lastErrorMessage, so
            ' that field may still hold a message from an earlier failure.
            ret = ex.ErrorCode
        Catch ex As Exception
            ' For any other exception, the message is kept in the shared _lastErrorMessage field
            ' so the caller can read it after seeing the non-zero code.
            _lastErrorMessage = ex.Message
            ' Every non-SQLite failure maps to the single fixed code 10000, so the message saved
            ' above is the only way to tell these failures apart.
            ret = 10000
        End Try

        ' This is the exit for every path except the early return for a Nothing msize.
        Return ret
    End Function

#End Region

#Region "削除処理関数"

#End Region

End Class
End Namespace
