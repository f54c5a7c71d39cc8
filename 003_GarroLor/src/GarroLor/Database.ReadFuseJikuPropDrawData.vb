' Loads the drawing data for one property record from SQLite. Line, circle, text, dimension and
' construction tag block rows are read from five tables filtered by PropID, and each row is
' appended to the matching list of a new FuseJikuPropDrawDataxStructure. Each table is read in its
' own Try block through the shared _command, so a failing query does not stop the others, and
' every error is merged into one return code. After the tag blocks are read, LoadPropTagItems
' fills each block's tag items. Option Strict Off lets the untyped reader values be assigned to
' the typed fields without explicit conversion.
Option Strict Off
Option Explicit On
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    '-----------------------------------------------------------------------
    '　機能:伏軸プロパティの描画データを読み込む
    '　引数:PropID       I   伏軸プロパティレコードID
    '      :DrawData     O   描画データ
    '　戻値:0:正常、1以上:エラー
    '-----------------------------------------------------------------------
    Public Function ReadFuseJikuPropDrawData(PropID As Integer, ByRef DrawData As FileFormat.FuseJikuPropDrawDataxStructure) As Integer

        ' Accumulated error code; it stays 0 only if no section raises an exception and every
        ' LoadPropTagItems call returns 0.
        Dim ret As Integer = 0

        ' Starts from a new instance so nothing from the value the caller passed in survives into
        ' the result.
        DrawData = New FileFormat.FuseJikuPropDrawDataxStructure

        '伏軸配置直線情報
        Try

            Dim TableName = "FuseJikuPropLine"
            ' Rows are selected by PropID alone; when no row matches, the first Read returns False
            ' and LineItem gains no entries.
            Dim sql As String = "Select * FROM " & TableName & " WHERE PropID=" & PropID
            ' _command is shared by all five sections, so each section overwrites CommandText
            ' before it executes.
            _command.CommandText = sql

            Using dtrView As SQLiteDataReader = _command.ExecuteReader

            Do

                ' Read returns False once the rows are used up, and this is the only way out of
                ' the loop.
                If Not dtrView.Read() Then
                    Exit Do
                End If

                Dim Item As New FileFormat.FuseJikuPropLinexStructure

                ' Columns are matched by name rather than by position, so unmapped columns such as
                ' PropID are ignored and column order in the table does not matter.
                For i = 0 To dtrView.FieldCount - 1

                    ' A NULL column is skipped, which leaves that field at the value it got from
                    ' New.
                    If Not dtrView.IsDBNull(i) Then
                        Select Case dtrView.GetName(i)
                            Case "LayerID"
                                ' The reader returns Object, and with Option Strict Off the
                                ' assignment converts it implicitly; a value that cannot be
                                ' converted throws, and the generic Catch below handles it.
                                Item.LayerID = dtrView("LayerID")
                            Case "LineNo"
                                Item.LineNo = dtrView("LineNo")
                            Case "LineWidth"
                                Item.LineWidth = dtrView("LineWidth")
                            Case "X1"
                                Item.X1 = dtrView("X1")
                            Case "Y1"
                                Item.Y1 = dtrView("Y1")
                            Case "X2"
                                Item.X2 = dtrView("X2")
                            Case "Y2"
                                Item.Y2 = dtrView("Y2")
                            Case "Scale"
                                Item.Scale = dtrView("Scale")
                            Case "TagID"
                                Item.TagID = dtrView("TagID")
                        End Select
                    End If
                Next

                ' Each row becomes one list entry, in the order the reader returns the rows.
                DrawData.LineItem.Add(Item)

            Loop

            ' The reader is closed explicitly inside Using; if an exception skips this line, the
            ' Using block still disposes it.
            dtrView.Close()
            End Using

        Catch ex As SQLiteException
            ' An SQLite failure merges its ErrorCode by bitwise Or without recording a message;
            ' for example, codes 1 and 2 from two sections merge into 3, so different causes can
            ' end up with the same value.
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ' Any other exception records its message and sets the 10000 flag; a SQLite code of 1
            ' plus this flag gives 10001. Only the last such message is kept, because each later
            ' one overwrites _lastErrorMessage.
            ret = ret Or 10000
        End Try

        '伏軸配置円情報
        Try

            ' Same pattern as the line section, here filling CircleItem; it runs even if the line
            ' section failed.
            Dim TableName = "FuseJikuPropCircle"
            Dim sql As String = "Select * FROM " & TableName & " WHERE PropID=" & PropID
            _command.CommandText = sql

            Using dtrView As SQLiteDataReader = _command.ExecuteReader

            Do

                If Not dtrView.Read() Then
                    Exit Do
                End If

                Dim Item As New FileFormat.FuseJikuPropCirclexStructure

                For i = 0 To dtrView.FieldCount - 1

                    If Not dtrView.IsDBNull(i) Then
                        Select Case dtrView.GetName(i)
                            Case "LayerID"
                                Item.LayerID = dtrView("LayerID")
                            Case "LineNo"
                                Item.LineNo = dtrView("LineNo")
                            Case "LineWidth"
                                Item.LineWidth = dtrView("LineWidth")
                            Case "CircleType"
                                Item.CircleType = dtrView("CircleType")
                            Case "Cx"
                                Item.Cx = dtrView("Cx")
                            Case "Cy"
                                Item.Cy = dtrView("Cy")
                            Case "Radius"
                                Item.Radius = dtrView("Radius")
                            Case "AngleS"
                                Item.AngleS = dtrView("AngleS")
                            Case "AngleE"
                                Item.AngleE = dtrView("AngleE")
                            Case "Scale"
                                Item.Scale = dtrView("Scale")
                            Case "TagID"
                                Item.TagID = dtrView("TagID")
                        End Select
                    End If
                Next

                DrawData.CircleItem.Add(Item)

            Loop

            dtrView.Close()
            End Using

        Catch ex As SQLiteException
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        End Try

        '伏軸配置文字列情報
        Try

            ' Text rows fill TextItem with position, angle, height and string values, using the
            ' same name matching and NULL skipping as above.
            Dim TableName = "FuseJikuPropText"
            Dim sql As String = "Select * FROM " & TableName & " WHERE PropID=" & PropID
            _command.CommandText = sql

            Using dtrView As SQLiteDataReader = _command.ExecuteReader

            Do

                If Not dtrView.Read() Then
                    Exit Do
                End If

                Dim Item As New FileFormat.FuseJikuPropTextxStructure

                For i = 0 To dtrView.FieldCount - 1

                    If Not dtrView.IsDBNull(i) Then
                        Select Case dtrView.GetName(i)
                            Case "LayerID"
                                Item.LayerID = dtrView("LayerID")
                            Case "Pos"
                                Item.Pos = dtrView("Pos")
                            Case "Px"
                                Item.Px = dtrView("Px")
                            Case "Py"
                                Item.Py = dtrView("Py")
                            Case "Deg"
                                Item.Deg = dtrView("Deg")
                            Case "MojiHeight"
                                Item.MojiHeight = dtrView("MojiHeight")
                            Case "Txt"
                                Item.Txt = dtrView("Txt")
                            Case "Scale"
                                Item.Scale = dtrView("Scale")
                            Case "TagID"
                                Item.TagID = dtrView("TagID")
                        End Select
                    End If
                Next

                DrawData.TextItem.Add(Item)

            Loop

            dtrView.Close()
            End Using

        Catch ex As SQLiteException
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        End Try

        '伏軸配置寸法情報
        Try

            Dim TableName = "FuseJikuPropSunpo"
            Dim sql As String = "Select * FROM " & TableName & " WHERE PropID=" & PropID
            _command.CommandText = sql

            Using dtrView As SQLiteDataReader = _command.ExecuteReader

            Do

                If Not dtrView.Read() Then
                    Exit Do
                End If

                ' Dimension rows map two layer IDs, LineLayerID and MojiLayerID, and unlike the
                ' line, circle and text sections they have no TagID mapping.
                Dim Item As New FileFormat.FuseJikuPropSunpoxStructure

                For i = 0 To dtrView.FieldCount - 1

                    If Not dtrView.IsDBNull(i) Then
                        Select Case dtrView.GetName(i)
                            Case "LineLayerID"
                                Item.LineLayerID = dtrView("LineLayerID")
                            Case "MojiLayerID"
                                Item.MojiLayerID = dtrView("MojiLayerID")
                            Case "LineNo"
                                Item.LineNo = dtrView("LineNo")
                            Case "LineWidth"
                                Item.LineWidth = dtrView("LineWidth")
                            Case "X1"
                                Item.X1 = dtrView("X1")
                            Case "Y1"
                                Item.Y1 = dtrView("Y1")
                            Case "X2"
                                Item.X2 = dtrView("X2")
                            Case "Y2"
                                Item.Y2 = dtrView("Y2")
                            Case "AssistSflag"
                                Item.AssistSflag = dtrView("AssistSflag")
                            Case "AssistSx"
                                Item.AssistSx = dtrView("AssistSx")
                            Case "AssistSy"
                                Item.AssistSy = dtrView("AssistSy")
                            Case "AssistEflag"
                                Item.AssistEflag = dtrView("AssistEflag")
                            Case "AssistEx"
                                Item.AssistEx = dtrView("AssistEx")
                            Case "AssistEy"
                                Item.AssistEy = dtrView("AssistEy")
                            Case "Pos"
                                Item.Pos = dtrView("Pos")
                            Case "Offset"
                                Item.Offset = dtrView("Offset")
                            Case "MojiHeight"
                                Item.MojiHeight = dtrView("MojiHeight")
                            Case "Txt"
                                Item.Txt = dtrView("Txt")
                            Case "Scale"
                                Item.Scale = dtrView("Scale")
                        End Select
                    End If
                Next

                DrawData.SunpoItem.Add(Item)

            Loop

            dtrView.Close()
            End Using

        Catch ex As SQLiteException
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        End Try

        '施工タグブロック
        Try

            Dim TableName = "FuseJikuPropSekoTag"
            Dim sql As String = "Select * FROM " & TableName & " WHERE PropID=" & PropID
            _command.CommandText = sql

            Using dtrView As SQLiteDataReader = _command.ExecuteReader

            ' TagNo numbers the blocks for LoadPropTagItems and is reset to 0 just before that
            ' loop.
            Dim TagNo As Integer

            Do

                If Not dtrView.Read() Then
                    Exit Do
                End If

                Dim Item As New FileFormat.FuseJikuPropSekoTagxStructure

                For i = 0 To dtrView.FieldCount - 1

                    If Not dtrView.IsDBNull(i) Then
                        Select Case dtrView.GetName(i)
                            Case "LayerID"
                                Item.LayerID = dtrView("LayerID")
                            Case "Pos"
                                Item.Pos = dtrView("Pos")
                            Case "X"
                                Item.X = dtrView("X")
                            Case "Y"
                                Item.Y = dtrView("Y")
                            Case "VecX"
                                Item.VecX = dtrView("VecX")
                            Case "VecY"
                                Item.VecY = dtrView("VecY")
                            Case "ItemNum"
                                Item.ItemNum = dtrView("ItemNum")
                            Case "RecLineS"
                                Item.RecLineS = dtrView("RecLineS")
                            Case "RecLineE"
                                Item.RecLineE = dtrView("RecLineE")
                            Case "RecCircleS"
                                Item.RecCircleS = dtrView("RecCircleS")
                            Case "RecCircleE"
                                Item.RecCircleE = dtrView("RecCircleE")
                            Case "RecTextS"
                                Item.RecTextS = dtrView("RecTextS")
                            Case "RecTextE"
                                Item.RecTextE = dtrView("RecTextE")
                            Case "Scale"
                                Item.Scale = dtrView("Scale")
                        End Select
                    End If
                Next

                ' Blocks are appended in read order, and the TagNo loop below numbers them in that
                ' same order.
                DrawData.SekoTagBlock.Add(Item)

            Loop

            ' The reader is closed before the tag items are loaded, so no reader from this section
            ' is still open while LoadPropTagItems runs.
            dtrView.Close()

            '施工タグブロックのタグアイテムを読み込む
            TagNo = 0

            ' This loop runs only after every block row has been read, so each block is already in
            ' SekoTagBlock when its items are loaded.
            For j = 0 To DrawData.SekoTagBlock.Count - 1
                TagNo += 1
                ' TagNo is the block's 1-based position in read order: with three blocks, indexes
                ' 0, 1 and 2 are passed with TagNo 1, 2 and 3. A nonzero result is merged into
                ' ret, and the remaining blocks are still processed.
                ret = ret Or LoadPropTagItems(PropID, TagNo, DrawData.SekoTagBlock(j))
            Next
            End Using

        Catch ex As SQLiteException
            ' An exception here, including one thrown from LoadPropTagItems, ends item loading for
            ' any blocks not yet processed.
            ret = ret Or ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ret = ret Or 10000
        End Try

        ' Any error from any section discards every row read, including rows from sections that
        ' succeeded, so a nonzero result is always paired with empty draw data.
        If ret <> 0 Then
            DrawData = New FileFormat.FuseJikuPropDrawDataxStructure
            ' This method only clears _succeeded; it never sets it back to True.
            _succeeded = False
        End If

        ' 0 means every section and every tag item load succeeded; any other value is the Or of
        ' the collected codes.
        Return ret
    End Function

End Class
End Namespace
