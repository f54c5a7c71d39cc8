' Writes drawing dimension records, construction-tag records and their tag items into SQLite
' tables through the shared _command, and reads the LayoutFuseJiku table into a 1-based array of
' layout structures. Each writer builds one parameterized INSERT, then clears and rebinds every
' parameter for each element and executes it, numbering the rows 1, 2, 3 in the No column. The tag
' writer calls the tag-item writer right after each tag row and passes the tag's sequence number
' as TagID, so the two share _command and its CommandText. The reader counts the rows, sizes the
' array, fills fields by column name, then loads each layout's drawings through LoadZumenFuseJiku.
' All four methods return 0 on success, the SQLite error code on SQLiteException, or 10000 on any
' other exception, and the reader also returns 10000 when no row is read.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite

Namespace GarroLor

    Partial Public Class Database
        '自動オープン処理を行うかのプロパティ（戻り値あり）

        '---------------------------------------------------------------------
        '　機能： ファイル経始(FuseJiku)情報を書き込む
        '   引数:   ID              一連の単位ID
        '           ZumenNo         図面番号
        '           SunpoItems     寸法情報の配列
        '　戻り： 0=正常終了  0以外=エラーコード
        '---------------------------------------------------------------------
        Public Function WriteFuseJikuZumenSunpo(
                ByVal ID As Integer,
                ByVal ZumenNo As Integer,
                ByVal SunpoItems As List(Of FileFormat.FuseJikuPropSunpoxStructure)) As Integer

            ' Holds the value returned to the caller; a positive affected-row count from
            ' ExecuteNonQuery is folded back to 0, so a non-zero result comes only from the Catch
            ' blocks.
            Dim errcode As Integer = 0
            Dim sqlstr As String                    'SQL文
            ' Becomes the No column: 1 for the first element, 2 for the second, and so on,
            ' restarting at 1 on every call.
            Dim seqno As Integer                    '連番

            '寸法情報があるかチェック
            If SunpoItems Is Nothing OrElse SunpoItems.Count < 1 Then Return 0

            'テーブルにデータを書き込む
            sqlstr = "INSERT INTO FuseJikuZumenSunpo("
            ' The column list and the @-named VALUES list below must match in order and count (22
            ' each), and every name must also be bound in the loop, so adding a column means
            ' changing all three places.
            sqlstr = sqlstr & "ID,"
            sqlstr = sqlstr & "ZumenNo,"
            sqlstr = sqlstr & "No,"
            sqlstr = sqlstr & "LineLayerID,"
            sqlstr = sqlstr & "MojiLayerID,"
            sqlstr = sqlstr & "LineNo,"
            sqlstr = sqlstr & "LineWidth,"
            sqlstr = sqlstr & "X1,"
            sqlstr = sqlstr & "Y1,"
            sqlstr = sqlstr & "X2,"
            sqlstr = sqlstr & "Y2,"
            sqlstr = sqlstr & "AssistSflag,"
            sqlstr = sqlstr & "AssistSx,"
            sqlstr = sqlstr & "AssistSy,"
            sqlstr = sqlstr & "AssistEflag,"
            sqlstr = sqlstr & "AssistEx,"
            sqlstr = sqlstr & "AssistEy,"
            sqlstr = sqlstr & "Pos,"
            sqlstr = sqlstr & "Offset,"
            sqlstr = sqlstr & "MojiHeight,"
            sqlstr = sqlstr & "Txt,"
            sqlstr = sqlstr & "Scale)"
            sqlstr = sqlstr & " VALUES (  "
            sqlstr = sqlstr & "@ID,"
            sqlstr = sqlstr & "@ZumenNo,"
            sqlstr = sqlstr & "@No,"
            sqlstr = sqlstr & "@LineLayerID,"
            sqlstr = sqlstr & "@MojiLayerID,"
            sqlstr = sqlstr & "@LineNo,"
            sqlstr = sqlstr & "@LineWidth,"
            sqlstr = sqlstr & "@X1,"
            sqlstr = sqlstr & "@Y1,"
            sqlstr = sqlstr & "@X2,"
            sqlstr = sqlstr & "@Y2,"
            sqlstr = sqlstr & "@AssistSflag,"
            sqlstr = sqlstr & "@AssistSx,"
            sqlstr = sqlstr & "@AssistSy,"
            sqlstr = sqlstr & "@AssistEflag,"
            sqlstr = sqlstr & "@AssistEx,"
            sqlstr = sqlstr & "@AssistEy,"
            sqlstr = sqlstr & "@Pos,"
            sqlstr = sqlstr & "@Offset,"
            sqlstr = sqlstr & "@MojiHeight,"
            sqlstr = sqlstr & "@Txt,"
            sqlstr = sqlstr & "@Scale)"
            Try
                seqno = 0
                For Each SunpoItem As FileFormat.FuseJikuPropSunpoxStructure In SunpoItems
                    seqno += 1
                    '書き込み
                    _command.Parameters.Clear()
                    ' All 22 parameters are rebuilt after Clear on each pass, so no value from the
                    ' previous element or from another method's use of _command carries over;
                    ' SQLite binds by name, so the Add order need not follow the column order.
                    _command.Parameters.Add("@ID", DbType.Int32).Value = ID
                    _command.Parameters.Add("@ZumenNo", DbType.Int32).Value = ZumenNo
                    _command.Parameters.Add("@No", DbType.Int32).Value = seqno
                    _command.Parameters.Add("@LineLayerID", DbType.Int32).Value = SunpoItem.LineLayerID
                    _command.Parameters.Add("@MojiLayerID", DbType.Int32).Value = SunpoItem.MojiLayerID
                    _command.Parameters.Add("@LineNo", DbType.Int32).Value = SunpoItem.LineNo
                    _command.Parameters.Add("@LineWidth", DbType.Int32).Value = SunpoItem.LineWidth
                    ' The DbType given here decides how each value is bound: coordinates, offsets
                    ' and heights as Double, IDs, flags, Pos and Scale as Int32, so a change to a
                    ' structure field's type needs the matching change here.
                    _command.Parameters.Add("@X1", DbType.Double).Value = SunpoItem.X1
                    _command.Parameters.Add("@Y1", DbType.Double).Value = SunpoItem.Y1
                    _command.Parameters.Add("@X2", DbType.Double).Value = SunpoItem.X2
                    _command.Parameters.Add("@Y2", DbType.Double).Value = SunpoItem.Y2
                    _command.Parameters.Add("@AssistSflag", DbType.Int32).Value = SunpoItem.AssistSflag
                    _command.Parameters.Add("@AssistSx", DbType.Double).Value = SunpoItem.AssistSx
                    _command.Parameters.Add("@AssistSy", DbType.Double).Value = SunpoItem.AssistSy
                    _command.Parameters.Add("@AssistEflag", DbType.Int32).Value = SunpoItem.AssistEflag
                    _command.Parameters.Add("@AssistEx", DbType.Double).Value = SunpoItem.AssistEx
                    _command.Parameters.Add("@AssistEy", DbType.Double).Value = SunpoItem.AssistEy
                    _command.Parameters.Add("@Pos", DbType.Int32).Value = SunpoItem.Pos
                    _command.Parameters.Add("@Offset", DbType.Double).Value = SunpoItem.Offset
                    _command.Parameters.Add("@MojiHeight", DbType.Double).Value = SunpoItem.MojiHeight
                    _command.Parameters.Add("@Txt", DbType.String).Value = SunpoItem.Txt
                    _command.Parameters.Add("@Scale", DbType.Int32).Value = SunpoItem.Scale
                    ' CommandText is set again on each pass, so the statement run is always this
                    ' INSERT even if another method changed the shared _command in between.
                    _command.CommandText = sqlstr
                    errcode = _command.ExecuteNonQuery()
                    ' For one INSERT, ExecuteNonQuery returns 1 (rows inserted); mapping it to 0
                    ' keeps it from being read as an error code.
                    If errcode > 0 Then errcode = 0
                Next
            Catch SQLITEERR As SQLiteException      'SQLITE感知エラー
                ' A failed insert throws and ends the loop; rows already inserted for earlier
                ' elements are not removed by this method, and the SQLite code is returned as it
                ' is.
                errcode = SQLITEERR.ErrorCode       'エラーコードを返す
            Catch ex As Exception
                ' Any other failure is reported as the fixed code 10000, with its message kept in
                ' _lastErrorMessage for the caller to read.
                _lastErrorMessage = ex.Message      'エラーメッセージを記録
                errcode = 10000                     '例外エラーコードを返す
            End Try

            ' 0 when every element was inserted or when the list was Nothing or empty.
            Return errcode
        End Function


        '---------------------------------------------------------------------
        '　機能： ファイル経始(FuseJiku)情報を書き込む
        '   引数:   ID              一連の単位ID
        '           ZumenNo         図面番号
        '           SekoTagBlocks     施工タグ情報の配列
        '　戻り： 0=正常終了  0以外=エラーコード
        '---------------------------------------------------------------------
        Public Function WriteFuseJikuZumenSekoTag(
                ByVal ID As Integer,
                ByVal ZumenNo As Integer,
                ByVal SekoTagBlocks As List(Of FileFormat.FuseJikuPropSekoTagxStructure)) As Integer

            ' Also receives the tag-item writer's result, so an item failure is what this method
            ' returns.
            Dim errcode As Integer = 0
            Dim sqlstr As String                    'SQL文
            Dim seqno As Integer                    '連番

            '施工タグ情報があるかチェック
            If SekoTagBlocks Is Nothing OrElse SekoTagBlocks.Count < 1 Then Return 0

            'テーブルにデータを書き込む
            sqlstr = "INSERT INTO FuseJikuZumenSekoTag("
            ' 17 columns here and 17 @-names in VALUES; both lists and the parameter block must
            ' stay in step.
            sqlstr = sqlstr & "ID,"
            sqlstr = sqlstr & "ZumenNo,"
            sqlstr = sqlstr & "No,"
            sqlstr = sqlstr & "LayerID,"
            sqlstr = sqlstr & "Pos,"
            sqlstr = sqlstr & "X,"
            sqlstr = sqlstr & "Y,"
            sqlstr = sqlstr & "VecX,"
            sqlstr = sqlstr & "VecY,"
            sqlstr = sqlstr & "ItemNum,"
            sqlstr = sqlstr & "RecLineS,"
            sqlstr = sqlstr & "RecLineE,"
            sqlstr = sqlstr & "RecCircleS,"
            sqlstr = sqlstr & "RecCircleE,"
            sqlstr = sqlstr & "RecTextS,"
            sqlstr = sqlstr & "RecTextE,"
            sqlstr = sqlstr & "Scale)"
            sqlstr = sqlstr & " VALUES (  "
            sqlstr = sqlstr & "@ID,"
            sqlstr = sqlstr & "@ZumenNo,"
            sqlstr = sqlstr & "@No,"
            sqlstr = sqlstr & "@LayerID,"
            sqlstr = sqlstr & "@Pos,"
            sqlstr = sqlstr & "@X,"
            sqlstr = sqlstr & "@Y,"
            sqlstr = sqlstr & "@VecX,"
            sqlstr = sqlstr & "@VecY,"
            sqlstr = sqlstr & "@ItemNum,"
            sqlstr = sqlstr & "@RecLineS,"
            sqlstr = sqlstr & "@RecLineE,"
            sqlstr = sqlstr & "@RecCircleS,"
            sqlstr = sqlstr & "@RecCircleE,"
            sqlstr = sqlstr & "@RecTextS,"
            sqlstr = sqlstr & "@RecTextE,"
            sqlstr = sqlstr & "@Scale)"
            Try
                ' seqno is both this tag row's No and the TagID handed to the item writer, which
                ' ties each item row to its tag: the third tag in the list gets No = 3 and its
                ' items get TagID = 3.
                seqno = 0
                For Each SekoTagBlock As FileFormat.FuseJikuPropSekoTagxStructure In SekoTagBlocks
                    seqno += 1
                    '書き込み
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@ID", DbType.Int32).Value = ID
                    _command.Parameters.Add("@ZumenNo", DbType.Int32).Value = ZumenNo
                    _command.Parameters.Add("@No", DbType.Int32).Value = seqno
                    _command.Parameters.Add("@LayerID", DbType.Int32).Value = SekoTagBlock.LayerID
                    _command.Parameters.Add("@Pos", DbType.Int32).Value = SekoTagBlock.Pos
                    _command.Parameters.Add("@X", DbType.Double).Value = SekoTagBlock.X
                    _command.Parameters.Add("@Y", DbType.Double).Value = SekoTagBlock.Y
                    _command.Parameters.Add("@VecX", DbType.Double).Value = SekoTagBlock.VecX
                    _command.Parameters.Add("@VecY", DbType.Double).Value = SekoTagBlock.VecY
                    _command.Parameters.Add("@ItemNum", DbType.Int32).Value = SekoTagBlock.ItemNum
                    _command.Parameters.Add("@RecLineS", DbType.Int32).Value = SekoTagBlock.RecLineS
                    _command.Parameters.Add("@RecLineE", DbType.Int32).Value = SekoTagBlock.RecLineE
                    _command.Parameters.Add("@RecCircleS", DbType.Int32).Value = SekoTagBlock.RecCircleS
                    _command.Parameters.Add("@RecCircleE", DbType.Int32).Value = SekoTagBlock.RecCircleE
                    _command.Parameters.Add("@RecTextS", DbType.Int32).Value = SekoTagBlock.RecTextS
                    _command.Parameters.Add("@RecTextE", DbType.Int32).Value = SekoTagBlock.RecTextE
                    _command.Parameters.Add("@Scale", DbType.Int32).Value = SekoTagBlock.Scale
                    ' Required on every pass: the item writer called below clears the parameters
                    ' and replaces CommandText on the shared _command, so without this reset the
                    ' second tag would run the item INSERT.
                    _command.CommandText = sqlstr
                    errcode = _command.ExecuteNonQuery()
                    ' This result is overwritten at once by the item writer's code below, so only
                    ' the item result decides whether the loop goes on.
                    If errcode > 0 Then errcode = 0
                    'タグアイテム情報を書き込む
                    errcode = WriteFuseJikuPropSekoTagItem(ID, ZumenNo, seqno, SekoTagBlock.Item)
                    ' The item writer catches its own exceptions and returns a code, so this
                    ' check, not the Catch below, stops the loop after an item failure; tags and
                    ' items written before it stay in place.
                    If errcode <> 0 Then Exit For
                Next
            Catch SQLITEERR As SQLiteException      'SQLITE感知エラー
                ' A tag insert that throws ends the loop here, and the SQLite code is returned.
                errcode = SQLITEERR.ErrorCode       'エラーコードを返す
            Catch ex As Exception
                _lastErrorMessage = ex.Message      'エラーメッセージを記録
                errcode = 10000                     '例外エラーコードを返す
            End Try

            Return errcode
        End Function

        '------------------------------------------------------------------------
        '　機能： 施工　図面　施工タグアイテムテーブルに値を書き込む
        '   引数:   ID              一連の単位ID
        '           ZumenNo         図面番号
        '           TagID           施工タグID
        '           TagItems        施工タグアイテムデータ
        '　戻り： 0=正常終了  0以外=エラーコード
        '------------------------------------------------------------------------
        Public Function WriteFuseJikuPropSekoTagItem(
                ID As Integer,
                ZumenNo As Integer,
                TagID As Integer,
                TagItems() As FileFormat.FuseJikuPropTagItemxStructure) As Integer

            Dim errcode As Integer = 0
            Dim seqno As Integer                    '連番
            Dim i As Integer                        '処理カウント
            Dim sqlstr As String                    'SQL文

            If TagItems Is Nothing Then Return 0
            ' TagItems is treated as 1-based: index 0 is never written, so an array whose upper
            ' bound is 0 holds no items and returns 0 without touching the database.
            If UBound(TagItems) < 1 Then Return 0

            'テーブルにアイテムデータを書き込む
            sqlstr = "INSERT INTO FuseJikuZumenTagItem("
            sqlstr = sqlstr & "ID,"
            sqlstr = sqlstr & "ZumenNo,"
            sqlstr = sqlstr & "TagID,"
            sqlstr = sqlstr & "No,"
            sqlstr = sqlstr & "Tag,"
            sqlstr = sqlstr & "Value)"
            sqlstr = sqlstr & " VALUES (  "
            sqlstr = sqlstr & "@ID,"
            sqlstr = sqlstr & "@ZumenNo,"
            sqlstr = sqlstr & "@TagID,"
            sqlstr = sqlstr & "@No,"
            sqlstr = sqlstr & "@Tag,"
            sqlstr = sqlstr & "@Value)"
            Try
                seqno = 0               '連番をクリア
                ' Walks indices 1 to UBound; with UBound 3 it inserts items 1, 2 and 3 with No 1,
                ' 2 and 3, so seqno always equals i.
                For i = 1 To UBound(TagItems)
                    seqno += 1
                    _command.Parameters.Clear()
                    _command.Parameters.Add("@ID", DbType.Int32).Value = ID
                    _command.Parameters.Add("@ZumenNo", DbType.Int32).Value = ZumenNo
                    _command.Parameters.Add("@TagID", DbType.Int32).Value = TagID
                    _command.Parameters.Add("@No", DbType.Int32).Value = seqno
                    _command.Parameters.Add("@Tag", DbType.String).Value = TagItems(i).Tag
                    _command.Parameters.Add("@Value", DbType.String).Value = TagItems(i).Value
                    ' Set on each pass like the other writers, since the caller's loop uses the
                    ' same _command between calls.
                    _command.CommandText = sqlstr
                    errcode = _command.ExecuteNonQuery() '値を書き込む
                    ' One row per INSERT gives 1, which is mapped to 0 so the caller's check at
                    ' Exit For sees success.
                    If errcode > 0 Then errcode = 0
                Next i
            Catch SQLITEERR As SQLiteException  'SQLiteエラー
                ' Exceptions end the loop and come back as a code, so the calling tag loop sees a
                ' value rather than an exception.
                errcode = SQLITEERR.ErrorCode   'エラーコードを返す
            Catch ex As Exception
                _lastErrorMessage = ex.Message  'エラーメッセージを記録
                errcode = 10000                 '例外エラーコードを返す
            End Try

            Return errcode

        End Function
        '-------------------------------------------------------------------------------
        '　機能：レイアウト　ファイル経始テーブルを読み込む
        '　引数：LayoutFuseJikudata     読み込み先
        '　戻値: 0=正常　以外=エラーコード
        '-------------------------------------------------------------------------------
        Public Function ReadLayoutFuseJiku(
               ByRef LayoutFuseJikudata() As FileFormat.LayoutFuseJikuxStructure) As Integer

            Dim errcode As Integer = 0
            Dim sqlstr As String            'SQL命令文
            Dim dr As SQLiteDataReader = Nothing      'データリーダー
            Dim i, maxline As Integer
            Dim fieldName As String         'フィールド名
            Dim zcount As Integer
            ' layoutID keeps each row's ID at the same 1-based index as LayoutFuseJikudata, so the
            ' drawing loads after the reader closes can find each layout's key.
            Dim layoutID() As Integer

            ' On an empty table the caller gets a one-element array (index 0 only), so UBound is 0
            ' rather than an unset array.
            ReDim LayoutFuseJikudata(0)

            ' With AutoAccess set, the method opens the connection itself and closes it on both
            ' exit paths below, including the empty-table return.
            If AutoAccess = True Then
                Open()
            End If

            Dim datacount As Integer
            ' The row count sizes the arrays before reading: entry i, from 1 up, receives the i-th
            ' row read, and index 0 stays unused.
            datacount = GetRecordNumber("LayoutFuseJiku", "")  'レコード数取得
            If datacount < 1 Then
                If AutoAccess = True Then
                    Close()
                End If
                Return 0
            End If

            ReDim LayoutFuseJikudata(datacount)
            ReDim layoutID(datacount)
            For i = 1 To datacount
                ' Each entry is created fresh, so a column skipped by the IsDBNull test keeps the
                ' structure's initial value.
                LayoutFuseJikudata(i) = New FileFormat.LayoutFuseJikuxStructure
            Next i

            sqlstr = "Select * FROM LayoutFuseJiku"
            Try
                _command.CommandText = sqlstr
                dr = _command.ExecuteReader()

                ' maxline is the index of the row being filled and, after the loop, one past the
                ' last row read.
                maxline = 1
                Do While True
                    dr.Read()
                    If Not dr.HasRows Then Exit Do
                    'フィールドに値をセットする
                    For i = 0 To dr.FieldCount - 1
                        ' Fields are matched by column name, so the column order in the table does
                        ' not matter and columns not listed in the Select Case are ignored.
                        If Not dr.IsDBNull(i) Then
                            zcount = 0
                            fieldName = dr.GetName(i)
                            Select Case fieldName
                                Case "ID"
                                    ' The reader returns Object; with Option Strict Off, VB
                                    ' converts it implicitly to the type of the receiving field.
                                    layoutID(maxline) = dr("ID")
                                Case "LayoutName"
                                    LayoutFuseJikudata(maxline).LayoutName = dr("LayoutName")
                                Case "PaperSizeType"
                                    LayoutFuseJikudata(maxline).PaperSizeType = dr("PaperSizeType")
                                Case "PaperLandscape"
                                    LayoutFuseJikudata(maxline).PaperLandscape = dr("PaperLandscape")
                                Case "PaperSizeW"
                                    LayoutFuseJikudata(maxline).PaperSizeW = dr("PaperSizeW")
                                Case "PaperSizeH"
                                    LayoutFuseJikudata(maxline).PaperSizeH = dr("PaperSizeH")
                                Case "ZumenCount"
                                    zcount = dr("ZumenCount")
                                    ' ZumenCount sizes the drawing array as zcount + 1 elements,
                                    ' indices 0 to zcount, for 1-based use: a count of 3 gives
                                    ' UBound 3.
                                    LayoutFuseJikudata(maxline).ZumenFuseJiku = New FileFormat.LayoutFuseJikuxStructure.ZumenFuseJikuxStructure(zcount) {}
                                Case "TableVersion"
                                    LayoutFuseJikudata(maxline).TableVersion = dr("TableVersion")
                            End Select
                        End If
                    Next i
                    maxline += 1
                Loop
                ' maxline still at 1 means no row was read although the count was at least 1,
                ' which is reported as 10000.
                If maxline < 2 Then
                    errcode = 10000 '値が取り出せなかった場合
                End If
                ' Closed here so the reader is not held open during the per-layout drawing loads
                ' below.
                dr.Close()

                For i = 1 To maxline - 1
                    ' Only layouts with a ZumenCount of at least 1 have UBound above 0 and get
                    ' their drawings loaded, keyed by the ID saved in layoutID.
                    If UBound(LayoutFuseJikudata(i).ZumenFuseJiku) > 0 Then
                        ' errcode takes the result of each layout's load in turn, and the loop
                        ' stops at the first layout that fails.
                        errcode = LoadZumenFuseJiku(layoutID(i), LayoutFuseJikudata(i).ZumenFuseJiku)
                        If errcode <> 0 Then Exit For
                    End If
                Next i

            Catch SQLITEERR As SQLiteException      'SQLITE感知エラー
                errcode = SQLITEERR.ErrorCode       'エラーコードを返す
            Catch ex As Exception
                _lastErrorMessage = ex.Message      'エラーメッセージを記録
                errcode = 10000                     '例外エラーコードを返す
            Finally
                ' Closes the reader on exits through the Catch blocks, where it may still be open.
                If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            End Try
            'エラーチェック
            If errcode <> 0 Then
                ' This method only clears _succeeded and never sets it to True, so the flag keeps
                ' a failure from this or an earlier call.
                _succeeded = False
            End If

            If AutoAccess = True Then
                ' Closed after the error check so the connection is released on success and on
                ' failure alike.
                Close()
            End If

            ' 0 on success, including the empty-table case returned earlier.
            Return errcode

        End Function


    End Class

End Namespace
