' Builds slit hatch records for one element outline: it picks edge groups from the outline and
' from the LineCNT four-corner lines, turns each picked edge piece into a thin quad offset from
' it, and writes each quad as an eight-point record with an inner and an outer face. Data moves
' from the outline points and corner arrays through a reference frame (pa1, pa2, BasePoint,
' LinePoint), then into top, bottom, left and right edge lists, then through plane clipping of the
' nearest and farthest line edges, and finally into six flag-driven output groups held in parallel
' point arrays. The FileFormat.WebWallHatch.Slit flags decide which groups are emitted and the
' signed face code each record carries. MovePoint is shared scratch, so LinePoint has to be built
' from it before the plane intersections and the final loop overwrite it.
Imports GarroLor
Imports GarroLor.CoordTool

Namespace App.Geometry
Partial Friend Class ElementGeometryBuilder

    ''' <summary>
    ''' スリット経路をメッシュデータに変換し、配列に書き込む(1～4内側、5～8外側）
    ''' </summary>
    ''' <param name="p_HNML">方向</param>
    ''' <param name="p_MaxDH_inner">内側への移動量</param>
    ''' <param name="p_MaxDH_outer">外側への移動量</param>
    ''' <param name="RZh_MainCood">座標変換データ</param>
    ''' <param name="RZh_BackCood">逆変換データ</param>
    ''' <param name="Hrzk_Mesh">外形座標</param>
    ''' <param name="LineCNT">直線の数</param>
    ''' <param name="LineInCrs">直線の各隅のX座標</param>
    ''' <param name="LineOutCrs">直線の各隅のY座標</param>
    ''' <param name="入射境界線属性">直線の各隅のZ座標</param>
    ''' <param name="LineRecordNO">書き込み個数（戻り値）</param>
    ''' <param name="HszNNNyw">書き込みX座標(0列目は点数）</param>
    ''' <param name="HszI02yw">書き込みY座標(0列目は面番号）</param>
    ''' <param name="HszI55yw">書き込みZ座標</param>
    ''' <remarks></remarks>
    Private Shared Sub BuildSlitPath(p_HNML As Vector3D, p_MaxDH_inner As Double, p_MaxDH_outer As Double,
                                     RZh_MainCood As Double(,), RZh_BackCood As Double(,), Hrzk_Mesh As Point3D(), LineCNT As Integer,
                                     LineInCrs As Double(,), LineOutCrs As Double(,), 入射境界線属性 As Double(,),
                                     ByRef LineRecordNO As Integer, ByRef HszNNNyw As Double(,), ByRef HszI02yw As Double(,), ByRef HszI55yw As Double(,))
        ' pa1 and pa2 are the first two outline points, so Hrzk_Mesh must hold at least two
        ' points; the pa1/pa2 pair is the reference direction for the left, right and opening quad
        ' offsets below.
        Dim pa1 As Point3D = New Point3D(Hrzk_Mesh(0))
        Dim pa2 As Point3D = New Point3D(Hrzk_Mesh(1))
        '補正値用
        Dim pa1_move As Point3D = New Point3D(Hrzk_Mesh(0))
        Dim MovePoint As Point3D = New Point3D()
        Dim LinePoint As Point3D = New Point3D()
        ' MovePoint is pa1 pushed 1000 along p_HNML; the 1000 only sets the lever arm for the
        ' rotation on the next line.
        Call CalcMove3D(pa1_move, p_HNML, 1000, MovePoint)
        ' Rotating that point 90 degrees about the pa1–pa2 axis gives LinePoint, and the
        ' pa1_move/LinePoint pair is the offset direction for the top and bottom quads. This has
        ' to run before MovePoint is reused as scratch further down.
        Call AxisRotate(MovePoint, pa1, pa2, 90, LinePoint)

        ' Point9 is seeded with z = Double.MaxValue and Point10 with Double.MinValue (the most
        ' negative double), so the first outline point replaces both; they end as the lowest and
        ' highest outline points in original coordinates.
        Dim Point9 As Point3D = New Point3D(0D, 0D, Double.MaxValue)
        Dim Point10 As Point3D = New Point3D(0D, 0D, Double.MinValue)
        Dim HR1 As Double = 0D
        ' HS9 holds the outline in the RZh_MainCood frame; only its smallest x and smallest y are
        ' kept, as the corner of the frame-aligned bounding box.
        Dim HS9(Hrzk_Mesh.Count - 1) As Point3D
        Dim SS0min As Double = Double.MaxValue
        Dim SS1min As Double = Double.MaxValue

        '最大最小点を取得する
        For i33 As Integer = 0 To Hrzk_Mesh.Count - 1
            Call Observation(Hrzk_Mesh(i33), RZh_MainCood, HS9(i33))
            If SS0min > HS9(i33).x Then SS0min = HS9(i33).x '８軸の対象としている座標で最も小さい座標を取得する
            If SS1min > HS9(i33).y Then SS1min = HS9(i33).y
            ' The strict comparisons keep the first point found when several share the lowest or
            ' highest z.
            If Point9.z > Hrzk_Mesh(i33).z Then Point9 = New Point3D(Hrzk_Mesh(i33))
            If Point10.z < Hrzk_Mesh(i33).z Then Point10 = New Point3D(Hrzk_Mesh(i33))
        Next i33

        '間に線路が存在しないケースがある。8線からピンクの矢印が出ないケースを取得している
        'そのため、全体をカバーする為に縦幅が一番長い場合を兼ねることで対応をする。
        HR1 = PointPointDist(pa1.x, pa1.y, pa2.x, pa2.y)

        ' BasePoint is the reference origin for orienting edges with SwapPoint and for the
        ' left/right distance ranking.
        Dim BasePoint As Point3D = New Point3D()

        '座標変換軸の描画座標を取得する(ずらした座標) 最も左上とした値
        Call Observation(SS0min, SS1min, 0, RZh_BackCood, BasePoint.x, BasePoint.y, BasePoint.z)

        ' BasePoint is moved by -HR1, the XY distance between pa1 and pa2, using the pa1/pa2
        ' direction, so it sits one edge length back from the transformed-frame corner.
        Call CalcMove3D(BasePoint, pa1, pa2, -HR1, BasePoint)

        '円座標を取得する
        Dim InCircle(Hrzk_Mesh.Count - 1) As Line3D

        ' HS0b holds each edge's midpoint; its z ranks horizontal edges and its XY distance from
        ' BasePoint ranks vertical ones.
        Dim HS0b(Hrzk_Mesh.Count - 1) As Point3D

        ' Edges close the polygon: with 4 points the edges are 0→1, 1→2, 2→3 and 3→0, because i34b
        ' wraps from Count to 0.
        For i34 As Integer = 0 To Hrzk_Mesh.Count - 1
            Dim i34a As Integer = i34
            Dim i34b As Integer = i34 + 1
            If i34b > Hrzk_Mesh.Count - 1 Then
                i34b = 0
            End If
            InCircle(i34) = New Line3D(Hrzk_Mesh(i34a).x, Hrzk_Mesh(i34a).y, Hrzk_Mesh(i34a).z, Hrzk_Mesh(i34b).x, Hrzk_Mesh(i34b).y, Hrzk_Mesh(i34b).z)
            '水平座標(メッシュ座標）
            HS0b(i34) = New Point3D((Hrzk_Mesh(i34a).x + Hrzk_Mesh(i34b).x) / 2, (Hrzk_Mesh(i34a).y + Hrzk_Mesh(i34b).y) / 2, (Hrzk_Mesh(i34a).z + Hrzk_Mesh(i34b).z) / 2)
            ' HR1 is raised to the longest edge length here, after BasePoint has already used the
            ' pa1–pa2 value.
            Dim ZHR0a As Double = InCircle(i34).Length
            If HR1 < ZHR0a Then
                HR1 = ZHR0a
            End If
        Next i34

        ' inLine and inPoint start with one empty slot and are only resized and read when LineCNT
        ' > 0.
        Dim inLine(0) As Line3D
        Dim inPoint(0) As Point3D
        If LineCNT > 0 Then
            ' Each line gives four edges, so LineCNT = 2 sizes both arrays to 8 and i33 runs 0 to
            ' 7.
            ReDim inLine(LineCNT * 4 - 1)
            ReDim inPoint(LineCNT * 4 - 1)

            Dim i33 As Integer = -1
            '入り線
            For i As Integer = 1 To LineCNT '線の数
                ' The corner arrays are indexed from 1 on the line axis and need columns 1–8;
                ' corners 1–4 pair with 5–8, and i1b wraps 4 back to 1, giving edges 1-2, 2-3, 3-4
                ' and 4-1.
                For i1 As Integer = 1 To 4 '四隅の個数 1:ﾋｹ,3:ﾓﾄ 2:ﾅﾅﾒ対角
                    Dim i1a As Integer = i1
                    Dim i1b As Integer = i1 + 1
                    If i1b > 4 Then
                        i1b = 1
                    End If
                    Dim p1x As Double
                    Dim p1y As Double
                    Dim p1z As Double
                    Dim p2x As Double
                    Dim p2y As Double
                    Dim p2z As Double
                    ' Each corner is moved p_MaxDH_inner toward its partner corner (column + 4)
                    ' before the edge is formed, so the edge lies at the inner offset rather than
                    ' on the corners themselves.
                    Call CalcMove3D(LineInCrs(i, i1a), LineOutCrs(i, i1a), 入射境界線属性(i, i1a), LineInCrs(i, i1a), LineOutCrs(i, i1a), 入射境界線属性(i, i1a), LineInCrs(i, i1a + 4), LineOutCrs(i, i1a + 4), 入射境界線属性(i, i1a + 4), p_MaxDH_inner, p1x, p1y, p1z)
                    Call CalcMove3D(LineInCrs(i, i1b), LineOutCrs(i, i1b), 入射境界線属性(i, i1b), LineInCrs(i, i1b), LineOutCrs(i, i1b), 入射境界線属性(i, i1b), LineInCrs(i, i1b + 4), LineOutCrs(i, i1b + 4), 入射境界線属性(i, i1b + 4), p_MaxDH_inner, p2x, p2y, p2z)
                    i33 += 1
                    inLine(i33) = New Line3D(p1x, p1y, p1z, p2x, p2y, p2z)
                    inPoint(i33) = New Point3D((p1x + p2x) / 2, (p1y + p2y) / 2, (p1z + p2z) / 2)
                Next i1
            Next i
        End If

        ' H50W tracks the lowest horizontal-edge midpoint z (LineTop), H51W the highest
        ' (LineBottom), H53W the smallest XY distance of a vertical edge from BasePoint (LineL)
        ' and H52W the largest (LineR).
        Dim H50W As Double = Double.MaxValue
        Dim H51W As Double = Double.MinValue
        Dim H52W As Double = Double.MinValue
        Dim H53W As Double = Double.MaxValue
        '計算メッシュデータを角度方向に座標変換する
        Dim LineTop(0) As Line3D
        ' Like every list built below, these keep slot 0 empty; entries start at index 1, and each
        ' consumer loops 1 To UBound.
        Dim LineBottom(0) As Line3D
        Dim LineL(0) As Line3D
        Dim LineR(0) As Line3D
        ' The flags show whether a lowest or highest horizontal edge was found, which decides
        ' below whether the default planes are replaced.
        Dim top_flag As Boolean = False
        Dim bottom_flag As Boolean = False
        For i34 As Integer = 0 To InCircle.Count - 1
            ' SwapPoint(BasePoint) orients the edge relative to BasePoint in place, so every copy
            ' taken from InCircle later keeps that orientation.
            InCircle(i34).SwapPoint(BasePoint)
            '上下左右に分類する

            If InCircle(i34).Horizontal(45) Then
                ' Edges within 1e-5 of the current level are appended. The test is against the
                ' first recorded value, so an edge slightly lower but inside the tolerance is
                ' added without lowering H50W.
                If Math.Abs(H50W - HS0b(i34).z) <= 0.00001 Then
                    '同じ高さ
                    ReDim Preserve LineTop(UBound(LineTop) + 1)
                    LineTop(UBound(LineTop)) = New Line3D(InCircle(i34))
                Else
                    ' A strictly lower midpoint starts a fresh list: ReDim to two slots drops the
                    ' earlier edges and places the new edge at index 1.
                    If H50W > HS0b(i34).z Then
                        H50W = HS0b(i34).z
                        ReDim LineTop(1)
                        LineTop(UBound(LineTop)) = New Line3D(InCircle(i34))
                        top_flag = True
                    End If
                End If

                ' The highest-level list works the same way with the comparison reversed; a shape
                ' with a single horizontal edge puts that edge in both LineTop and LineBottom.
                If Math.Abs(H51W - HS0b(i34).z) <= 0.00001 Then
                    '同じ高さ
                    ReDim Preserve LineBottom(UBound(LineBottom) + 1)
                    LineBottom(UBound(LineBottom)) = New Line3D(InCircle(i34))
                Else
                    If H51W < HS0b(i34).z Then
                        H51W = HS0b(i34).z
                        ReDim LineBottom(1)
                        LineBottom(UBound(LineBottom)) = New Line3D(InCircle(i34))
                        bottom_flag = True
                    End If
                End If
            End If

            ' Both tests run even for an edge already tested as horizontal. The first vertical
            ' edge enters both LineL and LineR, because H53W starts at MaxValue and H52W at
            ' MinValue.
            If InCircle(i34).Vertical(45) Then
                Dim ZHR0 As Double = PointPointDist(BasePoint.x, BasePoint.y, HS0b(i34).x, HS0b(i34).y)
                If Math.Abs(H53W - ZHR0) <= 0.00001 Then
                    ReDim Preserve LineL(UBound(LineL) + 1)
                    LineL(UBound(LineL)) = New Line3D(InCircle(i34))
                Else
                    If H53W > ZHR0 Then
                        H53W = ZHR0
                        ReDim LineL(1)
                        LineL(UBound(LineL)) = New Line3D(InCircle(i34))
                    End If
                End If

                If Math.Abs(H52W - ZHR0) <= 0.00001 Then
                    ReDim Preserve LineR(UBound(LineR) + 1)
                    LineR(UBound(LineR)) = New Line3D(InCircle(i34))
                Else
                    If H52W < ZHR0 Then
                        H52W = ZHR0
                        ReDim LineR(1)
                        LineR(UBound(LineR)) = New Line3D(InCircle(i34))
                    End If
                End If
            End If
        Next i34

        '領域1
        Dim plane1 As Plane3D = New Plane3D(Point9, p_HNML)
        ' By default the clipping planes pass through the lowest and highest outline points with
        ' p_HNML as the normal; these stay when no horizontal edge was found.
        Dim plane2 As Plane3D = New Plane3D(Point10, p_HNML)

        If top_flag Then
            ' With a top edge, plane1 instead passes through both ends of LineTop(1) and a point
            ' 1000 along p_HNML from its start, so it contains that edge and the p_HNML direction.
            Dim p1 As Point3D = New Point3D(LineTop(1).sx, LineTop(1).sy, LineTop(1).sz)
            Dim p2 As Point3D = New Point3D(LineTop(1).ex, LineTop(1).ey, LineTop(1).ez)
            Dim p5 As Point3D = New Point3D
            Call CalcMove3D(p1, p_HNML, 1000.0, p5)
            plane1 = New Plane3D(p1, p2, p5)
        End If
        ' plane2 is rebuilt in the same way from LineBottom(1) when a highest horizontal edge
        ' exists.
        If bottom_flag Then
            Dim p1 As Point3D = New Point3D(LineBottom(1).sx, LineBottom(1).sy, LineBottom(1).sz)
            Dim p2 As Point3D = New Point3D(LineBottom(1).ex, LineBottom(1).ey, LineBottom(1).ez)
            Dim p5 As Point3D = New Point3D
            Call CalcMove3D(p1, p_HNML, 1000.0, p5)
            plane2 = New Plane3D(p1, p2, p5)
        End If

        ' LineXb0 and LineXb1 collect the pieces of the nearest and the farthest vertical line
        ' edge, 1-based; they stay empty when LineCNT is 0.
        Dim LineXb0(0) As Line3D
        Dim LineXb1(0) As Line3D
        ' HR0 starts at MaxValue and HR2 at MinValue, so the first vertical line edge becomes both
        ' the nearest and the farthest.
        Dim HR0 As Double = Double.MaxValue
        Dim HR2 As Double = Double.MinValue
        If LineCNT > 0 Then

            Dim flagin13 As Boolean = False
            Dim flagin14 As Boolean = False
            Dim lineXb01(0) As Line3D
            Dim lineXb11(0) As Line3D
            For i34 As Integer = 0 To inLine.Count - 1

                ' Line edges are oriented against BasePoint in the same way as the outline edges
                ' before being ranked.
                inLine(i34).SwapPoint(BasePoint)

                '上下左右に分類する
                If inLine(i34).Vertical(45) Then

                    Dim ZHR0 As Double = PointPointDist(BasePoint.x, BasePoint.y, inPoint(i34).x, inPoint(i34).y)
                    ' For a new nearest edge, each end is replaced by the edge's crossing with
                    ' plane1 or plane2 unless CalcCrossLinePlane returns -1, in which case the
                    ' original end stays; MovePoint is overwritten as the crossing output.
                    If HR0 > ZHR0 Then
                        HR0 = ZHR0
                        Dim p1 As Point3D = New Point3D(inLine(i34).sx, inLine(i34).sy, inLine(i34).sz)
                        If CalcCrossLinePlane(inLine(i34), plane1, MovePoint) <> -1 Then
                            p1 = New Point3D(MovePoint)
                        End If
                        Dim p2 As Point3D = New Point3D(inLine(i34).ex, inLine(i34).ey, inLine(i34).ez)
                        If CalcCrossLinePlane(inLine(i34), plane2, MovePoint) <> -1 Then
                            p2 = New Point3D(MovePoint)
                        End If
                        Dim inlin1 As Line3D = New Line3D(p1, p2)
                        ' Clearing lineXb01 first means only the pieces of the final nearest edge
                        ' survive the loop.
                        ReDim lineXb01(0)
                        ' The clipped edge is split against the outline polygon, using both frame
                        ' transforms, into pieces from index 1.
                        Call SplitLineByPolygon(inlin1, Hrzk_Mesh, RZh_MainCood, RZh_BackCood, lineXb01)
                        flagin13 = True
                    End If
                    ' This is a separate If, not ElseIf, so one edge can set both the nearest and
                    ' the farthest result.
                    If HR2 < ZHR0 Then
                        HR2 = ZHR0
                        Dim p1 As Point3D = New Point3D(inLine(i34).sx, inLine(i34).sy, inLine(i34).sz)
                        If CalcCrossLinePlane(inLine(i34), plane1, MovePoint) <> -1 Then
                            p1 = New Point3D(MovePoint)
                        End If
                        Dim p2 As Point3D = New Point3D(inLine(i34).ex, inLine(i34).ey, inLine(i34).ez)
                        If CalcCrossLinePlane(inLine(i34), plane2, MovePoint) <> -1 Then
                            p2 = New Point3D(MovePoint)
                        End If
                        Dim inlin1 As Line3D = New Line3D(p1, p2)
                        ReDim lineXb11(0)
                        Call SplitLineByPolygon(inlin1, Hrzk_Mesh, RZh_MainCood, RZh_BackCood, lineXb11)
                        flagin14 = True
                    End If
                End If
            Next i34
            If flagin13 Then
                ' lineXc is declared once and passed for every piece, so all pieces of the nearest
                ' edge are split by the LineCNT lines into the same array before it is copied from
                ' index 1.
                Dim lineXc(0) As Line3D
                For i13 As Integer = 1 To UBound(lineXb01)
                    Call SplitLineByInflowLines(lineXb01(i13), LineCNT, LineInCrs, LineOutCrs, 入射境界線属性, RZh_MainCood, RZh_BackCood, lineXc)
                Next i13
                For i13 As Integer = 1 To UBound(lineXc)
                    ReDim Preserve LineXb0(UBound(LineXb0) + 1)
                    LineXb0(UBound(LineXb0)) = New Line3D(lineXc(i13))
                Next
            End If
            ' The farthest edge's pieces go through the same splitting and are appended to
            ' LineXb1.
            If flagin14 Then
                Dim lineXc(0) As Line3D
                For i13 As Integer = 1 To UBound(lineXb11)
                    Call SplitLineByInflowLines(lineXb11(i13), LineCNT, LineInCrs, LineOutCrs, 入射境界線属性, RZh_MainCood, RZh_BackCood, lineXc)
                Next i13
                For i13 As Integer = 1 To UBound(lineXc)
                    ReDim Preserve LineXb1(UBound(LineXb1) + 1)
                    LineXb1(UBound(LineXb1)) = New Line3D(lineXc(i13))
                Next
            End If

        End If
        '-----------------------------------------------------
        '全領域のセル幅を出力するバージョン
        '-----------------------------------------------------

        LineRecordNO = 0
        ' HS6, HS7, HS8 and HS9b are the four quad corners and PlaneLow the signed face code. They
        ' are grown together by ReDim Preserve on HS6cnt so one index names one record, and slot 0
        ' stays empty.
        Dim HS6cnt As Integer = 0
        Dim HS6(0) As Point3D
        Dim HS7(0) As Point3D
        Dim HS8(0) As Point3D
        Dim HS9b(0) As Point3D
        Dim PlaneLow(0) As Integer

        ' LineYstr is each group's base code, and the flag value sets the sign: 1 keeps it
        ' positive, 2 negates it.
        Dim LineYstr As Integer = 1
        ' The left group uses code 1, or 21 when Eflag is 0.
        If FileFormat.WebWallHatch.Slit.Eflag = 0 Then
            LineYstr = 21
        End If
        ' LinePlaneLow is not reset between groups; a flag value other than 1 or 2 leaves the
        ' previous group's code, or 0 for the first group.
        Dim LinePlaneLow As Integer

        ' Left edges are emitted when Sflag or SodeEflag is positive, and a value of 1 in either
        ' wins over 2. Example: Sflag = 2, SodeEflag = 0, Eflag = 0 gives code -21.
        If FileFormat.WebWallHatch.Slit.Sflag > 0 Or FileFormat.WebWallHatch.Slit.SodeEflag > 0 Then
            If FileFormat.WebWallHatch.Slit.Sflag = 1 Or FileFormat.WebWallHatch.Slit.SodeEflag = 1 Then
                LinePlaneLow = LineYstr
            ElseIf FileFormat.WebWallHatch.Slit.Sflag = 2 Or FileFormat.WebWallHatch.Slit.SodeEflag = 2 Then
                LinePlaneLow = LineYstr * -1
            End If
            For i34 As Integer = 1 To UBound(LineL)
                Dim hantei25 As Line3D = New Line3D(LineL(i34))
                ' Each left edge is ordered so its start has the lower z before splitting.
                If hantei25.sz > hantei25.ez Then
                    hantei25.SwapPoint()
                End If
                Dim LineL1(0) As Line3D
                ' The edge is split at the LineCNT lines, and each resulting piece becomes its own
                ' record.
                Call SplitLineByInflowLines(hantei25, LineCNT, LineInCrs, LineOutCrs, 入射境界線属性, RZh_MainCood, RZh_BackCood, LineL1)

                For i26 As Integer = 1 To UBound(LineL1)
                    Dim P3 As Point3D = New Point3D(LineL1(i26).sx, LineL1(i26).sy, LineL1(i26).sz)
                    Dim P4 As Point3D = New Point3D(LineL1(i26).ex, LineL1(i26).ey, LineL1(i26).ez)
                    HS6cnt += 1

                    ReDim Preserve HS6(HS6cnt)
                    ReDim Preserve HS7(HS6cnt)
                    ReDim Preserve HS8(HS6cnt)
                    ReDim Preserve HS9b(HS6cnt)
                    ReDim Preserve PlaneLow(HS6cnt)

                    HS6(HS6cnt) = New Point3D
                    ' Corners go start at 100, end at 100, end at 125, start at 125, using the
                    ' pa1/pa2 direction, so HS6→HS7→HS8→HS9b walks around a strip 25 wide.
                    Call CalcMove3D(P3, pa1, pa2, 100, HS6(HS6cnt))

                    HS7(HS6cnt) = New Point3D
                    Call CalcMove3D(P4, pa1, pa2, 100, HS7(HS6cnt))

                    HS8(HS6cnt) = New Point3D
                    Call CalcMove3D(P4, pa1, pa2, 125, HS8(HS6cnt))

                    HS9b(HS6cnt) = New Point3D
                    Call CalcMove3D(P3, pa1, pa2, 125, HS9b(HS6cnt))

                    PlaneLow(HS6cnt) = LinePlaneLow
                Next i26
            Next i34
        End If
        LineYstr = 2
        ' The right group uses code 2, or 11 when Sflag is 0.
        If FileFormat.WebWallHatch.Slit.Sflag = 0 Then
            LineYstr = 11
        End If

        ' Right edges are emitted when Eflag or SodeSflag is positive, with the same 1-before-2
        ' sign rule.
        If FileFormat.WebWallHatch.Slit.Eflag > 0 Or FileFormat.WebWallHatch.Slit.SodeSflag > 0 Then
            If FileFormat.WebWallHatch.Slit.Eflag = 1 Or FileFormat.WebWallHatch.Slit.SodeSflag = 1 Then
                LinePlaneLow = LineYstr
            ElseIf FileFormat.WebWallHatch.Slit.Eflag = 2 Or FileFormat.WebWallHatch.Slit.SodeSflag = 2 Then
                LinePlaneLow = LineYstr * -1
            End If
            For i35 As Integer = 1 To UBound(LineR)
                Dim hantei25 As Line3D = New Line3D(LineR(i35))
                If hantei25.sz > hantei25.ez Then
                    hantei25.SwapPoint()
                End If
                Dim LineR1(0) As Line3D
                Call SplitLineByInflowLines(hantei25, LineCNT, LineInCrs, LineOutCrs, 入射境界線属性, RZh_MainCood, RZh_BackCood, LineR1)
                For i36 As Integer = 1 To UBound(LineR1)
                    Dim P5 As Point3D = New Point3D(LineR1(i36).sx, LineR1(i36).sy, LineR1(i36).sz)
                    Dim P6 As Point3D = New Point3D(LineR1(i36).ex, LineR1(i36).ey, LineR1(i36).ez)
                    HS6cnt += 1
                    ReDim Preserve HS6(HS6cnt)
                    ReDim Preserve HS7(HS6cnt)
                    ReDim Preserve HS8(HS6cnt)
                    ReDim Preserve HS9b(HS6cnt)
                    ReDim Preserve PlaneLow(HS6cnt)

                    HS6(HS6cnt) = New Point3D
                    ' The reference points are passed as pa2, pa1, so right quads are offset the
                    ' opposite way from left quads.
                    Call CalcMove3D(P5, pa2, pa1, 100, HS6(HS6cnt))

                    HS7(HS6cnt) = New Point3D
                    Call CalcMove3D(P6, pa2, pa1, 100, HS7(HS6cnt))

                    HS8(HS6cnt) = New Point3D
                    Call CalcMove3D(P6, pa2, pa1, 125, HS8(HS6cnt))

                    HS9b(HS6cnt) = New Point3D
                    Call CalcMove3D(P5, pa2, pa1, 125, HS9b(HS6cnt))

                    PlaneLow(HS6cnt) = LinePlaneLow

                Next i36
            Next i35
        End If
        ' The top group uses code 3; when Bflag is 0 it becomes 12 if only SodeSflag is set and 22
        ' if only SodeEflag is set; with both or neither it stays 3.
        LineYstr = 3
        If FileFormat.WebWallHatch.Slit.Bflag = 0 And (FileFormat.WebWallHatch.Slit.SodeSflag > 0 And FileFormat.WebWallHatch.Slit.SodeEflag = 0) Then
            LineYstr = 12
        End If
        If FileFormat.WebWallHatch.Slit.Bflag = 0 And (FileFormat.WebWallHatch.Slit.SodeSflag = 0 And FileFormat.WebWallHatch.Slit.SodeEflag > 0) Then
            LineYstr = 22
        End If
        If FileFormat.WebWallHatch.Slit.Bflag > 0 Or FileFormat.WebWallHatch.Slit.SodeSflag > 0 Or FileFormat.WebWallHatch.Slit.SodeEflag > 0 Then
            ' A 1 in any of the three flags is tested first, so Bflag = 2 with SodeSflag = 1 still
            ' gives a positive code.
            If FileFormat.WebWallHatch.Slit.Bflag = 1 Or FileFormat.WebWallHatch.Slit.SodeSflag = 1 Or FileFormat.WebWallHatch.Slit.SodeEflag = 1 Then
                LinePlaneLow = LineYstr
            ElseIf FileFormat.WebWallHatch.Slit.Bflag = 2 Or FileFormat.WebWallHatch.Slit.SodeSflag = 2 Or FileFormat.WebWallHatch.Slit.SodeEflag = 2 Then
                LinePlaneLow = LineYstr * -1
            End If

            For i33 As Integer = 1 To UBound(LineTop)
                Dim hantei25 As Line3D = New Line3D(LineTop(i33))
                ' Top and bottom edges are oriented with SwapPoint(BasePoint) instead of by z,
                ' because their ends can lie at nearly the same height.
                hantei25.SwapPoint(BasePoint)
                Dim LineTop1(0) As Line3D
                Call SplitLineByInflowLines(hantei25, LineCNT, LineInCrs, LineOutCrs, 入射境界線属性, RZh_MainCood, RZh_BackCood, LineTop1)
                For i27 As Integer = 1 To UBound(LineTop1)
                    Dim P7 As Point3D = New Point3D(LineTop1(i27).sx, LineTop1(i27).sy, LineTop1(i27).sz)
                    Dim P8 As Point3D = New Point3D(LineTop1(i27).ex, LineTop1(i27).ey, LineTop1(i27).ez)
                    HS6cnt += 1

                    ReDim Preserve HS6(HS6cnt)
                    ReDim Preserve HS7(HS6cnt)
                    ReDim Preserve HS8(HS6cnt)
                    ReDim Preserve HS9b(HS6cnt)
                    ReDim Preserve PlaneLow(HS6cnt)
                    HS6(HS6cnt) = New Point3D
                    ' Top quads are offset 100 and 125 using the pa1_move/LinePoint direction
                    ' derived from p_HNML.
                    Call CalcMove3D(P7, pa1_move, LinePoint, 100, HS6(HS6cnt))

                    HS7(HS6cnt) = New Point3D
                    Call CalcMove3D(P8, pa1_move, LinePoint, 100, HS7(HS6cnt))

                    HS8(HS6cnt) = New Point3D
                    Call CalcMove3D(P8, pa1_move, LinePoint, 125, HS8(HS6cnt))

                    HS9b(HS6cnt) = New Point3D
                    Call CalcMove3D(P7, pa1_move, LinePoint, 125, HS9b(HS6cnt))

                    PlaneLow(HS6cnt) = LinePlaneLow

                Next i27
            Next i33
        End If

        ' The bottom group uses code 4, 13 when only SodeSflag is set, or 23 when only SodeEflag
        ' is set; Bflag plays no part here.
        LineYstr = 4
        If FileFormat.WebWallHatch.Slit.SodeSflag > 0 And FileFormat.WebWallHatch.Slit.SodeEflag = 0 Then
            LineYstr = 13
        End If
        If FileFormat.WebWallHatch.Slit.SodeSflag = 0 And FileFormat.WebWallHatch.Slit.SodeEflag > 0 Then
            LineYstr = 23
        End If
        If FileFormat.WebWallHatch.Slit.SodeSflag > 0 Or FileFormat.WebWallHatch.Slit.SodeEflag > 0 Then
            If FileFormat.WebWallHatch.Slit.SodeSflag = 1 Or FileFormat.WebWallHatch.Slit.SodeEflag = 1 Then
                LinePlaneLow = LineYstr
            ElseIf FileFormat.WebWallHatch.Slit.SodeSflag = 2 Or FileFormat.WebWallHatch.Slit.SodeEflag = 2 Then
                LinePlaneLow = LineYstr * -1
            End If

            For i33 As Integer = 1 To UBound(LineBottom)
                Dim hantei25 As Line3D = New Line3D(LineBottom(i33))
                hantei25.SwapPoint(BasePoint)
                Dim LineBottom1(0) As Line3D
                Call SplitLineByInflowLines(hantei25, LineCNT, LineInCrs, LineOutCrs, 入射境界線属性, RZh_MainCood, RZh_BackCood, LineBottom1)
                For i27 As Integer = 1 To UBound(LineBottom1)
                    Dim P7 As Point3D = New Point3D(LineBottom1(i27).sx, LineBottom1(i27).sy, LineBottom1(i27).sz)
                    Dim P8 As Point3D = New Point3D(LineBottom1(i27).ex, LineBottom1(i27).ey, LineBottom1(i27).ez)
                    HS6cnt += 1

                    ReDim Preserve HS6(HS6cnt)
                    ReDim Preserve HS7(HS6cnt)
                    ReDim Preserve HS8(HS6cnt)
                    ReDim Preserve HS9b(HS6cnt)
                    ReDim Preserve PlaneLow(HS6cnt)
                    HS6(HS6cnt) = New Point3D
                    ' LinePoint and pa1_move are swapped, so bottom quads are offset the opposite
                    ' way from top quads.
                    Call CalcMove3D(P7, LinePoint, pa1_move, 100, HS6(HS6cnt))

                    HS7(HS6cnt) = New Point3D
                    Call CalcMove3D(P8, LinePoint, pa1_move, 100, HS7(HS6cnt))

                    HS8(HS6cnt) = New Point3D
                    Call CalcMove3D(P8, LinePoint, pa1_move, 125, HS8(HS6cnt))

                    HS9b(HS6cnt) = New Point3D
                    Call CalcMove3D(P7, LinePoint, pa1_move, 125, HS9b(HS6cnt))

                    PlaneLow(HS6cnt) = LinePlaneLow

                Next i27
            Next i33
        End If

        ' The LineXb0 pieces use code 31 under OpenSflag; the two separate Ifs set the sign the
        ' same way as the groups above.
        LineYstr = 31
        If FileFormat.WebWallHatch.Slit.OpenSflag > 0 Then
            If FileFormat.WebWallHatch.Slit.OpenSflag = 1 Then
                LinePlaneLow = LineYstr
            End If
            If FileFormat.WebWallHatch.Slit.OpenSflag = 2 Then
                LinePlaneLow = LineYstr * -1
            End If
            ' LineXb0 was already split by the LineCNT lines, so its pieces are only z-ordered
            ' here; the loop does nothing when no vertical line edge was found.
            For i33 As Integer = 1 To UBound(LineXb0)
                Dim hantei7 As Line3D = New Line3D(LineXb0(i33))
                If hantei7.sz > hantei7.ez Then
                    hantei7.SwapPoint()
                End If
                Dim P7 As Point3D = New Point3D(hantei7.sx, hantei7.sy, hantei7.sz)
                Dim P8 As Point3D = New Point3D(hantei7.ex, hantei7.ey, hantei7.ez)
                HS6cnt += 1

                ReDim Preserve HS6(HS6cnt)
                ReDim Preserve HS7(HS6cnt)
                ReDim Preserve HS8(HS6cnt)
                ReDim Preserve HS9b(HS6cnt)
                ReDim Preserve PlaneLow(HS6cnt)
                HS6(HS6cnt) = New Point3D
                ' The offsets are 0 and 25, so these quads start on the clipped edge itself rather
                ' than 100 away.
                Call CalcMove3D(P7, pa1, pa2, 0, HS6(HS6cnt))

                HS7(HS6cnt) = New Point3D
                Call CalcMove3D(P8, pa1, pa2, 0, HS7(HS6cnt))

                HS8(HS6cnt) = New Point3D
                Call CalcMove3D(P8, pa1, pa2, 25, HS8(HS6cnt))

                HS9b(HS6cnt) = New Point3D
                Call CalcMove3D(P7, pa1, pa2, 25, HS9b(HS6cnt))

                PlaneLow(HS6cnt) = LinePlaneLow

            Next i33

        End If

        ' The LineXb1 pieces use code 41 under OpenEflag, built like the code-31 group.
        LineYstr = 41
        If FileFormat.WebWallHatch.Slit.OpenEflag > 0 Then
            If FileFormat.WebWallHatch.Slit.OpenEflag = 1 Then
                LinePlaneLow = LineYstr
            End If
            If FileFormat.WebWallHatch.Slit.OpenEflag = 2 Then
                LinePlaneLow = LineYstr * -1
            End If

            For i34 As Integer = 1 To UBound(LineXb1)
                Dim hantei8 As Line3D = New Line3D(LineXb1(i34))
                If hantei8.sz > hantei8.ez Then
                    hantei8.SwapPoint()
                End If
                Dim P9 As Point3D = New Point3D(hantei8.sx, hantei8.sy, hantei8.sz)
                Dim P10 As Point3D = New Point3D(hantei8.ex, hantei8.ey, hantei8.ez)
                HS6cnt += 1

                ReDim Preserve HS6(HS6cnt)
                ReDim Preserve HS7(HS6cnt)
                ReDim Preserve HS8(HS6cnt)
                ReDim Preserve HS9b(HS6cnt)
                ReDim Preserve PlaneLow(HS6cnt)
                HS6(HS6cnt) = New Point3D
                ' pa2, pa1 reverses the offset compared with the LineXb0 quads.
                Call CalcMove3D(P9, pa2, pa1, 0, HS6(HS6cnt))

                HS7(HS6cnt) = New Point3D
                Call CalcMove3D(P10, pa2, pa1, 0, HS7(HS6cnt))

                HS8(HS6cnt) = New Point3D
                Call CalcMove3D(P10, pa2, pa1, 25, HS8(HS6cnt))

                HS9b(HS6cnt) = New Point3D
                Call CalcMove3D(P9, pa2, pa1, 25, HS9b(HS6cnt))

                PlaneLow(HS6cnt) = LinePlaneLow
            Next i34
        End If

        ' With no records, LineRecordNO stays 0 and the three output arrays keep whatever the
        ' caller passed in.
        If HS6cnt > 0 Then
            LineRecordNO = HS6cnt
            Dim LineYstr1 As Integer = 8
            ' The arrays span rows 0..LineRecordNO and columns 0..8; row 0 stays empty, column 0
            ' is a header and columns 1–8 hold points.
            HszNNNyw = New Double(LineRecordNO, LineYstr1) {}
            HszI02yw = New Double(LineRecordNO, LineYstr1) {}
            HszI55yw = New Double(LineRecordNO, LineYstr1) {}

            For i33 As Integer = 1 To HS6cnt

                ' Column 0 of the X array stores the point count 8, and column 0 of the Y array
                ' stores the record's signed face code.
                HszNNNyw(i33, 0) = LineYstr1
                HszI02yw(i33, 0) = PlaneLow(i33)
                Dim GGGGG2 As Integer = 1
                ' Corner k (HS6, HS7, HS8, HS9b for k = 1..4) fills column k on the inner face and
                ' column k + 4 on the outer face.
                Do While GGGGG2 <= 4
                    Select Case GGGGG2
                        Case 1
                            MovePoint = New Point3D(HS6(i33))
                        Case 2
                            MovePoint = New Point3D(HS7(i33))
                        Case 3
                            MovePoint = New Point3D(HS8(i33))
                        Case 4
                            MovePoint = New Point3D(HS9b(i33))
                    End Select
                    ' The inner point moves the corner p_MaxDH_inner along the origin-to-p_HNML
                    ' direction into column k.
                    Call CalcMove3D(MovePoint.x, MovePoint.y, MovePoint.z, 0.0, 0.0, 0.0, p_HNML.x, p_HNML.y, p_HNML.z, p_MaxDH_inner, HszNNNyw(i33, GGGGG2), HszI02yw(i33, GGGGG2), HszI55yw(i33, GGGGG2))
                    ' The outer point moves the same corner p_MaxDH_outer from p_HNML back toward
                    ' the origin, the opposite way; for example HS8 of a record lands in column 3
                    ' and column 7.
                    Call CalcMove3D(MovePoint.x, MovePoint.y, MovePoint.z, p_HNML.x, p_HNML.y, p_HNML.z, 0.0, 0.0, 0.0, p_MaxDH_outer, HszNNNyw(i33, GGGGG2 + 4), HszI02yw(i33, GGGGG2 + 4), HszI55yw(i33, GGGGG2 + 4))

                    GGGGG2 += 1
                Loop
            Next i33

        End If
    End Sub

End Class

End Namespace
