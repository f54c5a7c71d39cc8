' Reads one row, chosen by TblID, from one of two SQLite tables and copies it into an
' EstZumenListWW2xStructure that the caller passes by reference. It returns a status code: 0 on
' success, 10000 when no row matches or a non-SQLite error occurs, and the SQLite error code when
' the provider raises one. The query runs through the class's shared _command object, so its
' CommandText is overwritten on every call. Columns are copied by name, and null columns are
' skipped.
Namespace GarroLor
Partial Public Class Database

#Region "EstZumenListWW2テーブルレポジトリ"


    ''' <summary>
    ''' IsTemp picks the table, and TblID picks the row. The return value is the status code, and
    ''' the data comes back only through DT_EstZumenListWW2.
    ''' </summary>
    Private Function LoadPage(ByVal TblID As Integer, ByRef DT_EstZumenListWW2 As FileFormat.EstZumenListWW2xStructure, ByVal IsTemp As Boolean) As Integer

        ' Assigning to the function name sets the default result, so a run that reaches End
        ' Function without a Return yields 0, meaning success.
        LoadPage = 0
        Dim MyRedaer As SQLite.SQLiteDataReader = Nothing
        Dim SQL As String

        Dim bFind As Boolean = False
        ' The caller's structure is replaced before the query runs, so on failure or not-found the
        ' caller gets a fresh default structure, not its old contents.
        DT_EstZumenListWW2 = New FileFormat.EstZumenListWW2xStructure

        Dim dbTable As String
        ' True reads TblEstZumenListWW2 and False reads EstZumenListWW2. Both tables are read with
        ' the same column mapping below.
        If IsTemp = True Then
            dbTable = "TblEstZumenListWW2"
        Else
            dbTable = "EstZumenListWW2"
        End If

        ' TblID is an Integer, so the concatenation yields only digits, for example TblID 5 gives
        ' " WHERE TblID=5".
        Dim strWhere As String = " WHERE TblID=" & TblID
        SQL = "Select * FROM " & dbTable & strWhere
        Try

            ' _command is shared with the rest of the class. Any later user of it must set its own
            ' CommandText.
            _command.CommandText = SQL

            MyRedaer = _command.ExecuteReader
            ' Only the first row is read, so if several rows share a TblID the rest are ignored.
            ' The result of Read is not checked; HasRows decides below.
            MyRedaer.Read()
            If MyRedaer.HasRows Then
                For i As Integer = 0 To MyRedaer.FieldCount - 1
                    If MyRedaer.IsDBNull(i) = False Then
                        Dim strFiledName As String = MyRedaer.GetName(i)
                        ' Matching by column name means column order in the table does not matter.
                        ' A column with no Case is ignored, and a structure field with no Case
                        ' stays at its default. A new field therefore needs both a column and a
                        ' Case here.
                        Select Case strFiledName

                            Case "Title"
                                ' Item returns an Object that is converted to the field's type on
                                ' assignment. A value that cannot convert throws and ends in the
                                ' general handler, which returns 10000.
                                DT_EstZumenListWW2.Title = MyRedaer.Item("Title")
                            Case "Scale"
                                DT_EstZumenListWW2.Scale = MyRedaer.Item("Scale")
                            Case "DrawHeight"
                                DT_EstZumenListWW2.DrawHeight = MyRedaer.Item("DrawHeight")
                            Case "WakuWidth1"
                                DT_EstZumenListWW2.WakuWidth1 = MyRedaer.Item("WakuWidth1")
                            Case "WakuWidth2"
                                DT_EstZumenListWW2.WakuWidth2 = MyRedaer.Item("WakuWidth2")
                            Case "WakuWidth3"
                                DT_EstZumenListWW2.WakuWidth3 = MyRedaer.Item("WakuWidth3")
                            Case "WakuHeight1"
                                DT_EstZumenListWW2.WakuHeight1 = MyRedaer.Item("WakuHeight1")
                            Case "WakuHeight2"
                                DT_EstZumenListWW2.WakuHeight2 = MyRedaer.Item("WakuHeight2")
                            Case "WakuHeight3"
                                DT_EstZumenListWW2.WakuHeight3 = MyRedaer.Item("WakuHeight3")
                            Case "Item1OnOff1"
                                DT_EstZumenListWW2.Item1OnOff1 = MyRedaer.Item("Item1OnOff1")
                            Case "Item1OnOff2"
                                DT_EstZumenListWW2.Item1OnOff2 = MyRedaer.Item("Item1OnOff2")
                            Case "Item1OnOff3"
                                DT_EstZumenListWW2.Item1OnOff3 = MyRedaer.Item("Item1OnOff3")
                            Case "Item1OnOff4"
                                DT_EstZumenListWW2.Item1OnOff4 = MyRedaer.Item("Item1OnOff4")
                            Case "Item1OnOff5"
                                DT_EstZumenListWW2.Item1OnOff5 = MyRedaer.Item("Item1OnOff5")
                            Case "Item1OnOff6"
                                DT_EstZumenListWW2.Item1OnOff6 = MyRedaer.Item("Item1OnOff6")
                            Case "Item1OnOff7"
                                DT_EstZumenListWW2.Item1OnOff7 = MyRedaer.Item("Item1OnOff7")
                            Case "Item1OnOff8"
                                DT_EstZumenListWW2.Item1OnOff8 = MyRedaer.Item("Item1OnOff8")
                            Case "Item1OnOff9"
                                DT_EstZumenListWW2.Item1OnOff9 = MyRedaer.Item("Item1OnOff9")
                            Case "Item1OnOff10"
                                DT_EstZumenListWW2.Item1OnOff10 = MyRedaer.Item("Item1OnOff10")
                            Case "Item1OnOff11"
                                DT_EstZumenListWW2.Item1OnOff11 = MyRedaer.Item("Item1OnOff11")
                            Case "Item1Order1"
                                DT_EstZumenListWW2.Item1Order1 = MyRedaer.Item("Item1Order1")
                            Case "Item1Order2"
                                DT_EstZumenListWW2.Item1Order2 = MyRedaer.Item("Item1Order2")
                            Case "Item1Order3"
                                DT_EstZumenListWW2.Item1Order3 = MyRedaer.Item("Item1Order3")
                            Case "Item1Order4"
                                DT_EstZumenListWW2.Item1Order4 = MyRedaer.Item("Item1Order4")
                            Case "Item1Order5"
                                DT_EstZumenListWW2.Item1Order5 = MyRedaer.Item("Item1Order5")
                            Case "Item1Order6"
                                DT_EstZumenListWW2.Item1Order6 = MyRedaer.Item("Item1Order6")
                            Case "Item1Order7"
                                DT_EstZumenListWW2.Item1Order7 = MyRedaer.Item("Item1Order7")
                            Case "Item1Order8"
                                DT_EstZumenListWW2.Item1Order8 = MyRedaer.Item("Item1Order8")
                            Case "Item1Order9"
                                DT_EstZumenListWW2.Item1Order9 = MyRedaer.Item("Item1Order9")
                            Case "Item1Order10"
                                DT_EstZumenListWW2.Item1Order10 = MyRedaer.Item("Item1Order10")
                            Case "Item1Order11"
                                DT_EstZumenListWW2.Item1Order11 = MyRedaer.Item("Item1Order11")
                            Case "ItemText1"
                                DT_EstZumenListWW2.ItemText1 = MyRedaer.Item("ItemText1")
                            Case "ItemText2"
                                DT_EstZumenListWW2.ItemText2 = MyRedaer.Item("ItemText2")
                            Case "ItemText3"
                                DT_EstZumenListWW2.ItemText3 = MyRedaer.Item("ItemText3")
                            Case "ItemText4"
                                DT_EstZumenListWW2.ItemText4 = MyRedaer.Item("ItemText4")
                            Case "ItemText5"
                                DT_EstZumenListWW2.ItemText5 = MyRedaer.Item("ItemText5")
                            Case "ItemText6"
                                DT_EstZumenListWW2.ItemText6 = MyRedaer.Item("ItemText6")
                            Case "ItemText7"
                                DT_EstZumenListWW2.ItemText7 = MyRedaer.Item("ItemText7")
                            Case "ItemText8"
                                DT_EstZumenListWW2.ItemText8 = MyRedaer.Item("ItemText8")
                            Case "ItemText9"
                                DT_EstZumenListWW2.ItemText9 = MyRedaer.Item("ItemText9")
                            Case "ItemText10"
                                DT_EstZumenListWW2.ItemText10 = MyRedaer.Item("ItemText10")
                            Case "ItemText11"
                                DT_EstZumenListWW2.ItemText11 = MyRedaer.Item("ItemText11")
                            Case "ItemText12"
                                DT_EstZumenListWW2.ItemText12 = MyRedaer.Item("ItemText12")
                            Case "ItemText13"
                                DT_EstZumenListWW2.ItemText13 = MyRedaer.Item("ItemText13")
                            Case "ItemText14"
                                DT_EstZumenListWW2.ItemText14 = MyRedaer.Item("ItemText14")
                            Case "ItemText15"
                                DT_EstZumenListWW2.ItemText15 = MyRedaer.Item("ItemText15")
                            Case "ItemText16"
                                DT_EstZumenListWW2.ItemText16 = MyRedaer.Item("ItemText16")
                            Case "ItemText17"
                                DT_EstZumenListWW2.ItemText17 = MyRedaer.Item("ItemText17")
                            Case "ItemText18"
                                DT_EstZumenListWW2.ItemText18 = MyRedaer.Item("ItemText18")
                            Case "ItemText19"
                                DT_EstZumenListWW2.ItemText19 = MyRedaer.Item("ItemText19")
                            Case "ItemText20"
                                DT_EstZumenListWW2.ItemText20 = MyRedaer.Item("ItemText20")
                            Case "AutoCalcSize"
                                DT_EstZumenListWW2.AutoCalcSize = MyRedaer.Item("AutoCalcSize")

                        End Select
                    End If
                Next
                ' bFind is set only when the result had a row, even if every column in it was
                ' null.
                bFind = True
            End If
            ' Closing here releases the reader on the normal path before any Return. The Finally
            ' block covers the paths where an exception skips this line.
            MyRedaer.Close()

            ' Not-found uses the same 10000 as the general failure path below, so callers cannot
            ' tell the two apart by the code alone. On this path _lastErrorMessage is not set.
            If bFind = False Then
                'データがなかった。
                Return 10000
            End If


        Catch ex As SQLite.SQLiteException
            ' The provider's error code is returned as is, and _lastErrorMessage is left unchanged
            ' on this path.
            Return ex.ErrorCode
        Catch ex As Exception
            ' The message is kept on the class so a caller that receives 10000 can read what went
            ' wrong.
            _lastErrorMessage = ex.Message
            Return 10000
        Finally
            If MyRedaer IsNot Nothing AndAlso Not MyRedaer.IsClosed Then
                MyRedaer.Close()
            End If
        End Try


    End Function


#End Region

End Class
End Namespace
