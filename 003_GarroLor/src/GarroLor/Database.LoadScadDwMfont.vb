' Reads one font-settings record, keyed by table ID, from an SQLite table into a structure the
' caller supplies, and returns a status code. The optional flag chooses the temporary table or the
' regular one. The query runs through the class's shared _command, and only the first returned row
' is read. Each non-NULL column is matched by name to a field in ten display groups, each split
' into Kanji and AN settings for font name, style, underline and strikethrough. The result is 0 on
' success, 10000 when no row matches or a non-SQLite error occurs, or the SQLite error code
' otherwise.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' データベースからデータを読みだす(ScadDwMfont)
    ''' </summary>
    ''' <param name="intTblID">読みだしたいTBDデータのID</param>
    ''' <param name="typStructure">読み込んだデータの格納先</param>
    ''' <param name="blnIsTemp">一時テーブルから読み込む場合、true</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LoadFontRecord(ByVal intTblID As Integer,
                                    ByRef typStructure As FileFormat.ScadDwMfontxStructure,
                                    Optional ByVal blnIsTemp As Boolean = False) As Integer

        ' The status code starts at 0, which is the success value. It changes only when no row is
        ' found or when one of the Catch blocks runs.
        Dim intRC As Integer = 0
        Dim strtable As String = ""
        Dim strCmd As String = ""
        Dim strWhere As String = ""
        ' This is declared outside the Try so that the Finally block can still reach the reader
        ' and close it when an exception is thrown partway through.
        Dim rsTblData As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim blnDataIsExist As Boolean = False

        ' Both tables are read with the same column-name mapping below, so they must share the
        ' same column layout for the fields to fill in the same way.
        If blnIsTemp = True Then
            strtable = "TblScadDwMfont"
        Else
            strtable = "ScadDwMfont"
        End If

        ' The ID is an Integer, so concatenation produces a bare numeric literal with no quoting.
        ' For example, intTblID = 5 with blnIsTemp = True gives "Select * FROM TblScadDwMfont
        ' WHERE TblID=5". A negative ID gives "TblID=-5".
        strWhere = " WHERE TblID=" & intTblID

        '取り込むSQL文の作成
        strCmd = "Select * FROM " & strtable & strWhere

        ' Everything that touches the database runs inside this Try, so no exception escapes the
        ' function. Every failure is reported only through the returned code.
        Try

            'SQLコマンドにSQLをセット
            _command.CommandText = strCmd

            'データ取り込み
            rsTblData = _command.ExecuteReader

            'コマンド実行
            rsTblData.Read()

            ' Read is called once before this check, so only the first matching row is used. If
            ' several rows share the same TblID, the rest are ignored. When nothing matches, the
            ' whole mapping is skipped and blnDataIsExist stays False.
            If rsTblData.HasRows Then


                ' Iterating by column index, rather than reading fixed column names, means columns
                ' can appear in any order. Columns in the table that have no Case below are
                ' ignored. Fields whose column is missing or NULL keep whatever value the caller's
                ' structure already held, so callers should initialise the structure before
                ' calling if they need defaults.
                For intCnt As Integer = 0 To rsTblData.FieldCount - 1
                    'レコードに値が入っている場合のみ取り出す
                    If Not rsTblData.IsDBNull(intCnt) Then
                        ' Each Case assigns straight into the ByRef structure, so changes are
                        ' visible to the caller at once. If a conversion throws partway through,
                        ' the fields already assigned stay changed, even though the return code
                        ' reports an error.
                        Select Case rsTblData.GetName(intCnt)
                            ' Under Option Strict Off, CType narrows the value SQLite returns to
                            ' Integer. A value outside the Integer range, or text that is not
                            ' numeric, throws. The general Catch turns that into return code
                            ' 10000.
                            Case "TblID"
                                typStructure.TblID = CType(rsTblData.Item("TblID"), Integer)

                            ' The Title group is the first of ten groups that all follow the same
                            ' pattern. Each group has a Kanji part and an AN part, and each part
                            ' has four columns named Group_Part_Field. Adding a new column means
                            ' adding a Case here with the exact column name.
                            Case "Title_Kanji_FontName"
                                ' FontName is the only String field in each part. The other three
                                ' fields are converted to Integer.
                                typStructure.Title.Kanji.FontName = CType(rsTblData.Item("Title_Kanji_FontName"), String)
                            Case "Title_Kanji_Style"
                                typStructure.Title.Kanji.Style = CType(rsTblData.Item("Title_Kanji_Style"), Integer)
                            Case "Title_Kanji_UnderLine"
                                typStructure.Title.Kanji.UnderLine = CType(rsTblData.Item("Title_Kanji_UnderLine"), Integer)
                            Case "Title_Kanji_Strikethrough"
                                typStructure.Title.Kanji.Strikethrough = CType(rsTblData.Item("Title_Kanji_Strikethrough"), Integer)

                            ' The AN part of each group has the same four fields as its Kanji part
                            ' and is filled in exactly the same way.
                            Case "Title_AN_FontName"
                                typStructure.Title.AN.FontName = CType(rsTblData.Item("Title_AN_FontName"), String)
                            Case "Title_AN_Style"
                                typStructure.Title.AN.Style = CType(rsTblData.Item("Title_AN_Style"), Integer)
                            Case "Title_AN_UnderLine"
                                typStructure.Title.AN.UnderLine = CType(rsTblData.Item("Title_AN_UnderLine"), Integer)
                            Case "Title_AN_Strikethrough"
                                typStructure.Title.AN.Strikethrough = CType(rsTblData.Item("Title_AN_Strikethrough"), Integer)

                            ' The Scale group has the same eight columns as Title, mapped into
                            ' typStructure.Scale.
                            Case "Scale_Kanji_FontName"
                                typStructure.Scale.Kanji.FontName = CType(rsTblData.Item("Scale_Kanji_FontName"), String)
                            Case "Scale_Kanji_Style"
                                typStructure.Scale.Kanji.Style = CType(rsTblData.Item("Scale_Kanji_Style"), Integer)
                            Case "Scale_Kanji_UnderLine"
                                typStructure.Scale.Kanji.UnderLine = CType(rsTblData.Item("Scale_Kanji_UnderLine"), Integer)
                            Case "Scale_Kanji_Strikethrough"
                                typStructure.Scale.Kanji.Strikethrough = CType(rsTblData.Item("Scale_Kanji_Strikethrough"), Integer)


                            Case "Scale_AN_FontName"
                                typStructure.Scale.AN.FontName = CType(rsTblData.Item("Scale_AN_FontName"), String)
                            Case "Scale_AN_Style"
                                typStructure.Scale.AN.Style = CType(rsTblData.Item("Scale_AN_Style"), Integer)
                            Case "Scale_AN_UnderLine"
                                typStructure.Scale.AN.UnderLine = CType(rsTblData.Item("Scale_AN_UnderLine"), Integer)
                            Case "Scale_AN_Strikethrough"
                                typStructure.Scale.AN.Strikethrough = CType(rsTblData.Item("Scale_AN_Strikethrough"), Integer)

                            ' The ToriSunpo group maps its eight columns into
                            ' typStructure.ToriSunpo using the same Group_Part_Field naming.
                            Case "ToriSunpo_Kanji_FontName"
                                typStructure.ToriSunpo.Kanji.FontName = CType(rsTblData.Item("ToriSunpo_Kanji_FontName"), String)
                            Case "ToriSunpo_Kanji_Style"
                                typStructure.ToriSunpo.Kanji.Style = CType(rsTblData.Item("ToriSunpo_Kanji_Style"), Integer)
                            Case "ToriSunpo_Kanji_UnderLine"
                                typStructure.ToriSunpo.Kanji.UnderLine = CType(rsTblData.Item("ToriSunpo_Kanji_UnderLine"), Integer)
                            Case "ToriSunpo_Kanji_Strikethrough"
                                typStructure.ToriSunpo.Kanji.Strikethrough = CType(rsTblData.Item("ToriSunpo_Kanji_Strikethrough"), Integer)

                            Case "ToriSunpo_AN_FontName"
                                typStructure.ToriSunpo.AN.FontName = CType(rsTblData.Item("ToriSunpo_AN_FontName"), String)
                            Case "ToriSunpo_AN_Style"
                                typStructure.ToriSunpo.AN.Style = CType(rsTblData.Item("ToriSunpo_AN_Style"), Integer)
                            Case "ToriSunpo_AN_UnderLine"
                                typStructure.ToriSunpo.AN.UnderLine = CType(rsTblData.Item("ToriSunpo_AN_UnderLine"), Integer)
                            Case "ToriSunpo_AN_Strikethrough"
                                typStructure.ToriSunpo.AN.Strikethrough = CType(rsTblData.Item("ToriSunpo_AN_Strikethrough"), Integer)

                            ' The ToriFugo group follows the same eight-column pattern.
                            Case "ToriFugo_Kanji_FontName"
                                typStructure.ToriFugo.Kanji.FontName = CType(rsTblData.Item("ToriFugo_Kanji_FontName"), String)
                            Case "ToriFugo_Kanji_Style"
                                typStructure.ToriFugo.Kanji.Style = CType(rsTblData.Item("ToriFugo_Kanji_Style"), Integer)
                            Case "ToriFugo_Kanji_UnderLine"
                                typStructure.ToriFugo.Kanji.UnderLine = CType(rsTblData.Item("ToriFugo_Kanji_UnderLine"), Integer)
                            Case "ToriFugo_Kanji_Strikethrough"
                                typStructure.ToriFugo.Kanji.Strikethrough = CType(rsTblData.Item("ToriFugo_Kanji_Strikethrough"), Integer)

                            Case "ToriFugo_AN_FontName"
                                typStructure.ToriFugo.AN.FontName = CType(rsTblData.Item("ToriFugo_AN_FontName"), String)
                            Case "ToriFugo_AN_Style"
                                typStructure.ToriFugo.AN.Style = CType(rsTblData.Item("ToriFugo_AN_Style"), Integer)
                            Case "ToriFugo_AN_UnderLine"
                                typStructure.ToriFugo.AN.UnderLine = CType(rsTblData.Item("ToriFugo_AN_UnderLine"), Integer)
                            Case "ToriFugo_AN_Strikethrough"
                                typStructure.ToriFugo.AN.Strikethrough = CType(rsTblData.Item("ToriFugo_AN_Strikethrough"), Integer)

                            ' The KaiFugo group follows the same eight-column pattern.
                            Case "KaiFugo_Kanji_FontName"
                                typStructure.KaiFugo.Kanji.FontName = CType(rsTblData.Item("KaiFugo_Kanji_FontName"), String)
                            Case "KaiFugo_Kanji_Style"
                                typStructure.KaiFugo.Kanji.Style = CType(rsTblData.Item("KaiFugo_Kanji_Style"), Integer)
                            Case "KaiFugo_Kanji_UnderLine"
                                typStructure.KaiFugo.Kanji.UnderLine = CType(rsTblData.Item("KaiFugo_Kanji_UnderLine"), Integer)
                            Case "KaiFugo_Kanji_Strikethrough"
                                typStructure.KaiFugo.Kanji.Strikethrough = CType(rsTblData.Item("KaiFugo_Kanji_Strikethrough"), Integer)


                            Case "KaiFugo_AN_FontName"
                                typStructure.KaiFugo.AN.FontName = CType(rsTblData.Item("KaiFugo_AN_FontName"), String)
                            Case "KaiFugo_AN_Style"
                                typStructure.KaiFugo.AN.Style = CType(rsTblData.Item("KaiFugo_AN_Style"), Integer)
                            Case "KaiFugo_AN_UnderLine"
                                typStructure.KaiFugo.AN.UnderLine = CType(rsTblData.Item("KaiFugo_AN_UnderLine"), Integer)
                            Case "KaiFugo_AN_Strikethrough"
                                typStructure.KaiFugo.AN.Strikethrough = CType(rsTblData.Item("KaiFugo_AN_Strikethrough"), Integer)

                            ' The BuzaiFugo group follows the same eight-column pattern.
                            Case "BuzaiFugo_Kanji_FontName"
                                typStructure.BuzaiFugo.Kanji.FontName = CType(rsTblData.Item("BuzaiFugo_Kanji_FontName"), String)
                            Case "BuzaiFugo_Kanji_Style"
                                typStructure.BuzaiFugo.Kanji.Style = CType(rsTblData.Item("BuzaiFugo_Kanji_Style"), Integer)
                            Case "BuzaiFugo_Kanji_UnderLine"
                                typStructure.BuzaiFugo.Kanji.UnderLine = CType(rsTblData.Item("BuzaiFugo_Kanji_UnderLine"), Integer)
                            Case "BuzaiFugo_Kanji_Strikethrough"
                                typStructure.BuzaiFugo.Kanji.Strikethrough = CType(rsTblData.Item("BuzaiFugo_Kanji_Strikethrough"), Integer)

                            Case "BuzaiFugo_AN_FontName"
                                typStructure.BuzaiFugo.AN.FontName = CType(rsTblData.Item("BuzaiFugo_AN_FontName"), String)
                            Case "BuzaiFugo_AN_Style"
                                typStructure.BuzaiFugo.AN.Style = CType(rsTblData.Item("BuzaiFugo_AN_Style"), Integer)
                            Case "BuzaiFugo_AN_UnderLine"
                                typStructure.BuzaiFugo.AN.UnderLine = CType(rsTblData.Item("BuzaiFugo_AN_UnderLine"), Integer)
                            Case "BuzaiFugo_AN_Strikethrough"
                                typStructure.BuzaiFugo.AN.Strikethrough = CType(rsTblData.Item("BuzaiFugo_AN_Strikethrough"), Integer)

                            ' The BuzaiSunpo group follows the same eight-column pattern.
                            Case "BuzaiSunpo_Kanji_FontName"
                                typStructure.BuzaiSunpo.Kanji.FontName = CType(rsTblData.Item("BuzaiSunpo_Kanji_FontName"), String)
                            Case "BuzaiSunpo_Kanji_Style"
                                typStructure.BuzaiSunpo.Kanji.Style = CType(rsTblData.Item("BuzaiSunpo_Kanji_Style"), Integer)
                            Case "BuzaiSunpo_Kanji_UnderLine"
                                typStructure.BuzaiSunpo.Kanji.UnderLine = CType(rsTblData.Item("BuzaiSunpo_Kanji_UnderLine"), Integer)
                            Case "BuzaiSunpo_Kanji_Strikethrough"
                                typStructure.BuzaiSunpo.Kanji.Strikethrough = CType(rsTblData.Item("BuzaiSunpo_Kanji_Strikethrough"), Integer)

                            Case "BuzaiSunpo_AN_FontName"
                                typStructure.BuzaiSunpo.AN.FontName = CType(rsTblData.Item("BuzaiSunpo_AN_FontName"), String)
                            Case "BuzaiSunpo_AN_Style"
                                typStructure.BuzaiSunpo.AN.Style = CType(rsTblData.Item("BuzaiSunpo_AN_Style"), Integer)
                            Case "BuzaiSunpo_AN_UnderLine"
                                typStructure.BuzaiSunpo.AN.UnderLine = CType(rsTblData.Item("BuzaiSunpo_AN_UnderLine"), Integer)
                            Case "BuzaiSunpo_AN_Strikethrough"
                                typStructure.BuzaiSunpo.AN.Strikethrough = CType(rsTblData.Item("BuzaiSunpo_AN_Strikethrough"), Integer)

                            ' The BuzaiHyoji group follows the same eight-column pattern.
                            Case "BuzaiHyoji_Kanji_FontName"
                                typStructure.BuzaiHyoji.Kanji.FontName = CType(rsTblData.Item("BuzaiHyoji_Kanji_FontName"), String)
                            Case "BuzaiHyoji_Kanji_Style"
                                typStructure.BuzaiHyoji.Kanji.Style = CType(rsTblData.Item("BuzaiHyoji_Kanji_Style"), Integer)
                            Case "BuzaiHyoji_Kanji_UnderLine"
                                typStructure.BuzaiHyoji.Kanji.UnderLine = CType(rsTblData.Item("BuzaiHyoji_Kanji_UnderLine"), Integer)
                            Case "BuzaiHyoji_Kanji_Strikethrough"
                                typStructure.BuzaiHyoji.Kanji.Strikethrough = CType(rsTblData.Item("BuzaiHyoji_Kanji_Strikethrough"), Integer)

                            Case "BuzaiHyoji_AN_FontName"
                                typStructure.BuzaiHyoji.AN.FontName = CType(rsTblData.Item("BuzaiHyoji_AN_FontName"), String)
                            Case "BuzaiHyoji_AN_Style"
                                typStructure.BuzaiHyoji.AN.Style = CType(rsTblData.Item("BuzaiHyoji_AN_Style"), Integer)
                            Case "BuzaiHyoji_AN_UnderLine"
                                typStructure.BuzaiHyoji.AN.UnderLine = CType(rsTblData.Item("BuzaiHyoji_AN_UnderLine"), Integer)
                            Case "BuzaiHyoji_AN_Strikethrough"
                                typStructure.BuzaiHyoji.AN.Strikethrough = CType(rsTblData.Item("BuzaiHyoji_AN_Strikethrough"), Integer)

                            ' The ItemHyoji group follows the same eight-column pattern.
                            Case "ItemHyoji_Kanji_FontName"
                                typStructure.ItemHyoji.Kanji.FontName = CType(rsTblData.Item("ItemHyoji_Kanji_FontName"), String)
                            Case "ItemHyoji_Kanji_Style"
                                typStructure.ItemHyoji.Kanji.Style = CType(rsTblData.Item("ItemHyoji_Kanji_Style"), Integer)
                            Case "ItemHyoji_Kanji_UnderLine"
                                typStructure.ItemHyoji.Kanji.UnderLine = CType(rsTblData.Item("ItemHyoji_Kanji_UnderLine"), Integer)
                            Case "ItemHyoji_Kanji_Strikethrough"
                                typStructure.ItemHyoji.Kanji.Strikethrough = CType(rsTblData.Item("ItemHyoji_Kanji_Strikethrough"), Integer)

                            Case "ItemHyoji_AN_FontName"
                                typStructure.ItemHyoji.AN.FontName = CType(rsTblData.Item("ItemHyoji_AN_FontName"), String)
                            Case "ItemHyoji_AN_Style"
                                typStructure.ItemHyoji.AN.Style = CType(rsTblData.Item("ItemHyoji_AN_Style"), Integer)
                            Case "ItemHyoji_AN_UnderLine"
                                typStructure.ItemHyoji.AN.UnderLine = CType(rsTblData.Item("ItemHyoji_AN_UnderLine"), Integer)
                            Case "ItemHyoji_AN_Strikethrough"
                                typStructure.ItemHyoji.AN.Strikethrough = CType(rsTblData.Item("ItemHyoji_AN_Strikethrough"), Integer)

                            ' The Comment group is the last of the ten groups. Its eight columns
                            ' complete the 81 recognised column names, counting TblID.
                            Case "Comment_Kanji_FontName"
                                typStructure.Comment.Kanji.FontName = CType(rsTblData.Item("Comment_Kanji_FontName"), String)
                            Case "Comment_Kanji_Style"
                                typStructure.Comment.Kanji.Style = CType(rsTblData.Item("Comment_Kanji_Style"), Integer)
                            Case "Comment_Kanji_UnderLine"
                                typStructure.Comment.Kanji.UnderLine = CType(rsTblData.Item("Comment_Kanji_UnderLine"), Integer)
                            Case "Comment_Kanji_Strikethrough"
                                typStructure.Comment.Kanji.Strikethrough = CType(rsTblData.Item("Comment_Kanji_Strikethrough"), Integer)

                            Case "Comment_AN_FontName"
                                typStructure.Comment.AN.FontName = CType(rsTblData.Item("Comment_AN_FontName"), String)
                            Case "Comment_AN_Style"
                                typStructure.Comment.AN.Style = CType(rsTblData.Item("Comment_AN_Style"), Integer)
                            Case "Comment_AN_UnderLine"
                                typStructure.Comment.AN.UnderLine = CType(rsTblData.Item("Comment_AN_UnderLine"), Integer)
                            Case "Comment_AN_Strikethrough"
                                typStructure.Comment.AN.Strikethrough = CType(rsTblData.Item("Comment_AN_Strikethrough"), Integer)

                        End Select
                    End If
                Next

                ' This is set once the row has been processed, even if every column in it was
                ' NULL. A row made up only of NULLs therefore still counts as found and returns 0.
                blnDataIsExist = True

            End If

            ' The reader is closed here on the normal path so that the shared _command's
            ' connection is free for the next query. The Finally block covers the exception paths.
            rsTblData.Close()

            'データが存在しなければエラー設定
            If Not (blnDataIsExist) Then intRC = 10000

        Catch ex As System.Data.SQLite.SQLiteException
            ' Only the general-exception path below records a message in _lastErrorMessage. On
            ' this SQLite path, the caller gets the library's error code and the stored message is
            ' left as it was.
            intRC = ex.ErrorCode
        Catch ex As Exception
            ' The message is stored in the class field so callers can read it after getting 10000.
            ' That same code is also used when no row exists, so the code alone cannot tell the
            ' two cases apart.
            _lastErrorMessage = ex.Message
            intRC = 10000
        Finally
            ' Because of the IsClosed check, this does nothing when the normal path has already
            ' closed the reader. It closes the reader only when an exception left it open.
            If rsTblData IsNot Nothing AndAlso Not rsTblData.IsClosed Then rsTblData.Close()
        End Try

        ' The caller should treat any non-zero value as failure. On failure, the structure may
        ' still hold values assigned before the error.
        Return intRC

    End Function

End Class
End Namespace
