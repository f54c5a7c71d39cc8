' Loads drawing-setting records from SQLite into structures passed by reference. Each loader picks
' a table by cpHistoryFlg: the name with the "Tbl" prefix when true, the plain name otherwise. It
' then selects rows by TblID through the shared _command and copies each non-null column into the
' matching field by column name. Every loader returns 0 on success, 10000 when no row is found or
' a non-SQLite exception occurs, and the SQLite error code on an SQLiteException. LoadMrot chains
' into LoadRotAreas with the same history flag, so the header and its angle ranges come from the
' same table family.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite
Imports FileFormat

Namespace GarroLor
Partial Public Class Database

#Region "作図設定 データ取得"

    ''' <summary>
    ''' 伏図・軸組図の余白-基本データ取得
    ''' </summary>
    ''' <param name="aIdNumber">ID</param>
    ''' <param name="stcData">データ</param>
    ''' <param name="cpHistoryFlg">履歴支援テーブルフラグ</param>
    Private Function LoadMichi(ByVal aIdNumber As Integer, ByRef stcData As ScadDwMichixStructure _
                                     , Optional ByVal cpHistoryFlg As Boolean = False) As Integer
        Dim RtnVal As Integer = 0

        Dim TblName As String = ""
        Dim SQLstring As String = ""
        Dim Where_Str As String = ""

        Dim SQLreader As SQLiteDataReader

        Dim IsDataOK As Boolean = False

        ' The history flag decides only the table name. For example, LoadMichi reads
        ' TblScadDwMichi when it is true and ScadDwMichi when it is false, with the same column
        ' mapping in both cases.
        If cpHistoryFlg = True Then
            TblName = "TblScadDwMichi"
        Else
            TblName = "ScadDwMichi"
        End If

        ' The ID is an Integer and is concatenated without quotes, so aIdNumber 5 yields " WHERE
        ' TblID=5".
        Where_Str = " WHERE TblID=" & aIdNumber       ' WHERE条件文字列を作成

        SQLstring = "Select * FROM " & TblName & Where_Str

        Try
            ' _command is shared state, so its CommandText is overwritten here. Any later use of
            ' _command sees this query until another method replaces it.
            _command.CommandText = SQLstring
            SQLreader = _command.ExecuteReader()

            ' Read is called once, so only the first matching row is copied. Any further rows with
            ' the same TblID are ignored.
            SQLreader.Read()
            If SQLreader.HasRows = True Then
                With SQLreader
                    ' Columns are matched by name, not position. Columns without a Case are
                    ' skipped, and NULL columns leave the caller's existing field values
                    ' untouched, so stcData keeps whatever it held before the call.
                    For i As Integer = 0 To .FieldCount - 1
                        If Not .IsDBNull(i) Then
                            Select Case .GetName(i)
                                ' With Option Strict Off, each Item value is converted to the
                                ' field's type at run time. A value that cannot convert throws,
                                ' and the general Catch turns that into 10000.
                                Case "TblID" : stcData.TblID = .Item("TblID")
                                Case "Fuse_F_Yoko" : stcData.Fuse.F.Yoko = .Item("Fuse_F_Yoko")
                                Case "Fuse_F_Tate" : stcData.Fuse.F.Tate = .Item("Fuse_F_Tate")
                                Case "Fuse_C_Yoko" : stcData.Fuse.C.Yoko = .Item("Fuse_C_Yoko")
                                Case "Fuse_C_Tate" : stcData.Fuse.C.Tate = .Item("Fuse_C_Tate")

                                Case "Fuse_GX_Yoko" : stcData.Fuse.GX.Yoko = .Item("Fuse_GX_Yoko")
                                Case "Fuse_GX_Tate" : stcData.Fuse.GX.Tate = .Item("Fuse_GX_Tate")
                                Case "Fuse_GY_Yoko" : stcData.Fuse.GY.Yoko = .Item("Fuse_GY_Yoko")
                                Case "Fuse_GY_Tate" : stcData.Fuse.GY.Tate = .Item("Fuse_GY_Tate")

                                Case "Fuse_WX_Yoko" : stcData.Fuse.WX.Yoko = .Item("Fuse_WX_Yoko")
                                Case "Fuse_WX_Tate" : stcData.Fuse.WX.Tate = .Item("Fuse_WX_Tate")
                                Case "Fuse_WY_Yoko" : stcData.Fuse.WY.Yoko = .Item("Fuse_WY_Yoko")
                                Case "Fuse_WY_Tate" : stcData.Fuse.WY.Tate = .Item("Fuse_WY_Tate")

                                Case "Jiku_F_Yoko" : stcData.Jiku.F.Yoko = .Item("Jiku_F_Yoko")
                                Case "Jiku_F_Tate" : stcData.Jiku.F.Tate = .Item("Jiku_F_Tate")
                                Case "Jiku_C_Yoko" : stcData.Jiku.C.Yoko = .Item("Jiku_C_Yoko")
                                Case "Jiku_C_Tate" : stcData.Jiku.C.Tate = .Item("Jiku_C_Tate")

                                Case "Jiku_G_Yoko" : stcData.Jiku.G.Yoko = .Item("Jiku_G_Yoko")
                                Case "Jiku_G_Tate" : stcData.Jiku.G.Tate = .Item("Jiku_G_Tate")
                                Case "Jiku_W_Yoko" : stcData.Jiku.W.Yoko = .Item("Jiku_W_Yoko")
                                Case "Jiku_W_Tate" : stcData.Jiku.W.Tate = .Item("Jiku_W_Tate")

                                Case "FuseColumn_C_Yoko" : stcData.FuseColumn.C.Yoko = .Item("FuseColumn_C_Yoko")
                                Case "FuseColumn_C_Tate" : stcData.FuseColumn.C.Tate = .Item("FuseColumn_C_Tate")

                                Case "JikuDetail_F_Yoko" : stcData.JikuDetail.F.Yoko = .Item("JikuDetail_F_Yoko")
                                Case "JikuDetail_F_Tate" : stcData.JikuDetail.F.Tate = .Item("JikuDetail_F_Tate")
                                Case "JikuDetail_C_Yoko" : stcData.JikuDetail.C.Yoko = .Item("JikuDetail_C_Yoko")
                                Case "JikuDetail_C_Tate" : stcData.JikuDetail.C.Tate = .Item("JikuDetail_C_Tate")
                                Case "JikuDetail_G_Yoko" : stcData.JikuDetail.G.Yoko = .Item("JikuDetail_G_Yoko")
                                Case "JikuDetail_G_Tate" : stcData.JikuDetail.G.Tate = .Item("JikuDetail_G_Tate")
                                Case "JikuDetail_W_Yoko" : stcData.JikuDetail.W.Yoko = .Item("JikuDetail_W_Yoko")
                                Case "JikuDetail_W_Tate" : stcData.JikuDetail.W.Tate = .Item("JikuDetail_W_Tate")

                            End Select
                        End If
                    Next
                    ' This flag is set whenever a row exists, even if every column in that row was
                    ' NULL.
                    IsDataOK = True
                End With
            End If

            SQLreader.Close()

            ' A missing row is reported as 10000, the same code used for non-SQLite exceptions.
            ' _lastErrorMessage is written only in the exception case.
            If IsDataOK = False Then
                RtnVal = 10000
            End If
        Catch ex As SQLiteException
            ' On this path the SQLite error code is returned directly, and _lastErrorMessage is
            ' left as it was.
            RtnVal = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RtnVal = 10000
        End Try
        Return RtnVal
    End Function

    ''' <summary>
    ''' スリットマーク-基本データ取得
    ''' </summary>
    ''' <param name="aIdNumber">ID</param>
    ''' <param name="stcData">データ</param>
    ''' <param name="cpHistoryFlg">履歴支援テーブルフラグ</param>
    Private Function LoadMslt(ByVal aIdNumber As Integer, ByRef stcData As ScadDwMsltxStructure _
                                   , Optional ByVal cpHistoryFlg As Boolean = False) As Integer
        ' Same flow as LoadMichi, but it maps the mark's size, font name, style, underline and
        ' strikethrough columns instead.
        Dim RtnVal As Integer = 0

        Dim TblName As String = ""
        Dim SQLstring As String = ""
        Dim Where_Str As String = ""

        Dim SQLreader As SQLiteDataReader

        Dim IsDataOK As Boolean = False

        ' The history table TblScadDwMslt is read when the flag is true.
        If cpHistoryFlg = True Then
            TblName = "TblScadDwMslt"
        Else
            TblName = "ScadDwMslt"
        End If

        Where_Str = " WHERE TblID=" & aIdNumber       ' WHERE条件文字列を作成

        SQLstring = "Select * FROM " & TblName & Where_Str

        Try
            _command.CommandText = SQLstring
            SQLreader = _command.ExecuteReader()

            SQLreader.Read()
            If SQLreader.HasRows = True Then
                With SQLreader
                    For i As Integer = 0 To .FieldCount - 1
                        If Not .IsDBNull(i) Then
                            Select Case .GetName(i)
                                Case "TblID" : stcData.TblID = .Item("TblID")
                                ' SlitMark and FontName are copied only when not NULL, so an empty
                                ' database value never overwrites them.
                                Case "SlitMark" : stcData.SlitMark = .Item("SlitMark")
                                Case "SizeTate" : stcData.SizeTate = .Item("SizeTate")
                                Case "SizeHi" : stcData.SizeHi = .Item("SizeHi")
                                Case "FontName" : stcData.FontName = .Item("FontName")
                                Case "Style" : stcData.Style = .Item("Style")
                                Case "UnderLine" : stcData.UnderLine = .Item("UnderLine")
                                Case "Strikethrough" : stcData.Strikethrough = .Item("Strikethrough")

                            End Select
                        End If
                    Next
                    IsDataOK = True
                End With
            End If

            SQLreader.Close()

            If IsDataOK = False Then
                RtnVal = 10000
            End If
        Catch ex As SQLiteException
            RtnVal = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RtnVal = 10000
        End Try
        Return RtnVal
    End Function

    ''' <summary>
    ''' 文字列（任意）-基本データ取得
    ''' </summary>
    ''' <param name="aIdNumber">ID</param>
    ''' <param name="stcData">データ</param>
    ''' <param name="cpHistoryFlg">履歴支援テーブルフラグ</param>
    Private Function LoadMrot(ByVal aIdNumber As Integer, ByRef stcData As ScadDwMrotxStructure _
                                    , Optional ByVal cpHistoryFlg As Boolean = False) As Integer
        ' Loads the header row (TblID, RotOnOff, RecNum) and then fills stcData.RotArea from the
        ' area table.
        Dim RtnVal As Integer = 0

        Dim TblName As String = ""
        Dim SQLstring As String = ""
        Dim Where_Str As String = ""
        Dim SQLreader As SQLiteDataReader
        Dim IsDataOK As Boolean = False

        If cpHistoryFlg = True Then
            TblName = "TblScadDwMrot"
        Else
            TblName = "ScadDwMrot"
        End If

        Where_Str = " WHERE TblID=" & aIdNumber       ' WHERE条件文字列を作成

        SQLstring = "Select * FROM " & TblName & Where_Str

        Try
            _command.CommandText = SQLstring
            SQLreader = _command.ExecuteReader()

            SQLreader.Read()
            If SQLreader.HasRows = True Then
                With SQLreader
                    For i As Integer = 0 To .FieldCount - 1
                        If Not .IsDBNull(i) Then
                            Select Case .GetName(i)
                                Case "TblID" : stcData.TblID = .Item("TblID")
                                Case "RotOnOff" : stcData.RotOnOff = .Item("RotOnOff")
                                Case "RecNum" : stcData.RecNum = .Item("RecNum")
                            End Select
                        End If
                    Next
                    IsDataOK = True
                End With
            End If

            SQLreader.Close()

            If IsDataOK = False Then
                RtnVal = 10000
            Else
                ' The area lookup uses the TblID read from the row rather than aIdNumber. Its
                ' result becomes this method's return value, so a header with no area rows still
                ' returns 0.
                RtnVal = LoadRotAreas(stcData.TblID, stcData.RotArea, cpHistoryFlg)
            End If
        Catch ex As SQLiteException
            RtnVal = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RtnVal = 10000
        End Try
        Return RtnVal
    End Function

    ''' <summary>
    ''' 文字列（任意）-範囲データ取得
    ''' </summary>
    ''' <param name="aIdNumber">ID</param>
    ''' <param name="stcData">範囲テーブルデータ</param>
    ''' <param name="cpHistoryFlg">履歴支援テーブルフラグ</param>
    Private Function LoadRotAreas(ByVal aIdNumber As Integer, ByRef stcData() As ScadDwMrotAreaxStructure, Optional ByVal cpHistoryFlg As Boolean = False) As Integer
        ' Fills a 1-based array of angle ranges for one TblID. GetRecordNumber is called first and
        ' its count sizes the array before any rows are read.
        Dim RtnVal As Integer = 0
        Dim TblName As String = ""
        Dim SQLstring As String = ""
        Dim Where_Str As String = ""
        Dim SQLreader As SQLiteDataReader = Nothing
        Dim i As Integer
        Dim lRecordNum As Integer

        If cpHistoryFlg = True Then
            TblName = "TblScadDwMrotArea"
        Else
            TblName = "ScadDwMrotArea"
        End If

        Where_Str = " WHERE TblID=" & aIdNumber       ' WHERE条件文字列を作成

        SQLstring = "Select * FROM " & TblName & Where_Str

        ' The count uses the same table and WHERE string as the SELECT, so it describes the rows
        ' the reader will return.
        lRecordNum = GetRecordNumber(TblName, Where_Str)
        ' With no matching rows, the caller gets a one-element array with only the unused slot 0,
        ' and the result is 0 rather than 10000.
        If lRecordNum < 1 Then
            ReDim stcData(0)
            RtnVal = 0
            Return RtnVal
        End If

        ' ReDim with the count gives indexes 0 through n. For 3 rows the array has slots 0..3, and
        ' only slots 1..3 are created and filled.
        ReDim stcData(lRecordNum)
        For i = 1 To lRecordNum
            stcData(i) = New ScadDwMrotAreaxStructure
        Next

        Try
            _command.CommandText = SQLstring                    ' SQL文をセット
            SQLreader = _command.ExecuteReader()

            ' The counter is reused as the fill index and now counts rows actually read.
            lRecordNum = 0
            Do
                ' Each pass reads one row into the next slot. The loop ends once HasRows reports
                ' no row.
                SQLreader.Read()
                If SQLreader.HasRows = False Then Exit Do

                lRecordNum = lRecordNum + 1
                For i = 0 To SQLreader.FieldCount - 1
                    If Not SQLreader.IsDBNull(i) Then
                        Select Case SQLreader.GetName(i)
                            ' Only StartAngle and EndAngle are copied; other columns in the area
                            ' table are ignored.
                            Case "StartAngle" : stcData(lRecordNum).StartAngle = SQLreader.Item("StartAngle")
                            Case "EndAngle" : stcData(lRecordNum).EndAngle = SQLreader.Item("EndAngle")
                        End Select
                    End If
                Next
            Loop

            SQLreader.Close()

            ' If the count was at least 1 but no rows were read, the result is 10000.
            If lRecordNum = 0 Then
                RtnVal = 10000
            End If
        Catch ex As SQLiteException
            RtnVal = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            RtnVal = 10000
        Finally
            ' The reader is closed here if an exception left it open; after a normal run it is
            ' already closed.
            If SQLreader IsNot Nothing AndAlso Not SQLreader.IsClosed Then SQLreader.Close()
        End Try
        Return RtnVal
    End Function

#End Region

End Class
End Namespace
