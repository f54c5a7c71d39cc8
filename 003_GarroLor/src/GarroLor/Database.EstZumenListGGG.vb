' Loads one row of drawing-list settings, selected by its TblID, from a SQLite table into a new
' structure that the caller receives through a ByRef parameter. The caller chooses between the
' temporary table and the main table. The method runs the query on the class's shared _command and
' walks the columns of the first row by name. It copies each non-null column that has a Case label
' into the field of the same name, and every other field keeps its default. It returns 0 on
' success, 10000 when no row matches or a non-SQLite exception occurs, or the SQLiteException
' error code.
Namespace GarroLor
Partial Public Class Database

    '（見積）図面リスト　をデータベースから読み込む
    Private Function LoadZumenRecord(ByVal intTblID As Integer, ByRef oEstZumenListGGG As FileFormat.EstZumenListGGGxStructure, ByVal bTempTable As Boolean) As Integer

        ' Result code: 0 means success, and it stays 0 unless no row matches or an exception is
        ' caught.
        Dim iRet As Integer = 0
        Dim SQLstring, sWhere As String
        Dim dr As System.Data.SQLite.SQLiteDataReader = Nothing
        Dim strTableName As String
        ' Set only after a matching row has been copied. It decides whether the method returns
        ' 10000 for "not found".
        Dim bReadFlg As Boolean = False   'レコードがHITしたか？

        'オブジェクトの初期化
        oEstZumenListGGG = New FileFormat.EstZumenListGGGxStructure

        ' Both tables are read with the same column mapping, so the flag changes only the FROM
        ' clause.
        If bTempTable = True Then
            strTableName = "TblEstZumenListGGG"
        Else
            strTableName = "EstZumenListGGG"
        End If

        '抽出
        sWhere = " WHERE TblID=" & intTblID
        ' For example, intTblID = 5 with bTempTable = False gives "Select * FROM EstZumenListGGG
        ' WHERE TblID=5". The Integer is concatenated as its decimal digits.
        SQLstring = "Select * FROM " & strTableName & sWhere

        Try

            ' The command object is the one shared field of the class, so this assignment replaces
            ' whatever text it held from any earlier call.
            _command.CommandText = SQLstring
            dr = _command.ExecuteReader()

            ' Only the first row is read, and any further rows with the same TblID are ignored.
            ' The result of Read is not checked; HasRows decides whether anything is copied.
            dr.Read()
            If dr.HasRows = True Then

                ' Because the query uses SELECT *, the loop sees exactly the columns the table
                ' has. A structure field whose column is absent from the table keeps the value it
                ' got from New.
                For i As Integer = 0 To dr.FieldCount - 1

                    ' A NULL column is skipped rather than assigned, so the field keeps its
                    ' default instead of failing the conversion from DBNull.
                    If dr.IsDBNull(i) = False Then

                        ' A column is copied only when its name matches one of the Case labels
                        ' below. Unmatched columns, such as TblID itself, fall through without any
                        ' effect.
                        Select Case dr.GetName(i)
                            Case "TitleFGG"
                                ' dr(...) returns Object, and the assignment converts it to the
                                ' field's type. If that conversion fails, it throws, and the
                                ' general Catch turns the failure into result 10000.
                                oEstZumenListGGG.TitleFGG = dr("TitleFGG")
                            Case "TitleCFG"
                                oEstZumenListGGG.TitleCFG = dr("TitleCFG")
                            Case "TitleGGG"
                                oEstZumenListGGG.TitleGGG = dr("TitleGGG")
                            Case "TitleCGG"
                                oEstZumenListGGG.TitleCGG = dr("TitleCGG")
                            Case "TitleFBB"
                                oEstZumenListGGG.TitleFBB = dr("TitleFBB")
                            Case "TitleCFB"
                                oEstZumenListGGG.TitleCFB = dr("TitleCFB")
                            Case "TitleBBB"
                                oEstZumenListGGG.TitleBBB = dr("TitleBBB")
                            Case "TitleCBB"
                                oEstZumenListGGG.TitleCBB = dr("TitleCBB")
                            Case "Scale"
                                oEstZumenListGGG.Scale = dr("Scale")
                            Case "SlabAtuGGG"
                                oEstZumenListGGG.SlabAtuGGG = dr("SlabAtuGGG")
                            Case "SlabAtuFGU"
                                oEstZumenListGGG.SlabAtuFGU = dr("SlabAtuFGU")
                            Case "SlabAtuFGD"
                                oEstZumenListGGG.SlabAtuFGD = dr("SlabAtuFGD")
                            Case "SuteAtu"
                                oEstZumenListGGG.SuteAtu = dr("SuteAtu")
                            Case "GuriAtu"
                                oEstZumenListGGG.GuriAtu = dr("GuriAtu")
                            Case "SlabSuteGuriDeLength"
                                oEstZumenListGGG.SlabSuteGuriDeLength = dr("SlabSuteGuriDeLength")
                            Case "WakuWidth1"
                                oEstZumenListGGG.WakuWidth1 = dr("WakuWidth1")
                            Case "WakuWidth2"
                                oEstZumenListGGG.WakuWidth2 = dr("WakuWidth2")
                            Case "WakuHeight1"
                                oEstZumenListGGG.WakuHeight1 = dr("WakuHeight1")
                            Case "WakuHeight2"
                                oEstZumenListGGG.WakuHeight2 = dr("WakuHeight2")
                            Case "WakuHeight3"
                                oEstZumenListGGG.WakuHeight3 = dr("WakuHeight3")
                            Case "WakuHeight4"
                                oEstZumenListGGG.WakuHeight4 = dr("WakuHeight4")
                            Case "NoDataDraw"
                                oEstZumenListGGG.NoDataDraw = dr("NoDataDraw")
                            Case "ItemText1"
                                ' The ItemText columns are mapped one by one, in the order they
                                ' appear in this list; ItemText11 to ItemText15 appear further
                                ' down. Each name must match its Case label exactly to be picked
                                ' up.
                                oEstZumenListGGG.ItemText1 = dr("ItemText1")
                            Case "ItemText2"
                                oEstZumenListGGG.ItemText2 = dr("ItemText2")
                            Case "ItemText3"
                                oEstZumenListGGG.ItemText3 = dr("ItemText3")
                            Case "ItemText4"
                                oEstZumenListGGG.ItemText4 = dr("ItemText4")
                            Case "ItemText5"
                                oEstZumenListGGG.ItemText5 = dr("ItemText5")
                            Case "ItemText6"
                                oEstZumenListGGG.ItemText6 = dr("ItemText6")
                            Case "ItemText7"
                                oEstZumenListGGG.ItemText7 = dr("ItemText7")
                            Case "ItemText8"
                                oEstZumenListGGG.ItemText8 = dr("ItemText8")
                            Case "ItemText9"
                                oEstZumenListGGG.ItemText9 = dr("ItemText9")
                            Case "ItemText10"
                                oEstZumenListGGG.ItemText10 = dr("ItemText10")
                            Case "Item1OnOff1"
                                ' Each Item1OnOff and Item1Order column is copied independently by
                                ' name. Nothing here checks that the values in the two groups
                                ' agree.
                                oEstZumenListGGG.Item1OnOff1 = dr("Item1OnOff1")
                            Case "Item1OnOff2"
                                oEstZumenListGGG.Item1OnOff2 = dr("Item1OnOff2")
                            Case "Item1OnOff3"
                                oEstZumenListGGG.Item1OnOff3 = dr("Item1OnOff3")
                            Case "Item1OnOff4"
                                oEstZumenListGGG.Item1OnOff4 = dr("Item1OnOff4")
                            Case "Item1OnOff5"
                                oEstZumenListGGG.Item1OnOff5 = dr("Item1OnOff5")
                            Case "Item1OnOff6"
                                oEstZumenListGGG.Item1OnOff6 = dr("Item1OnOff6")
                            Case "Item1OnOff7"
                                oEstZumenListGGG.Item1OnOff7 = dr("Item1OnOff7")
                            Case "Item1OnOff8"
                                oEstZumenListGGG.Item1OnOff8 = dr("Item1OnOff8")
                            Case "Item1OnOff9"
                                oEstZumenListGGG.Item1OnOff9 = dr("Item1OnOff9")
                            Case "Item1OnOff10"
                                oEstZumenListGGG.Item1OnOff10 = dr("Item1OnOff10")
                            Case "Item1OnOff11"
                                oEstZumenListGGG.Item1OnOff11 = dr("Item1OnOff11")
                            Case "Item1OnOff12"
                                oEstZumenListGGG.Item1OnOff12 = dr("Item1OnOff12")
                            Case "Item1Order1"
                                oEstZumenListGGG.Item1Order1 = dr("Item1Order1")
                            Case "Item1Order2"
                                oEstZumenListGGG.Item1Order2 = dr("Item1Order2")
                            Case "Item1Order3"
                                oEstZumenListGGG.Item1Order3 = dr("Item1Order3")
                            Case "Item1Order4"
                                oEstZumenListGGG.Item1Order4 = dr("Item1Order4")
                            Case "Item1Order5"
                                oEstZumenListGGG.Item1Order5 = dr("Item1Order5")
                            Case "Item1Order6"
                                oEstZumenListGGG.Item1Order6 = dr("Item1Order6")
                            Case "Item1Order7"
                                oEstZumenListGGG.Item1Order7 = dr("Item1Order7")
                            Case "Item1Order8"
                                oEstZumenListGGG.Item1Order8 = dr("Item1Order8")
                            Case "Item1Order9"
                                oEstZumenListGGG.Item1Order9 = dr("Item1Order9")
                            Case "Item1Order10"
                                oEstZumenListGGG.Item1Order10 = dr("Item1Order10")
                            Case "Item1Order11"
                                oEstZumenListGGG.Item1Order11 = dr("Item1Order11")
                            Case "Item1Order12"
                                oEstZumenListGGG.Item1Order12 = dr("Item1Order12")
                            Case "ItemText11"
                                oEstZumenListGGG.ItemText11 = dr("ItemText11")
                            Case "ItemText12"
                                oEstZumenListGGG.ItemText12 = dr("ItemText12")
                            Case "ItemText13"
                                oEstZumenListGGG.ItemText13 = dr("ItemText13")
                            Case "ItemText14"
                                oEstZumenListGGG.ItemText14 = dr("ItemText14")
                            Case "ItemText15"
                                oEstZumenListGGG.ItemText15 = dr("ItemText15")
                            Case "DanOnOff5"
                                oEstZumenListGGG.DanOnOff5 = dr("DanOnOff5")
                            Case "DanOnOff6"
                                oEstZumenListGGG.DanOnOff6 = dr("DanOnOff6")
                            Case "DanOnOff8"
                                oEstZumenListGGG.DanOnOff8 = dr("DanOnOff8")
                            Case "DanOnOff20"
                                oEstZumenListGGG.DanOnOff20 = dr("DanOnOff20")
                            Case "FGZprm11"
                                ' The FGZprm and GZprm columns follow the same one-to-one name
                                ' mapping as the others, with no conversion beyond the implicit
                                ' one on assignment.
                                oEstZumenListGGG.FGZprm11 = dr("FGZprm11")
                            Case "FGZprm12"
                                oEstZumenListGGG.FGZprm12 = dr("FGZprm12")
                            Case "FGZprm13"
                                oEstZumenListGGG.FGZprm13 = dr("FGZprm13")
                            Case "FGZprm14"
                                oEstZumenListGGG.FGZprm14 = dr("FGZprm14")
                            Case "FGZprm15"
                                oEstZumenListGGG.FGZprm15 = dr("FGZprm15")
                            Case "FGZprm16"
                                oEstZumenListGGG.FGZprm16 = dr("FGZprm16")
                            Case "FGZprm17"
                                oEstZumenListGGG.FGZprm17 = dr("FGZprm17")
                            Case "FGZprm18"
                                oEstZumenListGGG.FGZprm18 = dr("FGZprm18")
                            Case "GZprm11"
                                oEstZumenListGGG.GZprm11 = dr("GZprm11")
                            Case "GZprm12"
                                oEstZumenListGGG.GZprm12 = dr("GZprm12")
                            Case "GZprm13"
                                oEstZumenListGGG.GZprm13 = dr("GZprm13")
                            Case "GZprm14"
                                oEstZumenListGGG.GZprm14 = dr("GZprm14")
                            Case "GZprm15"
                                oEstZumenListGGG.GZprm15 = dr("GZprm15")
                            Case "GZprm16"
                                oEstZumenListGGG.GZprm16 = dr("GZprm16")
                            Case "GZprm17"
                                oEstZumenListGGG.GZprm17 = dr("GZprm17")
                            Case "GZprm18"
                                oEstZumenListGGG.GZprm18 = dr("GZprm18")
                            Case "AutoCalcSize"
                                oEstZumenListGGG.AutoCalcSize = dr("AutoCalcSize")
                            Case "WakuWidth2A"
                                oEstZumenListGGG.WakuWidth2A = dr("WakuWidth2A")
                            Case "WakuWidth2B"
                                oEstZumenListGGG.WakuWidth2B = dr("WakuWidth2B")
                            Case "WakuHeight3A"
                                oEstZumenListGGG.WakuHeight3A = dr("WakuHeight3A")
                            Case "WakuHeight3B"
                                oEstZumenListGGG.WakuHeight3B = dr("WakuHeight3B")
                            Case "MainRebarListType"
                                oEstZumenListGGG.MainRebarListType = dr("MainRebarListType")
                            Case "SuteGuriSunpo"
                                oEstZumenListGGG.SuteGuriSunpo = dr("SuteGuriSunpo")
                            Case "RebarNumberOnOff"
                                oEstZumenListGGG.RebarNumberOnOff = dr("RebarNumberOnOff")
                            Case "ItiRanAllFloor"
                                oEstZumenListGGG.ItiRanAllFloor = dr("ItiRanAllFloor")
                            Case "ListStirrupKaubriUD"
                                oEstZumenListGGG.ListStirrupKaubriUD = dr("ListStirrupKaubriUD")
                            Case "ListStirrupKaubriLR"
                                oEstZumenListGGG.ListStirrupKaubriLR = dr("ListStirrupKaubriLR")
                            Case "ListRebarInterval"
                                oEstZumenListGGG.ListRebarInterval = dr("ListRebarInterval")
                            Case "MojiOnOff2"
                                oEstZumenListGGG.MojiOnOff2 = dr("MojiOnOff2")
                            Case "WakuWidth4"
                                oEstZumenListGGG.WakuWidth4 = dr("WakuWidth4")
                            Case "MojiOnOff18"
                                ' A new column needs both a field in the structure and a Case
                                ' label here. Without the label its value is silently ignored on
                                ' load.
                                oEstZumenListGGG.MojiOnOff18 = dr("MojiOnOff18")

                        End Select

                    End If

                Next

                ' Set inside the HasRows branch only, so an empty result leaves the flag False.
                bReadFlg = True

            End If

            ' The reader is closed on the normal path before the flag is tested. If an exception
            ' is thrown earlier, this line is skipped and the Finally block closes the reader.
            dr.Close()

            'レコードがHITしなかった
            If bReadFlg = False Then iRet = 10000

        Catch ex As System.Data.SQLite.SQLiteException
            ' The SQLite error code becomes the return value directly. _lastErrorMessage is not
            ' assigned in this branch, so it keeps whatever it held before.
            iRet = ex.ErrorCode
            ' Control leaves the Catch through the Finally block before reaching the label.
            ' Because the label directly follows the Try block, this path ends the same way as
            ' falling out of the block.
            GoTo SQL_ERROR
        Catch ex As System.Exception
            ' Other exceptions, including failed conversions of column values, are reported
            ' through _lastErrorMessage.
            _lastErrorMessage = ex.Message
            ' Uses the same code as "no row found". A caller can tell the two cases apart only by
            ' checking _lastErrorMessage.
            iRet = 10000
            GoTo SQL_ERROR
        Finally
            ' The reader may still be Nothing if ExecuteReader itself threw, and it is already
            ' closed on the success path, so both conditions are checked before Close.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try

SQL_ERROR:

        ' On any failure, the ByRef structure has already been replaced by a new instance. The
        ' caller then receives defaults, or only the fields copied before the exception, never the
        ' object it passed in.
        Return iRet

    End Function

End Class
End Namespace
