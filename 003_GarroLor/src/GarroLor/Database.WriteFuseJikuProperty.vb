' This code reads and writes drawing-property records in SQLite through the partial Database
' class. The loader fetches the Tag and Value rows for one property ID and tag index into a
' 1-based array. The writer inserts each property element as a FuseJikuProperty row, then passes
' that element's line, circle, text, Sunpo and SekoTag data to separate per-table writers. Both
' methods share the class's _command, _succeeded, _lastErrorMessage and AutoAccess state. Both
' return an integer code where 0 means success and 10000 is the generic failure, and any nonzero
' result clears _succeeded.
Option Strict Off
Option Explicit On

Imports SCADA_Common
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "変数定義"
#Region "内部変数"
#End Region
#End Region

    '==============================================================================
    '図面プロパティ読込(FuseJikuPropTagItem)
    '機能：タグ項目を取得する
    '引数：Id                  I所定のID
    '      tagId               Iタグのインデックス
    '      NumberItem          I内部構造体(タグ項目)
    '返値：0:OK 0以外:エラーコード
    '==============================================================================
    Private Function LoadPropTagItems(ByVal ID As Integer, ByVal tagId As Integer,
                                ByRef NumberItem As FileFormat.FuseJikuPropSekoTagxStructure) As Integer
        ' Error codes are merged into ret with Or, so several failures in one call end up as a
        ' combined bit pattern rather than as the last code seen.
        Dim ret As Integer = 0
        Dim SelectSQL As String         'SQL文
        Dim Where As String = ""        'Where句編集用
        Dim rdr As SQLiteDataReader = Nothing
        Dim Dim_tbl2 As String = "FuseJikuPropTagItem"

        Dim rowCount As Integer              'レコード数
        Dim jj As Integer
        Dim st As String

        ' Resetting to a single unused slot means the array is never Nothing when no matching rows
        ' exist and the function returns early below.
        ReDim NumberItem.Item(0)

        ' FuseJikuPropTagItemテーブルから所定のレコードを取り出す
        SelectSQL = "SELECT * FROM " & Dim_tbl2

        ' WHERE条件を設定
        Where = " WHERE PropID=" & ID    '所定のID
        Where &= " AND TagID=" & tagId   'タグのインデックス

        '全レコード数の取得(PropID毎 - FuseJikuPropTagItem)
        rowCount = GetRecordNumber(Dim_tbl2, Where)
        ' When the count query finds nothing, the function returns 0 (success) with Item holding
        ' only the empty slot 0. ret is still 0 at this point, so _succeeded is left unchanged.
        If rowCount < 1 Then
            If ret <> 0 Then _succeeded = False
            If AutoAccess Then Close()
            LoadPropTagItems = 0
            Exit Function
        End If

        '配列再設定
        NumberItem.ItemNum = rowCount
        ' The array is 1-based with slot 0 unused. For example, rowCount = 3 gives Item(0..3) with data
        ' in 1..3, and ItemNum = 3.
        ReDim NumberItem.Item(rowCount)
        ' Every slot from 1 to rowCount gets a new structure before the read loop, so the Tag and
        ' Value assignments below always write into an initialized element.
        For i As Integer = 1 To rowCount
            NumberItem.Item(i) = New FileFormat.FuseJikuPropTagItemxStructure
        Next

        ' The array size comes from the count query, while the rows come from this second query
        ' using the same WHERE. If the reader returned more rows than were counted, the write past
        ' Item(rowCount) would raise an exception and end up in the general handler as code 10000.
        SelectSQL &= Where

        ' FuseJikuPropTagItemのレコードを配列に格納
        Try

            ' SQLiteコマンド作成
            _command.CommandText = SelectSQL

            ' SQL実行
            rdr = _command.ExecuteReader

            ' rowCount is reused from here on as the 1-based write position into Item.
            rowCount = 0  'レコードの並び

            ' Rows are copied in reader order into slots 1, 2, 3 and so on until Read reports no
            ' more data.
            Do
                ' 次のデータを取り出す
                ' データがなくなった場合は、FALSEが返る
                If rdr.Read() = False Then
                    Exit Do
                End If

                'タグのインデックス読出し
                rowCount = rowCount + 1
                ' Columns are matched by name rather than by position, so only Tag and Value are
                ' copied. A NULL column is skipped, and the slot keeps its default value for that
                ' field.
                For jj = 0 To rdr.FieldCount - 1
                    If Not rdr.IsDBNull(jj) Then
                        st = rdr.GetName(jj)
                        If st = "Tag" Then
                            NumberItem.Item(rowCount).Tag = rdr("Tag")
                        ElseIf st = "Value" Then
                            NumberItem.Item(rowCount).Value = rdr("Value")
                        End If
                    End If
                Next
            Loop

            ' The reader is closed before the result check so that _command is free again; the
            ' Finally block covers the paths where an exception skips this line.
            rdr.Close()

            ' If the count query reported rows but the reader yielded none, the load is treated as
            ' a failure with code 10000.
            If rowCount = 0 Then
                ret = 10000
            End If
        Catch ex As SQLiteException
            ' The SQLite error code is merged into ret with Or; _lastErrorMessage is set only by
            ' the general handler.
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        Finally
            If rdr IsNot Nothing AndAlso Not rdr.IsClosed Then rdr.Close()
        End Try

        'エラーのときは
        If ret Then
            ' On any nonzero code, partly filled data is discarded: ItemNum becomes 0 and only the
            ' empty slot 0 remains, so a caller never sees a half-loaded list.
            NumberItem.ItemNum = 0
            ReDim NumberItem.Item(0)
            _succeeded = False
        End If

        ' The result is 0 when rows were loaded or none matched, and nonzero when an error
        ' occurred.
        LoadPropTagItems = ret
    End Function

#Region "DB書き込み処理"

    ''' <summary>
    ''' Inserts elements 1 through UBound of ZumenProp and ignores element 0. For example,
    ''' ZumenProp(0..2) writes two rows, from elements 1 and 2. The child writers receive the loop
    ''' index i, not ZumenProp(i).ID, as their key. Returns 0 on success; otherwise a SQLite error
    ''' code or a code containing 10000.
    ''' </summary>
    Public Function WriteFuseJikuProperty(ByVal ZumenProp() As FileFormat.FuseJikuPropertyxStructure) As Integer

        Dim ret As Integer = 0 '返り値
        Dim SqlStr As String = "" 'SQL文
        Dim Dim_tbl As String = "FuseJikuProperty" 'FuseJikuPropertyテーブル名
        Dim TableVersion As Integer  'テーブルバージョン

        ' When AutoAccess is set, the connection is opened here, and every return path below calls
        ' Close again before leaving.
        If AutoAccess Then Open()

        '	Sqlite初期化処理
        EnsureSchema()

        'パラメータが1つでも設定されていなかったらエラー
        If ZumenProp Is Nothing Then
            If AutoAccess Then Close()
            ' A Nothing array, or one holding only slot 0, returns 0 without inserting anything
            ' and without calling UpdateJobInfo.
            Return ret
        ElseIf UBound(ZumenProp) < 1 Then
            If AutoAccess Then Close()
            Return ret
        End If

        'テーブルバージョン
        TableVersion = 3

        '-------------------------------------------------
        '	FuseJikuPropertyテーブルへデータを書き込む

        ' SQL文を設定
        SqlStr = "INSERT INTO " & Dim_tbl & "("
        ' The column list pairs by position with the placeholder list after VALUES. Adding a
        ' column therefore needs an entry in both lists plus a matching Parameters.Add in the
        ' loop.
        SqlStr &= "ID,"
        SqlStr &= "ZumenKind,"
        SqlStr &= "Zxo,"
        SqlStr &= "Zyo,"
        SqlStr &= "Rot,"
        SqlStr &= "Ipos,"
        SqlStr &= "Ztitle,"
        SqlStr &= "TitleHeight,"
        SqlStr &= "FrameXYZ,"
        SqlStr &= "FrameNo,"
        SqlStr &= "Xs,"
        SqlStr &= "Xe,"
        SqlStr &= "Ys,"
        SqlStr &= "Ye,"
        SqlStr &= "Zs,"
        SqlStr &= "Ze,"
        SqlStr &= "ViewRCZ,"
        SqlStr &= "ViewSZ,"
        SqlStr &= "Idst,"
        SqlStr &= "Ikyori,"
        SqlStr &= "Scale1,"
        SqlStr &= "Scale2,"
        SqlStr &= "AutoCalcAki,"
        SqlStr &= "AkiL,"
        SqlStr &= "AkiD,"
        SqlStr &= "AkiR,"
        SqlStr &= "AkiU,"
        SqlStr &= "SpaceOnOffL,"
        SqlStr &= "TnameAreaL,"
        SqlStr &= "SunpoAreaL,"
        SqlStr &= "SpaceOnOffD,"
        SqlStr &= "TnameAreaD,"
        SqlStr &= "SunpoAreaD,"
        SqlStr &= "SpaceOnOffR,"
        SqlStr &= "TnameAreaR,"
        SqlStr &= "SunpoAreaR,"
        SqlStr &= "SpaceOnOffU,"
        SqlStr &= "TnameAreaU,"
        SqlStr &= "SunpoAreaU,"
        SqlStr &= "LevelOnOffFGG,"
        SqlStr &= "LevelOnOffFBB,"
        SqlStr &= "LevelOnOffGGG,"
        SqlStr &= "LevelOnOffBBB,"
        SqlStr &= "LevelOnOffFSS,"
        SqlStr &= "LevelOnOffSSS,"
        SqlStr &= "LevelFGG,"
        SqlStr &= "LevelFBB,"
        SqlStr &= "LevelGGG,"
        SqlStr &= "LevelBBB,"
        SqlStr &= "LevelFSS,"
        SqlStr &= "LevelSSS,"
        SqlStr &= "BoxROnOff,"
        SqlStr &= "TableVersion,"
        SqlStr &= "AutoPosition,"
        SqlStr &= "MinAkiL,"
        SqlStr &= "MinAkiD,"
        SqlStr &= "MinAkiR,"
        SqlStr &= "MinAkiU)"

        ' The placeholders are named, so they bind to the parameters added in the loop by name
        ' rather than by the order in which they were added.
        SqlStr &= " VALUES (  "

        SqlStr &= "@ID,"
        SqlStr &= "@ZumenKind,"
        SqlStr &= "@Zxo,"
        SqlStr &= "@Zyo,"
        SqlStr &= "@Rot,"
        SqlStr &= "@Ipos,"
        SqlStr &= "@Ztitle,"
        SqlStr &= "@TitleHeight,"
        SqlStr &= "@FrameXYZ,"
        SqlStr &= "@FrameNo,"
        SqlStr &= "@Xs,"
        SqlStr &= "@Xe,"
        SqlStr &= "@Ys,"
        SqlStr &= "@Ye,"
        SqlStr &= "@Zs,"
        SqlStr &= "@Ze,"
        SqlStr &= "@ViewRCZ,"
        SqlStr &= "@ViewSZ,"
        SqlStr &= "@Idst,"
        SqlStr &= "@Ikyori,"
        SqlStr &= "@Scale1,"
        SqlStr &= "@Scale2,"
        SqlStr &= "@AutoCalcAki,"
        SqlStr &= "@AkiL,"
        SqlStr &= "@AkiD,"
        SqlStr &= "@AkiR,"
        SqlStr &= "@AkiU,"
        SqlStr &= "@SpaceOnOffL,"
        SqlStr &= "@TnameAreaL,"
        SqlStr &= "@SunpoAreaL,"
        SqlStr &= "@SpaceOnOffD,"
        SqlStr &= "@TnameAreaD,"
        SqlStr &= "@SunpoAreaD,"
        SqlStr &= "@SpaceOnOffR,"
        SqlStr &= "@TnameAreaR,"
        SqlStr &= "@SunpoAreaR,"
        SqlStr &= "@SpaceOnOffU,"
        SqlStr &= "@TnameAreaU,"
        SqlStr &= "@SunpoAreaU,"
        SqlStr &= "@LevelOnOffFGG,"
        SqlStr &= "@LevelOnOffFBB,"
        SqlStr &= "@LevelOnOffGGG,"
        SqlStr &= "@LevelOnOffBBB,"
        SqlStr &= "@LevelOnOffFSS,"
        SqlStr &= "@LevelOnOffSSS,"
        SqlStr &= "@LevelFGG,"
        SqlStr &= "@LevelFBB,"
        SqlStr &= "@LevelGGG,"
        SqlStr &= "@LevelBBB,"
        SqlStr &= "@LevelFSS,"
        SqlStr &= "@LevelSSS,"
        SqlStr &= "@BoxROnOff,"
        SqlStr &= "@TableVersion,"
        SqlStr &= "@AutoPosition,"
        SqlStr &= "@MinAkiL,"
        SqlStr &= "@MinAkiD,"
        SqlStr &= "@MinAkiR,"
        SqlStr &= "@MinAkiU)"

        Try
            ' The loop starts at 1, matching the 1-based arrays used throughout this class; slot 0
            ' is never written.
            For i As Integer = 1 To UBound(ZumenProp)
                ' _command is shared and reused for every row, so the previous row's parameters
                ' must be removed; otherwise each name would be added a second time.
                _command.Parameters.Clear()

                ' 書き込みデータ設定
                _command.Parameters.Add("@ID", System.Data.DbType.Int32).Value = ZumenProp(i).ID
                ' Parameters may be added in any order because SQLite matches them to the @-names
                ' in SqlStr.
                _command.Parameters.Add("@ZumenKind", System.Data.DbType.Int32).Value = ZumenProp(i).ZumenKind
                _command.Parameters.Add("@AutoPosition", System.Data.DbType.Int32).Value = ZumenProp(i).AutoPosition
                _command.Parameters.Add("@Zxo", System.Data.DbType.Double).Value = ZumenProp(i).Zxo
                _command.Parameters.Add("@Zyo", System.Data.DbType.Double).Value = ZumenProp(i).Zyo
                _command.Parameters.Add("@Rot", System.Data.DbType.Double).Value = ZumenProp(i).Rot
                _command.Parameters.Add("@Ipos", System.Data.DbType.Int32).Value = ZumenProp(i).Ipos
                _command.Parameters.Add("@Ztitle", System.Data.DbType.String).Value = ZumenProp(i).Ztitle
                _command.Parameters.Add("@TitleHeight", System.Data.DbType.Double).Value = ZumenProp(i).TitleHeight
                _command.Parameters.Add("@FrameXYZ", System.Data.DbType.String).Value = ZumenProp(i).FrameXYZ
                _command.Parameters.Add("@FrameNo", System.Data.DbType.Int32).Value = ZumenProp(i).FrameNo
                _command.Parameters.Add("@Xs", System.Data.DbType.Int32).Value = ZumenProp(i).Xs
                _command.Parameters.Add("@Xe", System.Data.DbType.Int32).Value = ZumenProp(i).Xe
                _command.Parameters.Add("@Ys", System.Data.DbType.Int32).Value = ZumenProp(i).Ys
                _command.Parameters.Add("@Ye", System.Data.DbType.Int32).Value = ZumenProp(i).Ye
                _command.Parameters.Add("@Zs", System.Data.DbType.Int32).Value = ZumenProp(i).Zs
                _command.Parameters.Add("@Ze", System.Data.DbType.Int32).Value = ZumenProp(i).Ze
                _command.Parameters.Add("@ViewRCZ", System.Data.DbType.Int32).Value = ZumenProp(i).ViewRCZ
                _command.Parameters.Add("@ViewSZ", System.Data.DbType.Int32).Value = ZumenProp(i).ViewSZ
                _command.Parameters.Add("@Idst", System.Data.DbType.Double).Value = ZumenProp(i).Idst
                _command.Parameters.Add("@Ikyori", System.Data.DbType.Double).Value = ZumenProp(i).Ikyori
                _command.Parameters.Add("@Scale1", System.Data.DbType.Double).Value = ZumenProp(i).Scale1
                _command.Parameters.Add("@Scale2", System.Data.DbType.Double).Value = ZumenProp(i).Scale2
                _command.Parameters.Add("@AutoCalcAki", System.Data.DbType.Int32).Value = ZumenProp(i).AutoCalcAki
                _command.Parameters.Add("@AkiL", System.Data.DbType.Double).Value = ZumenProp(i).AkiL
                _command.Parameters.Add("@AkiD", System.Data.DbType.Double).Value = ZumenProp(i).AkiD
                _command.Parameters.Add("@AkiR", System.Data.DbType.Double).Value = ZumenProp(i).AkiR
                _command.Parameters.Add("@AkiU", System.Data.DbType.Double).Value = ZumenProp(i).AkiU
                _command.Parameters.Add("@SpaceOnOffL", System.Data.DbType.Int32).Value = ZumenProp(i).SpaceOnOffL
                _command.Parameters.Add("@TnameAreaL", System.Data.DbType.Double).Value = ZumenProp(i).TnameAreaL
                _command.Parameters.Add("@SunpoAreaL", System.Data.DbType.Double).Value = ZumenProp(i).SunpoAreaL
                _command.Parameters.Add("@SpaceOnOffD", System.Data.DbType.Int32).Value = ZumenProp(i).SpaceOnOffD
                _command.Parameters.Add("@TnameAreaD", System.Data.DbType.Double).Value = ZumenProp(i).TnameAreaD
                _command.Parameters.Add("@SunpoAreaD", System.Data.DbType.Double).Value = ZumenProp(i).SunpoAreaD
                _command.Parameters.Add("@SpaceOnOffR", System.Data.DbType.Int32).Value = ZumenProp(i).SpaceOnOffR
                _command.Parameters.Add("@TnameAreaR", System.Data.DbType.Double).Value = ZumenProp(i).TnameAreaR
                _command.Parameters.Add("@SunpoAreaR", System.Data.DbType.Double).Value = ZumenProp(i).SunpoAreaR
                _command.Parameters.Add("@SpaceOnOffU", System.Data.DbType.Int32).Value = ZumenProp(i).SpaceOnOffU
                _command.Parameters.Add("@TnameAreaU", System.Data.DbType.Double).Value = ZumenProp(i).TnameAreaU
                _command.Parameters.Add("@SunpoAreaU", System.Data.DbType.Double).Value = ZumenProp(i).SunpoAreaU
                ' The LevelOnOff flags and BoxROnOff are bound as Int16, while the other integer
                ' fields use Int32.
                _command.Parameters.Add("@LevelOnOffFGG", System.Data.DbType.Int16).Value = ZumenProp(i).LevelOnOffFGG
                _command.Parameters.Add("@LevelOnOffFBB", System.Data.DbType.Int16).Value = ZumenProp(i).LevelOnOffFBB
                _command.Parameters.Add("@LevelOnOffGGG", System.Data.DbType.Int16).Value = ZumenProp(i).LevelOnOffGGG
                _command.Parameters.Add("@LevelOnOffBBB", System.Data.DbType.Int16).Value = ZumenProp(i).LevelOnOffBBB
                _command.Parameters.Add("@LevelOnOffFSS", System.Data.DbType.Int16).Value = ZumenProp(i).LevelOnOffFSS
                _command.Parameters.Add("@LevelOnOffSSS", System.Data.DbType.Int16).Value = ZumenProp(i).LevelOnOffSSS
                _command.Parameters.Add("@LevelFGG", System.Data.DbType.Double).Value = ZumenProp(i).LevelFGG
                _command.Parameters.Add("@LevelFBB", System.Data.DbType.Double).Value = ZumenProp(i).LevelFBB
                _command.Parameters.Add("@LevelGGG", System.Data.DbType.Double).Value = ZumenProp(i).LevelGGG
                _command.Parameters.Add("@LevelBBB", System.Data.DbType.Double).Value = ZumenProp(i).LevelBBB
                _command.Parameters.Add("@LevelFSS", System.Data.DbType.Double).Value = ZumenProp(i).LevelFSS
                _command.Parameters.Add("@LevelSSS", System.Data.DbType.Double).Value = ZumenProp(i).LevelSSS
                _command.Parameters.Add("@BoxROnOff", System.Data.DbType.Int16).Value = ZumenProp(i).BoxROnOff
                _command.Parameters.Add("@MinAkiL", System.Data.DbType.Double).Value = ZumenProp(i).MinAkiL
                _command.Parameters.Add("@MinAkiD", System.Data.DbType.Double).Value = ZumenProp(i).MinAkiD
                _command.Parameters.Add("@MinAkiR", System.Data.DbType.Double).Value = ZumenProp(i).MinAkiR
                _command.Parameters.Add("@MinAkiU", System.Data.DbType.Double).Value = ZumenProp(i).MinAkiU
                ' TableVersion comes from the local value set before the SQL text, not from the
                ' element, so every inserted row records the same version.
                _command.Parameters.Add("@TableVersion", System.Data.DbType.Int16).Value = TableVersion

                ' SQLiteコマンド作成
                _command.CommandText = SqlStr

                ' SQL実行
                ret = _command.ExecuteNonQuery()
                ' ExecuteNonQuery returns the number of affected rows. A successful single-row
                ' insert gives 1, which maps to 0; a result of 0 rows maps to 10000.
                If ret > 0 Then
                    ret = 0
                Else
                    ret = 10000
                End If

                '	FuseJikuPropLineテーブルへデータを書き込む
                ret = ret Or WriteFuseJikuPropLine(i, ZumenProp(i).DrawData.LineItem)

                '	FuseJikuPropCircleテーブルへデータを書き込む
                ret = ret Or WriteFuseJikuPropCircle(i, ZumenProp(i).DrawData.CircleItem)

                '	FuseJikuPropTextテーブルへデータを書き込む
                ret = ret Or WriteFuseJikuPropText(i, ZumenProp(i).DrawData.TextItem)

                '	FuseJikuPropSunpoテーブルへデータを書き込む
                ret = ret Or WriteFuseJikuPropSunpo(i, ZumenProp(i).DrawData.SunpoItem)

                '   FuseJikuPropSekoTagテーブルへデータを書き込む
                ret = ret Or WriteFuseJikuPropSekoTag(i, ZumenProp(i).DrawData.SekoTagBlock)
                ' The child writers' results are merged with Or, so the codes combine. For
                ' example, an insert failure (10000) followed by a child code of 5 gives 10005.
                ' Any nonzero value stops the loop, and rows inserted on earlier passes are not
                ' undone here.
                If ret <> 0 Then Exit For

            Next

        Catch ex As SQLiteException
            ' Unlike the loader, this handler replaces ret with the SQLite code instead of merging
            ' it, so codes gathered earlier in the same pass are lost.
            ret = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any non-SQLite exception, including one thrown by a child writer, ends the loop with
            ' code 10000 and keeps its message in _lastErrorMessage.
            ret = 10000
        End Try

        'エラーのときは
        If ret Then _succeeded = False

        ' The connection is closed before UpdateJobInfo runs, so under AutoAccess the job update
        ' happens after this method has released the connection.
        If AutoAccess Then Close()

        'ジョブ情報を更新する
        If ret = 0 Then
            ' UpdateJobInfo is called only when every row and all of its child tables were written
            ' without error.
            UpdateJobInfo()
        End If

        ' A nonzero return means some rows may already have been inserted, up to the element where
        ' the error occurred.
        Return ret

    End Function

#End Region

End Class
End Namespace
