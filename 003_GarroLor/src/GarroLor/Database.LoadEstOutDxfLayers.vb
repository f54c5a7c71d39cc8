' Loads the DXF layer rows stored for one ID into a 1-based array passed by reference, then fills
' gaps from the built-in default layer list. Rows come from one of two tables chosen by a flag and
' are read through the shared _command object. After the reader closes, each loaded row's ItemName
' is recorded in a set of index variables. Every default entry whose ItemName is not yet in the
' array is then appended, either as it stands or with its layer name, color, line type and width
' taken from a related loaded row. The return value is 0 on success, an SQLite error code, or
' 10000 on other failures.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' Returns 0 when the rows load, and also 0 when the count for this ID is below 1, in which
    ''' case the array keeps only element 0. Returns the SQLite ErrorCode when a query fails, and
    ''' 10000 for any other exception or when no entry ends up in the array. Results start at index
    ''' 1.
    ''' </summary>
    Private Function LoadEstOutDxfLayers(ByVal ExtPrgID As Integer, ByRef estOutDxfLayer() As FileFormat.EstOutDxfLayerxStructure, ByVal isTmpFlag As Boolean) As Integer
        ' Stays 0 unless an error path or the empty-result check sets it.
        Dim nRet As Integer = 0

        'データを取得するSQL
        ReDim estOutDxfLayer(0)

        ' The flag picks the table: TblEstOutDxfLayer when isTmpFlag is True, EstOutDxfLayer
        ' otherwise. Both are filtered on the TblID column.
        Dim tblName As String
        If isTmpFlag Then
            tblName = "TblEstOutDxfLayer"
        Else
            tblName = "EstOutDxfLayer"
        End If

        ' ExtPrgID is an Integer, so concatenating it yields a plain numeric literal; e.g. 7 gives
        ' " WHERE TblID=7". The same clause is also handed to GetRecordNumber below.
        Dim strTblID As String = " WHERE TblID=" & ExtPrgID
        Dim SQLstr As String = "Select * FROM " & tblName & strTblID

        ' The value from GetRecordNumber only sizes the array. It is not the bound for reading,
        ' which counts rows again as they arrive.
        Dim recCount As Integer = GetRecordNumber(tblName, strTblID)
        ' With a count below 1 the method returns 0 straight away, without reading defaults. The
        ' caller then gets the one-element array created above, and no default layers are
        ' appended.
        If recCount < 1 Then
            LoadEstOutDxfLayers = 0
        Else
            ' Element 0 is never filled and entries live at 1 to recCount; e.g. 3 rows give
            ' indexes 1, 2 and 3 in an array of length 4.
            ReDim estOutDxfLayer(recCount)  '１スタート

            Dim i As Integer
            ' Every slot gets a fresh instance before reading, so a slot the reader does not reach
            ' still holds a constructed object rather than nothing.
            For i = 1 To recCount
                estOutDxfLayer(i) = New FileFormat.EstOutDxfLayerxStructure()
            Next i

            ' デフォルト情報を取得 
            Dim defEstOutDxf() As FileFormat.EstOutDxfCtrlxStructure = DefaultDataSet.SetDefaultEstOutDxf()
            ' Declared outside Try so the Finally block can close it if an exception leaves it
            ' open. The defaults built just above are only read through index 1, and their Layer
            ' list drives the second phase.
            Dim reader As SQLite.SQLiteDataReader = Nothing
            Try
                Dim fName As String
                ' _command is a class-level object shared with other Database methods, so its
                ' CommandText is replaced here and left that way after return.
                _command.CommandText = SQLstr

                reader = _command.ExecuteReader()

                ' recCount is reused as the write position: it now counts rows actually read and
                ' marks the last filled slot. The array was sized from the earlier count, so a row
                ' beyond that size raises an exception that the general Catch turns into 10000.
                recCount = 0
                Dim dxfLayer As FileFormat.EstOutDxfLayerxStructure

                Do
                    ' Read returns False after the last row, which ends the loop.
                    If reader.Read() = False Then
                        Exit Do
                    End If
                    recCount += 1

                    ' A new scratch instance per row means a column that is NULL or absent keeps
                    ' the constructor's value instead of the previous row's.
                    dxfLayer = New FileFormat.EstOutDxfLayerxStructure()

                    ' データセット入力
                    For i = 0 To reader.FieldCount - 1
                        ' NULL columns are skipped, leaving that field at its default.
                        If reader.IsDBNull(i) Then
                        Else
                            ' データ取得
                            fName = reader.GetName(i)

                            ' Columns are matched by exact name; any column not listed, such as
                            ' TblID, is read past and ignored. With Option Strict Off each
                            ' assignment converts the column value at run time, so a value that
                            ' cannot convert throws and ends in the general Catch.
                            Select Case fName
                                Case "ItemName"
                                    dxfLayer.ItemName = reader("ItemName")
                                Case "LayerName"
                                    dxfLayer.LayerName = reader("LayerName")
                                Case "ColorNo"
                                    dxfLayer.ColorNo = reader("ColorNo")
                                Case "LineNo"
                                    dxfLayer.LineNo = reader("LineNo")
                                Case "LineWidth"
                                    dxfLayer.LineWidth = reader("LineWidth")
                            End Select
                        End If
                    Next

                    ' The slot receives a new instance built from the five read values, so the
                    ' scratch object itself is not stored.
                    estOutDxfLayer(recCount) = New FileFormat.EstOutDxfLayerxStructure(dxfLayer.ItemName, dxfLayer.LayerName, dxfLayer.ColorNo, dxfLayer.LineNo, dxfLayer.LineWidth)

                Loop

                ' The reader is closed before the second phase, which works only on the array in
                ' memory.
                reader.Close()

                'EstOutDxf情報追加 
                Dim nLayerGenbaJikuKashi As Integer = 0
                ' Each nLayerGenba variable, including the one declared just above, holds the
                ' array index of the loaded row with a given ItemName. A value of 0 means no such
                ' row, and the default entry mapped to it is then added unchanged.
                Dim nLayerGenbaSute As Integer = 0
                Dim nLayerGenbaGuri As Integer = 0
                Dim nLayerGenbaKisoLine As Integer = 0
                Dim nLayerGenbaKisoRebarU As Integer = 0
                Dim nLayerGenbaKisoRebarD As Integer = 0
                Dim nLayerGenbaKisoTunagi As Integer = 0
                Dim nLayerGenbaKuiLine As Integer = 0
                Dim nLayerGenbaToriLine As Integer = 0
                Dim nLayerGenbaHasiLineRC As Integer = 0
                Dim nLayerGenbaHasiRebar As Integer = 0
                Dim nLayerGenbaHasiAxial As Integer = 0
                Dim nLayerGenbaHasiHoop As Integer = 0
                Dim nLayerGenbaHasiSubHoop As Integer = 0
                Dim nLayerGenbaHasiHaba As Integer = 0
                Dim nLayerGenbaHasiLineS As Integer = 0
                Dim nLayerGenbaHasiBandS As Integer = 0
                Dim nLayerGenbaBasePlate As Integer = 0
                Dim nLayerGenbaAnkerBolt As Integer = 0
                Dim nLayerGenbaNemakiLine As Integer = 0
                Dim nLayerGenbaHariLineRC As Integer = 0
                Dim nLayerGenbaHariRebar As Integer = 0
                Dim nLayerGenbaHariStirrup As Integer = 0
                Dim nLayerGenbaHariSubStirrup As Integer = 0
                Dim nLayerGenbaHariHara As Integer = 0
                Dim nLayerGenbaHariNaka As Integer = 0
                Dim nLayerGenbaHariHaba As Integer = 0
                Dim nLayerGenbaHariLineS As Integer = 0
                Dim nLayerGenbaSlabLine As Integer = 0
                Dim nLayerGenbaWallLine As Integer = 0
                Dim nLayerGenbaWallYoko As Integer = 0
                Dim nLayerGenbaWallTate As Integer = 0
                Dim nLayerGenbaKuiJK As Integer = 0
                Dim nLayerGenbaKuiBT As Integer = 0
                Dim nLayerGenbaKuiRebar As Integer = 0
                Dim nLayerGenbaKuiHoop As Integer = 0
                Dim nLayerGenbaBraceLine As Integer = 0
                Dim nLayerGenbaHasiLineRCDh As Integer = 0
                Dim nLayerGenbaTugitePlate As Integer = 0
                Dim nLayerGenbaTugiteBolt As Integer = 0
                Dim nLayerGenbaHariLineRCDh As Integer = 0

                ' Only rows read from the table are scanned here, before any defaults are
                ' appended. When two rows share an ItemName the later index wins, because each
                ' match overwrites the variable.
                For i = 1 To recCount
                    Select Case estOutDxfLayer(i).ItemName
                        ' A KisoJiku row feeds two indexes, and the later of a KisoJiku row and a
                        ' ToriLine row decides nLayerGenbaToriLine. E.g. KisoJiku at 2 and
                        ' ToriLine at 5 give JikuKashi 2 and ToriLine 5. ToriLine at 2 and
                        ' KisoJiku at 5 give 5 for both.
                        Case "KisoJiku"
                            nLayerGenbaJikuKashi = i
                            nLayerGenbaToriLine = i
                        Case "Sute"
                            nLayerGenbaSute = i
                        Case "Guri"
                            nLayerGenbaGuri = i
                        Case "KisoLine"
                            nLayerGenbaKisoLine = i
                        Case "KisoRebarU"
                            nLayerGenbaKisoRebarU = i
                        Case "KisoRebarD"
                            nLayerGenbaKisoRebarD = i
                        Case "KisoTunagi"
                            nLayerGenbaKisoTunagi = i
                        Case "KuiLine"
                            nLayerGenbaKuiLine = i
                        Case "ToriLine"
                            nLayerGenbaToriLine = i
                        ' The Dh index always equals the HasiLineRC index, so LCTDhID and LCTDnID
                        ' copy from the same row.
                        Case "HasiLineRC"
                            nLayerGenbaHasiLineRC = i
                            nLayerGenbaHasiLineRCDh = i
                        Case "HasiRebar"
                            nLayerGenbaHasiRebar = i
                        Case "HasiAxial"
                            nLayerGenbaHasiAxial = i
                        Case "HasiHoop"
                            nLayerGenbaHasiHoop = i
                        Case "HasiSubHoop"
                            nLayerGenbaHasiSubHoop = i
                        Case "HasiHaba"
                            nLayerGenbaHasiHaba = i
                        Case "HasiLineS"
                            nLayerGenbaHasiLineS = i
                        Case "HasiBandS"
                            nLayerGenbaHasiBandS = i
                        Case "BasePlate"
                            nLayerGenbaBasePlate = i
                        Case "AnkerBolt"
                            nLayerGenbaAnkerBolt = i
                        Case "NemakiLine"
                            nLayerGenbaNemakiLine = i
                        ' As with the column rows, the Dh index always matches HariLineRC, so
                        ' LGTDhID and LGTDnID share a source.
                        Case "HariLineRC"
                            nLayerGenbaHariLineRC = i
                            nLayerGenbaHariLineRCDh = i
                        Case "HariRebar"
                            nLayerGenbaHariRebar = i
                        Case "HariStirrup"
                            nLayerGenbaHariStirrup = i
                        Case "HariSubStirrup"
                            nLayerGenbaHariSubStirrup = i
                        Case "HariHara"
                            nLayerGenbaHariHara = i
                        Case "HariNaka"
                            nLayerGenbaHariNaka = i
                        Case "HariHaba"
                            nLayerGenbaHariHaba = i
                        Case "HariLineS"
                            nLayerGenbaHariLineS = i
                        Case "SlabLine"
                            nLayerGenbaSlabLine = i
                        Case "WallLine"
                            nLayerGenbaWallLine = i
                        Case "WallYoko"
                            nLayerGenbaWallYoko = i
                        Case "WallTate"
                            nLayerGenbaWallTate = i
                        Case "KuiJK"
                            nLayerGenbaKuiJK = i
                        Case "KuiBT"
                            nLayerGenbaKuiBT = i
                        Case "KuiRebar"
                            nLayerGenbaKuiRebar = i
                        Case "KuiHoop"
                            nLayerGenbaKuiHoop = i
                        Case "BraceLine"
                            nLayerGenbaBraceLine = i
                        Case "TugitePlate"
                            nLayerGenbaTugitePlate = i
                        Case "TugiteBolt"
                            nLayerGenbaTugiteBolt = i
                    End Select
                Next i

                ' Walks the default list from index 1 to its upper bound. Each default entry is
                ' skipped, found already present, or appended once at the end of the array.
                For i = 1 To UBound(defEstOutDxf(1).DxfSettings.Layer)
                    ' When DrawLayerFuseJikuList is False, the item names listed below are skipped
                    ' outright, so they are neither matched nor appended. ToriLine and any other
                    ' default name not listed still go through.
                    If Not BasicTool.DevelopmentFlag.DrawLayerFuseJikuList Then
                        ' 処理しない
                        Select Case defEstOutDxf(1).DxfSettings.Layer(i).ItemName
                            Case "LtStID"
                                Continue For
                            Case "LtGrID"
                                Continue For
                            Case "LFDnID"
                                Continue For
                            Case "LFTek1"
                                Continue For
                            Case "LFTek2"
                                Continue For
                            Case "LFTek3"
                                Continue For
                            Case "LFPile"
                                Continue For
                            Case "LFJiku"
                                Continue For
                            Case "LCDnID"
                                Continue For
                            Case "LCTkID"
                                Continue For
                            Case "LCSkID"
                                Continue For
                            Case "LCTek1"
                                Continue For
                            Case "LCTek2"
                                Continue For
                            Case "LCTek3"
                                Continue For
                            Case "LCSDan"
                                Continue For
                            Case "LCSBan"
                                Continue For
                            Case "LCBpID"
                                Continue For
                            Case "LCBpBt"
                                Continue For
                            Case "LCNema"
                                Continue For
                            Case "LGDnID"
                                Continue For
                            Case "LGTkID"
                                Continue For
                            Case "LGTek1"
                                Continue For
                            Case "LGTek2"
                                Continue For
                            Case "LGTek3"
                                Continue For
                            Case "LGTek4"
                                Continue For
                            Case "LGTek5"
                                Continue For
                            Case "LGSDan"
                                Continue For
                            Case "LGSlab"
                                Continue For
                            Case "LWDnID"
                                Continue For
                            Case "LWTyID"
                                Continue For
                            Case "LWTtID"
                                Continue For
                            Case "LWTlID"
                                Continue For
                            Case "LWTrID"
                                Continue For
                            Case "LPDnID"
                                Continue For
                            Case "LPDnJK"
                                Continue For
                            Case "LPDnBT"
                                Continue For
                            Case "LPTkID"
                                Continue For
                            Case "LPT1ID"
                                Continue For
                            Case "LBDnID"
                                Continue For
                            Case "LCTDnID"
                                Continue For
                            Case "LCTDhID"
                                Continue For
                            Case "LCTFaID"
                                Continue For
                            Case "LCTFbID"
                                Continue For
                            Case "LCTFcID"
                                Continue For
                            Case "LCTFdID"
                                Continue For
                            Case "LCTFeID"
                                Continue For
                            Case "LCTWaID"
                                Continue For
                            Case "LCTWbID"
                                Continue For
                            Case "LCTWcID"
                                Continue For
                            Case "LCTWdID"
                                Continue For
                            Case "LCTWeID"
                                Continue For
                            Case "LCTWfID"
                                Continue For
                            Case "LGTDnID"
                                Continue For
                            Case "LGTDhID"
                                Continue For
                            Case "LGTFaID"
                                Continue For
                            Case "LGTFbID"
                                Continue For
                            Case "LGTFcID"
                                Continue For
                            Case "LGTFdID"
                                Continue For
                            Case "LGTFeID"
                                Continue For
                            Case "LGTWaID"
                                Continue For
                            Case "LGTWbID"
                                Continue For
                            Case "LGTWcID"
                                Continue For
                            Case "LGTWdID"
                                Continue For
                            Case "LGTWeID"
                                Continue For
                            Case "LGTWfID"
                                Continue For
                        End Select
                    End If

                    ' DBに登録されているか？
                    Dim bLayer As Boolean = False
                    ' Linear search over every filled slot, including defaults appended earlier in
                    ' this loop because recCount grows with each append. A name repeated in the
                    ' default list is therefore added only once.
                    For ii As Integer = 1 To recCount
                        If estOutDxfLayer(ii).ItemName = defEstOutDxf(1).DxfSettings.Layer(i).ItemName Then
                            bLayer = True
                            Exit For
                        End If
                    Next ii

                    ' Only missing names are appended; a name already loaded keeps its stored
                    ' values and no default overrides it.
                    If bLayer = False Then
                        'DBに未登録項目だったらデフォルト設定の情報で出力する
                        Dim nCopyIdx As Integer = 0

                        ' Maps a default name to the loaded row it borrows from, and several
                        ' defaults share a source. E.g. LWTtID, LWTlID and LWTrID all use the
                        ' WallTate row, and LFPile and LPDnID both use KuiLine. Names not listed
                        ' leave nCopyIdx at 0.
                        Select Case defEstOutDxf(1).DxfSettings.Layer(i).ItemName
                            ' ToriLine borrows from the KisoJiku row, not from a ToriLine row,
                            ' since a ToriLine row in the table would already have stopped it at
                            ' the presence check.
                            Case "ToriLine"
                                nCopyIdx = nLayerGenbaJikuKashi
                            Case "LtStID"
                                nCopyIdx = nLayerGenbaSute
                            Case "LtGrID"
                                nCopyIdx = nLayerGenbaGuri
                            Case "LFDnID"
                                nCopyIdx = nLayerGenbaKisoLine
                            Case "LFTek1"
                                nCopyIdx = nLayerGenbaKisoRebarU
                            Case "LFTek2"
                                nCopyIdx = nLayerGenbaKisoRebarD
                            Case "LFTek3"
                                nCopyIdx = nLayerGenbaKisoTunagi
                            Case "LFPile"
                                nCopyIdx = nLayerGenbaKuiLine
                            Case "LFJiku"
                                nCopyIdx = nLayerGenbaToriLine
                            Case "LCDnID"
                                nCopyIdx = nLayerGenbaHasiLineRC
                            Case "LCTkID"
                                nCopyIdx = nLayerGenbaHasiRebar
                            Case "LCSkID"
                                nCopyIdx = nLayerGenbaHasiAxial
                            Case "LCTek1"
                                nCopyIdx = nLayerGenbaHasiHoop
                            Case "LCTek2"
                                nCopyIdx = nLayerGenbaHasiSubHoop
                            Case "LCTek3"
                                nCopyIdx = nLayerGenbaHasiHaba
                            Case "LCSDan"
                                nCopyIdx = nLayerGenbaHasiLineS
                            Case "LCSBan"
                                nCopyIdx = nLayerGenbaHasiBandS
                            Case "LCBpID"
                                nCopyIdx = nLayerGenbaBasePlate
                            Case "LCBpBt"
                                nCopyIdx = nLayerGenbaAnkerBolt
                            Case "LCNema"
                                nCopyIdx = nLayerGenbaNemakiLine
                            Case "LGDnID"
                                nCopyIdx = nLayerGenbaHariLineRC
                            Case "LGTkID"
                                nCopyIdx = nLayerGenbaHariRebar
                            Case "LGTek1"
                                nCopyIdx = nLayerGenbaHariStirrup
                            Case "LGTek2"
                                nCopyIdx = nLayerGenbaHariSubStirrup
                            Case "LGTek3"
                                nCopyIdx = nLayerGenbaHariHara
                            Case "LGTek4"
                                nCopyIdx = nLayerGenbaHariNaka
                            Case "LGTek5"
                                nCopyIdx = nLayerGenbaHariHaba
                            Case "LGSDan"
                                nCopyIdx = nLayerGenbaHariLineS
                            Case "LGSlab"
                                nCopyIdx = nLayerGenbaSlabLine
                            Case "LWDnID"
                                nCopyIdx = nLayerGenbaWallLine
                            Case "LWTyID"
                                nCopyIdx = nLayerGenbaWallYoko
                            Case "LWTtID"
                                nCopyIdx = nLayerGenbaWallTate
                            Case "LWTlID"
                                nCopyIdx = nLayerGenbaWallTate
                            Case "LWTrID"
                                nCopyIdx = nLayerGenbaWallTate
                            Case "LPDnID"
                                nCopyIdx = nLayerGenbaKuiLine
                            Case "LPDnJK"
                                nCopyIdx = nLayerGenbaKuiJK
                            Case "LPDnBT"
                                nCopyIdx = nLayerGenbaKuiBT
                            Case "LPTkID"
                                nCopyIdx = nLayerGenbaKuiRebar
                            Case "LPT1ID"
                                nCopyIdx = nLayerGenbaKuiHoop
                            Case "LBDnID"
                                nCopyIdx = nLayerGenbaBraceLine
                            ' LCTDnID reuses the HasiLineRC row that LCDnID uses. The joint names
                            ' that follow draw only on the TugitePlate and TugiteBolt rows.
                            Case "LCTDnID"
                                nCopyIdx = nLayerGenbaHasiLineRC
                            Case "LCTDhID"
                                nCopyIdx = nLayerGenbaHasiLineRCDh
                            Case "LCTFaID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LCTFbID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LCTFcID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LCTFdID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LCTFeID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LCTWaID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LCTWbID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LCTWcID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LCTWdID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LCTWeID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LCTWfID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LGTDnID"
                                nCopyIdx = nLayerGenbaHariLineRC
                            Case "LGTDhID"
                                nCopyIdx = nLayerGenbaHariLineRCDh
                            Case "LGTFaID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LGTFbID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LGTFcID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LGTFdID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LGTFeID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LGTWaID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LGTWbID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LGTWcID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LGTWdID"
                                nCopyIdx = nLayerGenbaTugitePlate
                            Case "LGTWeID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                            Case "LGTWfID"
                                nCopyIdx = nLayerGenbaTugiteBolt
                        End Select

                        ' layer_def takes the default entry's Clone result; the New instance on
                        ' this line is replaced at once.
                        Dim layer_def As New FileFormat.EstOutDxfLayerxStructure()
                        layer_def = defEstOutDxf(1).DxfSettings.Layer(i).Clone

                        ' Index 0 means no source row, so the default's values are used as they
                        ' are.
                        If nCopyIdx > 0 Then
                            ' ToriLine takes only color and line type from its source, keeping the
                            ' default layer name and width, while every other mapped name takes
                            ' all four. E.g. a missing LFDnID with KisoLine at index 3 gets the
                            ' layer name, color, line type and width of row 3 and keeps ItemName
                            ' LFDnID.
                            If defEstOutDxf(1).DxfSettings.Layer(i).ItemName = "ToriLine" Then
                                layer_def.ColorNo = estOutDxfLayer(nCopyIdx).ColorNo
                                layer_def.LineNo = estOutDxfLayer(nCopyIdx).LineNo
                            Else
                                layer_def.LayerName = estOutDxfLayer(nCopyIdx).LayerName
                                layer_def.ColorNo = estOutDxfLayer(nCopyIdx).ColorNo
                                layer_def.LineNo = estOutDxfLayer(nCopyIdx).LineNo
                                layer_def.LineWidth = estOutDxfLayer(nCopyIdx).LineWidth
                            End If
                        End If

                        ' ReDim Preserve grows the array by one per appended default and keeps
                        ' earlier slots; e.g. 10 loaded rows and 4 missing defaults end at
                        ' recCount 14.
                        recCount += 1
                        ReDim Preserve estOutDxfLayer(recCount)
                        ' Stores a new instance built from the five values of layer_def, keeping
                        ' the default's ItemName.
                        estOutDxfLayer(recCount) = New FileFormat.EstOutDxfLayerxStructure(layer_def.ItemName, layer_def.LayerName, layer_def.ColorNo, layer_def.LineNo, layer_def.LineWidth)

                    End If
                Next
                ' recCount is 0 only when the reader returned no rows and no default was appended,
                ' and that case is reported as 10000.
                If recCount = 0 Then
                    nRet = 10000
                End If
            Catch ex As SQLite.SQLiteException
                ' An SQLite failure returns its ErrorCode and leaves _lastErrorMessage unchanged.
                nRet = ex.ErrorCode
            Catch ex As System.Exception
                ' Any other exception, such as a failed conversion or an index past the array,
                ' stores its message for the caller and returns 10000.
                _lastErrorMessage = ex.Message
                nRet = 10000
            Finally
                ' Closes the reader only when an exception left it open; on the normal path it was
                ' already closed.
                If reader IsNot Nothing AndAlso Not reader.IsClosed Then
                    reader.Close()
                End If
            End Try
            ' Rows filled before an exception stay in the array even when a nonzero code is
            ' returned.
            LoadEstOutDxfLayers = nRet
        End If
    End Function


End Class

End Namespace
