' Reads one row of the ScadDwMsize settings table, or of TblScadDwMsize when asked, for a given
' TblID and copies it into a nested size structure that the caller supplies. The partial Database
' class provides two shared members used here: the _command object, which must already be able to
' run a query, and the _lastErrorMessage field, which receives text for failures that are not
' SQLite exceptions. The query is built by string concatenation and run through a data reader.
' Each non-null column of the first returned row is then sent by its name to the matching member
' of the structure, when one exists. The integer result is 0 when a row was copied, 10000 when no
' row matched or a non-SQLite error occurred, and the SQLite error code when the library raised
' its own exception.
Option Explicit On
Option Strict On

Imports System.Data.SQLite 'System.Data.SQLiteのusing

Namespace GarroLor
Partial Public Class Database
    ''' <summary>[.ScadDwMsize]テーブル読み込み</summary>
    Private Function LoadDwMsize(ByVal tableId As Integer, ByRef sizeData As FileFormat.ScadDwMsizexStructure,
                        Optional ByVal useTblTable As Boolean = False) As Integer

        '************************************************************************
        '   機能          : [.ScadDwMsize]テーブルを読み込む関数
        '   返り値        : エラーコード
        '   機能説明      :
        '   備考          :
        '************************************************************************

        'ローカル変数の宣言

        Dim strTblName As String = ""     'テーブル名称
        ' Receives the complete statement below and is assigned to _command.CommandText, so its
        ' text is exactly what SQLite executes; for example, tableId = 3 with useTblTable = True
        ' gives "Select * FROM TblScadDwMsize WHERE TblID=3".
        Dim strSQL_Select As String = ""  'SQL 'select'句
        ' Holds only the condition part; tableId is an Integer, so the & concatenation produces
        ' plain digits, e.g. 3 gives " WHERE TblID=3" and -1 gives " WHERE TblID=-1", and the
        ' leading space keeps it apart from the table name.
        Dim strSQL_Where As String = ""   'SQL 'where'句
        ' Starts as Nothing so the Finally block can tell whether ExecuteReader ever returned a
        ' reader before it tries to close it.
        Dim sqlData As SQLiteDataReader = Nothing
        ' Set only after the first row has been copied completely; it stays False when the query
        ' returned nothing, and the check after the reader is closed turns that into return code
        ' 10000.
        Dim rowExist As Boolean = False  'True=行あり, False=なし

        '---------------
        'テーブル名称設定
        '---------------

        If useTblTable Then
            ' The same WHERE clause and the same column dispatch are applied to either table, so a
            ' column that one table lacks simply leaves its member of sizeData untouched.
            strTblName = "TblScadDwMsize"
        Else
            ' Used when the optional argument is omitted, which makes the plain ScadDwMsize table
            ' the normal source.
            strTblName = "ScadDwMsize"
        End If

        '------------------------
        'SQL 'where'句(条件)を設定
        '------------------------
        strSQL_Where = " WHERE TblID=" & tableId

        '---------------------
        'SQL 文作成 & データ入力
        '---------------------
        strSQL_Select = "Select * " &
                            "FROM " & strTblName & strSQL_Where

        ' Everything from setting CommandText to closing the reader sits inside the Try, so query,
        ' read and conversion failures all come back as a return code instead of reaching the
        ' caller as exceptions.
        Try
            'SQL 文実行
            _command.CommandText = strSQL_Select
            ' _command is shared by the class, so its previous CommandText is overwritten here;
            ' the returned reader keeps the result set open until it is closed, either in the
            ' normal path below or in Finally.
            sqlData = _command.ExecuteReader()

            '------------------
            '[読込データ] へ代入
            '------------------

            sqlData.Read()
            ' The Read call above moves to the first row, but its Boolean result is not kept, so
            ' HasRows is what decides. Only that first row is ever copied; if several rows share
            ' the same TblID, the others are ignored.
            If sqlData.HasRows Then
                ' Columns are visited by position over the result of SELECT *, so their order in
                ' the table does not matter; each name is compared with the Case list, and a name
                ' with no matching Case is skipped without error.
                For i As Integer = 0 To sqlData.FieldCount - 1
                    ' A NULL column is skipped rather than converted, so the matching member keeps
                    ' whatever value sizeData held before the call; any defaults therefore have to
                    ' be set by the caller beforehand.
                    If sqlData.IsDBNull(i) = False Then
                        ' Each Case reads the value a second time by column name rather than by
                        ' index i. CDbl or CInt then converts the boxed value, so a value that
                        ' cannot be converted raises an exception that the general Catch turns
                        ' into 10000.
                        Select Case sqlData.GetName(i)
                            ' CInt rounds a fractional stored value to the nearest integer, with
                            ' halves going to the even neighbour (2.5 becomes 2), and throws on
                            ' values outside the Integer range; that exception also ends in the
                            ' general Catch.
                            Case "TblID"
                                sizeData.TblID = CInt(sqlData("TblID"))
                            ' Up to the HopStp columns, each column name is the member path inside
                            ' sizeData joined with underscores: group, section, Kanji or AN, and
                            ' then Tate, Aida or Hi. For example, Title_Jiku_AN_Hi lands in
                            ' sizeData.Title.Jiku.AN.Hi.
                            Case "Title_Fuse_kanji_Tate"
                                sizeData.Title.Fuse.Kanji.Tate = CDbl(sqlData("Title_Fuse_kanji_Tate"))
                            Case "Title_Fuse_kanji_Aida"
                                sizeData.Title.Fuse.Kanji.Aida = CDbl(sqlData("Title_Fuse_kanji_Aida"))
                            Case "Title_Fuse_kanji_Hi"
                                sizeData.Title.Fuse.Kanji.Hi = CDbl(sqlData("Title_Fuse_kanji_Hi"))
                            Case "Title_Jiku_Kanji_Tate"
                                sizeData.Title.Jiku.Kanji.Tate = CDbl(sqlData("Title_Jiku_Kanji_Tate"))
                            Case "Title_Jiku_Kanji_Aida"
                                sizeData.Title.Jiku.Kanji.Aida = CDbl(sqlData("Title_Jiku_Kanji_Aida"))
                            Case "Title_Jiku_Kanji_Hi"
                                sizeData.Title.Jiku.Kanji.Hi = CDbl(sqlData("Title_Jiku_Kanji_Hi"))
                            Case "Title_FuseColumn_Kanji_Tate"
                                sizeData.Title.FuseColumn.Kanji.Tate = CDbl(sqlData("Title_FuseColumn_Kanji_Tate"))
                            Case "Title_FuseColumn_Kanji_Aida"
                                sizeData.Title.FuseColumn.Kanji.Aida = CDbl(sqlData("Title_FuseColumn_Kanji_Aida"))
                            Case "Title_FuseColumn_Kanji_Hi"
                                sizeData.Title.FuseColumn.Kanji.Hi = CDbl(sqlData("Title_FuseColumn_Kanji_Hi"))
                            Case "Title_JikuDetail_Kanji_Tate"
                                sizeData.Title.JikuDetail.Kanji.Tate = CDbl(sqlData("Title_JikuDetail_Kanji_Tate"))
                            Case "Title_JikuDetail_Kanji_Aida"
                                sizeData.Title.JikuDetail.Kanji.Aida = CDbl(sqlData("Title_JikuDetail_Kanji_Aida"))
                            Case "Title_JikuDetail_Kanji_Hi"
                                sizeData.Title.JikuDetail.Kanji.Hi = CDbl(sqlData("Title_JikuDetail_Kanji_Hi"))
                            Case "Title_List_Kanji_Tate"
                                sizeData.Title.List.Kanji.Tate = CDbl(sqlData("Title_List_Kanji_Tate"))
                            Case "Title_List_Kanji_Aida"
                                sizeData.Title.List.Kanji.Aida = CDbl(sqlData("Title_List_Kanji_Aida"))
                            Case "Title_List_Kanji_Hi"
                                sizeData.Title.List.Kanji.Hi = CDbl(sqlData("Title_List_Kanji_Hi"))
                            ' The Title AN columns mirror the Kanji block above and cover the same
                            ' five sections: Fuse, Jiku, FuseColumn, JikuDetail and List.
                            Case "Title_Fuse_AN_Tate"
                                sizeData.Title.Fuse.AN.Tate = CDbl(sqlData("Title_Fuse_AN_Tate"))
                            Case "Title_Fuse_AN_Aida"
                                sizeData.Title.Fuse.AN.Aida = CDbl(sqlData("Title_Fuse_AN_Aida"))
                            Case "Title_Fuse_AN_Hi"
                                sizeData.Title.Fuse.AN.Hi = CDbl(sqlData("Title_Fuse_AN_Hi"))
                            Case "Title_Jiku_AN_Tate"
                                sizeData.Title.Jiku.AN.Tate = CDbl(sqlData("Title_Jiku_AN_Tate"))
                            Case "Title_Jiku_AN_Aida"
                                sizeData.Title.Jiku.AN.Aida = CDbl(sqlData("Title_Jiku_AN_Aida"))
                            Case "Title_Jiku_AN_Hi"
                                sizeData.Title.Jiku.AN.Hi = CDbl(sqlData("Title_Jiku_AN_Hi"))
                            Case "Title_FuseColumn_AN_Tate"
                                sizeData.Title.FuseColumn.AN.Tate = CDbl(sqlData("Title_FuseColumn_AN_Tate"))
                            Case "Title_FuseColumn_AN_Aida"
                                sizeData.Title.FuseColumn.AN.Aida = CDbl(sqlData("Title_FuseColumn_AN_Aida"))
                            Case "Title_FuseColumn_AN_Hi"
                                sizeData.Title.FuseColumn.AN.Hi = CDbl(sqlData("Title_FuseColumn_AN_Hi"))
                            Case "Title_JikuDetail_AN_Tate"
                                sizeData.Title.JikuDetail.AN.Tate = CDbl(sqlData("Title_JikuDetail_AN_Tate"))
                            Case "Title_JikuDetail_AN_Aida"
                                sizeData.Title.JikuDetail.AN.Aida = CDbl(sqlData("Title_JikuDetail_AN_Aida"))
                            Case "Title_JikuDetail_AN_Hi"
                                sizeData.Title.JikuDetail.AN.Hi = CDbl(sqlData("Title_JikuDetail_AN_Hi"))
                            Case "Title_List_AN_Tate"
                                sizeData.Title.List.AN.Tate = CDbl(sqlData("Title_List_AN_Tate"))
                            Case "Title_List_AN_Aida"
                                sizeData.Title.List.AN.Aida = CDbl(sqlData("Title_List_AN_Aida"))
                            Case "Title_List_AN_Hi"
                                sizeData.Title.List.AN.Hi = CDbl(sqlData("Title_List_AN_Hi"))
                            ' Scale has AN columns only, again over all five sections; there is no
                            ' Case for any Scale Kanji column, so such a column would be ignored.
                            Case "Scale_Fuse_AN_Tate"
                                sizeData.Scale.Fuse.AN.Tate = CDbl(sqlData("Scale_Fuse_AN_Tate"))
                            Case "Scale_Fuse_AN_Aida"
                                sizeData.Scale.Fuse.AN.Aida = CDbl(sqlData("Scale_Fuse_AN_Aida"))
                            Case "Scale_Fuse_AN_Hi"
                                sizeData.Scale.Fuse.AN.Hi = CDbl(sqlData("Scale_Fuse_AN_Hi"))
                            Case "Scale_Jiku_AN_Tate"
                                sizeData.Scale.Jiku.AN.Tate = CDbl(sqlData("Scale_Jiku_AN_Tate"))
                            Case "Scale_Jiku_AN_Aida"
                                sizeData.Scale.Jiku.AN.Aida = CDbl(sqlData("Scale_Jiku_AN_Aida"))
                            Case "Scale_Jiku_AN_Hi"
                                sizeData.Scale.Jiku.AN.Hi = CDbl(sqlData("Scale_Jiku_AN_Hi"))
                            Case "Scale_FuseColumn_AN_Tate"
                                sizeData.Scale.FuseColumn.AN.Tate = CDbl(sqlData("Scale_FuseColumn_AN_Tate"))
                            Case "Scale_FuseColumn_AN_Aida"
                                sizeData.Scale.FuseColumn.AN.Aida = CDbl(sqlData("Scale_FuseColumn_AN_Aida"))
                            Case "Scale_FuseColumn_AN_Hi"
                                sizeData.Scale.FuseColumn.AN.Hi = CDbl(sqlData("Scale_FuseColumn_AN_Hi"))
                            Case "Scale_JikuDetail_AN_Tate"
                                sizeData.Scale.JikuDetail.AN.Tate = CDbl(sqlData("Scale_JikuDetail_AN_Tate"))
                            Case "Scale_JikuDetail_AN_Aida"
                                sizeData.Scale.JikuDetail.AN.Aida = CDbl(sqlData("Scale_JikuDetail_AN_Aida"))
                            Case "Scale_JikuDetail_AN_Hi"
                                sizeData.Scale.JikuDetail.AN.Hi = CDbl(sqlData("Scale_JikuDetail_AN_Hi"))
                            Case "Scale_List_AN_Tate"
                                sizeData.Scale.List.AN.Tate = CDbl(sqlData("Scale_List_AN_Tate"))
                            Case "Scale_List_AN_Aida"
                                sizeData.Scale.List.AN.Aida = CDbl(sqlData("Scale_List_AN_Aida"))
                            Case "Scale_List_AN_Hi"
                                sizeData.Scale.List.AN.Hi = CDbl(sqlData("Scale_List_AN_Hi"))
                            ' ToriSunpo covers Fuse, Jiku, FuseColumn and JikuDetail in AN only;
                            ' it has no List case, so a ToriSunpo List column would be skipped.
                            Case "ToriSunpo_Fuse_AN_Tate"
                                sizeData.ToriSunpo.Fuse.AN.Tate = CDbl(sqlData("ToriSunpo_Fuse_AN_Tate"))
                            Case "ToriSunpo_Fuse_AN_Aida"
                                sizeData.ToriSunpo.Fuse.AN.Aida = CDbl(sqlData("ToriSunpo_Fuse_AN_Aida"))
                            Case "ToriSunpo_Fuse_AN_Hi"
                                sizeData.ToriSunpo.Fuse.AN.Hi = CDbl(sqlData("ToriSunpo_Fuse_AN_Hi"))
                            Case "ToriSunpo_Jiku_AN_Tate"
                                sizeData.ToriSunpo.Jiku.AN.Tate = CDbl(sqlData("ToriSunpo_Jiku_AN_Tate"))
                            Case "ToriSunpo_Jiku_AN_Aida"
                                sizeData.ToriSunpo.Jiku.AN.Aida = CDbl(sqlData("ToriSunpo_Jiku_AN_Aida"))
                            Case "ToriSunpo_Jiku_AN_Hi"
                                sizeData.ToriSunpo.Jiku.AN.Hi = CDbl(sqlData("ToriSunpo_Jiku_AN_Hi"))
                            Case "ToriSunpo_FuseColumn_AN_Tate"
                                sizeData.ToriSunpo.FuseColumn.AN.Tate = CDbl(sqlData("ToriSunpo_FuseColumn_AN_Tate"))
                            Case "ToriSunpo_FuseColumn_AN_Aida"
                                sizeData.ToriSunpo.FuseColumn.AN.Aida = CDbl(sqlData("ToriSunpo_FuseColumn_AN_Aida"))
                            Case "ToriSunpo_FuseColumn_AN_Hi"
                                sizeData.ToriSunpo.FuseColumn.AN.Hi = CDbl(sqlData("ToriSunpo_FuseColumn_AN_Hi"))
                            Case "ToriSunpo_JikuDetail_AN_Tate"
                                sizeData.ToriSunpo.JikuDetail.AN.Tate = CDbl(sqlData("ToriSunpo_JikuDetail_AN_Tate"))
                            Case "ToriSunpo_JikuDetail_AN_Aida"
                                sizeData.ToriSunpo.JikuDetail.AN.Aida = CDbl(sqlData("ToriSunpo_JikuDetail_AN_Aida"))
                            Case "ToriSunpo_JikuDetail_AN_Hi"
                                sizeData.ToriSunpo.JikuDetail.AN.Hi = CDbl(sqlData("ToriSunpo_JikuDetail_AN_Hi"))
                            ' ToriFugo repeats the ToriSunpo layout, with the same four sections
                            ' and AN only.
                            Case "ToriFugo_Fuse_AN_Tate"
                                sizeData.ToriFugo.Fuse.AN.Tate = CDbl(sqlData("ToriFugo_Fuse_AN_Tate"))
                            Case "ToriFugo_Fuse_AN_Aida"
                                sizeData.ToriFugo.Fuse.AN.Aida = CDbl(sqlData("ToriFugo_Fuse_AN_Aida"))
                            Case "ToriFugo_Fuse_AN_Hi"
                                sizeData.ToriFugo.Fuse.AN.Hi = CDbl(sqlData("ToriFugo_Fuse_AN_Hi"))
                            Case "ToriFugo_Jiku_AN_Tate"
                                sizeData.ToriFugo.Jiku.AN.Tate = CDbl(sqlData("ToriFugo_Jiku_AN_Tate"))
                            Case "ToriFugo_Jiku_AN_Aida"
                                sizeData.ToriFugo.Jiku.AN.Aida = CDbl(sqlData("ToriFugo_Jiku_AN_Aida"))
                            Case "ToriFugo_Jiku_AN_Hi"
                                sizeData.ToriFugo.Jiku.AN.Hi = CDbl(sqlData("ToriFugo_Jiku_AN_Hi"))
                            Case "ToriFugo_FuseColumn_AN_Tate"
                                sizeData.ToriFugo.FuseColumn.AN.Tate = CDbl(sqlData("ToriFugo_FuseColumn_AN_Tate"))
                            Case "ToriFugo_FuseColumn_AN_Aida"
                                sizeData.ToriFugo.FuseColumn.AN.Aida = CDbl(sqlData("ToriFugo_FuseColumn_AN_Aida"))
                            Case "ToriFugo_FuseColumn_AN_Hi"
                                sizeData.ToriFugo.FuseColumn.AN.Hi = CDbl(sqlData("ToriFugo_FuseColumn_AN_Hi"))
                            Case "ToriFugo_JikuDetail_AN_Tate"
                                sizeData.ToriFugo.JikuDetail.AN.Tate = CDbl(sqlData("ToriFugo_JikuDetail_AN_Tate"))
                            Case "ToriFugo_JikuDetail_AN_Aida"
                                sizeData.ToriFugo.JikuDetail.AN.Aida = CDbl(sqlData("ToriFugo_JikuDetail_AN_Aida"))
                            Case "ToriFugo_JikuDetail_AN_Hi"
                                sizeData.ToriFugo.JikuDetail.AN.Hi = CDbl(sqlData("ToriFugo_JikuDetail_AN_Hi"))
                            ' The KaiFugo cases are irregular: List has both Kanji and AN, Jiku
                            ' and JikuDetail have AN only, and Fuse and FuseColumn have no cases
                            ' at all, so those members are never written here.
                            Case "KaiFugo_List_Kanji_Tate"
                                sizeData.KaiFugo.List.Kanji.Tate = CDbl(sqlData("KaiFugo_List_Kanji_Tate"))
                            Case "KaiFugo_List_Kanji_Aida"
                                sizeData.KaiFugo.List.Kanji.Aida = CDbl(sqlData("KaiFugo_List_Kanji_Aida"))
                            Case "KaiFugo_List_Kanji_Hi"
                                sizeData.KaiFugo.List.Kanji.Hi = CDbl(sqlData("KaiFugo_List_Kanji_Hi"))
                            Case "KaiFugo_Jiku_AN_Tate"
                                sizeData.KaiFugo.Jiku.AN.Tate = CDbl(sqlData("KaiFugo_Jiku_AN_Tate"))
                            Case "KaiFugo_Jiku_AN_Aida"
                                sizeData.KaiFugo.Jiku.AN.Aida = CDbl(sqlData("KaiFugo_Jiku_AN_Aida"))
                            Case "KaiFugo_Jiku_AN_Hi"
                                sizeData.KaiFugo.Jiku.AN.Hi = CDbl(sqlData("KaiFugo_Jiku_AN_Hi"))
                            Case "KaiFugo_JikuDetail_AN_Tate"
                                sizeData.KaiFugo.JikuDetail.AN.Tate = CDbl(sqlData("KaiFugo_JikuDetail_AN_Tate"))
                            Case "KaiFugo_JikuDetail_AN_Aida"
                                sizeData.KaiFugo.JikuDetail.AN.Aida = CDbl(sqlData("KaiFugo_JikuDetail_AN_Aida"))
                            Case "KaiFugo_JikuDetail_AN_Hi"
                                sizeData.KaiFugo.JikuDetail.AN.Hi = CDbl(sqlData("KaiFugo_JikuDetail_AN_Hi"))
                            Case "KaiFugo_List_AN_Tate"
                                sizeData.KaiFugo.List.AN.Tate = CDbl(sqlData("KaiFugo_List_AN_Tate"))
                            Case "KaiFugo_List_AN_Aida"
                                sizeData.KaiFugo.List.AN.Aida = CDbl(sqlData("KaiFugo_List_AN_Aida"))
                            Case "KaiFugo_List_AN_Hi"
                                sizeData.KaiFugo.List.AN.Hi = CDbl(sqlData("KaiFugo_List_AN_Hi"))
                            ' BuzaiFugo uses AN only across all five sections, in the same order
                            ' as Scale.
                            Case "BuzaiFugo_Fuse_AN_Tate"
                                sizeData.BuzaiFugo.Fuse.AN.Tate = CDbl(sqlData("BuzaiFugo_Fuse_AN_Tate"))
                            Case "BuzaiFugo_Fuse_AN_Aida"
                                sizeData.BuzaiFugo.Fuse.AN.Aida = CDbl(sqlData("BuzaiFugo_Fuse_AN_Aida"))
                            Case "BuzaiFugo_Fuse_AN_Hi"
                                sizeData.BuzaiFugo.Fuse.AN.Hi = CDbl(sqlData("BuzaiFugo_Fuse_AN_Hi"))
                            Case "BuzaiFugo_Jiku_AN_Tate"
                                sizeData.BuzaiFugo.Jiku.AN.Tate = CDbl(sqlData("BuzaiFugo_Jiku_AN_Tate"))
                            Case "BuzaiFugo_Jiku_AN_Aida"
                                sizeData.BuzaiFugo.Jiku.AN.Aida = CDbl(sqlData("BuzaiFugo_Jiku_AN_Aida"))
                            Case "BuzaiFugo_Jiku_AN_Hi"
                                sizeData.BuzaiFugo.Jiku.AN.Hi = CDbl(sqlData("BuzaiFugo_Jiku_AN_Hi"))
                            Case "BuzaiFugo_FuseColumn_AN_Tate"
                                sizeData.BuzaiFugo.FuseColumn.AN.Tate = CDbl(sqlData("BuzaiFugo_FuseColumn_AN_Tate"))
                            Case "BuzaiFugo_FuseColumn_AN_Aida"
                                sizeData.BuzaiFugo.FuseColumn.AN.Aida = CDbl(sqlData("BuzaiFugo_FuseColumn_AN_Aida"))
                            Case "BuzaiFugo_FuseColumn_AN_Hi"
                                sizeData.BuzaiFugo.FuseColumn.AN.Hi = CDbl(sqlData("BuzaiFugo_FuseColumn_AN_Hi"))
                            Case "BuzaiFugo_JikuDetail_AN_Tate"
                                sizeData.BuzaiFugo.JikuDetail.AN.Tate = CDbl(sqlData("BuzaiFugo_JikuDetail_AN_Tate"))
                            Case "BuzaiFugo_JikuDetail_AN_Aida"
                                sizeData.BuzaiFugo.JikuDetail.AN.Aida = CDbl(sqlData("BuzaiFugo_JikuDetail_AN_Aida"))
                            Case "BuzaiFugo_JikuDetail_AN_Hi"
                                sizeData.BuzaiFugo.JikuDetail.AN.Hi = CDbl(sqlData("BuzaiFugo_JikuDetail_AN_Hi"))
                            Case "BuzaiFugo_List_AN_Tate"
                                sizeData.BuzaiFugo.List.AN.Tate = CDbl(sqlData("BuzaiFugo_List_AN_Tate"))
                            Case "BuzaiFugo_List_AN_Aida"
                                sizeData.BuzaiFugo.List.AN.Aida = CDbl(sqlData("BuzaiFugo_List_AN_Aida"))
                            Case "BuzaiFugo_List_AN_Hi"
                                sizeData.BuzaiFugo.List.AN.Hi = CDbl(sqlData("BuzaiFugo_List_AN_Hi"))
                            ' BuzaiSunpo follows the same five-section, AN-only pattern as
                            ' BuzaiFugo.
                            Case "BuzaiSunpo_Fuse_AN_Tate"
                                sizeData.BuzaiSunpo.Fuse.AN.Tate = CDbl(sqlData("BuzaiSunpo_Fuse_AN_Tate"))
                            Case "BuzaiSunpo_Fuse_AN_Aida"
                                sizeData.BuzaiSunpo.Fuse.AN.Aida = CDbl(sqlData("BuzaiSunpo_Fuse_AN_Aida"))
                            Case "BuzaiSunpo_Fuse_AN_Hi"
                                sizeData.BuzaiSunpo.Fuse.AN.Hi = CDbl(sqlData("BuzaiSunpo_Fuse_AN_Hi"))
                            Case "BuzaiSunpo_Jiku_AN_Tate"
                                sizeData.BuzaiSunpo.Jiku.AN.Tate = CDbl(sqlData("BuzaiSunpo_Jiku_AN_Tate"))
                            Case "BuzaiSunpo_Jiku_AN_Aida"
                                sizeData.BuzaiSunpo.Jiku.AN.Aida = CDbl(sqlData("BuzaiSunpo_Jiku_AN_Aida"))
                            Case "BuzaiSunpo_Jiku_AN_Hi"
                                sizeData.BuzaiSunpo.Jiku.AN.Hi = CDbl(sqlData("BuzaiSunpo_Jiku_AN_Hi"))
                            Case "BuzaiSunpo_FuseColumn_AN_Tate"
                                sizeData.BuzaiSunpo.FuseColumn.AN.Tate = CDbl(sqlData("BuzaiSunpo_FuseColumn_AN_Tate"))
                            Case "BuzaiSunpo_FuseColumn_AN_Aida"
                                sizeData.BuzaiSunpo.FuseColumn.AN.Aida = CDbl(sqlData("BuzaiSunpo_FuseColumn_AN_Aida"))
                            Case "BuzaiSunpo_FuseColumn_AN_Hi"
                                sizeData.BuzaiSunpo.FuseColumn.AN.Hi = CDbl(sqlData("BuzaiSunpo_FuseColumn_AN_Hi"))
                            Case "BuzaiSunpo_JikuDetail_AN_Tate"
                                sizeData.BuzaiSunpo.JikuDetail.AN.Tate = CDbl(sqlData("BuzaiSunpo_JikuDetail_AN_Tate"))
                            Case "BuzaiSunpo_JikuDetail_AN_Aida"
                                sizeData.BuzaiSunpo.JikuDetail.AN.Aida = CDbl(sqlData("BuzaiSunpo_JikuDetail_AN_Aida"))
                            Case "BuzaiSunpo_JikuDetail_AN_Hi"
                                sizeData.BuzaiSunpo.JikuDetail.AN.Hi = CDbl(sqlData("BuzaiSunpo_JikuDetail_AN_Hi"))
                            Case "BuzaiSunpo_List_AN_Tate"
                                sizeData.BuzaiSunpo.List.AN.Tate = CDbl(sqlData("BuzaiSunpo_List_AN_Tate"))
                            Case "BuzaiSunpo_List_AN_Aida"
                                sizeData.BuzaiSunpo.List.AN.Aida = CDbl(sqlData("BuzaiSunpo_List_AN_Aida"))
                            Case "BuzaiSunpo_List_AN_Hi"
                                sizeData.BuzaiSunpo.List.AN.Hi = CDbl(sqlData("BuzaiSunpo_List_AN_Hi"))
                            ' BuzaiHyoji has only FuseColumn, JikuDetail and List, each with a
                            ' Kanji set here and an AN set that follows; it has no Fuse or Jiku
                            ' cases.
                            Case "BuzaiHyoji_FuseColumn_Kanji_Tate"
                                sizeData.BuzaiHyoji.FuseColumn.Kanji.Tate = CDbl(sqlData("BuzaiHyoji_FuseColumn_Kanji_Tate"))
                            Case "BuzaiHyoji_FuseColumn_Kanji_Aida"
                                sizeData.BuzaiHyoji.FuseColumn.Kanji.Aida = CDbl(sqlData("BuzaiHyoji_FuseColumn_Kanji_Aida"))
                            Case "BuzaiHyoji_FuseColumn_Kanji_Hi"
                                sizeData.BuzaiHyoji.FuseColumn.Kanji.Hi = CDbl(sqlData("BuzaiHyoji_FuseColumn_Kanji_Hi"))
                            Case "BuzaiHyoji_JikuDetail_Kanji_Tate"
                                sizeData.BuzaiHyoji.JikuDetail.Kanji.Tate = CDbl(sqlData("BuzaiHyoji_JikuDetail_Kanji_Tate"))
                            Case "BuzaiHyoji_JikuDetail_Kanji_Aida"
                                sizeData.BuzaiHyoji.JikuDetail.Kanji.Aida = CDbl(sqlData("BuzaiHyoji_JikuDetail_Kanji_Aida"))
                            Case "BuzaiHyoji_JikuDetail_Kanji_Hi"
                                sizeData.BuzaiHyoji.JikuDetail.Kanji.Hi = CDbl(sqlData("BuzaiHyoji_JikuDetail_Kanji_Hi"))
                            Case "BuzaiHyoji_List_Kanji_Tate"
                                sizeData.BuzaiHyoji.List.Kanji.Tate = CDbl(sqlData("BuzaiHyoji_List_Kanji_Tate"))
                            Case "BuzaiHyoji_List_Kanji_Aida"
                                sizeData.BuzaiHyoji.List.Kanji.Aida = CDbl(sqlData("BuzaiHyoji_List_Kanji_Aida"))
                            Case "BuzaiHyoji_List_Kanji_Hi"
                                sizeData.BuzaiHyoji.List.Kanji.Hi = CDbl(sqlData("BuzaiHyoji_List_Kanji_Hi"))
                            Case "BuzaiHyoji_FuseColumn_AN_Tate"
                                sizeData.BuzaiHyoji.FuseColumn.AN.Tate = CDbl(sqlData("BuzaiHyoji_FuseColumn_AN_Tate"))
                            Case "BuzaiHyoji_FuseColumn_AN_Aida"
                                sizeData.BuzaiHyoji.FuseColumn.AN.Aida = CDbl(sqlData("BuzaiHyoji_FuseColumn_AN_Aida"))
                            Case "BuzaiHyoji_FuseColumn_AN_Hi"
                                sizeData.BuzaiHyoji.FuseColumn.AN.Hi = CDbl(sqlData("BuzaiHyoji_FuseColumn_AN_Hi"))
                            Case "BuzaiHyoji_JikuDetail_AN_Tate"
                                sizeData.BuzaiHyoji.JikuDetail.AN.Tate = CDbl(sqlData("BuzaiHyoji_JikuDetail_AN_Tate"))
                            Case "BuzaiHyoji_JikuDetail_AN_Aida"
                                sizeData.BuzaiHyoji.JikuDetail.AN.Aida = CDbl(sqlData("BuzaiHyoji_JikuDetail_AN_Aida"))
                            Case "BuzaiHyoji_JikuDetail_AN_Hi"
                                sizeData.BuzaiHyoji.JikuDetail.AN.Hi = CDbl(sqlData("BuzaiHyoji_JikuDetail_AN_Hi"))
                            Case "BuzaiHyoji_List_AN_Tate"
                                sizeData.BuzaiHyoji.List.AN.Tate = CDbl(sqlData("BuzaiHyoji_List_AN_Tate"))
                            Case "BuzaiHyoji_List_AN_Aida"
                                sizeData.BuzaiHyoji.List.AN.Aida = CDbl(sqlData("BuzaiHyoji_List_AN_Aida"))
                            Case "BuzaiHyoji_List_AN_Hi"
                                sizeData.BuzaiHyoji.List.AN.Hi = CDbl(sqlData("BuzaiHyoji_List_AN_Hi"))
                            ' ItemHyoji has only a List section, read for both Kanji and AN.
                            Case "ItemHyoji_List_Kanji_Tate"
                                sizeData.ItemHyoji.List.Kanji.Tate = CDbl(sqlData("ItemHyoji_List_Kanji_Tate"))
                            Case "ItemHyoji_List_Kanji_Aida"
                                sizeData.ItemHyoji.List.Kanji.Aida = CDbl(sqlData("ItemHyoji_List_Kanji_Aida"))
                            Case "ItemHyoji_List_Kanji_Hi"
                                sizeData.ItemHyoji.List.Kanji.Hi = CDbl(sqlData("ItemHyoji_List_Kanji_Hi"))
                            Case "ItemHyoji_List_AN_Tate"
                                sizeData.ItemHyoji.List.AN.Tate = CDbl(sqlData("ItemHyoji_List_AN_Tate"))
                            Case "ItemHyoji_List_AN_Aida"
                                sizeData.ItemHyoji.List.AN.Aida = CDbl(sqlData("ItemHyoji_List_AN_Aida"))
                            Case "ItemHyoji_List_AN_Hi"
                                sizeData.ItemHyoji.List.AN.Hi = CDbl(sqlData("ItemHyoji_List_AN_Hi"))
                            ' The last three columns sit directly on sizeData rather than under a
                            ' group, section and Kanji or AN path; both HopStpMark values are read
                            ' as Double.
                            Case "HopStpMarkW"
                                sizeData.HopStpMarkW = CDbl(sqlData("HopStpMarkW"))
                            Case "HopStpMarkH"
                                sizeData.HopStpMarkH = CDbl(sqlData("HopStpMarkH"))
                            ' Apart from TblID, this is the only field converted with CInt, so the
                            ' same rounding and range rules apply to it.
                            Case "HopStpType2"
                                sizeData.HopStpType2 = CInt(sqlData("HopStpType2"))
                        End Select
                    End If
                Next
                ' Reached only when the whole column loop ran without an exception. An exception
                ' partway through still leaves the members already assigned changed in the
                ' caller's sizeData, even though an error code is returned.
                rowExist = True
            End If

            'Readerを閉じる
            sqlData.Close()

            ' The reader is already closed at this point, so both the row path and the no-row path
            ' have released it before the return code is chosen.
            If rowExist = False Then
                ' 10000 marks an empty result. When a row was present, no assignment is made to
                ' the function name, so the function returns the Integer default of 0.
                LoadDwMsize = 10000 '行がない
            End If

            'エラー処理
        Catch ex As SQLiteException
            ' The SQLite error code becomes the result, and _lastErrorMessage is not changed on
            ' this path, so it still holds whatever it held before the call. This Catch has to
            ' stay ahead of the general one, because SQLiteException derives from Exception and
            ' would otherwise be caught there and reported as 10000.
            LoadDwMsize = ex.ErrorCode

        Catch ex As Exception
            ' Any other failure, such as a failed CDbl or CInt conversion or a reader error that
            ' is not an SQLiteException, stores its message so the caller can read it after the
            ' call.
            _lastErrorMessage = ex.Message
            ' This reuses 10000, the same value as the no-row case, so the caller can tell the two
            ' apart through _lastErrorMessage being updated.
            LoadDwMsize = 10000

        Finally
            ' Closes the reader when an exception skipped the Close inside the Try. The Nothing
            ' test covers ExecuteReader failing before any reader existed, and the IsClosed test
            ' prevents a second close on the normal path.
            If sqlData IsNot Nothing AndAlso Not sqlData.IsClosed Then
                sqlData.Close()
            End If

        End Try

    End Function

End Class
End Namespace
