' Loads one drawing-list settings record into a caller's structure, with one function for each of
' two record layouts. Each function picks the table name from its Boolean flag and queries for the
' row whose TblID matches. It copies every non-null column it recognises into the structure and
' returns 0 on success or an error code. Both functions reuse the class's shared _command object,
' so its CommandText is overwritten on every call. Both record error text in _lastErrorMessage
' only on non-SQLite exceptions.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports FileFormat

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' テーブル「EstZumenListGJJ」からレコードを読み込む
    ''' </summary>
    ''' <param name="iTblID">[i ]テーブルID</param>
    ''' <param name="udtRec">  [ o]レコードの値</param>
    ''' <param name="bolTrans">[ i]True=TBL、False=ASM</param>
    ''' <returns>0=正常、0以外=エラー</returns>
    Private Function LoadEstZumenListGJJ(iTblID As Integer, ByRef udtRec As EstZumenListGJJxStructure, bolTrans As Boolean) As Integer
        ' Stays 0 unless no row is found or an exception is caught, so 0 means the first matching
        ' row was copied.
        Dim intRet As Integer = 0
        Dim strSQL As String
        Dim strWhere As String
        ' Starts as Nothing so the Finally block can tell whether ExecuteReader ever produced a
        ' reader before it tries to close it.
        Dim stREC As SQLiteDataReader = Nothing
        Dim strTBL As String
        ' Becomes True only once a row has been copied, and decides whether the no-record code is
        ' returned.
        Dim bolREAD As Boolean = False
        ' 初期化
        udtRec = New EstZumenListGJJxStructure
        ' TBL名設定
        If bolTrans Then strTBL = "TblEstZumenListGJJ" Else strTBL = "EstZumenListGJJ"
        ' SQL文の編集
        strWhere = " WHERE TblID=" & iTblID
        ' For iTblID = 5 and bolTrans = True, this yields "Select * FROM TblEstZumenListGJJ WHERE
        ' TblID=5"; a negative ID such as -5 gives "TblID=-5".
        strSQL = "Select * FROM " & strTBL & strWhere
        Try
            ' SQLの実行
            _command.CommandText = strSQL
            ' The reader is opened on the shared command, so this call must not overlap another
            ' use of _command.
            stREC = _command.ExecuteReader()
            ' レコードの読込
            stREC.Read()
            ' 値の取得
            If stREC.HasRows Then
                ' Only the first row is read. If several rows share a TblID, the rest are ignored.
                For intI As Integer = 0 To stREC.FieldCount - 1
                    ' Null columns are skipped, so those fields keep the defaults from the New
                    ' structure created above.
                    If Not stREC.IsDBNull(intI) Then
                        Dim strFieldName As String = stREC.GetName(intI)
                        ' Columns are matched by name rather than position, so column order does
                        ' not matter and columns with no Case here are silently ignored.
                        Select Case strFieldName
                            ' With Option Strict Off, each Object from Item is converted
                            ' implicitly to the field's type. A value that cannot convert throws,
                            ' and the general Catch below handles it.
                            Case "Title" : udtRec.Title = stREC.Item("Title")                       ' [TEXT    ]タイトル
                            Case "Scale" : udtRec.Scale = stREC.Item("Scale")                       ' [REAL    ]縮尺
                            Case "WakuWidth1" : udtRec.WakuWidth1 = stREC.Item("WakuWidth1")        ' [REAL    ]上枠の幅設定値
                            Case "WakuWidth2" : udtRec.WakuWidth2 = stREC.Item("WakuWidth2")        ' [REAL    ]下枠の幅設定値
                            Case "WakuHeight1" : udtRec.WakuHeight1 = stREC.Item("WakuHeight1")     ' [REAL    ]上枠の高さ設定値
                            Case "WakuHeight2" : udtRec.WakuHeight2 = stREC.Item("WakuHeight2")     ' [REAL    ]中枠の高さ設定値
                            Case "WakuHeight3" : udtRec.WakuHeight3 = stREC.Item("WakuHeight3")     ' [REAL    ]下枠の高さ設定値
                            Case "Item1OnOff1" : udtRec.Item1OnOff1 = stREC.Item("Item1OnOff1")     ' [INTEGER ]項目１の有無１
                            Case "Item1OnOff2" : udtRec.Item1OnOff2 = stREC.Item("Item1OnOff2")     ' [INTEGER ]項目１の有無２
                            Case "Item1OnOff3" : udtRec.Item1OnOff3 = stREC.Item("Item1OnOff3")     ' [INTEGER ]項目１の有無３
                            Case "Item1OnOff4" : udtRec.Item1OnOff4 = stREC.Item("Item1OnOff4")     ' [INTEGER ]項目１の有無４
                            Case "Item1OnOff5" : udtRec.Item1OnOff5 = stREC.Item("Item1OnOff5")     ' [INTEGER ]項目１の有無５
                            Case "Item1OnOff6" : udtRec.Item1OnOff6 = stREC.Item("Item1OnOff6")     ' [INTEGER ]項目１の有無６
                            Case "Item1OnOff7" : udtRec.Item1OnOff7 = stREC.Item("Item1OnOff7")     ' [INTEGER ]項目１の有無７
                            Case "Item1OnOff8" : udtRec.Item1OnOff8 = stREC.Item("Item1OnOff8")     ' [INTEGER ]項目１の有無８
                            Case "Item1OnOff9" : udtRec.Item1OnOff9 = stREC.Item("Item1OnOff9")     ' [INTEGER ]項目１の有無９
                            Case "Item1Order1" : udtRec.Item1Order1 = stREC.Item("Item1Order1")     ' [INTEGER ]項目１の順番１
                            Case "Item1Order2" : udtRec.Item1Order2 = stREC.Item("Item1Order2")     ' [INTEGER ]項目１の順番２
                            Case "Item1Order3" : udtRec.Item1Order3 = stREC.Item("Item1Order3")     ' [INTEGER ]項目１の順番３
                            Case "Item1Order4" : udtRec.Item1Order4 = stREC.Item("Item1Order4")     ' [INTEGER ]項目１の順番４
                            Case "Item1Order5" : udtRec.Item1Order5 = stREC.Item("Item1Order5")     ' [INTEGER ]項目１の順番５
                            Case "Item1Order6" : udtRec.Item1Order6 = stREC.Item("Item1Order6")     ' [INTEGER ]項目１の順番６
                            Case "Item1Order7" : udtRec.Item1Order7 = stREC.Item("Item1Order7")     ' [INTEGER ]項目１の順番７
                            Case "Item1Order8" : udtRec.Item1Order8 = stREC.Item("Item1Order8")     ' [INTEGER ]項目１の順番８
                            Case "Item1Order9" : udtRec.Item1Order9 = stREC.Item("Item1Order9")     ' [INTEGER ]項目１の順番９
                            Case "ItemText1" : udtRec.ItemText1 = stREC.Item("ItemText1")           ' [TEXT    ]項目テキスト１
                            Case "ItemText2" : udtRec.ItemText2 = stREC.Item("ItemText2")           ' [TEXT    ]項目テキスト２
                            Case "ItemText3" : udtRec.ItemText3 = stREC.Item("ItemText3")           ' [TEXT    ]項目テキスト３
                            Case "ItemText4" : udtRec.ItemText4 = stREC.Item("ItemText4")           ' [TEXT    ]項目テキスト４
                            Case "ItemText5" : udtRec.ItemText5 = stREC.Item("ItemText5")           ' [TEXT    ]項目テキスト５
                            Case "ItemText6" : udtRec.ItemText6 = stREC.Item("ItemText6")           ' [TEXT    ]項目テキスト６
                            Case "ItemText7" : udtRec.ItemText7 = stREC.Item("ItemText7")           ' [TEXT    ]項目テキスト７
                            Case "ItemText8" : udtRec.ItemText8 = stREC.Item("ItemText8")           ' [TEXT    ]項目テキスト８
                            Case "ItemText9" : udtRec.ItemText9 = stREC.Item("ItemText9")           ' [TEXT    ]項目テキスト９
                            Case "ItemText10" : udtRec.ItemText10 = stREC.Item("ItemText10")        ' [TEXT    ]項目テキスト１０
                            Case "ItemText11" : udtRec.ItemText11 = stREC.Item("ItemText11")        ' [TEXT    ]項目テキスト１１
                            Case "ItemText12" : udtRec.ItemText12 = stREC.Item("ItemText12")        ' [TEXT    ]項目テキスト１２
                            Case "ItemText13" : udtRec.ItemText13 = stREC.Item("ItemText13")        ' [TEXT    ]項目テキスト１３
                            Case "ItemText14" : udtRec.ItemText14 = stREC.Item("ItemText14")        ' [TEXT    ]項目テキスト１４
                            Case "DanMsize" : udtRec.DanMsize = stREC.Item("DanMsize")              ' [REAL     ]断面Ｍの文字サイズ
                            ' If an exception occurs partway through this loop, the fields already
                            ' assigned stay in udtRec even though a non-zero code is returned.
                            Case "AutoCalcSize" : udtRec.AutoCalcSize = stREC.Item("AutoCalcSize")  ' [INTEGER  ]文字の大きさ　自動計算の有無
                        End Select
                    End If
                Next intI
                ' Set after the loop, so a matching row whose columns are all null still counts as
                ' read and returns 0 with a default structure.
                bolREAD = True
            End If
            ' The reader is closed before the code is decided, which frees the shared command for
            ' the next query; the Finally block covers the paths where this line is never reached.
            stREC.Close()
            ' レコードが取得できたか？
            If bolREAD = False Then
                ' Same code as a general exception, so callers can only tell the two apart through
                ' _lastErrorMessage.
                intRet = 10000                       '   "レコードがありません"
            End If
        Catch SQLiteEx As SQLiteException
            ' SQLite failures return the library's error code as-is, and _lastErrorMessage is not
            ' written here.
            intRet = SQLiteEx.ErrorCode
        Catch ex As System.Exception
            ' Conversion failures and other non-SQLite exceptions land here with their message
            ' kept.
            _lastErrorMessage = ex.Message
            intRet = 10000           '   "レコードがありません"
        Finally
            ' Closes the reader only if it was opened and is still open, which covers exceptions
            ' thrown after ExecuteReader.
            If stREC IsNot Nothing AndAlso Not stREC.IsClosed Then stREC.Close()
        End Try
        Return intRet
    End Function

    ''' <summary>
    ''' Follows the same steps as the function above for the other layout: a Tbl-prefixed table when
    ''' bolTrans is True, no scale, order or on/off columns, and four width and two height values.
    ''' </summary>
    Private Function LoadEstZumenListSSS(iTblID As Integer, ByRef udtRec As EstZumenListSSSxStructure, bolTrans As Boolean) As Integer
        Dim intRet As Integer = 0
        Dim strSQL As String
        Dim strWhere As String
        Dim stREC As SQLiteDataReader = Nothing
        Dim strTBL As String
        Dim bolREAD As Boolean = False

        ' 初期化
        udtRec = New EstZumenListSSSxStructure

        ' TBL名設定
        If bolTrans Then strTBL = "TblEstZumenListSSS" Else strTBL = "EstZumenListSSS"

        '   SQL文の編集
        strWhere = " WHERE TblID=" & iTblID
        ' With iTblID = 7 and bolTrans = False, this builds "Select * FROM EstZumenListSSS WHERE
        ' TblID=7".
        strSQL = "Select * FROM " & strTBL & strWhere
        Try
            ' SQLの実行
            _command.CommandText = strSQL
            ' This reuses the same shared command as the other loader, so the two must be called
            ' one after another, never at once.
            stREC = _command.ExecuteReader()

            ' レコードの読込
            stREC.Read()

            ' 値の取得
            If stREC.HasRows Then
                ' As above, only the first returned row is used and null columns leave defaults in
                ' place.
                For intI As Integer = 0 To stREC.FieldCount - 1
                    If Not stREC.IsDBNull(intI) Then
                        Dim strFieldName As String = stREC.GetName(intI)
                        ' Unmatched column names, including any columns used only by the other
                        ' layout, are ignored.
                        Select Case strFieldName
                            ' Relies on implicit conversion under Option Strict Off. A failed
                            ' conversion jumps to the general Catch with the earlier fields
                            ' already filled in.
                            Case "Title" : udtRec.Title = stREC.Item("Title")                       ' [TEXT    ]タイトル
                            Case "WakuWidth1" : udtRec.WakuWidth1 = stREC.Item("WakuWidth1")        ' [REAL    ]上枠の幅設定値１
                            Case "WakuWidth2" : udtRec.WakuWidth2 = stREC.Item("WakuWidth2")        ' [REAL    ]上枠の幅設定値２
                            Case "WakuWidth3" : udtRec.WakuWidth3 = stREC.Item("WakuWidth3")        ' [REAL    ]上枠の幅設定値３
                            Case "WakuWidth4" : udtRec.WakuWidth4 = stREC.Item("WakuWidth4")        ' [REAL    ]上枠の幅設定値４
                            Case "WakuHeight1" : udtRec.WakuHeight1 = stREC.Item("WakuHeight1")     ' [REAL    ]上枠の高さ設定値１
                            Case "WakuHeight2" : udtRec.WakuHeight2 = stREC.Item("WakuHeight2")     ' [REAL    ]下枠の高さ設定値２
                            Case "ItemText1" : udtRec.ItemText1 = stREC.Item("ItemText1")           ' [TEXT    ]項目テキスト１
                            Case "ItemText2" : udtRec.ItemText2 = stREC.Item("ItemText2")           ' [TEXT    ]項目テキスト２
                            Case "ItemText3" : udtRec.ItemText3 = stREC.Item("ItemText3")           ' [TEXT    ]項目テキスト３
                            Case "ItemText4" : udtRec.ItemText4 = stREC.Item("ItemText4")           ' [TEXT    ]項目テキスト４
                            Case "ItemText5" : udtRec.ItemText5 = stREC.Item("ItemText5")           ' [TEXT    ]項目テキスト５
                            Case "ItemText6" : udtRec.ItemText6 = stREC.Item("ItemText6")           ' [TEXT    ]項目テキスト６
                            Case "ItemText7" : udtRec.ItemText7 = stREC.Item("ItemText7")           ' [TEXT    ]項目テキスト７
                            Case "ItemText8" : udtRec.ItemText8 = stREC.Item("ItemText8")           ' [TEXT    ]項目テキスト８
                            Case "ItemText9" : udtRec.ItemText9 = stREC.Item("ItemText9")           ' [TEXT    ]項目テキスト９
                            Case "ItemText10" : udtRec.ItemText10 = stREC.Item("ItemText10")        ' [TEXT    ]項目テキスト１０
                            Case "ItemText11" : udtRec.ItemText11 = stREC.Item("ItemText11")        ' [TEXT    ]項目テキスト１１
                        End Select
                    End If
                Next intI
                ' A matched row counts as read even if every column was null.
                bolREAD = True
            End If
            stREC.Close()

            ' レコードが取得できたか？
            If bolREAD = False Then
                ' Non-zero here means no row had this TblID in the chosen table.
                intRet = 10000                       '   "レコードがありません"
            End If
        Catch SQLiteEx As SQLiteException
            ' The SQLite error code is passed straight back, with no message stored.
            intRet = SQLiteEx.ErrorCode
        Catch ex As System.Exception
            _lastErrorMessage = ex.Message
            ' Gives the same code as a missing record, but unlike that case it fills
            ' _lastErrorMessage.
            intRet = 10000           '   "レコードがありません"
        Finally
            ' This is a fallback close for exception paths, and it is skipped when the reader was
            ' already closed above.
            If stREC IsNot Nothing AndAlso Not stREC.IsClosed Then stREC.Close()
        End Try
        ' Callers should check for 0 before using udtRec, since a failed call can still leave it
        ' partly filled.
        Return intRet
    End Function

End Class
End Namespace
