' Reads one drawing-list record by TblID from SQLite into a fixed structure, with one loader for
' the BRA layout and one for the WWW layout. Each loader picks either the temporary table or the
' main table from IsTemp and builds a SELECT on the shared _command. It reads only the first row
' and copies each non-null column whose name it recognises into a freshly created structure. Both
' report an integer: 0 when a row was copied, 10000 when no row matched or a non-SQLite error
' occurred, and the SQLiteException error code otherwise. Both overwrite _command.CommandText,
' replacing whatever text it held before.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "見積工事種類マスタ"

    '見積工事種類マスタを１件取得
    Private Function LoadBraRecord(ByVal TblID As Integer, ByRef data As FileFormat.EstZumenListBRAxStructure, ByVal IsTemp As Boolean) As Integer

        ' Index is the return code and starts at 0, so it changes only when no row is found or an
        ' exception is caught.
        Dim Index As Integer = 0
        Dim wSQL As String
        Dim wWHERE As String
        Dim dr As SQLiteDataReader = Nothing
        Dim TblName As String
        ' exist becomes True only after a row has been read, and after the reader is closed it
        ' decides between 0 and 10000.
        Dim exist As Boolean = False

        '初期化
        data = New FileFormat.EstZumenListBRAxStructure

        'データ格納先の指定がある場合
        If IsTemp = True Then
            ' IsTemp=True reads the Tbl-prefixed copy of the table and False reads the main table,
            ' so the same TblID can give different data depending on the flag.
            TblName = "TblEstZumenListBRA"      'テンポラリテーブル
        Else
            TblName = "EstZumenListBRA"         '工事情報テーブル
        End If

        'WHERE句
        wWHERE = " WHERE TblID=" & TblID

        'SQL文の設定
        wSQL = "Select * FROM " & TblName & wWHERE
        ' For TblID=5 and IsTemp=True the query is "Select * FROM TblEstZumenListBRA WHERE
        ' TblID=5"; because TblID is an Integer, only digits and a minus sign can enter it. Read
        ' is called once, so if several rows share the TblID only the first is copied.
        Try
            '項目データを取り出す SELECT文の編集
            _command.CommandText = wSQL

            'SQLの実行
            dr = _command.ExecuteReader()

            'データの取り出し
            dr.Read()

            'データが取得できた場合
            If dr.HasRows = True Then
                'フィールドの数だけループ
                For i As Integer = 0 To dr.FieldCount - 1
                    'Nullでなければデータ取得
                    If Not dr.IsDBNull(i) Then
                        ' Columns are matched by name rather than position, so their order in the
                        ' table does not matter. Columns with no Case are skipped, and null
                        ' columns keep the structure's default value.
                        Dim wDataName As String
                        wDataName = dr.GetName(i)
                        'データ取得
                        Select Case wDataName
                            Case "Title"
                                data.Title = CStr(dr("Title"))
                            Case "Scale"
                                ' If a stored value cannot be converted, CDbl throws, as do CInt
                                ' and CStr below. The general Catch then returns 10000, and data
                                ' keeps the fields already copied.
                                data.Scale = CDbl(dr("Scale"))
                            Case "WakuWidth1"
                                data.WakuWidth1 = CDbl(dr("WakuWidth1"))
                            Case "WakuWidth2"
                                data.WakuWidth2 = CDbl(dr("WakuWidth2"))
                            Case "WakuHeight1"
                                data.WakuHeight1 = CDbl(dr("WakuHeight1"))
                            Case "WakuHeight2"
                                data.WakuHeight2 = CDbl(dr("WakuHeight2"))
                            Case "WakuHeight3"
                                data.WakuHeight3 = CDbl(dr("WakuHeight3"))
                            Case "ItemText1"
                                data.ItemText1 = CStr(dr("ItemText1"))
                            Case "ItemText2"
                                data.ItemText2 = CStr(dr("ItemText2"))
                            Case "ItemText3"
                                data.ItemText3 = CStr(dr("ItemText3"))
                            Case "Item1OnOff1"
                                ' The seven Item1OnOff and seven Item1Order columns are read as
                                ' Integers. CInt rounds a fractional Double to the nearest even
                                ' integer on a tie, so 2.5 becomes 2. A value outside Integer
                                ' range throws OverflowException and ends in 10000.
                                data.Item1OnOff1 = CInt(dr("Item1OnOff1"))
                            Case "Item1OnOff2"
                                data.Item1OnOff2 = CInt(dr("Item1OnOff2"))
                            Case "Item1OnOff3"
                                data.Item1OnOff3 = CInt(dr("Item1OnOff3"))
                            Case "Item1OnOff4"
                                data.Item1OnOff4 = CInt(dr("Item1OnOff4"))
                            Case "Item1OnOff5"
                                data.Item1OnOff5 = CInt(dr("Item1OnOff5"))
                            Case "Item1OnOff6"
                                data.Item1OnOff6 = CInt(dr("Item1OnOff6"))
                            Case "Item1OnOff7"
                                data.Item1OnOff7 = CInt(dr("Item1OnOff7"))
                            Case "Item1Order1"
                                data.Item1Order1 = CInt(dr("Item1Order1"))
                            Case "Item1Order2"
                                data.Item1Order2 = CInt(dr("Item1Order2"))
                            Case "Item1Order3"
                                data.Item1Order3 = CInt(dr("Item1Order3"))
                            Case "Item1Order4"
                                data.Item1Order4 = CInt(dr("Item1Order4"))
                            Case "Item1Order5"
                                data.Item1Order5 = CInt(dr("Item1Order5"))
                            Case "Item1Order6"
                                data.Item1Order6 = CInt(dr("Item1Order6"))
                            Case "Item1Order7"
                                data.Item1Order7 = CInt(dr("Item1Order7"))
                            Case "ItemText4"
                                data.ItemText4 = CStr(dr("ItemText4"))
                            Case "ItemText5"
                                data.ItemText5 = CStr(dr("ItemText5"))
                            Case "ItemText6"
                                data.ItemText6 = CStr(dr("ItemText6"))
                            Case "ItemText7"
                                data.ItemText7 = CStr(dr("ItemText7"))
                            Case "ItemText8"
                                data.ItemText8 = CStr(dr("ItemText8"))
                            Case "AutoCalcSize"
                                ' AutoCalcSize is the last field copied for this layout; if the
                                ' column is missing or null it keeps the structure default.
                                data.AutoCalcSize = CInt(dr("AutoCalcSize"))
                        End Select
                    End If
                Next i
                ' Set even when every column was null or unrecognised, so any matching row counts
                ' as success.
                exist = True
            End If

            'クローズ
            dr.Close()

            ' No matching row gives 10000, the same code as an unexpected exception, and data
            ' stays the empty structure created above. _lastErrorMessage is not updated on this
            ' path, so it keeps its previous text.
            If exist = False Then
                Index = 10000
            End If

        Catch ex As SQLiteException
            'SQLiteエラー
            Index = ex.ErrorCode
        Catch ex As Exception
            'エラー
            _lastErrorMessage = ex.Message
            ' Only this branch records a message; the SQLite branch returns the code without
            ' touching _lastErrorMessage.
            Index = 10000
        Finally
            ' Closes the reader when an exception skipped the Close above, so a reader opened
            ' before the failure is not left open.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try

        '戻り値=0  正常終了
        '戻り値=10000      異常終了
        Return Index

    End Function

    '見積工事種類マスタを１件取得
    Private Function LoadWwwRecord(ByVal TblID As Integer, ByRef data As FileFormat.EstZumenListWWWxStructure, ByVal IsTemp As Boolean) As Integer

        ' Uses the same return-code scheme as LoadBraRecord: 0 once a row is read, 10000 for no
        ' row or a non-SQLite exception, and the SQLite error code otherwise.
        Dim Index As Integer = 0
        Dim wSQL As String
        Dim wWHERE As String
        Dim dr As SQLiteDataReader = Nothing
        Dim TblName As String
        Dim exist As Boolean = False

        '初期化
        data = New FileFormat.EstZumenListWWWxStructure

        'データ格納先の指定がある場合
        If IsTemp = True Then
            ' IsTemp selects the Tbl-prefixed table, as in the BRA loader; otherwise the main WWW
            ' table is read.
            TblName = "TblEstZumenListWWW"      'テンポラリテーブル
        Else
            TblName = "EstZumenListWWW"         '工事情報テーブル
        End If

        'WHERE句
        wWHERE = " WHERE TblID=" & TblID

        'SQL文の設定
        wSQL = "Select * FROM " & TblName & wWHERE
        ' Only the first returned row is read, and the New above clears every field first, so a
        ' missing row leaves all fields at their defaults.
        Try
            '項目データを取り出す SELECT文の編集
            _command.CommandText = wSQL

            'SQLの実行
            dr = _command.ExecuteReader()

            'データの取り出し
            dr.Read()

            'データが取得できた場合
            If dr.HasRows = True Then
                'フィールドの数だけループ
                For i As Integer = 0 To dr.FieldCount - 1
                    'Nullでなければデータ取得
                    If Not dr.IsDBNull(i) Then
                        Dim wDataName As String
                        wDataName = dr.GetName(i)
                        'データ取得
                        Select Case wDataName
                            ' This layout keeps two separate title columns, where the BRA record
                            ' has a single Title.
                            Case "TitleWWW"
                                data.TitleWWW = CStr(dr("TitleWWW"))
                            Case "TitleBWW"
                                data.TitleBWW = CStr(dr("TitleBWW"))
                            Case "Scale"
                                data.Scale = CDbl(dr("Scale"))
                            ' DrawHeight exists only in this layout and, like the frame widths and
                            ' heights below, is read as Double.
                            Case "DrawHeight"
                                data.DrawHeight = CDbl(dr("DrawHeight"))
                            Case "WakuWidth1"
                                data.WakuWidth1 = CDbl(dr("WakuWidth1"))
                            Case "WakuWidth2"
                                data.WakuWidth2 = CDbl(dr("WakuWidth2"))
                            Case "WakuWidth3"
                                data.WakuWidth3 = CDbl(dr("WakuWidth3"))
                            Case "WakuHeight1"
                                data.WakuHeight1 = CDbl(dr("WakuHeight1"))
                            Case "WakuHeight2"
                                data.WakuHeight2 = CDbl(dr("WakuHeight2"))
                            Case "WakuHeight3"
                                data.WakuHeight3 = CDbl(dr("WakuHeight3"))
                            Case "WakuHeight4"
                                data.WakuHeight4 = CDbl(dr("WakuHeight4"))
                            ' ItemText1 through ItemText20 are strings; CStr turns a numeric
                            ' column value into its text form instead of failing.
                            Case "ItemText1"
                                data.ItemText1 = CStr(dr("ItemText1"))
                            Case "ItemText2"
                                data.ItemText2 = CStr(dr("ItemText2"))
                            Case "ItemText3"
                                data.ItemText3 = CStr(dr("ItemText3"))
                            Case "ItemText4"
                                data.ItemText4 = CStr(dr("ItemText4"))
                            Case "ItemText5"
                                data.ItemText5 = CStr(dr("ItemText5"))
                            Case "ItemText6"
                                data.ItemText6 = CStr(dr("ItemText6"))
                            Case "ItemText7"
                                data.ItemText7 = CStr(dr("ItemText7"))
                            Case "ItemText8"
                                data.ItemText8 = CStr(dr("ItemText8"))
                            Case "ItemText9"
                                data.ItemText9 = CStr(dr("ItemText9"))
                            Case "ItemText10"
                                data.ItemText10 = CStr(dr("ItemText10"))
                            Case "ItemText11"
                                data.ItemText11 = CStr(dr("ItemText11"))
                            Case "ItemText12"
                                data.ItemText12 = CStr(dr("ItemText12"))
                            Case "ItemText13"
                                data.ItemText13 = CStr(dr("ItemText13"))
                            Case "ItemText14"
                                data.ItemText14 = CStr(dr("ItemText14"))
                            Case "ItemText15"
                                data.ItemText15 = CStr(dr("ItemText15"))
                            Case "ItemText16"
                                data.ItemText16 = CStr(dr("ItemText16"))
                            Case "ItemText17"
                                data.ItemText17 = CStr(dr("ItemText17"))
                            Case "ItemText18"
                                data.ItemText18 = CStr(dr("ItemText18"))
                            Case "ItemText19"
                                data.ItemText19 = CStr(dr("ItemText19"))
                            Case "ItemText20"
                                data.ItemText20 = CStr(dr("ItemText20"))
                        End Select
                    End If
                Next i
                ' Marks success for any matched row, even one whose columns were all null.
                exist = True
            End If

            'クローズ
            dr.Close()

            ' No row gives 10000 and leaves data with the defaults from the New above, without
            ' setting _lastErrorMessage.
            If exist = False Then
                Index = 10000
            End If

        Catch ex As SQLiteException
            'SQLiteエラー
            Index = ex.ErrorCode
        Catch ex As Exception
            'エラー
            _lastErrorMessage = ex.Message
            Index = 10000
        Finally
            ' Closes a reader left open when an exception bypassed the normal Close.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try

        '戻り値=0  正常終了
        '戻り値=10000      異常終了
        Return Index

    End Function

#End Region

End Class
End Namespace
