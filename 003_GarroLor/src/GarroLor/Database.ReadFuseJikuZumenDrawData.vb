' Reads all drawing command rows for one layer ID and drawing number from five SQLite tables, in
' this order: FuseJikuZumenLine, Circle, Text, Sunpo and SekoTag. Each row becomes a new typed
' item appended to the matching list of one FuseJikuPropDrawDataxStructure. Each table is read in
' its own Try block through the shared _command, so a failure in one table is recorded in the
' return code and the later tables are still read. After the SekoTag rows are loaded, LoadTagItems
' is called once per tag block with a running 1-based number. Any nonzero code at the end discards
' everything read and sets _succeeded to False. Option Strict Off lets the Object values from the
' reader be assigned directly to typed fields.
Option Strict Off
Option Explicit On

Imports System.Math
Imports SCLib
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    '****************************************************
    '機能      :図面コマンドテーブルから指定された図面データを取得する(フューズ軸)
    '
    '引数      :LayID      I:レイヤーID
    '         :ZumenNo    I:図面番号
    '         :DrawData      O:図面データ
    '
    '返り値    :0      :エラーなし
    '          :上記以外 :エラーコード
    '****************************************************
    Public Function ReadFuseJikuZumenDrawData(ByVal LayID As Integer, ByVal ZumenNo As Integer, ByRef DrawData As FileFormat.FuseJikuPropDrawDataxStructure) As Integer
        ' Accumulated error code: every failure is ORed in rather than assigned, so 0 at the end
        ' means every query and every LoadTagItems call succeeded.
        Dim ret As Integer
        Dim DrawtableName As String
        Dim sql As String
        Dim rs As SQLiteDataReader = Nothing

        ret = 0
        ' A fresh result is created so no data from the caller's earlier structure survives, and
        ' the Add calls below depend on its lists being ready to use.
        DrawData = New FileFormat.FuseJikuPropDrawDataxStructure

        'Lineコマンド取得処理
        '------------------------------------------------------------
        Try
            '図面コマンドテーブル名を設定
            DrawtableName = "FuseJikuZumenLine"
            ' LayID and ZumenNo are Integers, so they are concatenated as decimal digits. For
            ' LayID 3 and ZumenNo 12 the text is "Select * FROM FuseJikuZumenLine WHERE ID=3 AND
            ' ZumenNo=12". The filter uses the ID column, while the LayerID column read below is a
            ' separate field.
            sql = "Select * FROM " & DrawtableName & " WHERE ID=" & LayID & " AND ZumenNo=" & ZumenNo
            ' _command is shared by all five blocks, and each block swaps in its own text. The
            ' previous reader has to be closed before the next ExecuteReader, which the Close call
            ' and the Finally step take care of.
            _command.CommandText = sql
            rs = _command.ExecuteReader

            Do
                rs.Read()
                ' The loop leaves here when the query matched no rows, so an empty table adds
                ' nothing to the list.
                If rs.HasRows = False Then Exit Do
                ' Declared inside the loop so each row gets its own new item before it is added.
                Dim LineItem As New FileFormat.FuseJikuPropLinexStructure
                ' Columns are matched by name, not position, so column order in the table does not
                ' matter. Columns without a Case, such as ID or ZumenNo, are ignored.
                For i = 0 To rs.FieldCount - 1
                    ' A NULL column is skipped, so the item's field keeps its default value and no
                    ' conversion of DBNull is attempted.
                    If (rs.IsDBNull(i)) Then Continue For

                    ' GetName returns the name of column i, and rs.Item with that same name then
                    ' reads the value of that column.
                    Select Case rs.GetName(i)
                        Case "LayerID"
                            LineItem.LayerID = rs.Item("LayerID")
                        Case "LineNo"
                            LineItem.LineNo = rs.Item("LineNo")
                        Case "LineWidth"
                            LineItem.LineWidth = rs.Item("LineWidth")
                        Case "X1"
                            LineItem.X1 = rs.Item("X1")
                        Case "Y1"
                            LineItem.Y1 = rs.Item("Y1")
                        Case "X2"
                            LineItem.X2 = rs.Item("X2")
                        Case "Y2"
                            LineItem.Y2 = rs.Item("Y2")
                        Case "Scale"
                            LineItem.Scale = rs.Item("Scale")
                        Case "TagID"
                            LineItem.TagID = rs.Item("TagID")
                    End Select
                Next
                ' The item is added even if every column was NULL, in which case the list receives
                ' an item holding only default values.
                DrawData.LineItem.Add(LineItem)
            Loop

            'データセット用DataReader解放処理
            rs.Close()

        Catch ex As SQLiteException
            ' SQLite failures OR their error code into ret, so codes from other blocks are kept.
            ' For example, 1 from this block and 10000 from a later block give 10001.
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            ' Non-SQLite exceptions keep only the message of the most recent one in
            ' _lastErrorMessage and add the fixed code 10000.
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        Finally
            ' Closes the reader when an exception left it open mid-read, so the next block can run
            ' a new query on the same command.
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try
        '------------------------------------------------------------

        'Circleコマンド取得処理
        '------------------------------------------------------------
        Try
            '図面コマンドテーブル名を設定
            DrawtableName = "FuseJikuZumenCircle"
            sql = "Select * FROM " & DrawtableName & " WHERE ID=" & LayID & " AND ZumenNo=" & ZumenNo
            _command.CommandText = sql
            rs = _command.ExecuteReader

            Do
                rs.Read()
                If rs.HasRows = False Then Exit Do
                Dim CircleItem As New FileFormat.FuseJikuPropCirclexStructure
                For i = 0 To rs.FieldCount - 1
                    If (rs.IsDBNull(i)) Then Continue For

                    Select Case rs.GetName(i)
                        Case "LayerID"
                            CircleItem.LayerID = rs.Item("LayerID")
                        Case "LineNo"
                            CircleItem.LineNo = rs.Item("LineNo")
                        Case "LineWidth"
                            CircleItem.LineWidth = rs.Item("LineWidth")
                        Case "CircleType"
                            CircleItem.CircleType = rs.Item("CircleType")
                        Case "Cx"
                            CircleItem.Cx = rs.Item("Cx")
                        Case "Cy"
                            CircleItem.Cy = rs.Item("Cy")
                        Case "Radius"
                            CircleItem.Radius = rs.Item("Radius")
                        Case "AngleS"
                            CircleItem.AngleS = rs.Item("AngleS")
                        Case "AngleE"
                            CircleItem.AngleE = rs.Item("AngleE")
                        Case "Scale"
                            CircleItem.Scale = rs.Item("Scale")
                        Case "TagID"
                            CircleItem.TagID = rs.Item("TagID")
                    End Select
                Next
                DrawData.CircleItem.Add(CircleItem)
            Loop

            'データセット用DataReader解放処理
            rs.Close()

        Catch ex As SQLiteException
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        Finally
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try
        '------------------------------------------------------------

        'Textコマンド取得処理
        '------------------------------------------------------------
        Try
            '図面コマンドテーブル名を設定
            DrawtableName = "FuseJikuZumenText"
            sql = "Select * FROM " & DrawtableName & " WHERE ID=" & LayID & " AND ZumenNo=" & ZumenNo
            _command.CommandText = sql
            rs = _command.ExecuteReader

            Do
                rs.Read()
                If rs.HasRows = False Then Exit Do
                Dim TextItem As New FileFormat.FuseJikuPropTextxStructure
                For i = 0 To rs.FieldCount - 1
                    If (rs.IsDBNull(i)) Then Continue For

                    Select Case rs.GetName(i)
                        Case "LayerID"
                            TextItem.LayerID = rs.Item("LayerID")
                        Case "Pos"
                            TextItem.Pos = rs.Item("Pos")
                        Case "Px"
                            TextItem.Px = rs.Item("Px")
                        Case "Py"
                            TextItem.Py = rs.Item("Py")
                        Case "Deg"
                            TextItem.Deg = rs.Item("Deg")
                        Case "MojiHeight"
                            TextItem.MojiHeight = rs.Item("MojiHeight")
                        Case "Txt"
                            TextItem.Txt = rs.Item("Txt")
                        Case "Scale"
                            TextItem.Scale = rs.Item("Scale")
                        Case "TagID"
                            TextItem.TagID = rs.Item("TagID")
                    End Select
                Next
                DrawData.TextItem.Add(TextItem)
            Loop

            'データセット用DataReader解放処理
            rs.Close()

        Catch ex As SQLiteException
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        Finally
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try
        '------------------------------------------------------------

        'Sunpoコマンド取得処理
        '------------------------------------------------------------
        Try
            '図面コマンドテーブル名を設定
            DrawtableName = "FuseJikuZumenSunpo"
            sql = "Select * FROM " & DrawtableName & " WHERE ID=" & LayID & " AND ZumenNo=" & ZumenNo
            _command.CommandText = sql
            rs = _command.ExecuteReader

            Do
                rs.Read()
                If rs.HasRows = False Then Exit Do
                ' The Sunpo table has separate LineLayerID and MojiLayerID columns instead of
                ' LayerID and has no TagID case, so columns with those names would be ignored
                ' here.
                Dim SunpoItem As New FileFormat.FuseJikuPropSunpoxStructure
                For i = 0 To rs.FieldCount - 1
                    If (rs.IsDBNull(i)) Then Continue For

                    Select Case rs.GetName(i)
                        Case "LineLayerID"
                            SunpoItem.LineLayerID = rs.Item("LineLayerID")
                        Case "MojiLayerID"
                            SunpoItem.MojiLayerID = rs.Item("MojiLayerID")
                        Case "LineNo"
                            SunpoItem.LineNo = rs.Item("LineNo")
                        Case "LineWidth"
                            SunpoItem.LineWidth = rs.Item("LineWidth")
                        Case "X1"
                            SunpoItem.X1 = rs.Item("X1")
                        Case "Y1"
                            SunpoItem.Y1 = rs.Item("Y1")
                        Case "X2"
                            SunpoItem.X2 = rs.Item("X2")
                        Case "Y2"
                            SunpoItem.Y2 = rs.Item("Y2")
                        Case "AssistSflag"
                            SunpoItem.AssistSflag = rs.Item("AssistSflag")
                        Case "AssistSx"
                            SunpoItem.AssistSx = rs.Item("AssistSx")
                        Case "AssistSy"
                            SunpoItem.AssistSy = rs.Item("AssistSy")
                        Case "AssistEflag"
                            SunpoItem.AssistEflag = rs.Item("AssistEflag")
                        Case "AssistEx"
                            SunpoItem.AssistEx = rs.Item("AssistEx")
                        Case "AssistEy"
                            SunpoItem.AssistEy = rs.Item("AssistEy")
                        Case "Pos"
                            SunpoItem.Pos = rs.Item("Pos")
                        Case "Offset"
                            SunpoItem.Offset = rs.Item("Offset")
                        Case "MojiHeight"
                            SunpoItem.MojiHeight = rs.Item("MojiHeight")
                        Case "Txt"
                            SunpoItem.Txt = rs.Item("Txt")
                        Case "Scale"
                            SunpoItem.Scale = rs.Item("Scale")
                    End Select
                Next
                DrawData.SunpoItem.Add(SunpoItem)
            Loop

            'データセット用DataReader解放処理
            rs.Close()

        Catch ex As SQLiteException
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        Finally
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try
        '------------------------------------------------------------

        'SekoTagコマンド取得処理
        '------------------------------------------------------------
        Try
            '図面コマンドテーブル名を設定
            DrawtableName = "FuseJikuZumenSekoTag"
            sql = "Select * FROM " & DrawtableName & " WHERE ID=" & LayID & " AND ZumenNo=" & ZumenNo
            _command.CommandText = sql
            rs = _command.ExecuteReader

            Do
                rs.Read()
                If rs.HasRows = False Then Exit Do
                Dim SekoTagItem As New FileFormat.FuseJikuPropSekoTagxStructure
                For i = 0 To rs.FieldCount - 1
                    If (rs.IsDBNull(i)) Then Continue For

                    Select Case rs.GetName(i)
                        Case "LayerID"
                            SekoTagItem.LayerID = rs.Item("LayerID")
                        Case "Pos"
                            SekoTagItem.Pos = rs.Item("Pos")
                        Case "X"
                            SekoTagItem.X = rs.Item("X")
                        Case "Y"
                            SekoTagItem.Y = rs.Item("Y")
                        Case "VecX"
                            SekoTagItem.VecX = rs.Item("VecX")
                        Case "VecY"
                            SekoTagItem.VecY = rs.Item("VecY")
                        Case "ItemNum"
                            SekoTagItem.ItemNum = rs.Item("ItemNum")
                        Case "RecLineS"
                            SekoTagItem.RecLineS = rs.Item("RecLineS")
                        Case "RecLineE"
                            SekoTagItem.RecLineE = rs.Item("RecLineE")
                        Case "RecCircleS"
                            SekoTagItem.RecCircleS = rs.Item("RecCircleS")
                        Case "RecCircleE"
                            SekoTagItem.RecCircleE = rs.Item("RecCircleE")
                        Case "RecTextS"
                            SekoTagItem.RecTextS = rs.Item("RecTextS")
                        Case "RecTextE"
                            SekoTagItem.RecTextE = rs.Item("RecTextE")
                        Case "Scale"
                            SekoTagItem.Scale = rs.Item("Scale")
                    End Select
                Next
                ' Tag blocks are appended in reader order, and that order also fixes the item
                ' number each block receives below.
                DrawData.SekoTagBlock.Add(SekoTagItem)
            Loop

            'データセット用DataReader解放処理
            rs.Close()

            ' The counter starts at 0 and is raised before each call, so with three tag blocks the
            ' calls use 1, 2 and 3.
            Dim itemNo As Integer = 0

            ' Runs only after the tag reader has been closed; with no tag rows the loop body never
            ' runs and LoadTagItems is not called.
            For i = 0 To DrawData.SekoTagBlock.Count - 1
                itemNo += 1
                ' Called inside this Try, so an exception from LoadTagItems is caught by the
                ' handlers below. Its return value is ORed into ret the same way as the SQLite
                ' codes.
                ret = ret Or LoadTagItems(LayID, ZumenNo, itemNo, DrawData.SekoTagBlock(i))
            Next

        Catch ex As SQLiteException
            ' A failure here may come from the tag query or from a LoadTagItems call. In either
            ' case the tag blocks already added stay in the list until the final reset.
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        Finally
            If rs IsNot Nothing AndAlso Not rs.IsClosed Then rs.Close()
        End Try
        '------------------------------------------------------------

        If ret <> 0 Then
            ' Any error, even one from a single table, replaces the partly filled result with an
            ' empty one, so a nonzero return always comes with empty drawing data.
            DrawData = New FileFormat.FuseJikuPropDrawDataxStructure
            ' This method only ever sets _succeeded to False and never sets it back to True.
            _succeeded = False
        End If

        ' Returns 0 on success. Otherwise it returns the ORed codes, so separate codes can merge
        ' into one value that no longer shows which block failed.
        Return ret

    End Function

End Class
End Namespace
