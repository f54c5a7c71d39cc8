' Snaps an outline point of a polygon onto the nearest face of an element connected to it. For one
' outline point flagged for automatic handling, it casts a line from the midpoint of a given
' segment toward a foot point found by FindEdgeIntersection. It then gathers candidate faces
' (plane, bounding box, thickness) from the solids of every element linked to that point through
' connects and the shared AllData.PolygonArray, and keeps the face whose intersection lies nearest
' the foot point. On a hit it appends the element and point to the ByRef hit lists and moves the
' current and following outline points onto that face. It returns the distance from the midpoint
' to the chosen intersection, or 0 when nothing is found.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports GarroLor.FileFormat
Imports GarroLor.CoordTool
Imports GarroLor.Poly3D
Imports GarroLor.CalcSub
Imports GarroLor.SetDataClass

Namespace App.Geometry
Partial Friend Class ElementGeometryBuilder
    ''' <summary>
    ''' points is 0-based and must hold at least two entries, because the first two set the
    ''' orientation angle. outlinePoints is read and written by 0-based index derived from pointId,
    ''' so it must be as long as points. hitRecs and hitPointIds are only appended to, one entry
    ''' each per successful call, so they stay aligned with each other.
    ''' </summary>
    Private Shared Function FindNearestPolygonHit(sourceIndex As Integer, sourceSubIndex As Integer, points() As GarroLor.CoordTool.Point3D, normal As Vector3D, pointId As Integer, startPoint As Point3D _
                        , endPoint As Point3D, connects() As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DConnect _
                        , ByRef outlinePoints() As Point3D, ByRef hitRecs() As Integer, ByRef hitPointIds() As Integer) As Double
        ' Stays 0 unless a face passes every test below, so 0 doubles as the "no hit" result.
        Dim hitDistance As Double

        ' Corner numbers of the side face being built in the prism case; the top variables hold,
        ' in the same order, the matching corners on the opposite side, used to measure the
        ' element's thickness.
        Dim baseA As Integer
        Dim baseB As Integer
        Dim baseC As Integer
        Dim baseD As Integer

        Dim topA As Integer
        Dim topB As Integer
        Dim topC As Integer
        Dim topD As Integer


        ' Reset so every early exit (point not automatic, no linked elements, no face hit) returns
        ' 0 and leaves the ByRef arrays untouched.
        hitDistance = 0
        ' Only points whose hatch entry has AutoFlag 1 are processed at all.
        If CrossWallHatch.Point(pointId).AutoFlag = 1 Then
            ' The first two outline points give the XY direction later used to turn square
            ' cross-sections built from cylinder data into line with the outline.
            Dim firstPoint As Point3D = New Point3D(points(0))
            Dim secondPoint As Point3D = New Point3D(points(1))
            ' Midpoint of the segment, e.g. start (0,0,0) and end (100,0,0) give (50,0,0); it is
            ' the origin of the search line.
            Dim midPoint As Point3D = New Point3D((startPoint.X + endPoint.X) / 2, (startPoint.Y + endPoint.Y) / 2, (startPoint.Z + endPoint.Z) / 2)
            '垂線の足
            Dim shiftedPoints(UBound(points) + 1) As Point3D
            ' Copies the 0-based points into a 1-based array for FindEdgeIntersection; slot 0 is
            ' not filled.
            For idx = 1 To UBound(points) + 1
                shiftedPoints(idx) = New Point3D(points(idx - 1))
            Next
            ' The foot point and midPoint together define the search line intersected with each
            ' candidate face below.
            Dim footPoint As Point3D = FindEdgeIntersection(pointId, midPoint, shiftedPoints)
            ' Slot 0 is a placeholder, so UBound(haiRecs) > 0 means at least one connected element
            ' was found; duplicates are kept and simply produce duplicate candidate faces.
            Dim haiRecs(0) As Integer
            For connIdx = 1 To UBound(connects)
                If connects(connIdx).BUI = pointId Then
                    ReDim Preserve haiRecs(UBound(haiRecs) + 1)
                    ' The connect record points into the polygon array, and that entry's HaiRec is
                    ' the record number used to look the element up again and to report it as the
                    ' hit.
                    haiRecs(UBound(haiRecs)) = AllData.PolygonArray(connects(connIdx).ConnectHaiRec).HaiRec
                End If
            Next
            If UBound(haiRecs) > 0 Then
                Dim minDist As Double = Double.MaxValue
                ' Angle in degrees (0 to 360) of the first outline edge in the XY plane, passed to
                ' AxisRotate for every cylinder corner.
                Dim angle As Double = PointPointDegree360(firstPoint.X, firstPoint.Y, secondPoint.X, secondPoint.Y)
                Dim bestRec As Integer = 0
                Dim bestPlane As Plane3D = New Plane3D
                Dim bestSize As Double = 0
                ' planes, boxes, recs and sizes are parallel arrays grown together by one entry
                ' per candidate face, so a single index describes one face; slot 0 of each is
                ' never tested.
                Dim planes(0) As Plane3D
                Dim boxes(0) As BoundingBox3D
                Dim recs(0) As Integer
                Dim sizes(0) As Double
                For recIdx = 1 To UBound(haiRecs)
                    Dim polyIdx As Integer
                    ' Finds the polygon entry for this record among the listed codes; the result
                    ' is used without a not-found check.
                    polyIdx = SearchPolyData({0, 2302, 2602, 2402, 2502, 2702}, haiRecs(recIdx), AllData.PolygonArray)
                    ' Guards the look-ahead at polyIdx + 1 so the companion test cannot read past
                    ' the array.
                    If polyIdx + 1 <= UBound(AllData.PolygonArray) Then
                        Select Case AllData.PolygonArray(polyIdx).LineID
                            Case GarroLor.CadLineID.RharID
                                ' When the next entry is the Fs companion of the same record, its
                                ' solids are used instead of the ID entry's.
                                If AllData.PolygonArray(polyIdx + 1).LineID = GarroLor.CadLineID.RharFs AndAlso _
                                        AllData.PolygonArray(polyIdx + 1).HaiRec = AllData.PolygonArray(polyIdx).HaiRec Then
                                    polyIdx += 1
                                End If
                            Case GarroLor.CadLineID.RkobID
                                If AllData.PolygonArray(polyIdx + 1).LineID = GarroLor.CadLineID.RkobFs AndAlso _
                                        AllData.PolygonArray(polyIdx + 1).HaiRec = AllData.PolygonArray(polyIdx).HaiRec Then
                                    polyIdx += 1
                                End If
                        End Select
                    End If
                    ' Solids are 1-based; solids with PointNot set contribute no faces.
                    For solidIdx = 1 To AllData.PolygonArray(polyIdx).SolidNum
                        If AllData.PolygonArray(polyIdx).Solids(solidIdx).PointNot = False Then
                            Select Case AllData.PolygonArray(polyIdx).LineID
                                Case GarroLor.CadLineID.RhasID
                                    Dim corners(8) As Point3D

                                    Dim radius As Double
                                    Dim bottomCenter As Point3D
                                    Dim topCenter As Point3D

                                    '一般部材はソリッドデータの2点間が底面の中心となっている。
                                    If AllData.PolygonArray(polyIdx).Solids(solidIdx).PointNum = -1 Then
                                        ' PointNum -1 marks a cylinder: PointFlag holds the radius
                                        ' and Points(1) and Points(2) the centres of its two ends.
                                        radius = AllData.PolygonArray(polyIdx).Solids(solidIdx).PointFlag
                                        bottomCenter = New Point3D(AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(1).x, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(1).y, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(1).z)
                                        topCenter = New Point3D(AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(2).x, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(2).y, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(2).z)
                                        ' Builds a square of half-width radius around each end
                                        ' centre; centre (0,0,0) with radius 50 gives corners at x
                                        ' and y of ±50. Corners 1–4 are the bottom end and 5–8 the
                                        ' top end.
                                        corners(1) = New Point3D(bottomCenter.X - radius, bottomCenter.Y - radius, bottomCenter.Z)
                                        corners(2) = New Point3D(bottomCenter.X + radius, bottomCenter.Y - radius, bottomCenter.Z)
                                        corners(3) = New Point3D(bottomCenter.X + radius, bottomCenter.Y + radius, bottomCenter.Z)
                                        corners(4) = New Point3D(bottomCenter.X - radius, bottomCenter.Y + radius, bottomCenter.Z)
                                        corners(5) = New Point3D(topCenter.X - radius, topCenter.Y - radius, topCenter.Z)
                                        corners(6) = New Point3D(topCenter.X + radius, topCenter.Y - radius, topCenter.Z)
                                        corners(7) = New Point3D(topCenter.X + radius, topCenter.Y + radius, topCenter.Z)
                                        corners(8) = New Point3D(topCenter.X - radius, topCenter.Y + radius, topCenter.Z)
                                        For cornerIdx = 1 To 8
                                            Dim rotated As Point3D
                                            rotated = New Point3D(corners(cornerIdx))
                                            ' Rotates each corner about the centre-to-centre axis
                                            ' by the outline angle so the square's sides line up
                                            ' with the outline edge direction.
                                            AxisRotate(corners(cornerIdx), bottomCenter, topCenter, angle, rotated)
                                            corners(cornerIdx) = rotated
                                        Next
                                    Else
                                        ' Box solids already store their eight corners in the same
                                        ' 1–4 bottom, 5–8 top order.
                                        For cornerIdx = 1 To 8
                                            corners(cornerIdx) = New Point3D(AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(cornerIdx).x, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(cornerIdx).y, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(cornerIdx).z)
                                        Next
                                    End If
                                    ' Each of the four long sides becomes a candidate face, with
                                    ' the opposite side supplying the thickness measurement.
                                    For sideIdx = 1 To 4
                                        Select Case sideIdx
                                            ' Side 1 is the face through corners 1, 2, 6, 5,
                                            ' measured against the facing side 4, 3, 7, 8; the
                                            ' other cases turn the same pattern one step round the
                                            ' square.
                                            Case 1
                                                baseA = 1
                                                baseB = 2
                                                baseC = 6
                                                baseD = 5
                                                topA = 4
                                                topB = 3
                                                topC = 7
                                                topD = 8
                                            Case 2
                                                baseA = 2
                                                baseB = 3
                                                baseC = 7
                                                baseD = 6
                                                topA = 1
                                                topB = 4
                                                topC = 8
                                                topD = 5
                                            Case 3
                                                baseA = 3
                                                baseB = 4
                                                baseC = 8
                                                baseD = 7
                                                topA = 2
                                                topB = 1
                                                topC = 5
                                                topD = 6
                                            Case 4
                                                baseA = 4
                                                baseB = 1
                                                baseC = 5
                                                baseD = 8
                                                topA = 3
                                                topB = 2
                                                topC = 6
                                                topD = 7
                                        End Select
                                        ' A fresh bounding box is widened corner by corner by
                                        ' MinMax3D, so it encloses the four corners of this face
                                        ' only.
                                        ReDim Preserve boxes(UBound(boxes) + 1)
                                        boxes(UBound(boxes)) = New BoundingBox3D
                                        MinMax3D(corners(baseA), 0, boxes(UBound(boxes)))
                                        MinMax3D(corners(baseB), 0, boxes(UBound(boxes)))
                                        MinMax3D(corners(baseC), 0, boxes(UBound(boxes)))
                                        MinMax3D(corners(baseD), 0, boxes(UBound(boxes)))
                                        ReDim Preserve planes(UBound(planes) + 1)
                                        ' The face plane passes through its first three corners;
                                        ' the fourth is assumed coplanar.
                                        planes(UBound(planes)) = New Plane3D(corners(baseA), corners(baseB), corners(baseC))
                                        ReDim Preserve recs(UBound(recs) + 1)
                                        recs(UBound(recs)) = haiRecs(recIdx)
                                        ReDim Preserve sizes(UBound(sizes) + 1)
                                        Dim maxLen As Double
                                        Dim edgeLen As Double
                                        maxLen = 0
                                        edgeLen = 0
                                        '寸法を求める
                                        edgeLen = PointPointDist3D(corners(baseA), corners(topA))
                                        If maxLen < edgeLen Then
                                            maxLen = edgeLen
                                        End If
                                        edgeLen = PointPointDist3D(corners(baseB), corners(topB))
                                        If maxLen < edgeLen Then
                                            maxLen = edgeLen
                                        End If
                                        edgeLen = PointPointDist3D(corners(baseC), corners(topC))
                                        If maxLen < edgeLen Then
                                            maxLen = edgeLen
                                        End If
                                        edgeLen = PointPointDist3D(corners(baseD), corners(topD))
                                        If maxLen < edgeLen Then
                                            maxLen = edgeLen
                                        End If
                                        sizes(UBound(sizes)) = maxLen

                                    Next
                                ' Both the ID and Fs record kinds of these two families are
                                ' handled alike; only two faces, front and back, are produced per
                                ' solid.
                                Case GarroLor.CadLineID.RharID, GarroLor.CadLineID.RharFs, GarroLor.CadLineID.RkobID, GarroLor.CadLineID.RkobFs
                                    Dim offsetDist As Double = 0
                                    Dim avgX As Double = 0
                                    Dim avgY As Double = 0
                                    Dim avgZ As Double = 0
                                    ' The hatch lookup and its offset depend on HaiFile; any other
                                    ' value leaves the offset at 0. GirderGroupHatch and
                                    ' KobanHatch are shared fields that this call overwrites.
                                    Select Case AllData.PolygonArray(polyIdx).HaiFile
                                        Case "GGGHAI"
                                            GirderGroupHatch = GetGGGHaiByGid(AllData.PolygonArray(polyIdx).HaiRec)
                                            'X方向平均位置
                                            avgX = (GirderGroupHatch.OffsetRC.SX + GirderGroupHatch.OffsetRC.EX) / 2
                                            'Y方向平均位置
                                            avgY = (GirderGroupHatch.OffsetRC.SY + GirderGroupHatch.OffsetRC.EY) / 2
                                            'Z方向平均位置
                                            avgZ = (GirderGroupHatch.OffsetRC.SZ + GirderGroupHatch.OffsetRC.EZ) / 2
                                        Case "KOBAHAI"
                                            KobanHatch = GetKOBAhaiByGid(AllData.PolygonArray(polyIdx).HaiRec)
                                            'X方向平均位置
                                            avgX = (KobanHatch.OffsetRC.SX + KobanHatch.OffsetRC.EX) / 2
                                            'Y方向平均位置
                                            avgY = (KobanHatch.OffsetRC.SY + KobanHatch.OffsetRC.EY) / 2
                                            'Z方向平均位置
                                            avgZ = (KobanHatch.OffsetRC.SZ + KobanHatch.OffsetRC.EZ) / 2
                                    End Select
                                    'ｶｰﾃﾝｳｫｰﾙは小庇芯からの距離
                                    offsetDist = PointPointDist3D(0, 0, 0, avgX, avgY, avgZ)
                                    Dim boxPoints() As Point3D
                                    ' Cylinder data (PointNum -1) is turned into an 8-point box by
                                    ' SetCylinderBox; otherwise the stored points are copied,
                                    ' which must number at least eight for the fixed face indices
                                    ' below.
                                    If AllData.PolygonArray(polyIdx).Solids(solidIdx).PointNum = -1 Then
                                        'ﾌﾟﾗｽﾊﾟﾈル（マリオンカーテンウォール等は径が0の場合がある）
                                        ReDim boxPoints(8)
                                        Dim cylRadius As Double
                                        Dim cylStart As Point3D
                                        Dim cylEnd As Point3D
                                        ' PointFlag carries the radius here just as in the prism
                                        ' case, and Points(1) and Points(2) the axis ends.
                                        cylRadius = AllData.PolygonArray(polyIdx).Solids(solidIdx).PointFlag
                                        cylStart = New Point3D(AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(1).x, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(1).y, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(1).z)
                                        cylEnd = New Point3D(AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(2).x, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(2).y, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(2).z)
                                        'ソリッドデータを8点求める
                                        SetCylinderBox(cylStart, cylEnd, cylRadius, boxPoints)
                                    Else
                                        'ソリッドデータから8点取得する
                                        ReDim boxPoints(AllData.PolygonArray(polyIdx).Solids(solidIdx).PointNum)
                                        ' Copies the stored points 1-based so they match the face
                                        ' index tables below.
                                        For pointIdx = 1 To AllData.PolygonArray(polyIdx).Solids(solidIdx).PointNum
                                            boxPoints(pointIdx) = New Point3D(AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(pointIdx).x, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(pointIdx).y, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(pointIdx).z)
                                        Next
                                    End If
                                    ' Pass 1 uses face 1, 2, 6, 5 against 4, 3, 7, 8 and pass 2
                                    ' the reverse, so both sides of the element are candidates
                                    ' with the same thickness.
                                    For faceIdx = 1 To 2
                                        Dim faceIdxs() As Integer
                                        Dim oppIdxs() As Integer
                                        ReDim faceIdxs(4)
                                        ReDim oppIdxs(4)
                                        If faceIdx = 1 Then
                                            faceIdxs(1) = 1
                                            faceIdxs(2) = 2
                                            faceIdxs(3) = 6
                                            faceIdxs(4) = 5
                                            oppIdxs(1) = 4
                                            oppIdxs(2) = 3
                                            oppIdxs(3) = 7
                                            oppIdxs(4) = 8
                                        Else
                                            faceIdxs(1) = 4
                                            faceIdxs(2) = 3
                                            faceIdxs(3) = 7
                                            faceIdxs(4) = 8
                                            oppIdxs(1) = 1
                                            oppIdxs(2) = 2
                                            oppIdxs(3) = 6
                                            oppIdxs(4) = 5
                                        End If
                                        ' Same bookkeeping as in the prism case: one box, plane,
                                        ' record and size entry appended per face, keeping the
                                        ' four arrays aligned.
                                        ReDim Preserve boxes(UBound(boxes) + 1)
                                        boxes(UBound(boxes)) = New BoundingBox3D
                                        For cornerIdx = 1 To UBound(faceIdxs)
                                            MinMax3D(boxPoints(faceIdxs(cornerIdx)), 0, boxes(UBound(boxes)))
                                        Next
                                        ReDim Preserve planes(UBound(planes) + 1)
                                        planes(UBound(planes)) = New Plane3D(boxPoints(faceIdxs(1)), boxPoints(faceIdxs(2)), boxPoints(faceIdxs(3)))
                                        ReDim Preserve recs(UBound(recs) + 1)
                                        recs(UBound(recs)) = haiRecs(recIdx)
                                        ReDim Preserve sizes(UBound(sizes) + 1)
                                        Dim faceMax As Double
                                        Dim faceLen As Double
                                        faceMax = 0
                                        faceLen = 0
                                        '寸法を求める
                                        faceLen = PointPointDist3D(boxPoints(faceIdxs(1)), boxPoints(oppIdxs(1)))
                                        If faceMax < faceLen Then
                                            faceMax = faceLen
                                        End If
                                        faceLen = PointPointDist3D(boxPoints(faceIdxs(2)), boxPoints(oppIdxs(2)))
                                        If faceMax < faceLen Then
                                            faceMax = faceLen
                                        End If
                                        faceLen = PointPointDist3D(boxPoints(faceIdxs(3)), boxPoints(oppIdxs(3)))
                                        If faceMax < faceLen Then
                                            faceMax = faceLen
                                        End If
                                        faceLen = PointPointDist3D(boxPoints(faceIdxs(4)), boxPoints(oppIdxs(4)))
                                        If faceMax < faceLen Then
                                            faceMax = faceLen
                                        End If
                                        ' The offset is added to the thickness, so the reach grows
                                        ' with how far the element sits from its reference line; a
                                        ' depth of 20 with average offset (30,40,0) gives 20 + 50
                                        ' = 70.
                                        sizes(UBound(sizes)) = faceMax + offsetDist
                                    Next
                                ' Walls and slabs store their points as two halves, the first half
                                ' one face and the second the other, paired point by point.
                                Case GarroLor.CadLineID.RkabID, GarroLor.CadLineID.SlabID
                                    '複数業態の場合寸法を求めている
                                    Dim solidPoints(AllData.PolygonArray(polyIdx).Solids(solidIdx).PointNum) As Point3D
                                    For pointIdx = 1 To AllData.PolygonArray(polyIdx).Solids(solidIdx).PointNum
                                        solidPoints(pointIdx) = New Point3D(AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(pointIdx).x, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(pointIdx).y, AllData.PolygonArray(polyIdx).Solids(solidIdx).Points(pointIdx).z)
                                    Next
                                    For halfIdx = 1 To 2
                                        Dim halfNum As Integer
                                        ' With PointNum 8, halfNum is 4: pass 1 uses points 1–4 as
                                        ' the face and 5–8 as partners, pass 2 the reverse. An odd
                                        ' PointNum drops the last point through integer division.
                                        halfNum = AllData.PolygonArray(polyIdx).Solids(solidIdx).PointNum \ 2
                                        Dim frontIdxs(halfNum) As Integer
                                        Dim backIdxs(halfNum) As Integer
                                        Dim halfMax As Double
                                        If halfIdx = 1 Then
                                            For pairIdx = 1 To halfNum
                                                frontIdxs(pairIdx) = pairIdx
                                                backIdxs(pairIdx) = pairIdx + halfNum
                                            Next
                                        Else
                                            For pairIdx As Integer = 1 To halfNum
                                                frontIdxs(pairIdx) = pairIdx + halfNum
                                                backIdxs(pairIdx) = pairIdx
                                            Next
                                        End If
                                        ReDim Preserve boxes(UBound(boxes) + 1)
                                        boxes(UBound(boxes)) = New BoundingBox3D
                                        For pairIdx = 1 To UBound(frontIdxs)
                                            MinMax3D(solidPoints(frontIdxs(pairIdx)), 0, boxes(UBound(boxes)))
                                        Next
                                        ReDim Preserve planes(UBound(planes) + 1)
                                        ' Needs halfNum of at least 3 so three face points exist
                                        ' to define the plane.
                                        planes(UBound(planes)) = New Plane3D(solidPoints(frontIdxs(1)), solidPoints(frontIdxs(2)), solidPoints(frontIdxs(3)))
                                        ReDim Preserve recs(UBound(recs) + 1)
                                        recs(UBound(recs)) = haiRecs(recIdx)
                                        ReDim Preserve sizes(UBound(sizes) + 1)
                                        ' Thickness here is the largest distance between paired
                                        ' points of the two halves.
                                        halfMax = 0
                                        For pairIdx As Integer = 1 To UBound(frontIdxs)
                                            Dim pairLen As Double = PointPointDist3D(solidPoints(frontIdxs(pairIdx)), solidPoints(backIdxs(pairIdx)))
                                            If halfMax < pairLen Then
                                                halfMax = pairLen
                                            End If
                                        Next
                                        sizes(UBound(sizes)) = halfMax
                                    Next
                            End Select
                        End If
                    Next
                Next
                ' Second phase: every collected face is tested against the line from midPoint to
                ' footPoint.
                For planeIdx = 1 To UBound(planes)
                    Dim crossPoint As Point3D = New Point3D
                    ' Widens each bounding box by 1 on every axis so intersections on a face edge,
                    ' or on a box that is flat along one axis, are not rejected by rounding.
                    Dim margin As Double = 1
                    ' A result of -1 is treated as no intersection, and the face is skipped.
                    If CalcCrossLinePlane(midPoint, footPoint, planes(planeIdx), crossPoint) <> -1 Then
                        If (boxes(planeIdx).Xmin - margin <= crossPoint.X And crossPoint.X <= boxes(planeIdx).Xmax + margin) AndAlso _
                            (boxes(planeIdx).Ymin - margin <= crossPoint.Y And crossPoint.Y <= boxes(planeIdx).Ymax + margin) AndAlso _
                            (boxes(planeIdx).Zmin - margin <= crossPoint.Z And crossPoint.Z <= boxes(planeIdx).Zmax + margin) Then
                            Dim dist As Double = 0
                            dist = PointPointDist3D(midPoint, crossPoint)
                            ' The hit must lie within Tolerance plus the face's size of the
                            ' midpoint, so thicker elements can be reached from farther away.
                            If dist <= Tolerance + sizes(planeIdx) Then
                                ' Accepted faces are ranked by distance to the foot point, not to
                                ' the midpoint; the strict comparison keeps the first of equally
                                ' near faces.
                                dist = PointPointDist3D(footPoint, crossPoint)
                                If minDist > dist Then
                                    minDist = dist
                                    bestRec = recs(planeIdx)
                                    bestPlane = planes(planeIdx).Clone
                                    bestSize = sizes(planeIdx)

                                    ' The returned value is measured from the midpoint, unlike the
                                    ' ranking distance just above.
                                    hitDistance = PointPointDist3D(midPoint, crossPoint)
                                End If
                            End If
                        End If
                    End If
                Next
                ' bestRec keeps its initial 0 only when no face passed, which assumes record
                ' numbers are positive.
                If bestRec > 0 Then
                    ReDim Preserve hitRecs(UBound(hitRecs) + 1)
                    hitRecs(UBound(hitRecs)) = bestRec
                    ReDim Preserve hitPointIds(UBound(hitPointIds) + 1)
                    hitPointIds(UBound(hitPointIds)) = pointId

                    ' pointId is 1-based, so curIdx is its 0-based slot; neighbours wrap round the
                    ' closed outline. With four points and pointId 4, cur is 3, next 0, next2 1
                    ' and prev 2; with pointId 1, prev wraps to 3.
                    Dim curIdx As Integer = pointId - 1
                    Dim nextIdx As Integer = curIdx + 1
                    If nextIdx > points.Count - 1 Then
                        nextIdx = 0
                    End If

                    Dim prevIdx As Integer = curIdx - 1
                    If prevIdx < 0 Then
                        prevIdx = points.Count - 1
                    End If

                    Dim next2Idx As Integer = nextIdx + 1
                    If next2Idx > points.Count - 1 Then
                        next2Idx = 0
                    End If

                    Dim curPt As Point3D = New Point3D(outlinePoints(curIdx))
                    Dim nextPt As Point3D = New Point3D(outlinePoints(nextIdx))
                    Dim prevPt As Point3D = New Point3D(outlinePoints(prevIdx))
                    Dim next2Pt As Point3D = New Point3D(outlinePoints(next2Idx))
                    Dim hitPt As Point3D = New Point3D

                    ' When prev→cur and cur→next turn by less than 30 degrees the outline is
                    ' almost straight there, so prevPt is passed to CalcMove3D with midPoint,
                    ' footPoint and Tolerance before it serves as the second point of the
                    ' intersection line below.
                    If VectorVectorDegree3D(curPt.X - prevPt.X, curPt.Y - prevPt.Y, curPt.Z - prevPt.Z, _
                                            nextPt.X - curPt.X, nextPt.Y - curPt.Y, nextPt.Z - curPt.Z, 0.0001) < 30 Then
                        CalcMove3D(curPt, midPoint, footPoint, Tolerance, prevPt)
                    End If
                    ' Same treatment for the following edge pair, acting on next2Pt before the
                    ' next point is projected.
                    If VectorVectorDegree3D(nextPt.X - curPt.X, nextPt.Y - curPt.Y, nextPt.Z - curPt.Z, _
                                            next2Pt.X - nextPt.X, next2Pt.Y - nextPt.Y, next2Pt.Z - nextPt.Z, 0.0001) < 30 Then
                        CalcMove3D(nextPt, midPoint, footPoint, Tolerance, next2Pt)
                    End If
                    ' The current point slides along its line to prevPt onto the chosen face, but
                    ' only when the move (summed over X, Y and Z) is smaller than Tolerance plus
                    ' the face's size, so distant intersections leave it in place.
                    If CalcCrossLinePlane(curPt, prevPt, bestPlane, hitPt) <> -1 Then
                        If Math.Abs(curPt.X - hitPt.X) + Math.Abs(curPt.Y - hitPt.Y) + Math.Abs(curPt.Z - hitPt.Z) < Tolerance + bestSize Then
                            outlinePoints(curIdx) = New Point3D(hitPt)
                        End If
                    End If
                    ' The point after the current one is moved onto the same face by the same
                    ' rule, using its line to next2Pt, so both ends of the segment meet the
                    ' element.
                    If CalcCrossLinePlane(nextPt, next2Pt, bestPlane, hitPt) <> -1 Then
                        If Math.Abs(nextPt.X - hitPt.X) + Math.Abs(nextPt.Y - hitPt.Y) + Math.Abs(nextPt.Z - hitPt.Z) < Tolerance + bestSize Then
                            outlinePoints(nextIdx) = New Point3D(hitPt)
                        End If
                    End If
                End If
            End If
        End If

        ' Distance from the midpoint to the chosen face, or 0 when no face was hit or the point is
        ' not automatic.
        Return hitDistance
    End Function

End Class
End Namespace
