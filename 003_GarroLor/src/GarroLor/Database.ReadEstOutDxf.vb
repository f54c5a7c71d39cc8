' Reads one DXF-output settings record, keyed by TblID, from either the TblEstOutDxf or the
' EstOutDxf table into an EstOutDxfxStructure. Each non-null column whose name is recognised is
' copied into the matching field. The layer data is then filled by LoadEstOutDxfLayers, using the
' same ID and table flag. The shared _command object runs the query, and the reader is closed
' before the layer load begins.
Imports System.Data.SQLite
Imports SCLib4.DataArray2
Imports SCLib4.Misc
Imports FileFormat

Namespace GarroLor

Partial Public Class Database

    '-------------------------------------------------------------------------
    '   変数
    '-------------------------------------------------------------------------

    '========================================================================
    '       EstOutDxf取得
    '------------------------------------------------------------------------
    '       <<引数>>        iTblID          : TblEstOutDxf:ID
    '                       stEstOutDxf     : EstOutDxf構造格納域
    '                       AllRecFlg       : TblEstOutDxfから取得するか
    '       <<戻値>>        0               : 正常
    '                       10000           : ユーザエラー
    '                       それ以外        : SQLiteエラー
    '========================================================================
    Private Function ReadEstOutDxf2(ByVal iTblID As Integer _
                            , ByRef stEstOutDxf As EstOutDxfxStructure _
                            , ByVal AllRecFlg As Boolean) As Integer

        ' For example, iTblID=5 with AllRecFlg=False builds "Select * FROM EstOutDxf WHERE
        ' TblID=5"; the leading space in Sel_Where separates the table name from WHERE.
        Dim Sel_Where As String
        Dim SqlSel As String            'SQL文（SELECT）
        Dim myReader As SQLiteDataReader = Nothing
        Dim i As Integer
        Dim FoundFlag As Boolean        'レコード取得フラグ
        Dim DataName As String
        Dim TableName As String

        'レコード初期化
        FoundFlag = False

        'レイヤデータ初期化
        stEstOutDxf = New EstOutDxfxStructure

        'SQL文設定
        If (AllRecFlg = True) Then
            ' AllRecFlg picks the source table, and the same flag is passed on to the layer loader
            ' so both reads use the same family of tables.
            TableName = "TblEstOutDxf"
        Else
            TableName = "EstOutDxf"
        End If
        '
        Sel_Where = " WHERE " _
                    & "TblID" & "=" & iTblID
        '
        SqlSel = "Select" & " " & "*" & " " _
                & "FROM" & " " _
                & TableName & Sel_Where

        Try

            'レコード検索
            _command.CommandText = SqlSel
            ' Runs on the class-wide _command, so its CommandText is overwritten by this query.
            myReader = _command.ExecuteReader()
            ' Only the first matching row is read; any further rows with the same TblID are
            ' ignored.
            myReader.Read()

            If myReader.HasRows = False Then
                'ブランクならば

            Else

                ' Columns are matched by name, not position, so extra or reordered columns do no
                ' harm; unlisted names fall through the Select Case untouched.
                For i = 0 To myReader.FieldCount - 1
                    ' Null columns are skipped, leaving the default value from the freshly created
                    ' structure.
                    If Not myReader.IsDBNull(i) Then

                        DataName = myReader.GetName(i)

                        Select Case DataName

                            Case "LTYPEname1"
                                stEstOutDxf.LTYPEname1 = CStr(myReader.Item("LTYPEname1"))

                            Case "LTYPEname2"
                                stEstOutDxf.LTYPEname2 = CStr(myReader.Item("LTYPEname2"))

                            Case "LTYPEname3"
                                stEstOutDxf.LTYPEname3 = CStr(myReader.Item("LTYPEname3"))

                            Case "LTYPEname4"
                                stEstOutDxf.LTYPEname4 = CStr(myReader.Item("LTYPEname4"))

                            Case "LTYPEname5"
                                stEstOutDxf.LTYPEname5 = CStr(myReader.Item("LTYPEname5"))

                            Case "FullCharScale"
                                stEstOutDxf.FullCharScale = CDbl(myReader.Item("FullCharScale"))

                            Case "HalfCharScale"
                                stEstOutDxf.HalfCharScale = CDbl(myReader.Item("HalfCharScale"))

                            Case "TextType"
                                stEstOutDxf.TextType = CInt(myReader.Item("TextType"))

                            Case "StyleName"
                                stEstOutDxf.StyleName = CStr(myReader.Item("StyleName"))

                            Case "TextFont"
                                stEstOutDxf.TextFont = CStr(myReader.Item("TextFont"))

                            Case "BigFont"
                                stEstOutDxf.BigFont = CStr(myReader.Item("BigFont"))

                            Case "SunpoType"
                                stEstOutDxf.SunpoType = CInt(myReader.Item("SunpoType"))

                            Case "ByLayerFlag"
                                stEstOutDxf.ByLayerFlag = CInt(myReader.Item("ByLayerFlag"))

                            Case "SunpoMaruD"
                                stEstOutDxf.SunpoMaruD = CDbl(myReader.Item("SunpoMaruD"))

                        End Select
                    End If

                Next i
                ' Set once any row exists, even if every column in it was null.
                FoundFlag = True
            End If

            ' Closed before the layer load, so the Finally block only closes the reader when an
            ' exception skipped this line.
            myReader.Close()

            If (FoundFlag = False) Then
                ' No row for this ID yields the user-error code 10000, and the layers are not
                ' loaded.
                ReadEstOutDxf2 = 10000
            Else
                ' On success the result is whatever LoadEstOutDxfLayers returns, which fills
                ' stEstOutDxf.Layer.
                ReadEstOutDxf2 = LoadEstOutDxfLayers(iTblID, stEstOutDxf.Layer, AllRecFlg)
            End If

        Catch ex As SQLiteException

            ' Returns the SQLite error code; _lastErrorMessage is left unchanged on this path.
            ReadEstOutDxf2 = ex.ErrorCode

        Catch ex As Exception

            ' Catches other failures, such as CDbl or CInt rejecting a stored value, keeping the
            ' message for the caller.
            _lastErrorMessage = ex.Message
            ReadEstOutDxf2 = 10000

        Finally

            If myReader IsNot Nothing AndAlso Not myReader.IsClosed Then myReader.Close()

        End Try

    End Function

End Class

End Namespace
