' Reads one drawing-list row, chosen by its TblID, from a SQLite table into an
' EstZumenListKUIxStructure and reports the outcome as an integer code. The caller picks either
' the temporary table or the main table with a flag. The row is read through the class's shared
' _command, and each non-null column is copied into the structure field of the same name. The
' result is 0 on success, 10000 when no row exists or a non-SQLite error occurs, or the SQLite
' error code when the database reports one.
Option Strict Off
Option Explicit On

Namespace GarroLor
    Partial Public Class Database

        '軀体図リスト構造体の取得(1件)
        Private Function LoadZumenList(ByVal TBlID As Integer, ByRef Rec As FileFormat.EstZumenListKUIxStructure, ByVal TempFlg As Boolean) As Integer
            ' Success is assumed up front. Only the no-row path and the two Catch branches replace
            ' this 0 with an error code.
            LoadZumenList = 0
            Dim sSql As String
            Dim sWhere As String
            ' The reader is declared outside the Try and starts as Nothing. This lets the Finally
            ' block close it on any exit path, including an exception thrown before ExecuteReader
            ' returns.
            Dim dr As System.Data.SQLite.SQLiteDataReader = Nothing
            Dim fieldCount As Integer
            Dim tbName As String
            Dim readFlg As Boolean = False

            ' Rec is ByRef and is replaced before any query runs, so the caller never sees values
            ' left over from an earlier call. If a conversion fails partway through the loop, the
            ' caller gets a structure with only the columns read so far filled in.
            Rec = New FileFormat.EstZumenListKUIxStructure

            ' TempFlg = True reads from TblEstZumenListKUI and False reads from EstZumenListKUI.
            ' Both tables are queried with the same column-to-field mapping.
            If TempFlg = True Then
                tbName = "TblEstZumenListKUI"
            Else
                tbName = "EstZumenListKUI"
            End If

            ' TBlID is an Integer, so the concatenated text is always a plain number. For example,
            ' TBlID = 5 with TempFlg = True gives "Select * FROM TblEstZumenListKUI WHERE
            ' TblID=5".
            sWhere = " WHERE TblID=" & TBlID
            sSql = "Select * FROM " & tbName & sWhere
            Try
                ' _command is a class-level field shared with other Database methods, so its
                ' CommandText is overwritten here. The reader is closed before this method
                ' returns.
                _command.CommandText = sSql
                dr = _command.ExecuteReader()
                ' Only the first row is read, and the Boolean result of Read is not used. The
                ' following HasRows test decides whether any data exists. If several rows share a
                ' TblID, only the first is loaded.
                dr.Read()

                '取得データの必須項目チェック、データ無しの場合、読み込み失敗とする。
                If dr.HasRows = True Then

                    '登録文字列の設定
                    fieldCount = dr.FieldCount - 1
                    ' fieldCount holds the last zero-based column index. For example, a table with
                    ' 90 columns loops i1 from 0 to 89.
                    For i1 As Integer = 0 To fieldCount
                        ' A NULL column is skipped, so the matching structure field keeps the
                        ' default value from the New at the top of the method.
                        If dr.IsDBNull(i1) = False Then

                            ' Columns are matched by name rather than by position. Column order in
                            ' the table does not matter, and columns with no Case below are
                            ' silently ignored.
                            Dim dbField As String = dr.GetName(i1)

                            Select Case dbField
                                Case "Title"
                                    ' Each field is filled with an explicit conversion. A stored
                                    ' value that cannot be converted throws InvalidCastException,
                                    ' which lands in the general Catch and returns 10000.
                                    Rec.Title = CStr(dr("Title"))
                                Case "Scale"
                                    ' Scale and the Waku width and height values are converted to
                                    ' Double. The OnOff, Order and flag columns below are
                                    ' converted to Integer, and the text columns to String.
                                    Rec.Scale = CDbl(dr("Scale"))
                                Case "WakuWidth1"
                                    Rec.WakuWidth1 = CDbl(dr("WakuWidth1"))
                                Case "WakuWidth2"
                                    Rec.WakuWidth2 = CDbl(dr("WakuWidth2"))
                                Case "WakuWidth3"
                                    Rec.WakuWidth3 = CDbl(dr("WakuWidth3"))
                                Case "WakuHeight1"
                                    Rec.WakuHeight1 = CDbl(dr("WakuHeight1"))
                                Case "WakuHeight2"
                                    Rec.WakuHeight2 = CDbl(dr("WakuHeight2"))
                                Case "WakuHeight3"
                                    Rec.WakuHeight3 = CDbl(dr("WakuHeight3"))
                                Case "ItemText1"
                                    Rec.ItemText1 = CStr(dr("ItemText1"))
                                Case "ItemText2"
                                    Rec.ItemText2 = CStr(dr("ItemText2"))
                                Case "ItemText3"
                                    Rec.ItemText3 = CStr(dr("ItemText3"))
                                Case "ItemText4"
                                    Rec.ItemText4 = CStr(dr("ItemText4"))
                                Case "ItemText5"
                                    Rec.ItemText5 = CStr(dr("ItemText5"))
                                Case "ItemText6"
                                    Rec.ItemText6 = CStr(dr("ItemText6"))
                                Case "ItemText7"
                                    Rec.ItemText7 = CStr(dr("ItemText7"))
                                Case "ItemText8"
                                    Rec.ItemText8 = CStr(dr("ItemText8"))
                                Case "KuiKeiMark"
                                    Rec.KuiKeiMark = CStr(dr("KuiKeiMark"))
                                Case "Waku1"
                                    ' The Item1 group has OnOff and Order columns numbered 2 to 11
                                    ' but Text columns only 2 to 6. The Item2 group has OnOff and
                                    ' Order columns 2 to 13 with Text columns 2 to 6. Each added
                                    ' column needs its own Case here.
                                    Rec.Waku1 = CInt(dr("Waku1"))
                                Case "Item1OnOff2"
                                    Rec.Item1OnOff2 = CInt(dr("Item1OnOff2"))
                                Case "Item1OnOff3"
                                    Rec.Item1OnOff3 = CInt(dr("Item1OnOff3"))
                                Case "Item1OnOff4"
                                    Rec.Item1OnOff4 = CInt(dr("Item1OnOff4"))
                                Case "Item1OnOff5"
                                    Rec.Item1OnOff5 = CInt(dr("Item1OnOff5"))
                                Case "Item1OnOff6"
                                    Rec.Item1OnOff6 = CInt(dr("Item1OnOff6"))
                                Case "Item1OnOff7"
                                    Rec.Item1OnOff7 = CInt(dr("Item1OnOff7"))
                                Case "Item1OnOff8"
                                    Rec.Item1OnOff8 = CInt(dr("Item1OnOff8"))
                                Case "Item1OnOff9"
                                    Rec.Item1OnOff9 = CInt(dr("Item1OnOff9"))
                                Case "Item1OnOff10"
                                    Rec.Item1OnOff10 = CInt(dr("Item1OnOff10"))
                                Case "Item1OnOff11"
                                    Rec.Item1OnOff11 = CInt(dr("Item1OnOff11"))
                                Case "Item1Order2"
                                    Rec.Item1Order2 = CInt(dr("Item1Order2"))
                                Case "Item1Order3"
                                    Rec.Item1Order3 = CInt(dr("Item1Order3"))
                                Case "Item1Order4"
                                    Rec.Item1Order4 = CInt(dr("Item1Order4"))
                                Case "Item1Order5"
                                    Rec.Item1Order5 = CInt(dr("Item1Order5"))
                                Case "Item1Order6"
                                    Rec.Item1Order6 = CInt(dr("Item1Order6"))
                                Case "Item1Order7"
                                    Rec.Item1Order7 = CInt(dr("Item1Order7"))
                                Case "Item1Order8"
                                    Rec.Item1Order8 = CInt(dr("Item1Order8"))
                                Case "Item1Order9"
                                    Rec.Item1Order9 = CInt(dr("Item1Order9"))
                                Case "Item1Order10"
                                    Rec.Item1Order10 = CInt(dr("Item1Order10"))
                                Case "Item1Order11"
                                    Rec.Item1Order11 = CInt(dr("Item1Order11"))
                                Case "Item1Text2"
                                    Rec.Item1Text2 = CStr(dr("Item1Text2"))
                                Case "Item1Text3"
                                    Rec.Item1Text3 = CStr(dr("Item1Text3"))
                                Case "Item1Text4"
                                    Rec.Item1Text4 = CStr(dr("Item1Text4"))
                                Case "Item1Text5"
                                    Rec.Item1Text5 = CStr(dr("Item1Text5"))
                                Case "Item1Text6"
                                    Rec.Item1Text6 = CStr(dr("Item1Text6"))
                                Case "Item2OnOff2"
                                    Rec.Item2OnOff2 = CInt(dr("Item2OnOff2"))
                                Case "Item2OnOff3"
                                    Rec.Item2OnOff3 = CInt(dr("Item2OnOff3"))
                                Case "Item2OnOff4"
                                    Rec.Item2OnOff4 = CInt(dr("Item2OnOff4"))
                                Case "Item2OnOff5"
                                    Rec.Item2OnOff5 = CInt(dr("Item2OnOff5"))
                                Case "Item2OnOff6"
                                    Rec.Item2OnOff6 = CInt(dr("Item2OnOff6"))
                                Case "Item2OnOff7"
                                    Rec.Item2OnOff7 = CInt(dr("Item2OnOff7"))
                                Case "Item2OnOff8"
                                    Rec.Item2OnOff8 = CInt(dr("Item2OnOff8"))
                                Case "Item2OnOff9"
                                    Rec.Item2OnOff9 = CInt(dr("Item2OnOff9"))
                                Case "Item2OnOff10"
                                    Rec.Item2OnOff10 = CInt(dr("Item2OnOff10"))
                                Case "Item2OnOff11"
                                    Rec.Item2OnOff11 = CInt(dr("Item2OnOff11"))
                                Case "Item2OnOff12"
                                    Rec.Item2OnOff12 = CInt(dr("Item2OnOff12"))
                                Case "Item2OnOff13"
                                    Rec.Item2OnOff13 = CInt(dr("Item2OnOff13"))
                                Case "Item2Order2"
                                    Rec.Item2Order2 = CInt(dr("Item2Order2"))
                                Case "Item2Order3"
                                    Rec.Item2Order3 = CInt(dr("Item2Order3"))
                                Case "Item2Order4"
                                    Rec.Item2Order4 = CInt(dr("Item2Order4"))
                                Case "Item2Order5"
                                    Rec.Item2Order5 = CInt(dr("Item2Order5"))
                                Case "Item2Order6"
                                    Rec.Item2Order6 = CInt(dr("Item2Order6"))
                                Case "Item2Order7"
                                    Rec.Item2Order7 = CInt(dr("Item2Order7"))
                                Case "Item2Order8"
                                    Rec.Item2Order8 = CInt(dr("Item2Order8"))
                                Case "Item2Order9"
                                    Rec.Item2Order9 = CInt(dr("Item2Order9"))
                                Case "Item2Order10"
                                    Rec.Item2Order10 = CInt(dr("Item2Order10"))
                                Case "Item2Order11"
                                    Rec.Item2Order11 = CInt(dr("Item2Order11"))
                                Case "Item2Order12"
                                    Rec.Item2Order12 = CInt(dr("Item2Order12"))
                                Case "Item2Order13"
                                    Rec.Item2Order13 = CInt(dr("Item2Order13"))
                                Case "Item2Text2"
                                    Rec.Item2Text2 = CStr(dr("Item2Text2"))
                                Case "Item2Text3"
                                    Rec.Item2Text3 = CStr(dr("Item2Text3"))
                                Case "Item2Text4"
                                    Rec.Item2Text4 = CStr(dr("Item2Text4"))
                                Case "Item2Text5"
                                    Rec.Item2Text5 = CStr(dr("Item2Text5"))
                                Case "Item2Text6"
                                    Rec.Item2Text6 = CStr(dr("Item2Text6"))
                                ' AutoCalcSize and DrawBottomType come after the item groups. Like
                                ' every other case they are only set when the column exists and is
                                ' non-null.
                                Case "AutoCalcSize"
                                    Rec.AutoCalcSize = CInt(dr("AutoCalcSize"))
                                Case "DrawBottomType"
                                    Rec.DrawBottomType = CInt(dr("DrawBottomType"))
                            End Select
                        End If
                    Next

                    ' readFlg is set only after the row has been found and every column processed,
                    ' so it marks a complete read.
                    readFlg = True
                End If
                ' The reader is closed on the normal path before the return code is decided. This
                ' leaves the shared command free for the next query.
                dr.Close()
                ' No matching row, for example a TblID absent from the chosen table, returns
                ' 10000. This is the same code used for a general exception, so callers cannot
                ' tell the two apart by the code alone.
                If readFlg = False Then
                    LoadZumenList = 10000
                    Exit Function
                End If

            Catch ex As System.Data.SQLite.SQLiteException
                ' The database's own error code is passed back as the result. In this branch
                ' _lastErrorMessage is not updated.
                LoadZumenList = ex.ErrorCode
            Catch ex As Exception
                ' Errors that are not SQLiteException, such as failed type conversions, leave
                ' their text in _lastErrorMessage for the caller to read after seeing 10000.
                _lastErrorMessage = ex.Message
                LoadZumenList = 10000
                Exit Function
            Finally
                ' The Finally block runs on every exit, including the Exit Function statements
                ' above. It closes the reader only if it was opened and is still open, which
                ' covers exceptions thrown while reading columns.
                If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                    dr.Close()
                End If
            End Try
        End Function
    End Class
End Namespace
