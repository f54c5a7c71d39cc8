' Writes DXF output settings and their layer rows into SQLite tables, and reads drawing-output
' setup records back. SystemFlag chooses between the Tbl-prefixed system tables and the plain
' tables. Every method runs its statement through the class's shared _command, resetting its
' parameters or CommandText first, so one call must finish before the next starts. InsertEstOutDxf
' writes a header row and passes the layer array to InsertEstOutDxfLayers; ReadEstOutDraAll and
' ReadEstOutDra read control rows and pass each TblID to LoadEstOutDraDetail, which then calls
' LoadLayers. Results are integers: 0 for success, the SQLite error code, or 10000 for other
' failures and missing data, and the public readers fall back to DefaultDataSet values whenever
' the result is non-zero.
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

#Region "EstOutDxf"

    ''' <summary>
    ''' Inserts one settings row and then its layer rows under the same TblID. If the header insert
    ''' throws, the layer insert never runs. If it succeeds, the value returned is the layer
    ''' insert's result, so a layer failure is reported even though the header row was already
    ''' written.
    ''' </summary>
    Private Function InsertEstOutDxf(ByVal TableID As Integer, ByVal InputData As FileFormat.EstOutDxfxStructure, ByVal SystemFlag As Boolean) As Integer
        Dim iRet As Integer
        Dim sSQL As String
        Dim sTable As String

        iRet = 0

        ' The layer and read methods use the same naming switch, so callers must pass the same
        ' SystemFlag to keep header, layer and detail rows in matching tables.
        If SystemFlag = True Then
            sTable = "TblEstOutDxf"
        Else
            sTable = "EstOutDxf"
        End If

        ' A missing structure is not an error: nothing is written and the result is 0.
        If InputData Is Nothing Then
            InsertEstOutDxf = iRet
            Exit Function
        End If

        'SQL文の作成
        sSQL = "INSERT INTO " & sTable & "("
        ' The column list and the VALUES placeholders must keep the same count and order.
        ' Parameters bind by name, so the Add calls below may come in any order, but each
        ' placeholder needs one.
        sSQL = sSQL & "TblID,"
        sSQL = sSQL & "LTYPEname1,"
        sSQL = sSQL & "LTYPEname2,"
        sSQL = sSQL & "LTYPEname3,"
        sSQL = sSQL & "LTYPEname4,"
        sSQL = sSQL & "LTYPEname5,"
        sSQL = sSQL & "FullCharScale,"
        sSQL = sSQL & "HalfCharScale,"
        sSQL = sSQL & "TextType,"
        sSQL = sSQL & "StyleName,"
        sSQL = sSQL & "TextFont,"
        sSQL = sSQL & "BigFont,"
        sSQL = sSQL & "SunpoType,"
        sSQL = sSQL & "ByLayerFlag,"
        sSQL = sSQL & "SunpoMaruD)"

        sSQL = sSQL & " VALUES (  "
        sSQL = sSQL & "@TblID,"
        sSQL = sSQL & "@LTYPEname1,"
        sSQL = sSQL & "@LTYPEname2,"
        sSQL = sSQL & "@LTYPEname3,"
        sSQL = sSQL & "@LTYPEname4,"
        sSQL = sSQL & "@LTYPEname5,"
        sSQL = sSQL & "@FullCharScale,"
        sSQL = sSQL & "@HalfCharScale,"
        sSQL = sSQL & "@TextType,"
        sSQL = sSQL & "@StyleName,"
        sSQL = sSQL & "@TextFont,"
        sSQL = sSQL & "@BigFont,"
        sSQL = sSQL & "@SunpoType,"
        sSQL = sSQL & "@ByLayerFlag,"
        sSQL = sSQL & "@SunpoMaruD)"

        Try
            ' Clear comes first because _command is shared with every other method here and may
            ' still hold bindings from an earlier statement.
            _command.Parameters.Clear()
            _command.Parameters.Add("@TblID", DbType.Int16).Value = TableID
            _command.Parameters.Add("@LTYPEname1", DbType.String).Value = InputData.LTYPEname1
            _command.Parameters.Add("@LTYPEname2", DbType.String).Value = InputData.LTYPEname2
            _command.Parameters.Add("@LTYPEname3", DbType.String).Value = InputData.LTYPEname3
            _command.Parameters.Add("@LTYPEname4", DbType.String).Value = InputData.LTYPEname4
            _command.Parameters.Add("@LTYPEname5", DbType.String).Value = InputData.LTYPEname5
            _command.Parameters.Add("@FullCharScale", DbType.Double).Value = InputData.FullCharScale
            _command.Parameters.Add("@HalfCharScale", DbType.Double).Value = InputData.HalfCharScale
            _command.Parameters.Add("@TextType", DbType.Int16).Value = InputData.TextType
            _command.Parameters.Add("@StyleName", DbType.String).Value = InputData.StyleName
            _command.Parameters.Add("@TextFont", DbType.String).Value = InputData.TextFont
            _command.Parameters.Add("@BigFont", DbType.String).Value = InputData.BigFont
            _command.Parameters.Add("@SunpoType", DbType.Int16).Value = InputData.SunpoType
            _command.Parameters.Add("@ByLayerFlag", DbType.Int16).Value = InputData.ByLayerFlag
            _command.Parameters.Add("@SunpoMaruD", DbType.Double).Value = InputData.SunpoMaruD 'カラム追加
            _command.CommandText = sSQL

            ' ExecuteNonQuery returns the rows written (1 here), and a positive count is folded to
            ' 0 to fit the 0-means-success rule. The layer insert that follows then replaces this
            ' value.
            iRet = _command.ExecuteNonQuery
            If iRet > 0 Then iRet = 0

            'レイヤー設定
            iRet = InsertEstOutDxfLayers(TableID, InputData.Layer, SystemFlag)

        Catch ex As SQLiteException

            ' SQLite failures return the provider's error code and leave _lastErrorMessage
            ' unchanged. Only other exceptions record a message, and they use the fixed code
            ' 10000.
            iRet = ex.ErrorCode

        Catch ex As Exception

            _lastErrorMessage = ex.Message
            iRet = 10000

        End Try

        InsertEstOutDxf = iRet

    End Function

    'EstOutDxfレイヤテーブルへの書込み
    Private Function InsertEstOutDxfLayers(ByVal TableID As Integer, ByVal InputData() As FileFormat.EstOutDxfLayerxStructure, ByVal SystemFlag As Boolean) As Integer
        ' Writes one row per layer element and returns the last row's result, or an error code
        ' from the first failing row.
        Dim iRet As Integer
        Dim j As Integer
        Dim sSQL As String
        Dim sTable As String

        iRet = 0

        If SystemFlag = True Then
            sTable = "TblEstOutDxfLayer"
        Else
            sTable = "EstOutDxfLayer"
        End If

        ' The array is treated as 1-based: element 0 is never written, and an array whose upper
        ' bound is 0 counts as empty and returns 0.
        If InputData Is Nothing OrElse UBound(InputData) < 1 Then
            InsertEstOutDxfLayers = iRet
            Exit Function
        End If

        'SQL文の作成
        sSQL = "INSERT INTO " & sTable & "("
        sSQL = sSQL & "TblID,"
        sSQL = sSQL & "ID,"
        sSQL = sSQL & "ItemName,"
        sSQL = sSQL & "LayerName,"
        sSQL = sSQL & "ColorNo,"
        sSQL = sSQL & "LineNo,"
        sSQL = sSQL & "LineWidth)"

        sSQL = sSQL & " VALUES (  "
        sSQL = sSQL & "@TblID,"
        sSQL = sSQL & "@ID,"
        sSQL = sSQL & "@ItemName,"
        sSQL = sSQL & "@LayerName,"
        sSQL = sSQL & "@ColorNo,"
        sSQL = sSQL & "@LineNo,"
        sSQL = sSQL & "@LineWidth)"

        Try
            ' Each element becomes one row whose ID is its array index. For example, an array
            ' dimensioned (3) writes IDs 1, 2 and 3 under the same TblID.
            For j = 1 To UBound(InputData)
                ' Bindings are rebuilt on every pass because Clear drops the previous row's
                ' values.
                _command.Parameters.Clear()
                _command.Parameters.Add("@TblID", DbType.Int16).Value = TableID
                _command.Parameters.Add("@ID", DbType.Int16).Value = j
                _command.Parameters.Add("@ItemName", DbType.String).Value = InputData(j).ItemName
                _command.Parameters.Add("@LayerName", DbType.String).Value = InputData(j).LayerName
                _command.Parameters.Add("@ColorNo", DbType.Int16).Value = InputData(j).ColorNo
                _command.Parameters.Add("@LineNo", DbType.Int16).Value = InputData(j).LineNo

                '2016-03-26 追加 line width
                _command.Parameters.Add("@LineWidth", DbType.Double).Value = InputData(j).LineWidth


                _command.CommandText = sSQL

                ' A failure throws out of the loop, and this method does not remove rows already
                ' inserted before it.
                iRet = _command.ExecuteNonQuery
                If iRet > 0 Then iRet = 0
            Next
        Catch ex As SQLiteException

            iRet = ex.ErrorCode

        Catch ex As Exception

            _lastErrorMessage = ex.Message
            iRet = 10000

        End Try

        InsertEstOutDxfLayers = iRet

    End Function

#End Region

#Region "DraSetup"
    '外部から  見積計算出力ダラウィングsetupテーブルの読込み (すべて）
    Public Function ReadEstOutDraAll(ByRef EstOutDraCtrl() As FileFormat.EstOutDraCtrlxStructure, _
                                     Optional ByVal SystemFlag As Boolean = False) As Integer
        ' Fills a 1-based array of control records from the control table, then loads each
        ' record's drawing detail into its OutDra. An empty table returns the defaults with result
        ' 0. Any other failure returns the defaults with a non-zero code and sets _succeeded to
        ' False.
        Dim iRet As Integer
        Dim j As Integer
        Dim iRecNum As Integer
        Dim sSQL As String
        Dim sTable As String
        Dim dR As SQLiteDataReader = Nothing
        Dim i As Integer
        Dim str As String
        Dim DefaultOutDra() As FileFormat.EstOutDraCtrlxStructure

        ' Defaults are fetched up front so every exit path can substitute them; ReadEstOutDra
        ' takes element 1 of the same set.
        DefaultOutDra = DefaultDataSet.SetDefaultEstOutDra()
        'リストの最小数を１つ確保
        ReDim EstOutDraCtrl(0)

        If SystemFlag = True Then
            sTable = "TblEstOutDracadCtrl"
        Else
            sTable = "EstOutDracadCtrl"
        End If

        'システムテーブルのオープン（外部でオープンしていないとき）
        If SystemFlag = True AndAlso (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If

        '順行読込み
        If AutoAccess Then Me.Open()

        'まずレコード数を求める
        iRecNum = GetRecordNumber(sTable, "")
        ' The count sizes the array. A count of 3 gives ReDim (3): slots 1 to 3 get new records
        ' and slot 0 stays unused. A count below 1 returns early, closing the connection first if
        ' AutoAccess opened it.
        Select Case iRecNum
            Case Is < 1
                '無かった時
                If AutoAccess Then Me.Close()
                EstOutDraCtrl = DefaultOutDra
                ReadEstOutDraAll = 0
                Exit Function
            Case Else
                ReDim EstOutDraCtrl(iRecNum)
                For j = 1 To iRecNum
                    EstOutDraCtrl(j) = New FileFormat.EstOutDraCtrlxStructure
                Next j
        End Select

        sSQL = "Select * FROM " & sTable

        Try
            _command.CommandText = sSQL
            dR = _command.ExecuteReader()

            ' iRecNum is reused as the row cursor. If the table gains rows between the count and
            ' this query, the extra row's index exceeds the array bound. The exception that
            ' follows is caught as code 10000, and the defaults are swapped in.
            iRecNum = 0

            Do

                If Not dR.Read() Then Exit Do
                iRecNum = iRecNum + 1
                ' Columns are matched by name, so their order in the table does not matter. NULL
                ' values and unlisted columns leave the record's field as constructed.
                For i = 0 To dR.FieldCount - 1
                    If Not dR.IsDBNull(i) Then
                        str = dR.GetName(i)
                        Select Case str
                            Case "TblID"
                                EstOutDraCtrl(iRecNum).TblID = dR("TblID")
                            Case "TableName"
                                EstOutDraCtrl(iRecNum).TableName = dR("TableName")
                            Case "UseFlag"
                                EstOutDraCtrl(iRecNum).UseFlag = dR("UseFlag")
                            Case "TableVersion"
                                EstOutDraCtrl(iRecNum).TableVersion = dR("TableVersion")
                        End Select
                    End If
                Next i
            Loop
            '閉じる
            dR.Close()

            ' Reading zero rows after a positive count is treated as a failure.
            If iRecNum = 0 Then
                iRet = 10000
            Else
                iRet = 0

                'ここでメンバーのデータを読む
                'まずは、実行
                For j = 1 To iRecNum
                    ' The first record whose detail load fails stops the loop, and its result
                    ' decides whether the defaults replace the whole array.
                    iRet = LoadEstOutDraDetail(EstOutDraCtrl(j).TblID, EstOutDraCtrl(j).OutDra, SystemFlag)
                    If iRet <> 0 Then Exit For
                Next
            End If
        Catch ex As SQLiteException
            iRet = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        Finally
            ' The normal path has already closed the reader before LoadEstOutDraDetail reuses
            ' _command. This check only closes one left open by an exception.
            If dR IsNot Nothing AndAlso Not dR.IsClosed Then dR.Close()
        End Try

        ' _succeeded is only ever cleared here; a successful call does not set it back to True.
        If iRet <> 0 Then
            EstOutDraCtrl = DefaultOutDra
            _succeeded = False
        End If

        ' The connection is closed only when AutoAccess opened it; otherwise the caller stays
        ' responsible for closing it.
        If AutoAccess Then Me.Close()

        ReadEstOutDraAll = iRet

    End Function

    '外部から  見積計算出力ダラウィングsetupテーブルの読込み (使用中のもの）
    Public Function ReadEstOutDra(ByRef EstOutDra As FileFormat.EstOutDraCtrlxStructure, _
                                    Optional ByVal SystemFlag As Boolean = False) As Integer
        ' Finds the record whose UseFlag is '1' and uses its TblID to load detail rows into
        ' EstOutDra.OutDra. On success only OutDra changes; the other control fields keep what the
        ' caller passed. On failure the whole EstOutDra is replaced with element 1 of the
        ' defaults.
        Dim iRet As Integer
        Dim sSQL As String
        Dim dR As SQLiteDataReader
        Dim i As Integer
        Dim str As String
        Dim TableID As Integer
        Dim fUseData As Boolean
        Dim DefaultOutDra() As FileFormat.EstOutDraCtrlxStructure
        Dim sTable As String

        TableID = 0
        fUseData = False

        DefaultOutDra = DefaultDataSet.SetDefaultEstOutDra()

        If SystemFlag = True Then
            sTable = "TblEstOutDracadCtrl"
        Else
            sTable = "EstOutDracadCtrl"
        End If

        'システムテーブルのオープン（外部でオープンしていないとき）
        If SystemFlag = True AndAlso (DBname = "" Or Not DBname.Contains(".sirSys")) Then
            DBname = BasicTool.TableFile
        End If

        '順行読込み
        If AutoAccess Then Me.Open()

        'SELECT文の作成
        sSQL = "Select * FROM " & sTable

        '選択する項目
        sSQL = sSQL & " WHERE UseFlag='1'"

        Try
            _command.CommandText = sSQL
            dR = _command.ExecuteReader()

            ' Only the first row returned is used; any further rows with UseFlag '1' are ignored.
            ' When the result is empty, HasRows is False and the column scan is skipped.
            dR.Read()
            If dR.HasRows Then
                For i = 0 To dR.FieldCount - 1
                    If Not dR.IsDBNull(i) Then
                        str = dR.GetName(i)
                        Select Case str
                            Case "TblID"
                                TableID = dR("TblID")
                                ' The scan stops as soon as TblID is found, since no other column
                                ' is needed.
                                Exit For
                        End Select
                    End If
                Next i
                fUseData = True
            End If
            '閉じる
            dR.Close()

            ' TableID starts at 0 and stays 0 when the TblID column is NULL, so 0 means no usable
            ' table and the result is 10000.
            If (Not fUseData) Or TableID = 0 Then
                iRet = 10000
            Else
                'ここでメンバーのデータを読む
                'まずは、実行
                iRet = LoadEstOutDraDetail(TableID, EstOutDra.OutDra, SystemFlag)
            End If
        Catch ex As SQLiteException
            iRet = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        If iRet <> 0 Then
            EstOutDra = DefaultOutDra(1)
            _succeeded = False
        End If

        If AutoAccess Then Me.Close()

        ReadEstOutDra = iRet

    End Function

    '内部関数 見積計算出力ダラウィングsetupテーブルの読込み (データ読み込み部）
    Private Function LoadEstOutDraDetail(ByVal TableID As Integer, _
                                        ByRef EstOutDra As FileFormat.EstOutDraxStructure, _
                                        ByVal SystemFlag As Boolean) As Integer
        ' Reads the single detail row for TableID, then its layer settings through LoadLayers, and
        ' returns LoadLayers' result. It returns 10000 when no row matches, or an error code on an
        ' exception.
        Dim iRet As Integer
        Dim sSQL As String
        Dim dR As SQLiteDataReader
        Dim i As Integer
        Dim str As String
        Dim sWhere As String
        Dim sTable As String
        Dim fRead As Boolean

        fRead = False
        ' EstOutDra is replaced before any reading, so after a failure the caller's OutDra holds a
        ' fresh record rather than earlier data.
        EstOutDra = New FileFormat.EstOutDraxStructure

        If SystemFlag = True Then
            sTable = "TblEstOutDracad"
        Else
            sTable = "EstOutDracad"
        End If

        ' TableID is an Integer, so it is concatenated without quotes; for TableID 5 the query
        ' ends in " WHERE TblID=5".
        sWhere = " WHERE TblID=" & TableID
        'SQL文の作成

        sSQL = "Select * FROM " & sTable & sWhere

        Try
            _command.CommandText = sSQL
            dR = _command.ExecuteReader()

            ' Only the first matching row is read.
            dR.Read()
            If dR.HasRows Then
                For i = 0 To dR.FieldCount - 1
                    If Not dR.IsDBNull(i) Then
                        str = dR.GetName(i)
                        ' The listed PARAM columns, LinePit0 to LinePit19 and SunpoMaruD are
                        ' copied with implicit conversion to the field types. Columns not named
                        ' here, such as PARAM4 or PARAM11, are ignored.
                        Select Case str
                            Case "PARAM1"
                                EstOutDra.PARAM1 = dR("PARAM1")
                            Case "PARAM2"
                                EstOutDra.PARAM2 = dR("PARAM2")
                            Case "PARAM3"
                                EstOutDra.PARAM3 = dR("PARAM3")
                            Case "PARAM8"
                                EstOutDra.PARAM8 = dR("PARAM8")
                            Case "PARAM9"
                                EstOutDra.PARAM9 = dR("PARAM9")
                            Case "PARAM10"
                                EstOutDra.PARAM10 = dR("PARAM10")
                            Case "PARAM6"
                                EstOutDra.PARAM6 = dR("PARAM6")
                            Case "PARAM5"
                                EstOutDra.PARAM5 = dR("PARAM5")
                            Case "PARAM7"
                                EstOutDra.PARAM7 = dR("PARAM7")
                            Case "PARAM12"
                                EstOutDra.PARAM12 = dR("PARAM12")

                            Case "LinePit0"
                                EstOutDra.LinePit0 = dR("LinePit0")
                            Case "LinePit1"
                                EstOutDra.LinePit1 = dR("LinePit1")
                            Case "LinePit2"
                                EstOutDra.LinePit2 = dR("LinePit2")
                            Case "LinePit3"
                                EstOutDra.LinePit3 = dR("LinePit3")
                            Case "LinePit4"
                                EstOutDra.LinePit4 = dR("LinePit4")
                            Case "LinePit5"
                                EstOutDra.LinePit5 = dR("LinePit5")
                            Case "LinePit6"
                                EstOutDra.LinePit6 = dR("LinePit6")
                            Case "LinePit7"
                                EstOutDra.LinePit7 = dR("LinePit7")
                            Case "LinePit8"
                                EstOutDra.LinePit8 = dR("LinePit8")
                            Case "LinePit9"
                                EstOutDra.LinePit9 = dR("LinePit9")
                            Case "LinePit10"
                                EstOutDra.LinePit10 = dR("LinePit10")
                            Case "LinePit11"
                                EstOutDra.LinePit11 = dR("LinePit11")
                            Case "LinePit12"
                                EstOutDra.LinePit12 = dR("LinePit12")
                            Case "LinePit13"
                                EstOutDra.LinePit13 = dR("LinePit13")
                            Case "LinePit14"
                                EstOutDra.LinePit14 = dR("LinePit14")
                            Case "LinePit15"
                                EstOutDra.LinePit15 = dR("LinePit15")
                            Case "LinePit16"
                                EstOutDra.LinePit16 = dR("LinePit16")
                            Case "LinePit17"
                                EstOutDra.LinePit17 = dR("LinePit17")
                            Case "LinePit18"
                                EstOutDra.LinePit18 = dR("LinePit18")
                            Case "LinePit19"
                                EstOutDra.LinePit19 = dR("LinePit19")

                            Case "SunpoMaruD" 'カラム追加(格納)
                                EstOutDra.SunpoMaruD = dR("SunpoMaruD")

                        End Select
                    End If
                Next i


                fRead = True
            End If
            '閉じる
            dR.Close()

            ' LoadLayers runs only after the reader is closed, leaving _command free for its own
            ' query.
            If Not fRead Then
                iRet = 10000
            Else
                'ここで、レイヤー設定を読む
                iRet = LoadLayers(TableID, EstOutDra.Layer, SystemFlag)
            End If

        Catch ex As SQLiteException
            ' This follows the same error rule as the other methods: the SQLite error code, or
            ' 10000 with a stored message for any other exception.
            iRet = ex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            iRet = 10000
        End Try

        LoadEstOutDraDetail = iRet
    End Function
#End Region

End Class
End Namespace
