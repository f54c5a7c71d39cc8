' Builds the list of drawing-output layers for one layer set. Rows whose TblID matches are read
' from either the temporary or the stored layer table into a 1-based array, and then each layer in
' the first built-in default set that the rows lack is appended. Before appending, the known
' ItemNames among the loaded rows are indexed, so a missing default can take its layer name,
' colour and line type from a related loaded row. The array is passed ByRef and rebuilt from
' scratch on each call, and the Integer result is 0 on success, including when no rows exist, or
' an error code.
Option Strict Off
Option Explicit On

Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class Database

    ''' <summary>
    ''' LayerNo selects rows by TblID and TempFlag picks the table. Layer(0) is never filled here;
    ''' entries live at 1..UBound(Layer). With no matching rows, Layer is left with only index 0 and
    ''' 0 is returned, so callers must check UBound(Layer) rather than the result to tell an empty
    ''' set from a loaded one.
    ''' </summary>
    Private Function LoadLayers(LayerNo As Integer, ByRef Layer() As FileFormat.EstOutDraLayerxStructure, TempFlag As Boolean) As Integer
        Dim i As Integer
        Dim sql As String
        Dim myReader As SQLite.SQLiteDataReader
        Dim Table As String
        Dim Cond As String

        Dim TableLayer As FileFormat.EstOutDraLayerxStructure
        Dim ReadFieldCount As Integer
        Dim n As Integer
        Dim FieldName As String

        Dim ItemName As String
        Dim LayerName As String
        Dim ColorNo As Integer
        Dim LineNo As Integer

        ' Resets the caller's array first, so an early exit never leaves layers from a previous
        ' call behind.
        ReDim Layer(0)

        If TempFlag = True Then
            Table = "TblEstOutDracadLayer"
        Else
            Table = "EstOutDracadLayer"
        End If
        Cond = " WHERE TblID=" & LayerNo

        sql = "Select * FROM " & Table & Cond

        Dim recordCount As Integer
        ' The count from this separate query sizes the array before reading; the read loop below
        ' counts the rows again as it reads them.
        recordCount = GetRecordNumber(Table, Cond)

        If recordCount < 1 Then
            LoadLayers = 0
            Exit Function
        End If

        '問題ない場合レイヤー数再定義
        ReDim Layer(recordCount)
        ' Fills each slot with a new instance, so a slot is not Nothing if fewer rows are read
        ' than were counted.
        For i = 1 To recordCount
            Layer(i) = New FileFormat.EstOutDraLayerxStructure
        Next

        ' Only element 1 of the default set is used below; its Layer list gives every layer
        ' ItemName the output expects.
        Dim EstOutDra() As FileFormat.EstOutDraCtrlxStructure
        '描画レイヤーの設定を読み込み
        EstOutDra = DefaultDataSet.SetDefaultEstOutDra()

        Dim ErrorCode As Integer = 0
        Try
            _command.CommandText = sql
            'クラスReaderにSELECT実行
            myReader = _command.ExecuteReader()
            'レコード数カウント
            recordCount = 0
            ' recordCount is reset and counted again while reading, so from here on it is the
            ' number of rows actually read, and it later grows as defaults are appended. A row
            ' beyond the earlier count would index past the array and end in the general Catch
            ' with 10000.
            Do
                'レコードを読み込む
                'データがなければ終了
                If myReader.Read() = False Then
                    Exit Do
                End If
                recordCount = recordCount + 1

                TableLayer = New FileFormat.EstOutDraLayerxStructure

                ReadFieldCount = myReader.FieldCount
                For n = 0 To ReadFieldCount - 1
                    ' Columns are matched by name and NULL columns are skipped, so a NULL leaves
                    ' that property as a new instance starts it; other columns, such as TblID, are
                    ' ignored.
                    If myReader.IsDBNull(n) = False Then
                        FieldName = myReader.GetName(n)

                        Select Case FieldName
                            Case "ItemName" : TableLayer.ItemName = CStr(myReader("ItemName"))
                            Case "LayerName" : TableLayer.LayerName = CStr(myReader("LayerName"))
                            Case "ColorNo" : TableLayer.ColorNo = CInt(myReader("ColorNo"))
                            Case "LineNo" : TableLayer.LineNo = CInt(myReader("LineNo"))
                        End Select
                    End If
                Next

                ItemName = TableLayer.ItemName
                LayerName = TableLayer.LayerName
                ColorNo = TableLayer.ColorNo
                LineNo = TableLayer.LineNo

                ' Stored at the row's 1-based read position, replacing the placeholder from the
                ' pre-fill.
                Layer(recordCount) = New FileFormat.EstOutDraLayerxStructure(ItemName, LayerName, ColorNo, LineNo)

            Loop

            myReader.Close()

            '表示設定されている
            Dim kisomasterZ As Integer = 0
            ' Each variable ending in Z holds the 1-based index of a loaded row with a given
            ' ItemName, or 0 when no such row was read. They are set only from the rows read
            ' above, so they never point at appended defaults.
            Dim kisosuteZ As Integer = 0
            Dim kisoGuriZ As Integer = 0
            Dim kisoLineZ As Integer = 0
            Dim kisoRebarUZ As Integer = 0
            Dim kisoRebarDZ As Integer = 0
            Dim kisoTunagiZ As Integer = 0

            Dim kuiLineZ As Integer = 0
            Dim toriLineZ As Integer = 0

            Dim hasiLineZ As Integer = 0
            Dim hasiRebarZ As Integer = 0
            Dim hasiAxialZ As Integer = 0
            Dim hasiHoopZ As Integer = 0
            Dim hasiSubHoopZ As Integer = 0
            Dim hasiHabaZ As Integer = 0
            Dim hasiLineSZ As Integer = 0
            Dim hasiBandSZ As Integer = 0

            Dim basePlateZ As Integer = 0
            Dim ankerBoltZ As Integer = 0
            Dim nemakiLineZ As Integer = 0

            Dim hariLineZ As Integer = 0
            Dim hariRebarZ As Integer = 0
            Dim hariStirrupZ As Integer = 0
            Dim hariSubStirrupZ As Integer = 0
            Dim hariHaraZ As Integer = 0
            Dim hariNakaZ As Integer = 0
            Dim hariHabaZ As Integer = 0
            Dim hariLineSZ As Integer = 0

            Dim slabLineZ As Integer = 0

            Dim wallLineZ As Integer = 0
            Dim wallYokoZ As Integer = 0 '壁横筋
            Dim wallTateZ As Integer = 0 '壁縦筋

            Dim kuiJKZ As Integer = 0
            Dim kuiBTZ As Integer = 0
            Dim kuiRebarZ As Integer = 0
            Dim kuiHoopZ As Integer = 0

            Dim braceLineZ As Integer = 0

            Dim tugitePlateZ As Integer = 0
            Dim tugiteBoltZ As Integer = 0

            Dim hasiTugiteLineZ As Integer = 0
            Dim hariTugiteLineZ As Integer = 0

            '定義済み部分のレイヤー
            For i = 1 To recordCount
                ' When an ItemName repeats, the later row wins. KisoJiku sets toriLineZ and a
                ' ToriLine row sets it too, so whichever of the two comes later in read order
                ' decides where LFJiku borrows from. HasiLineRC and HariLineRC also fill the
                ' joint-line indexes used by LCTDhID and LGTDhID.
                Select Case Layer(i).ItemName
                    Case "KisoJiku" : kisomasterZ = i : toriLineZ = i
                    Case "Sute" : kisosuteZ = i
                    Case "Guri" : kisoGuriZ = i
                    Case "KisoLine" : kisoLineZ = i
                    Case "KisoRebarU" : kisoRebarUZ = i
                    Case "KisoRebarD" : kisoRebarDZ = i
                    Case "KisoTunagi" : kisoTunagiZ = i
                    Case "KuiLine" : kuiLineZ = i
                    Case "ToriLine" : toriLineZ = i
                    Case "HasiLineRC" : hasiLineZ = i : hasiTugiteLineZ = i
                    Case "HasiRebar" : hasiRebarZ = i
                    Case "HasiAxial" : hasiAxialZ = i
                    Case "HasiHoop" : hasiHoopZ = i
                    Case "HasiSubHoop" : hasiSubHoopZ = i
                    Case "HasiHaba" : hasiHabaZ = i 'F.HasiHaba
                    Case "HasiLineS" : hasiLineSZ = i 'F.HasiLineS
                    Case "HasiBandS" : hasiBandSZ = i
                    Case "BasePlate" : basePlateZ = i
                    Case "AnkerBolt" : ankerBoltZ = i
                    Case "NemakiLine" : nemakiLineZ = i
                    Case "HariLineRC" : hariLineZ = i : hariTugiteLineZ = i 'V.HariLine
                    Case "HariRebar" : hariRebarZ = i
                    Case "HariStirrup" : hariStirrupZ = i
                    Case "HariSubStirrup" : hariSubStirrupZ = i
                    Case "HariHara" : hariHaraZ = i
                    Case "HariNaka" : hariNakaZ = i 'F.HariNaka
                    Case "HariHaba" : hariHabaZ = i
                    Case "HariLineS" : hariLineSZ = i
                    Case "SlabLine" : slabLineZ = i
                    Case "WallLine" : wallLineZ = i
                    Case "WallYoko" : wallYokoZ = i
                    Case "WallTate" : wallTateZ = i
                    Case "KuiJK" : kuiJKZ = i
                    Case "KuiBT" : kuiBTZ = i
                    Case "KuiRebar" : kuiRebarZ = i
                    Case "KuiHoop" : kuiHoopZ = i
                    Case "BraceLine" : braceLineZ = i
                    Case "TugitePlate" : tugitePlateZ = i
                    Case "TugiteBolt" : tugiteBoltZ = i
                End Select
            Next

            Dim j As Integer
            Dim FlagH As Boolean

            Dim PosLayer As Integer

            ' Walks the default layers from index 1; element 0 is not visited.
            For i = 1 To UBound(EstOutDra(1).OutDra.Layer)
                ' While DrawLayerFuseJikuList is False, each code name listed here is skipped, so
                ' among the mapped names only ToriLine can get a PosLayer above 0 in that mode;
                ' with the flag True these names are appended like any other missing layer.
                If BasicTool.DevelopmentFlag.DrawLayerFuseJikuList = False Then
                    Select Case EstOutDra(1).OutDra.Layer(i).ItemName
                        Case "LtStID", "LtGrID", "LFDnID", "LFTek1", "LFTek2", "LFTek3", "LFPile", "LFJiku", _
                            "LCDnID", "LCTkID", "LCSkID", "LCTek1", "LCTek2", "LCTek3", "LCSDan", "LCSBan", "LCBpID", "LCBpBt", "LCNema", _
                            "LGDnID", "LGTkID", "LGTek1", "LGTek2", "LGTek3", "LGTek4", "LGTek5", "LGSDan", "LGSlab", _
                            "LWDnID", "LWTyID", "LWTtID", "LWTlID", "LWTrID", _
                            "LPDnID", "LPDnJK", "LPDnBT", "LPTkID", "LPT1ID", "LBDnID", _
                            "LCTDnID", "LCTDhID", "LCTFaID", "LCTFbID", "LCTFcID", "LCTFdID", "LCTFeID", "LCTWaID", "LCTWbID", "LCTWcID", "LCTWdID", "LCTWeID", "LCTWfID", _
                            "LGTDnID", "LGTDhID", "LGTFaID", "LGTFbID", "LGTFcID", "LGTFdID", "LGTFeID", "LGTWaID", "LGTWbID", "LGTWcID", "LGTWdID", "LGTWeID", "LGTWfID"

                            '人通口情報レイヤーは移行しない
                            Continue For
                    End Select
                End If

                '--------------------------------
                FlagH = False
                ' The search bound is the current recordCount, which includes defaults appended
                ' earlier in this loop. A default ItemName that appears twice is therefore
                ' appended only once, and an ItemName already loaded from the table is never
                ' duplicated.
                For j = 1 To recordCount
                    If Layer(j).ItemName = EstOutDra(1).OutDra.Layer(i).ItemName Then
                        FlagH = True
                        Exit For
                    End If
                Next j
                '--------------------------------

                If FlagH = False Then 'レイヤーに存在しない
                    ' PosLayer 0 means the default is appended with its own values unchanged.
                    PosLayer = 0
                    Select Case EstOutDra(1).OutDra.Layer(i).ItemName
                        ' Example: loaded rows 1 KisoJiku and 2 Sute with no ToriLine row give
                        ' kisomasterZ = 1, so the default ToriLine takes row 1's colour and line
                        ' type but keeps its own layer name.
                        Case "ToriLine" : PosLayer = kisomasterZ

                        Case "LtStID" : PosLayer = kisosuteZ
                        Case "LtGrID" : PosLayer = kisoGuriZ
                        Case "LFDnID" : PosLayer = kisoLineZ
                        Case "LFTek1" : PosLayer = kisoRebarUZ
                        Case "LFTek2" : PosLayer = kisoRebarDZ
                        Case "LFTek3" : PosLayer = kisoTunagiZ
                        Case "LFPile" : PosLayer = kuiLineZ
                        Case "LFJiku" : PosLayer = toriLineZ
                        Case "LCDnID" : PosLayer = hasiLineZ
                        Case "LCTkID" : PosLayer = hasiRebarZ
                        Case "LCSkID" : PosLayer = hasiAxialZ
                        Case "LCTek1" : PosLayer = hasiHoopZ
                        Case "LCTek2" : PosLayer = hasiSubHoopZ
                        Case "LCTek3" : PosLayer = hasiHabaZ
                        Case "LCSDan" : PosLayer = hasiLineSZ
                        Case "LCSBan" : PosLayer = hasiBandSZ
                        Case "LCBpID" : PosLayer = basePlateZ 'V.BasePlate
                        Case "LCBpBt" : PosLayer = ankerBoltZ 'V.AnkerBolt
                        Case "LCNema" : PosLayer = nemakiLineZ
                        Case "LGDnID" : PosLayer = hariLineZ
                        Case "LGTkID" : PosLayer = hariRebarZ
                        Case "LGTek1" : PosLayer = hariStirrupZ
                        Case "LGTek2" : PosLayer = hariSubStirrupZ
                        Case "LGTek3" : PosLayer = hariHaraZ
                        Case "LGTek4" : PosLayer = hariNakaZ
                        Case "LGTek5" : PosLayer = hariHabaZ
                        Case "LGSDan" : PosLayer = hariLineSZ
                        Case "LGSlab" : PosLayer = slabLineZ
                        Case "LWDnID" : PosLayer = wallLineZ
                        Case "LWTyID" : PosLayer = wallYokoZ
                        Case "LWTtID" : PosLayer = wallTateZ
                        ' The three wall codes LWTtID, LWTlID and LWTrID all borrow from the same
                        ' WallTate row.
                        Case "LWTlID" : PosLayer = wallTateZ
                        Case "LWTrID" : PosLayer = wallTateZ
                        Case "LPDnID" : PosLayer = kuiLineZ
                        Case "LPDnJK" : PosLayer = kuiJKZ
                        Case "LPDnBT" : PosLayer = kuiBTZ
                        Case "LPTkID" : PosLayer = kuiRebarZ
                        Case "LPT1ID" : PosLayer = kuiHoopZ
                        Case "LBDnID" : PosLayer = braceLineZ

                        Case "LCTDnID" : PosLayer = hasiLineZ
                        Case "LCTDhID" : PosLayer = hasiTugiteLineZ
                        ' The joint plate and bolt codes for columns and beams share only two
                        ' loaded rows, TugitePlate and TugiteBolt.
                        Case "LCTFaID" : PosLayer = tugitePlateZ
                        Case "LCTFbID" : PosLayer = tugitePlateZ
                        Case "LCTFcID" : PosLayer = tugiteBoltZ
                        Case "LCTFdID" : PosLayer = tugiteBoltZ
                        Case "LCTFeID" : PosLayer = tugitePlateZ
                        Case "LCTWaID" : PosLayer = tugitePlateZ
                        Case "LCTWbID" : PosLayer = tugiteBoltZ
                        Case "LCTWcID" : PosLayer = tugiteBoltZ
                        Case "LCTWdID" : PosLayer = tugitePlateZ
                        Case "LCTWeID" : PosLayer = tugiteBoltZ
                        Case "LCTWfID" : PosLayer = tugiteBoltZ

                        Case "LGTDnID" : PosLayer = hariLineZ
                        Case "LGTDhID" : PosLayer = hariTugiteLineZ
                        Case "LGTFaID" : PosLayer = tugitePlateZ
                        Case "LGTFbID" : PosLayer = tugitePlateZ
                        Case "LGTFcID" : PosLayer = tugiteBoltZ
                        Case "LGTFdID" : PosLayer = tugiteBoltZ
                        Case "LGTFeID" : PosLayer = tugitePlateZ
                        Case "LGTWaID" : PosLayer = tugitePlateZ
                        Case "LGTWbID" : PosLayer = tugiteBoltZ
                        Case "LGTWcID" : PosLayer = tugiteBoltZ
                        Case "LGTWdID" : PosLayer = tugitePlateZ
                        Case "LGTWeID" : PosLayer = tugiteBoltZ
                        Case "LGTWfID" : PosLayer = tugiteBoltZ
                    End Select

                    Dim layer2 As FileFormat.EstOutDraLayerxStructure
                    layer2 = New FileFormat.EstOutDraLayerxStructure
                    layer2 = EstOutDra(1).OutDra.Layer(i).Clone

                    ' Example with the flag True: rows 1 KisoJiku and 2 Sute and a missing LtStID
                    ' give PosLayer = 2, so the appended entry takes LayerName, ColorNo and LineNo
                    ' from row 2, and only its ItemName comes from the default.
                    If PosLayer > 0 Then
                        If EstOutDra(1).OutDra.Layer(i).ItemName = "ToriLine" Then
                            layer2.ColorNo = Layer(PosLayer).ColorNo
                            layer2.LineNo = Layer(PosLayer).LineNo
                        Else
                            layer2.LayerName = Layer(PosLayer).LayerName
                            layer2.ColorNo = Layer(PosLayer).ColorNo
                            layer2.LineNo = Layer(PosLayer).LineNo
                        End If
                    End If

                    ' Grows the array by one for each appended default. Preserve keeps the loaded
                    ' rows and earlier appends at their indexes, so the Z indexes stay valid.
                    recordCount = recordCount + 1
                    ReDim Preserve Layer(recordCount)
                    ' Only the four fields passed to the constructor carry over into the stored
                    ' entry.
                    Layer(recordCount) = New FileFormat.EstOutDraLayerxStructure(layer2.ItemName, layer2.LayerName, layer2.ColorNo, layer2.LineNo)
                End If
            Next i '図面ID1 

            ' Reached only when the reader returned no rows despite the earlier count and no
            ' default was appended.
            If recordCount = 0 Then
                '定義されていない項目がある
                ErrorCode = 10000
            End If

        Catch SQLex As SQLiteException
            ' SQLite failures return the provider's error code; any other exception stores its
            ' message in _lastErrorMessage and returns 10000. In both cases Layer keeps whatever
            ' was filled before the failure.
            ErrorCode = SQLex.ErrorCode
        Catch ex As Exception
            _lastErrorMessage = ex.Message
            ErrorCode = 10000
        Finally
            ' Closes the reader when an exception left it open after ExecuteReader; on the normal
            ' path it is already closed.
            If myReader IsNot Nothing AndAlso Not myReader.IsClosed Then
                myReader.Close()
            End If
        End Try

        ' 0 unless a Catch or the empty check set a code.
        LoadLayers = ErrorCode
    End Function
End Class
End Namespace
