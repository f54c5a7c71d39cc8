' Trims the end points of one member polygon's solids onto planes taken from the polygons it
' connects to, and merges the trimmed copy into the shared Poly3D model. Guards come first:
' ConnectFlags(3), the record's presence in HaneArray, a matching hatch record, both path nodes
' and section data. Any failed guard jumps to ExitLabel. The first-end cut tries the nokGid,
' TenjoGID, daiGid, TmpGid and TenjoIDArray-only rules in that order, and the first rule that cuts
' skips the rest. The second end is then cut against MuneIDArray polygons. MTF and SBF, built from
' the pattern codes, choose which solids each end may move.
Imports GarroLor
Imports GarroLor.FileFormat

Namespace App.Geometry
Partial Class PolygonSplitter

    ''' <summary>接続する図形の面で部材の立体を切断する</summary>
    ''' <param name="H3DHaiRec">対象図形のレコード番号</param>
    ''' <param name="H3DPoly">対象図形</param>
    ''' <param name="HaneArray">処理対象のレコード番号の配列</param>
    ''' <returns>切断した図形の配列</returns>
    Private Shared Function CutPolygonSolids(ByVal H3DHaiRec As Integer, ByRef H3DPoly As Polygon3DArrayxStructure, ByVal HaneArray() As Integer) As Polygon3DArrayxStructure()
        ' Counts the filled slots of PolyWork, starting from 1. Only one polygon is ever stored
        ' here, so it ends at 0 or 1.
        Dim HaneNum As Integer = 0                              '葺配列インデックス
        ' Result array. It stays Nothing when the connect flag is off; otherwise it is sized to
        ' PolygonCount and trimmed to HaneNum at exit, with slot 0 left unused.
        Dim PolyWork() As Polygon3DArrayxStructure = Nothing    '葺配列
        ' Plane coefficients a, b, c and d written by CalcMartinNewell for the face being tested,
        ' overwritten row by row.
        Dim MNa As Double, MNb As Double, MNc As Double, MNd As Double
        ' Point where the member axis crosses a face plane, written by CalcCrossLinePlane when it
        ' does not return -1.
        Dim tmpX As Double, tmpY As Double, tmpZ As Double
        ' Plane of one TenjoGID row. It is used only to find the height where the axis crosses
        ' that row, never as a cutting plane.
        Dim Shari2MNa As Double, Shari2MNb As Double, Shari2MNc As Double, Shari2MNd As Double
        ' Cutting plane read by every cut loop. It is either the horizontal plane through a chosen
        ' height or, in the TenjoIDArray-only rule, a stored face plane.
        Dim Shari2aMNa As Double, Shari2aMNb As Double, Shari2aMNc As Double, Shari2aMNd As Double
        ' Point where one solid edge meets the cutting plane; it is copied into the solid corner
        ' being moved.
        Dim TmpKaoX1 As Double, TmpKaoY1 As Double, TmpKaoZ1 As Double
        ' Ridge polygon record that gave the highest second-end height; it is passed to
        ' ComputeMaxSectionHeight.
        Dim TopHaiRec As Integer
        Dim i As Integer
        Dim j As Integer
        '
        If Not Poly3D.MemberFlags.ConnectFlags(3) Then Return PolyWork
        ' One slot per polygon plus slot 0; the array is trimmed to HaneNum at ExitLabel.
        ReDim PolyWork(Poly3D.PolygonCount)
        '
        Dim bFlg As Boolean = False
        ' Linear search starting at index 1, so HaneArray(0) is never compared and an array
        ' holding only index 0 never matches.
        For i = 1 To UBound(HaneArray)                          '対象レコードの検索
            If HaneArray(i) = H3DHaiRec Then
                bFlg = True
                Exit For
            End If
        Next i
        ' An unlisted record still reaches ExitLabel, so a one-slot array is passed to
        ' MergePolygonsIntoModel and returned.
        If Not bFlg Then GoTo ExitLabel                         '指定図形ではないので処理しない
        '
        Dim PointX(,) As Double, PointY(,) As Double, PointZ(,) As Double
        ' Single-element placeholders that SetPolygonPoint is later given to fill from H3DPoly.
        PointX = New Double(0, 0) {}
        PointY = New Double(0, 0) {}
        PointZ = New Double(0, 0) {}
        ' Same placeholders for the base polygon; they are filled only when DaiIndex is positive.
        Dim Daix(,) As Double, Daiy(,) As Double, Daiz(,) As Double
        Daix = New Double(0, 0) {}
        Daiy = New Double(0, 0) {}
        Daiz = New Double(0, 0) {}
        ' Set only when a CChai entry's GroupId equals H3DPoly.HaiRec. It is tested together with
        ' the start node before any geometry is read.
        Dim hatchFound As Boolean = False
        '部材情報の取得
        For i = 1 To UBound(Poly3D.AllData.CChai)
            ' A match sets the shared ColumnCoreHatch that every later step reads. If nothing
            ' matches, it keeps its previous value, and the member is not cut.
            If Poly3D.AllData.CChai(i).GroupId = H3DPoly.HaiRec Then
                FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(Poly3D.AllData.CChai(i))
                hatchFound = True
                Exit For
            End If
        Next i
        '土台の取得
        Dim DaiIndex As Integer = SetDataClass.SearchPolyData(New Integer() {0, 2305}, FileFormat.ColumnCoreHatch.GroupId, Poly3D.AllData.PolygonArray)
        Dim DaiPoly As Polygon3DArrayxStructure = Nothing
        '
        '見付部材取得
        Dim MHs As String = SCLib4.RemoveSpaces(FileFormat.ColumnCoreHatch.Fugo)
        ' The node lookups run before hatchFound is checked. A returned ID of 0 is treated as a
        ' missing node and ends processing.
        Dim KeiSNode As KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)     '構造体に経路節点XYZを取得:基点
        If Not hatchFound OrElse KeiSNode.ID = 0 Then GoTo ExitLabel
        Dim KeiENode As KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)     '     〃          :終点
        If KeiENode.ID = 0 Then GoTo ExitLabel
        Dim MKbn As Integer, MYobi As Integer, MHaba As Integer
        ' MKbn, MYobi and MHaba are filled by reference, and only MHaba is read afterwards. For
        ' the end node the outputs go to dummies, so only its success result matters.
        If Not CalcSub.GetNodeCoordinates(KeiSNode, MKbn, MYobi, MHaba, "", "", "") Then GoTo ExitLabel
        '終点節点も求める
        Dim MKbnDummy As Integer, MYobiDummy As Integer, MHabaDummy As Integer
        If Not CalcSub.GetNodeCoordinates(KeiENode, MKbnDummy, MYobiDummy, MHabaDummy, "", "", "") Then GoTo ExitLabel
        ' A return of 0 from the section lookup ends processing with nothing cut.
        If SetDataClass.SetCCCstaData(MHaba, MHs) = 0 Then GoTo ExitLabel
        Dim CCCBPLsta As String = ""
        Call SetDataClass.SetBPLstaData(MHaba, MHs, CCCBPLsta)
        '
        Call SetDataClass.SetPolygonPoint(H3DPoly, PointX, PointY, PointZ)
        ' Ts sizes MTF and SBF as 0 to SolidNum, so each solid index 1 to SolidNum has a flag and
        ' every flag starts False.
        Dim Ts As Integer = H3DPoly.SolidNum
        Dim MTF(Ts), SBF(Ts) As Boolean
        ' DaiPoly stays Nothing unless the GroupId lookup found a polygon, and every base cut
        ' below is guarded by the same DaiIndex test.
        If DaiIndex > 0 Then
            '土台が存在する場合
            DaiPoly = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(DaiIndex))
            Call SetDataClass.SetPolygonPoint(DaiPoly, Daix, Daiy, Daiz)
        End If
        ' KKK(0), KKK(1) and KKK(2) are sizes of consecutive solid blocks starting at solid 1.
        ' Their sum has to stay within SolidNum because the flag arrays are sized by it.
        Dim KKK() As Integer = PolygonBuilder2.BuildPatternCodes(H3DPoly.SolidNum)
        Dim k As Integer = 1
        ' Example: KKK = {2,3,0} gives MTF and SBF to solids 1 and 2. The second block then clears
        ' SBF(1..2) and sets SBF(3..5), and k ends at 6. So MTF marks only the first block, and
        ' SBF ends True only for the last non-empty block.
        If KKK(0) > 0 Then
            For i = k To k + KKK(0) - 1
                MTF(i) = True
                SBF(i) = True
            Next
            k = k + KKK(0)
        End If
        ' Clearing every earlier SBF flag first leaves only this block open to first-end cuts.
        If KKK(1) > 0 Then
            For i = 1 To k - 1
                SBF(i) = False
            Next i
            For i = k To k + KKK(1) - 1
                SBF(i) = True
            Next
            k = k + KKK(1)
        End If
        ' With KKK = {0,0,4} no MTF flag is set, so the second-end cut moves nothing, while
        ' SBF(1..4) still allow first-end cuts.
        If KKK(2) > 0 Then
            For i = 1 To k - 1
                SBF(i) = False
            Next i
            For i = k To k + KKK(2) - 1
                SBF(i) = True
            Next
            k = k + KKK(2)
        End If

        '接続図形のレコード
        Dim TmpGid As Integer = 0
        Dim daiGid As Integer = 0
        Dim nokGid As Integer = 0
        Dim TenjoGID As Integer = 0
        ' Index 0 is a placeholder, so UBound greater than 0 means at least one record was
        ' collected.
        Dim TenjoIDArray() As Integer = New Integer(0) {}
        Dim MuneIDArray() As Integer = New Integer(0) {}

        ' Sorts the connections by the LineID of the connected polygon and, for two kinds, by the
        ' BUI value. Connections with any other LineID or BUI value are ignored.
        For i = 1 To UBound(H3DPoly.Connect)
            Dim TmpHaiRec As Integer = H3DPoly.Connect(i).ConnectHaiRec
            Dim TmpBUI As Integer = H3DPoly.Connect(i).BUI
            Select Case Poly3D.AllData.PolygonArray(TmpHaiRec).LineID
                Case CadLineID.BplPID
                    TenjoGID = TmpHaiRec        '段差図形レコードを取得
                Case CadLineID.ShasID
                    If TmpBUI = 2 Then nokGid = TmpHaiRec   '軒図形レコードを取得
                Case CadLineID.SharID
                    If TmpBUI = 1 Then
                        ' Grows the array by one and appends the record. MuneIDArray feeds only
                        ' the second-end cut.
                        ReDim Preserve MuneIDArray(UBound(MuneIDArray) + 1)
                        MuneIDArray(UBound(MuneIDArray)) = TmpHaiRec '棟図形レコードを取得
                    End If
                    If TmpBUI = 2 Then
                        ' TenjoIDArray feeds the nokGid rule and the TenjoIDArray-only rule of the
                        ' first-end cut.
                        ReDim Preserve TenjoIDArray(UBound(TenjoIDArray) + 1)
                        TenjoIDArray(UBound(TenjoIDArray)) = TmpHaiRec '棟図形レコードを取得
                    End If
                Case CadLineID.KisoID
                    TmpGid = TmpHaiRec
                Case CadLineID.FhasID
                    daiGid = TmpHaiRec
            End Select
        Next
        ' Set by any rule that moves points. It decides at the end whether the polygon is stored
        ' in PolyWork.
        Dim bcheckFlg As Boolean = False
        '==================
        If FileFormat.ColumnCoreHatch.AutoFlagB <> 0 Then '屋根部材自動切断棟判定を参照
            '棟上がりを測定
            If nokGid > 0 And UBound(TenjoIDArray) > 0 Then
                Dim isFlg As Boolean = False
                ' Starts at the lowest Double, so the first real height replaces it.
                Dim maxZ As Double = System.Double.MinValue
                Dim solidTenjoHaiRec As Integer = 0
                For i = 1 To UBound(TenjoIDArray)
                    Dim spx(,) As Double = New Double(0, 0) {}
                    Dim spy(,) As Double = New Double(0, 0) {}
                    Dim spz(,) As Double = New Double(0, 0) {}
                    ' GetShariBoxCoordinate yields one box per row of spx. A row whose column 0
                    ' holds -1 is an arc row: its points in columns 1 and 2 and spy(j, 0) go to
                    ' SetCylinderBox instead.
                    Call CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai, Poly3D.AllData.PolygonArray(TenjoIDArray(i)), spx, spy, spz)
                    Dim distance As Double = Double.MaxValue
                    ' maxH carries the best height so far into this polygon's rows, so the check
                    ' after the row loop only records increases.
                    Dim maxH As Double = maxZ
                    For j = 1 To UBound(spx)
                        Dim dx(4) As Double
                        Dim dy(4) As Double
                        Dim dz(4) As Double
                        ' Arc rows take their corners from SetCylinderBox and other rows from spx,
                        ' spy and spz. In both cases corners 3, 4, 8 and 7 form the quadrilateral
                        ' face being tested.
                        If spx(j, 0) = -1 Then
                            '円弧の場合の経由点を求める
                            Dim pC1(0) As CoordTool.Point3D
                            Call CalcSub.SetCylinderBox(New CoordTool.Point3D(spx(j, 1), spy(j, 1), spz(j, 1)), New CoordTool.Point3D(spx(j, 2), spy(j, 2), spz(j, 2)), spy(j, 0), pC1)
                            dx(1) = pC1(3).x : dy(1) = pC1(3).y : dz(1) = pC1(3).z
                            dx(2) = pC1(4).x : dy(2) = pC1(4).y : dz(2) = pC1(4).z
                            dx(3) = pC1(8).x : dy(3) = pC1(8).y : dz(3) = pC1(8).z
                            dx(4) = pC1(7).x : dy(4) = pC1(7).y : dz(4) = pC1(7).z
                        Else
                            dx(1) = spx(j, 3) : dy(1) = spy(j, 3) : dz(1) = spz(j, 3)
                            dx(2) = spx(j, 4) : dy(2) = spy(j, 4) : dz(2) = spz(j, 4)
                            dx(3) = spx(j, 8) : dy(3) = spy(j, 8) : dz(3) = spz(j, 8)
                            dx(4) = spx(j, 7) : dy(4) = spy(j, 7) : dz(4) = spz(j, 7)
                        End If
                        ' XY extent of the face. It is widened by CalcSub.Tolerance on each side
                        ' and then by a further 0.00001 in the test, so a start point lying on a
                        ' face edge still counts.
                        Dim pbox As New CoordTool.BoundingBox3D
                        CoordTool.MinMax3D(New CoordTool.Point3D(dx(1), dy(1), dz(1)), 0, pbox)
                        CoordTool.MinMax3D(New CoordTool.Point3D(dx(2), dy(2), dz(2)), 0, pbox)
                        CoordTool.MinMax3D(New CoordTool.Point3D(dx(3), dy(3), dz(3)), 0, pbox)
                        CoordTool.MinMax3D(New CoordTool.Point3D(dx(4), dy(4), dz(4)), 0, pbox)
                        ' Plane through the first three face corners. The intersection below is
                        ' computed only when the box and polygon tests pass.
                        Call CoordTool.CalcMartinNewell(dx(1), dy(1), dz(1), dx(2), dy(2), dz(2), dx(3), dy(3), dz(3),
                                                MNa, MNb, MNc, MNd)
                        pbox.Xmin -= CalcSub.Tolerance
                        pbox.Ymin -= CalcSub.Tolerance
                        pbox.Xmax += CalcSub.Tolerance
                        pbox.Ymax += CalcSub.Tolerance
                        ' The cheap box test runs first, then the point-in-polygon test, then the
                        ' axis-plane intersection, all short-circuited by AndAlso. A crossing
                        ' raises maxH only if it is higher.
                        If pbox.Xmin - 0.00001 <= H3DPoly.SinSx And H3DPoly.SinSx <= pbox.Xmax + 0.00001 _
                            AndAlso pbox.Ymin - 0.00001 <= H3DPoly.SinSy And H3DPoly.SinSy <= pbox.Ymax + 0.00001 _
                            AndAlso CoordTool.CalcPointIntoRegion(dx, dy, H3DPoly.SinSx, H3DPoly.SinSy, True) _
                            AndAlso CoordTool.CalcCrossLinePlane(H3DPoly.SinSx, H3DPoly.SinSy, H3DPoly.SinSz, H3DPoly.SinEx, H3DPoly.SinEy, H3DPoly.SinEz, MNa, MNb, MNc, MNd, tmpX, tmpY, tmpZ) <> -1 Then
                            '交点がある
                            isFlg = True
                            If tmpZ > maxH Then
                                maxH = tmpZ
                            End If
                        End If
                        ' Nearest-edge fallback: edges 1-2 and 3-4 are measured in XY from the
                        ' start point. AndAlso binds tighter than OrElse, so an edge wins if it is
                        ' strictly nearer, or within 0.00001 and higher. Because distance starts
                        ' at Double.MaxValue, edge 1-2 of the first row always wins; maxH then
                        ' becomes that edge's mid-height (ends at 300 and 320 give 310), and isFlg
                        ' is set whenever a row exists.
                        Dim edgeDistance As Double = Math.Abs(CoordTool.LinePointDist(dx(1), dy(1), dx(2), dy(2), H3DPoly.SinSx, H3DPoly.SinSy))
                        If distance > edgeDistance OrElse Math.Abs(distance - edgeDistance) < 0.00001 AndAlso maxH < (dz(1) + dz(2)) / 2 Then
                            isFlg = True
                            maxH = (dz(1) + dz(2)) / 2
                            distance = edgeDistance
                        End If
                        edgeDistance = Math.Abs(CoordTool.LinePointDist(dx(3), dy(3), dx(4), dy(4), H3DPoly.SinSx, H3DPoly.SinSy))
                        If distance > edgeDistance OrElse Math.Abs(distance - edgeDistance) < 0.00001 AndAlso maxH < (dz(3) + dz(4)) / 2 Then
                            isFlg = True
                            maxH = (dz(3) + dz(4)) / 2
                            distance = edgeDistance
                        End If
                    Next j
                    ' Keeps the polygon whose rows gave the greatest height; solidTenjoHaiRec
                    ' names the polygon passed on next.
                    If maxZ < maxH Then
                        maxZ = maxH
                        solidTenjoHaiRec = TenjoIDArray(i)
                    End If
                Next i
                If isFlg Then
                    ' Called with the member and the chosen polygon. The plane below uses maxZ as
                    ' it stands after this call.
                    Call ComputeMaxSectionHeight(H3DPoly, Poly3D.AllData.PolygonArray(solidTenjoHaiRec), maxZ)
                    '棟上がり面
                    Call CoordTool.CalcMartinNewell(0, 0, maxZ,
                                            1000, 0, maxZ,
                                            0, 1000, maxZ,
                                            Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd)
                    '
                    '３次元座標への切断処理(上記棟上がりに関する切断情報に基づいて切って行く)
                    For i = 1 To H3DPoly.SolidNum
                        '自部材チェック:開断面以外の部材は切断しない
                        If SBF(i) = False Then GoTo ContinueLLLHane1
                        ' PointNum -1 marks a straight solid with two points. Its point 1 moves to
                        ' where segment 1-2 meets the plane.
                        If H3DPoly.Solids(i).PointNum = -1 Then
                            '
                            '直線の場合の切断処理
                            If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(1).x, H3DPoly.Solids(i).Points(1).y, H3DPoly.Solids(i).Points(1).z,
                                                            H3DPoly.Solids(i).Points(2).x, H3DPoly.Solids(i).Points(2).y, H3DPoly.Solids(i).Points(2).z,
                                                            Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                                            TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                H3DPoly.Solids(i).Points(1).x = TmpKaoX1
                                H3DPoly.Solids(i).Points(1).y = TmpKaoY1
                                H3DPoly.Solids(i).Points(1).z = TmpKaoZ1
                            End If
                        Else
                            ' Box solids pair corner j (1 to 4) with corner j+4 at the other end.
                            ' Each of the four long edges that meets the plane moves its first-end
                            ' corner there, and corners 5 to 8 stay put.
                            For j = 1 To 4
                                If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(j).x, H3DPoly.Solids(i).Points(j).y, H3DPoly.Solids(i).Points(j).z,
                                                                H3DPoly.Solids(i).Points(j + 4).x, H3DPoly.Solids(i).Points(j + 4).y, H3DPoly.Solids(i).Points(j + 4).z,
                                                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                    H3DPoly.Solids(i).Points(j).x = TmpKaoX1
                                    H3DPoly.Solids(i).Points(j).y = TmpKaoY1
                                    H3DPoly.Solids(i).Points(j).z = TmpKaoZ1
                                End If
                            Next j
                        End If
ContinueLLLHane1:
                    Next i
                    ' Marks the polygon as cut and skips the remaining first-end rules.
                    bcheckFlg = True
                    GoTo SkipLabel
                End If
            End If
            ' Reached when the nokGid rule was not applicable or found no height.
            If TenjoGID > 0 Then
                Dim WorkX(,) As Double = New Double(0, 0) {}
                Dim WorkY(,) As Double = New Double(0, 0) {}
                Dim WorkZ(,) As Double = New Double(0, 0) {}
                ' WorkX, WorkY and WorkZ get one row per face of the TenjoGID polygon. Each row is
                ' read as the existing note below describes.
                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(TenjoGID), WorkX, WorkY, WorkZ)
                Dim isFlg As Boolean = False
                Dim maxZ As Double = System.Double.MinValue
                For i = 1 To UBound(WorkX)
                    ' The plane comes from the three points after the halved value in column 0.
                    ' Example: 8 gives halfCount = 4, so points 5, 6 and 7 are used. 5 gives CInt(2.5) = 2
                    ' under banker's rounding, so points 3, 4 and 5 are used.
                    Dim halfCount As Integer = CInt(WorkX(i, 0) / 2)
                    Call CoordTool.CalcMartinNewell(WorkX(i, halfCount + 1), WorkY(i, halfCount + 1), WorkZ(i, halfCount + 1),
                                            WorkX(i, halfCount + 2), WorkY(i, halfCount + 2), WorkZ(i, halfCount + 2),
                                            WorkX(i, halfCount + 3), WorkY(i, halfCount + 3), WorkZ(i, halfCount + 3),
                                            Shari2MNa, Shari2MNb, Shari2MNc, Shari2MNd)
                    ' Each row's plane is intersected with the whole member axis, from start to
                    ' end, and the highest crossing height is kept. No XY containment test limits
                    ' which rows count here.
                    If CoordTool.CalcCrossLinePlane(H3DPoly.SinSx, H3DPoly.SinSy, H3DPoly.SinSz, H3DPoly.SinEx, H3DPoly.SinEy, H3DPoly.SinEz, Shari2MNa, Shari2MNb, Shari2MNc, Shari2MNd, tmpX, tmpY, tmpZ) <> -1 Then
                        '交点がある
                        isFlg = True
                        If maxZ < tmpZ Then
                            maxZ = tmpZ
                        End If
                    End If
                Next
                If isFlg Then
                    ' Horizontal plane at the highest crossing. The loop below moves the first-end
                    ' points of SBF solids, handling straight and box solids as in the nokGid
                    ' rule.
                    Call CoordTool.CalcMartinNewell(0.0#, 0.0#, maxZ,
                                            1000, 0, maxZ,
                                            0.0#, 1000, maxZ,
                                            Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd)
                    '
                    '３次元座標への切断処理
                    For i = 1 To H3DPoly.SolidNum
                        '自部材チェック:開断面以外の部材は切断しない
                        If SBF(i) = False Then GoTo ContinueLLHJL1
                        If H3DPoly.Solids(i).PointNum = -1 Then
                            '直線の場合の切断処理
                            If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(1).x, H3DPoly.Solids(i).Points(1).y, H3DPoly.Solids(i).Points(1).z,
                                                            H3DPoly.Solids(i).Points(2).x, H3DPoly.Solids(i).Points(2).y, H3DPoly.Solids(i).Points(2).z,
                                                            Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                                            TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                H3DPoly.Solids(i).Points(1).x = TmpKaoX1
                                H3DPoly.Solids(i).Points(1).y = TmpKaoY1
                                H3DPoly.Solids(i).Points(1).z = TmpKaoZ1
                            End If
                        Else
                            '
                            'n角形の場合
                            For j = 1 To 4
                                If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(j).x, H3DPoly.Solids(i).Points(j).y, H3DPoly.Solids(i).Points(j).z,
                                                                H3DPoly.Solids(i).Points(j + 4).x, H3DPoly.Solids(i).Points(j + 4).y, H3DPoly.Solids(i).Points(j + 4).z,
                                                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                    H3DPoly.Solids(i).Points(j).x = TmpKaoX1
                                    H3DPoly.Solids(i).Points(j).y = TmpKaoY1
                                    H3DPoly.Solids(i).Points(j).z = TmpKaoZ1
                                End If
                            Next
                        End If
ContinueLLHJL1:
                    Next
                    ' Skips the daiGid, TmpGid and TenjoIDArray-only alternatives.
                    bcheckFlg = True
                    GoTo SkipLabel
                End If
            End If
            ' The daiGid rule ignores SBF and moves the first-end points of every solid in
            ' H3DPoly.
            If daiGid > 0 Then
                Dim WorkX(,) As Double = New Double(0, 0) {}
                Dim WorkY(,) As Double = New Double(0, 0) {}
                Dim WorkZ(,) As Double = New Double(0, 0) {}
                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(daiGid), WorkX, WorkY, WorkZ)
                ' The cut height is the mean Z of corners 5 to 8 of row 1; for example, 100, 100,
                ' 120 and 120 give 110.
                Dim wH As Double = (WorkZ(1, 5) + WorkZ(1, 6) + WorkZ(1, 7) + WorkZ(1, 8)) / 4
                Call CoordTool.CalcMartinNewell(0, 0, wH,
                                        1000, 0, wH,
                                        0, 1000, wH,
                                        Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd)

                ' Solid 1's PointNum alone decides whether straight or box handling is used for
                ' every solid.
                If H3DPoly.Solids(1).PointNum = -1 Then
                    ' These loops run to UBound(H3DPoly.Solids) rather than SolidNum.
                    For i = 1 To UBound(H3DPoly.Solids)
                        If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(1).x, H3DPoly.Solids(i).Points(1).y, H3DPoly.Solids(i).Points(1).z,
                            H3DPoly.Solids(i).Points(2).x, H3DPoly.Solids(i).Points(2).y, H3DPoly.Solids(i).Points(2).z,
                            Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                            TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                            H3DPoly.Solids(i).Points(1).x = TmpKaoX1
                            H3DPoly.Solids(i).Points(1).y = TmpKaoY1
                            H3DPoly.Solids(i).Points(1).z = TmpKaoZ1
                        End If
                    Next
                Else
                    For i = 1 To UBound(H3DPoly.Solids)
                        For j = 1 To 4
                            If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(j).x, H3DPoly.Solids(i).Points(j).y, H3DPoly.Solids(i).Points(j).z,
                                H3DPoly.Solids(i).Points(j + 4).x, H3DPoly.Solids(i).Points(j + 4).y, H3DPoly.Solids(i).Points(j + 4).z,
                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                H3DPoly.Solids(i).Points(j).x = TmpKaoX1
                                H3DPoly.Solids(i).Points(j).y = TmpKaoY1
                                H3DPoly.Solids(i).Points(j).z = TmpKaoZ1
                            End If
                        Next
                    Next
                End If
                ' The base polygon found by the GroupId lookup is cut at the same height, each of
                ' its solids chosen by its own PointNum.
                If DaiIndex > 0 Then
                    For i = 1 To UBound(DaiPoly.Solids)
                        If DaiPoly.Solids(i).PointNum = -1 Then
                            If CoordTool.CalcCrossLinePlane(DaiPoly.Solids(i).Points(1).x, DaiPoly.Solids(i).Points(1).y, DaiPoly.Solids(i).Points(1).z,
                                DaiPoly.Solids(i).Points(2).x, DaiPoly.Solids(i).Points(2).y, DaiPoly.Solids(i).Points(2).z,
                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                DaiPoly.Solids(i).Points(1).x = TmpKaoX1
                                DaiPoly.Solids(i).Points(1).y = TmpKaoY1
                                DaiPoly.Solids(i).Points(1).z = TmpKaoZ1
                            End If
                        Else
                            For j = 1 To 4
                                If CoordTool.CalcCrossLinePlane(DaiPoly.Solids(i).Points(j).x, DaiPoly.Solids(i).Points(j).y, DaiPoly.Solids(i).Points(j).z,
                                DaiPoly.Solids(i).Points(j + 4).x, DaiPoly.Solids(i).Points(j + 4).y, DaiPoly.Solids(i).Points(j + 4).z,
                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                    DaiPoly.Solids(i).Points(j).x = TmpKaoX1
                                    DaiPoly.Solids(i).Points(j).y = TmpKaoY1
                                    DaiPoly.Solids(i).Points(j).z = TmpKaoZ1
                                End If
                            Next
                        End If
                    Next
                End If
                ' No jump is needed because this branch already ends just before SkipLabel.
                bcheckFlg = True
            ElseIf TmpGid > 0 Then
                Dim WorkX(,) As Double = New Double(0, 0) {}
                Dim WorkY(,) As Double = New Double(0, 0) {}
                Dim WorkZ(,) As Double = New Double(0, 0) {}
                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(TmpGid), WorkX, WorkY, WorkZ)
                ' Unlike the daiGid rule, which reads row 1, this rule averages the Z of corners 5
                ' to 8 in the last row.
                Dim LastRow As Integer = UBound(WorkX)
                Dim wH As Double = (WorkZ(LastRow, 5) + WorkZ(LastRow, 6) + WorkZ(LastRow, 7) + WorkZ(LastRow, 8)) / 4
                Call CoordTool.CalcMartinNewell(0, 0, wH,
                                        1000, 0, wH,
                                        0, 1000, wH,
                                        Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd)

                ' Every solid is cut, each chosen by its own PointNum. The moved coordinates are
                ' copied into PointX, PointY and PointZ at the same solid and corner indices,
                ' keeping them in step with the solids.
                For i = 1 To UBound(H3DPoly.Solids)
                    If H3DPoly.Solids(i).PointNum = -1 Then
                        If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(1).x, H3DPoly.Solids(i).Points(1).y, H3DPoly.Solids(i).Points(1).z,
                            H3DPoly.Solids(i).Points(2).x, H3DPoly.Solids(i).Points(2).y, H3DPoly.Solids(i).Points(2).z,
                            Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                            TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                            H3DPoly.Solids(i).Points(1).x = TmpKaoX1
                            PointX(i, 1) = TmpKaoX1
                            H3DPoly.Solids(i).Points(1).y = TmpKaoY1
                            PointY(i, 1) = TmpKaoY1
                            H3DPoly.Solids(i).Points(1).z = TmpKaoZ1
                            PointZ(i, 1) = TmpKaoZ1
                        End If
                    Else
                        For j = 1 To 4
                            If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(j).x, H3DPoly.Solids(i).Points(j).y, H3DPoly.Solids(i).Points(j).z,
                                H3DPoly.Solids(i).Points(j + 4).x, H3DPoly.Solids(i).Points(j + 4).y, H3DPoly.Solids(i).Points(j + 4).z,
                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                H3DPoly.Solids(i).Points(j).x = TmpKaoX1
                                PointX(i, j) = TmpKaoX1
                                H3DPoly.Solids(i).Points(j).y = TmpKaoY1
                                PointY(i, j) = TmpKaoY1
                                H3DPoly.Solids(i).Points(j).z = TmpKaoZ1
                                PointZ(i, j) = TmpKaoZ1
                            End If
                        Next
                    End If
                Next
                ' The base polygon is cut at the same height, and its moved points are copied into
                ' Daix, Daiy and Daiz the same way.
                If DaiIndex > 0 Then
                    For i = 1 To UBound(DaiPoly.Solids)
                        If DaiPoly.Solids(i).PointNum = -1 Then
                            If CoordTool.CalcCrossLinePlane(DaiPoly.Solids(i).Points(1).x, DaiPoly.Solids(i).Points(1).y, DaiPoly.Solids(i).Points(1).z,
                                DaiPoly.Solids(i).Points(2).x, DaiPoly.Solids(i).Points(2).y, DaiPoly.Solids(i).Points(2).z,
                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                DaiPoly.Solids(i).Points(1).x = TmpKaoX1
                                Daix(i, 1) = TmpKaoX1
                                DaiPoly.Solids(i).Points(1).y = TmpKaoY1
                                Daiy(i, 1) = TmpKaoY1
                                DaiPoly.Solids(i).Points(1).z = TmpKaoZ1
                                Daiz(i, 1) = TmpKaoZ1
                            End If
                        Else
                            For j = 1 To 4
                                If CoordTool.CalcCrossLinePlane(DaiPoly.Solids(i).Points(j).x, DaiPoly.Solids(i).Points(j).y, DaiPoly.Solids(i).Points(j).z,
                                DaiPoly.Solids(i).Points(j + 4).x, DaiPoly.Solids(i).Points(j + 4).y, DaiPoly.Solids(i).Points(j + 4).z,
                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                    DaiPoly.Solids(i).Points(j).x = TmpKaoX1
                                    Daix(i, j) = TmpKaoX1
                                    DaiPoly.Solids(i).Points(j).y = TmpKaoY1
                                    Daiy(i, j) = TmpKaoY1
                                    DaiPoly.Solids(i).Points(j).z = TmpKaoZ1
                                    Daiz(i, j) = TmpKaoZ1
                                End If
                            Next
                        End If
                    Next
                End If
                bcheckFlg = True
            ElseIf UBound(TenjoIDArray) > 0 Then
                Dim isFlg As Boolean = False
                Dim isFlg1 As Boolean = False
                ' Starts at the highest Double; each hit near an edge midpoint and each row-loop
                ' result only ever lower it.
                Dim maxZ As Double = System.Double.MaxValue
                Dim sTmpX As Double = 0, sTmpY As Double = 0, sTmpZ As Double = 0
                ' sTmpX, sTmpY, sTmpZ and lastDistance store the a, b, c and d of the
                ' opposite-face plane chosen so far. lastZ holds the height of the crossing that
                ' chose it.
                Dim lastDistance As Double = 0,
                    MNa2 As Double = 0, MNb2 As Double = 0, MNc2 As Double = 0, MNd2 As Double = 0,
                    lastZ As Double = System.Double.MinValue
                For i = 1 To UBound(TenjoIDArray)
                    Dim spx(,) As Double = New Double(0, 0) {}
                    Dim spy(,) As Double = New Double(0, 0) {}
                    Dim spz(,) As Double = New Double(0, 0) {}
                    Call CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai, Poly3D.AllData.PolygonArray(TenjoIDArray(i)), spx, spy, spz)
                    Dim distance As Double = Double.MaxValue
                    Dim maxH As Double = maxZ
                    For j = 1 To UBound(spx)
                        Dim dx(4) As Double
                        Dim dy(4) As Double
                        Dim dz(4) As Double
                        Dim dx2(4) As Double
                        Dim dy2(4) As Double
                        Dim dz2(4) As Double
                        ' This rule tests corners 1, 2, 6 and 5 as the face and uses corners 4, 3,
                        ' 7 and 8 as the opposite face, the reverse pairing of the nokGid rule.
                        If spx(j, 0) = -1 Then
                            '円弧の場合の経由点を求める
                            Dim pC1(0) As CoordTool.Point3D
                            Call CalcSub.SetCylinderBox(New CoordTool.Point3D(spx(j, 1), spy(j, 1), spz(j, 1)), New CoordTool.Point3D(spx(j, 2), spy(j, 2), spz(j, 2)), spy(j, 0), pC1)
                            dx(1) = pC1(1).x : dy(1) = pC1(1).y : dz(1) = pC1(1).z
                            dx(2) = pC1(2).x : dy(2) = pC1(2).y : dz(2) = pC1(2).z
                            dx(3) = pC1(6).x : dy(3) = pC1(6).y : dz(3) = pC1(6).z
                            dx(4) = pC1(5).x : dy(4) = pC1(5).y : dz(4) = pC1(5).z
                            dx2(1) = pC1(4).x : dy2(1) = pC1(4).y : dz2(1) = pC1(4).z
                            dx2(2) = pC1(3).x : dy2(2) = pC1(3).y : dz2(2) = pC1(3).z
                            dx2(3) = pC1(7).x : dy2(3) = pC1(7).y : dz2(3) = pC1(7).z
                            dx2(4) = pC1(8).x : dy2(4) = pC1(8).y : dz2(4) = pC1(8).z
                        Else
                            dx(1) = spx(j, 1) : dy(1) = spy(j, 1) : dz(1) = spz(j, 1)
                            dx(2) = spx(j, 2) : dy(2) = spy(j, 2) : dz(2) = spz(j, 2)
                            dx(3) = spx(j, 6) : dy(3) = spy(j, 6) : dz(3) = spz(j, 6)
                            dx(4) = spx(j, 5) : dy(4) = spy(j, 5) : dz(4) = spz(j, 5)
                            dx2(1) = spx(j, 4) : dy2(1) = spy(j, 4) : dz2(1) = spz(j, 4)
                            dx2(2) = spx(j, 3) : dy2(2) = spy(j, 3) : dz2(2) = spz(j, 3)
                            dx2(3) = spx(j, 7) : dy2(3) = spy(j, 7) : dz2(3) = spz(j, 7)
                            dx2(4) = spx(j, 8) : dy2(4) = spy(j, 8) : dz2(4) = spz(j, 8)
                        End If
                        Dim pbox As New CoordTool.BoundingBox3D
                        CoordTool.MinMax3D(New CoordTool.Point3D(dx(1), dy(1), dz(1)), 0, pbox)
                        CoordTool.MinMax3D(New CoordTool.Point3D(dx(2), dy(2), dz(2)), 0, pbox)
                        CoordTool.MinMax3D(New CoordTool.Point3D(dx(3), dy(3), dz(3)), 0, pbox)
                        CoordTool.MinMax3D(New CoordTool.Point3D(dx(4), dy(4), dz(4)), 0, pbox)
                        ' XY midpoints of edges 1-2 and 3-4, used to tell whether a crossing lies
                        ' at either edge of the face.
                        Dim ccx As Double = (dx(1) + dx(2)) / 2
                        Dim ccy As Double = (dy(1) + dy(2)) / 2
                        Dim ccx2 As Double = (dx(3) + dx(4)) / 2
                        Dim ccy2 As Double = (dy(3) + dy(4)) / 2
                        '
                        Call CoordTool.CalcMartinNewell(dx(1), dy(1), dz(1), dx(2), dy(2), dz(2), dx(3), dy(3), dz(3),
                                                            MNa, MNb, MNc, MNd)
                        ' Plane of the opposite face. It is kept only if a crossing lies away from
                        ' both edge midpoints.
                        Call CoordTool.CalcMartinNewell(dx2(1), dy2(1), dz2(1), dx2(2), dy2(2), dz2(2), dx2(3), dy2(3), dz2(3),
                                                            MNa2, MNb2, MNc2, MNd2)
                        ' Unlike the nokGid rule, the XY box is not widened here, so the start
                        ' point must lie within the face's exact extent.
                        If pbox.Xmin <= H3DPoly.SinSx And H3DPoly.SinSx <= pbox.Xmax AndAlso pbox.Ymin <= H3DPoly.SinSy And H3DPoly.SinSy <= pbox.Ymax AndAlso CoordTool.CalcPointIntoRegion(dx, dy, H3DPoly.SinSx, H3DPoly.SinSy, True) AndAlso CoordTool.CalcCrossLinePlane(H3DPoly.SinSx, H3DPoly.SinSy, H3DPoly.SinSz, H3DPoly.SinEx, H3DPoly.SinEy, H3DPoly.SinEz, MNa, MNb, MNc, MNd, tmpX, tmpY, tmpZ) <> -1 Then
                            '交点がある
                            Dim TolerenceAngle As Double = CalcSub.Tolerance
                            Dim ccDist As Double = CoordTool.PointPointDist(ccx, ccy, ccx2, ccy2)
                            If ccDist / 2 < CalcSub.Tolerance Then TolerenceAngle = ccDist / 4
                            ' A crossing near an edge midpoint sets a horizontal cut at its own
                            ' height. Otherwise the highest such crossing keeps its opposite-face
                            ' plane for a sloped cut.
                            If CoordTool.PointPointDist(ccx, ccy, tmpX, tmpY) <= TolerenceAngle OrElse CoordTool.PointPointDist(ccx2, ccy2, tmpX, tmpY) <= TolerenceAngle Then
                                isFlg1 = True
                                maxZ = tmpZ
                            ElseIf lastZ < tmpZ Then
                                isFlg = True
                                sTmpX = MNa2
                                sTmpY = MNb2
                                sTmpZ = MNc2
                                lastDistance = MNd2
                                lastZ = tmpZ
                            End If
                        ElseIf Not isFlg Then
                            Dim edgeDistance As Double = Math.Abs(CoordTool.LinePointDist(dx(1), dy(1), dx(2), dy(2), H3DPoly.SinSx, H3DPoly.SinSy))
                            If distance > edgeDistance OrElse (Math.Abs(distance - edgeDistance) < 0.00001 AndAlso maxH > (dz(1) + dz(2)) / 2) Then
                                isFlg1 = True
                                maxH = (dz(1) + dz(2)) / 2
                                distance = edgeDistance
                            End If
                            edgeDistance = Math.Abs(CoordTool.LinePointDist(dx(3), dy(3), dx(4), dy(4), H3DPoly.SinSx, H3DPoly.SinSy))
                            If distance > edgeDistance OrElse (Math.Abs(distance - edgeDistance) < 0.00001 AndAlso maxH > (dz(3) + dz(4)) / 2) Then
                                isFlg1 = True
                                maxH = (dz(3) + dz(4)) / 2
                                distance = edgeDistance
                            End If
                        End If
                    Next j
                    ' Keeps the lowest height found across the TenjoIDArray polygons.
                    If maxZ > maxH Then maxZ = maxH
                Next i
                '棟上がり面
                If isFlg1 OrElse isFlg Then
                    ' When both flags are set, the stored sloped plane assigned next replaces this
                    ' horizontal plane.
                    If isFlg1 Then
                        Call CoordTool.CalcMartinNewell(0, 0, maxZ,
                                                1000, 0, maxZ,
                                                0, 1000, maxZ,
                                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd)
                    End If
                    If isFlg Then
                        Shari2aMNa = sTmpX
                        Shari2aMNb = sTmpY
                        Shari2aMNc = sTmpZ
                        Shari2aMNd = lastDistance
                    End If
                    ' Same cut loop as the nokGid rule, limited to SBF solids and using whichever
                    ' plane was chosen above.
                    For i = 1 To H3DPoly.SolidNum
                        '自部材チェック:開断面以外の部材は切断しない
                        If SBF(i) = False Then GoTo ContinueLLHANE1
                        If H3DPoly.Solids(i).PointNum = -1 Then
                            If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(1).x, H3DPoly.Solids(i).Points(1).y, H3DPoly.Solids(i).Points(1).z,
                                                            H3DPoly.Solids(i).Points(2).x, H3DPoly.Solids(i).Points(2).y, H3DPoly.Solids(i).Points(2).z,
                                                            Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                                            TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                H3DPoly.Solids(i).Points(1).x = TmpKaoX1
                                H3DPoly.Solids(i).Points(1).y = TmpKaoY1
                                H3DPoly.Solids(i).Points(1).z = TmpKaoZ1
                            End If
                        Else
                            For j = 1 To 4
                                If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(j).x, H3DPoly.Solids(i).Points(j).y, H3DPoly.Solids(i).Points(j).z,
                                                                H3DPoly.Solids(i).Points(j + 4).x, H3DPoly.Solids(i).Points(j + 4).y, H3DPoly.Solids(i).Points(j + 4).z,
                                                                Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                                                TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                    H3DPoly.Solids(i).Points(j).x = TmpKaoX1
                                    H3DPoly.Solids(i).Points(j).y = TmpKaoY1
                                    H3DPoly.Solids(i).Points(j).z = TmpKaoZ1
                                End If
                            Next j
                        End If
ContinueLLHANE1:
                    Next i
                    bcheckFlg = True
                    GoTo SkipLabel
                End If

            End If
        End If
' Every first-end path meets here, whether or not a cut happened.
SkipLabel:
        '==================
        '頭側の切断
        If FileFormat.ColumnCoreHatch.AutoFlagT <> 0 AndAlso UBound(MuneIDArray) > 0 Then
            Dim isFlg As Boolean = False
            ' As in the nokGid rule, the highest height over all ridge polygons wins.
            Dim maxZ As Double = System.Double.MinValue
            For i = 1 To UBound(MuneIDArray)
                Dim spx(,) As Double = New Double(0, 0) {}
                Dim spy(,) As Double = New Double(0, 0) {}
                Dim spz(,) As Double = New Double(0, 0) {}
                Call CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai, Poly3D.AllData.PolygonArray(MuneIDArray(i)), spx, spy, spz)
                Dim distance As Double = Double.MaxValue
                Dim maxH As Double = maxZ
                For j = 1 To UBound(spx)
                    Dim dx(4) As Double
                    Dim dy(4) As Double
                    Dim dz(4) As Double
                    Dim dx2(4) As Double
                    Dim dy2(4) As Double
                    Dim dz2(4) As Double
                    ' The face is corners 3, 4, 8 and 7, as in the nokGid rule. dx2, dy2 and dz2
                    ' are filled from corners 1, 2, 6 and 5.
                    If spx(j, 0) = -1 Then
                        '円弧の場合の経由点を求める
                        Dim pC1(0) As CoordTool.Point3D
                        Call CalcSub.SetCylinderBox(New CoordTool.Point3D(spx(j, 1), spy(j, 1), spz(j, 1)), New CoordTool.Point3D(spx(j, 2), spy(j, 2), spz(j, 2)), spy(j, 0), pC1)
                        dx(1) = pC1(3).x : dy(1) = pC1(3).y : dz(1) = pC1(3).z
                        dx(2) = pC1(4).x : dy(2) = pC1(4).y : dz(2) = pC1(4).z
                        dx(3) = pC1(8).x : dy(3) = pC1(8).y : dz(3) = pC1(8).z
                        dx(4) = pC1(7).x : dy(4) = pC1(7).y : dz(4) = pC1(7).z
                        dx2(1) = pC1(1).x : dy2(1) = pC1(1).y : dz2(1) = pC1(1).z
                        dx2(2) = pC1(2).x : dy2(2) = pC1(2).y : dz2(2) = pC1(2).z
                        dx2(3) = pC1(6).x : dy2(3) = pC1(6).y : dz2(3) = pC1(6).z
                        dx2(4) = pC1(5).x : dy2(4) = pC1(5).y : dz2(4) = pC1(5).z
                    Else
                        dx(1) = spx(j, 3) : dy(1) = spy(j, 3) : dz(1) = spz(j, 3)
                        dx(2) = spx(j, 4) : dy(2) = spy(j, 4) : dz(2) = spz(j, 4)
                        dx(3) = spx(j, 8) : dy(3) = spy(j, 8) : dz(3) = spz(j, 8)
                        dx(4) = spx(j, 7) : dy(4) = spy(j, 7) : dz(4) = spz(j, 7)
                        dx2(1) = spx(j, 1) : dy2(1) = spy(j, 1) : dz2(1) = spz(j, 1)
                        dx2(2) = spx(j, 2) : dy2(2) = spy(j, 2) : dz2(2) = spz(j, 2)
                        dx2(3) = spx(j, 6) : dy2(3) = spy(j, 6) : dz2(3) = spz(j, 6)
                        dx2(4) = spx(j, 5) : dy2(4) = spy(j, 5) : dz2(4) = spz(j, 5)
                    End If
                    Dim pbox As New CoordTool.BoundingBox3D
                    CoordTool.MinMax3D(New CoordTool.Point3D(dx(1), dy(1), dz(1)), 0, pbox)
                    CoordTool.MinMax3D(New CoordTool.Point3D(dx(2), dy(2), dz(2)), 0, pbox)
                    CoordTool.MinMax3D(New CoordTool.Point3D(dx(3), dy(3), dz(3)), 0, pbox)
                    CoordTool.MinMax3D(New CoordTool.Point3D(dx(4), dy(4), dz(4)), 0, pbox)
                    Call CoordTool.CalcMartinNewell(dx(1), dy(1), dz(1), dx(2), dy(2), dz(2), dx(3), dy(3), dz(3),
                                                        MNa, MNb, MNc, MNd)
                    pbox.Xmin -= CalcSub.Tolerance
                    pbox.Ymin -= CalcSub.Tolerance
                    pbox.Xmax += CalcSub.Tolerance
                    pbox.Ymax += CalcSub.Tolerance
                    ' Tests the end point against the tolerance-widened box, without the extra
                    ' 0.00001 margin used in the nokGid rule.
                    If pbox.Xmin <= H3DPoly.SinEx And H3DPoly.SinEx <= pbox.Xmax AndAlso pbox.Ymin <= H3DPoly.SinEy And H3DPoly.SinEy <= pbox.Ymax Then
                        ' Stretches the face by Tolerance at both ends along its longer XY
                        ' direction, so an end point on the edge falls inside. Example: dx(1) = 0,
                        ' dx(3) = 10 and a Y difference of 2 move corners 1 and 2 to -Tolerance
                        ' and corners 3 and 4 to 10 + Tolerance. The edge distances below also use
                        ' the stretched corners.
                        If Math.Abs(dx(3) - dx(1)) > Math.Abs(dy(3) - dy(1)) Then
                            If dx(3) > dx(1) Then
                                dx(1) -= CalcSub.Tolerance
                                dx(2) -= CalcSub.Tolerance
                                dx(3) += CalcSub.Tolerance
                                dx(4) += CalcSub.Tolerance
                            Else
                                dx(1) += CalcSub.Tolerance
                                dx(2) += CalcSub.Tolerance
                                dx(3) -= CalcSub.Tolerance
                                dx(4) -= CalcSub.Tolerance
                            End If
                        ElseIf dy(3) > dy(1) Then
                            dy(1) -= CalcSub.Tolerance
                            dy(2) -= CalcSub.Tolerance
                            dy(3) += CalcSub.Tolerance
                            dy(4) += CalcSub.Tolerance
                        Else
                            dy(1) += CalcSub.Tolerance
                            dy(2) += CalcSub.Tolerance
                            dy(3) -= CalcSub.Tolerance
                            dy(4) -= CalcSub.Tolerance
                        End If
                        ' The crossing still uses the plane computed from the unstretched corners,
                        ' since MNa to MNd were set before stretching.
                        If CoordTool.CalcPointIntoRegion(dx, dy, H3DPoly.SinEx, H3DPoly.SinEy, True) AndAlso CoordTool.CalcCrossLinePlane(H3DPoly.SinSx, H3DPoly.SinSy, H3DPoly.SinSz, H3DPoly.SinEx, H3DPoly.SinEy, H3DPoly.SinEz, MNa, MNb, MNc, MNd, tmpX, tmpY, tmpZ) <> -1 Then
                            '交点がある
                            isFlg = True
                            If tmpZ > maxH Then
                                maxH = tmpZ
                            End If
                        End If
                    End If
                    ' And and Or do not short-circuit here, and And binds tighter than Or. So an
                    ' edge wins if it is nearer by more than 0.001, or within 0.001 and higher.
                    ' Example: 5.0 against 5.0005 is a tie settled by height.
                    Dim DistTol As Double = 0.001
                    Dim edgeDistance As Double = Math.Abs(CoordTool.LinePointDist(dx(1), dy(1), dx(2), dy(2), H3DPoly.SinEx, H3DPoly.SinEy))
                    If distance > edgeDistance And Math.Abs(distance - edgeDistance) > DistTol Or Math.Abs(distance - edgeDistance) < DistTol And maxH < (dz(1) + dz(2)) / 2 Then
                        isFlg = True
                        maxH = (dz(1) + dz(2)) / 2
                        distance = edgeDistance
                    End If
                    edgeDistance = Math.Abs(CoordTool.LinePointDist(dx(3), dy(3), dx(4), dy(4), H3DPoly.SinEx, H3DPoly.SinEy))
                    If distance > edgeDistance And Math.Abs(distance - edgeDistance) > DistTol Or Math.Abs(distance - edgeDistance) < DistTol And maxH < (dz(3) + dz(4)) / 2 Then
                        isFlg = True
                        maxH = (dz(3) + dz(4)) / 2
                        distance = edgeDistance
                    End If
                Next j
                ' Keeps the ridge polygon with the greatest height in TopHaiRec.
                If maxZ < maxH Then
                    maxZ = maxH
                    TopHaiRec = MuneIDArray(i)
                End If
            Next i
            ' Runs even when isFlg is False, and before the decision whether to cut.
            Call ComputeMaxSectionHeight(H3DPoly, Poly3D.AllData.PolygonArray(TopHaiRec), maxZ)
            If isFlg Then
                ' Horizontal plane at maxZ as it stands after ComputeMaxSectionHeight.
                Call CoordTool.CalcMartinNewell(0, 0, maxZ,
                                        1000, 0, maxZ,
                                        0, 1000, maxZ,
                                        Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd)
                For i = 1 To H3DPoly.SolidNum
                    ' Only solids flagged MTF, the first pattern block, move at this end.
                    If MTF(i) = False Then GoTo ContinueTopHane1
                    ' Straight solids move point 2 onto the plane, the opposite point from the
                    ' first-end cuts.
                    If H3DPoly.Solids(i).PointNum = -1 Then
                        '直線の場合の切断処理
                        If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(1).x, H3DPoly.Solids(i).Points(1).y, H3DPoly.Solids(i).Points(1).z,
                                                        H3DPoly.Solids(i).Points(2).x, H3DPoly.Solids(i).Points(2).y, H3DPoly.Solids(i).Points(2).z,
                                                        Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                                        TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                            H3DPoly.Solids(i).Points(2).x = TmpKaoX1
                            H3DPoly.Solids(i).Points(2).y = TmpKaoY1
                            H3DPoly.Solids(i).Points(2).z = TmpKaoZ1
                        End If
                    Else
                        ' Box solids move corners 5 to 8 along the edges from corners 1 to 4.
                        For j = 5 To 8
                            If CoordTool.CalcCrossLinePlane(H3DPoly.Solids(i).Points(j - 4).x, H3DPoly.Solids(i).Points(j - 4).y, H3DPoly.Solids(i).Points(j - 4).z,
                                                            H3DPoly.Solids(i).Points(j).x, H3DPoly.Solids(i).Points(j).y, H3DPoly.Solids(i).Points(j).z,
                                                            Shari2aMNa, Shari2aMNb, Shari2aMNc, Shari2aMNd,
                                                            TmpKaoX1, TmpKaoY1, TmpKaoZ1) <> -1 Then
                                H3DPoly.Solids(i).Points(j).x = TmpKaoX1
                                H3DPoly.Solids(i).Points(j).y = TmpKaoY1
                                H3DPoly.Solids(i).Points(j).z = TmpKaoZ1
                            End If
                        Next j
                    End If
ContinueTopHane1:
                Next i
                bcheckFlg = True
            End If
        End If
        ' Stores a copy of H3DPoly made by SetPolygonData in slot 1. H3DPoly was changed in place
        ' and is passed ByRef, so the caller sees the moved points too.
        If bcheckFlg Then
            HaneNum = HaneNum + 1
            PolyWork(HaneNum) = SetDataClass.SetPolygonData(H3DPoly)
        End If
ExitLabel:
        ' Trims the array to HaneNum; with no cut, only the unused slot 0 remains.
        ReDim Preserve PolyWork(HaneNum)
        ' The trimmed array goes to MergePolygonsIntoModel even when no cut happened, and is then
        ' returned.
        Call Poly3D.MergePolygonsIntoModel(PolyWork)
        Return PolyWork
    End Function

End Class
End Namespace
