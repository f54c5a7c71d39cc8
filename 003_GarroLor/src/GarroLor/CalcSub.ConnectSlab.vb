' Finds which girder and beam polygons connect to each side of a slab polygon, and gathers
' polygons linked to a given record through their Connect entries. FindConnectedPolygons2 builds
' the slab's top and bottom planes from its last solid. It tests each candidate member's cells
' against those planes and, for each member that hits, picks the closest side. Extra matches are
' then merged in, and each side keeps only the member that overlaps most of its length.
' IsSegmentVisible is the angle-and-overlap test used when picking sides. All routines read the
' shared Poly3D.AllData.PolygonArray, and FindConnectedPolygons2 also overwrites the shared
' FileFormat.GirderGroupSettings.
Option Strict Off
Option Explicit On
Imports SCLib
Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' Returns an array whose element 0 is left at its default; each entry from 1 pairs a side
    ''' number with an index into Poly3D.AllData.PolygonArray. Side k runs from point k to point
    ''' k+1, and the last side wraps back to point 1. The polygon at selfIndex is never reported.
    ''' </summary>
    Friend Shared Function FindConnectedPolygons2(selfIndex As Integer, poly As FileFormat.Polygon3DArrayxStructure) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()
        Dim connects(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
        ' Only the last solid of the slab is used, so its outline alone decides the sides.
        Dim solidIdx As Integer = poly.SolidNum - 1
        Dim pointNum As Integer = poly.Solids(solidIdx).PointNum
        ' Point arrays are 1-based like Points, so slot 0 of each stays unused.
        Dim ptX(pointNum) As Double
        Dim ptY(pointNum) As Double
        Dim ptZ(pointNum) As Double
        ' Buzai1 is used as the slab thickness: the low outline is the given outline shifted down
        ' by it, e.g. a point at z 3000 with Buzai1 150 gives a low point at z 2850.
        Dim height As Double = poly.Buzai1
        Dim lowX(pointNum) As Double
        Dim lowY(pointNum) As Double
        Dim lowZ(pointNum) As Double
        Dim topX(pointNum) As Double
        Dim topY(pointNum) As Double
        Dim topZ(pointNum) As Double
        Dim midX(pointNum) As Double
        Dim midY(pointNum) As Double
        Dim midZ(pointNum) As Double
        Dim bbox As New CoordTool.BoundingBox3D()
        For pIdx As Integer = 1 To pointNum
            ptX(pIdx) = poly.Solids(solidIdx).Points(pIdx).x
            ptY(pIdx) = poly.Solids(solidIdx).Points(pIdx).y
            ptZ(pIdx) = poly.Solids(solidIdx).Points(pIdx).z
            lowX(pIdx) = ptX(pIdx)
            lowY(pIdx) = ptY(pIdx)
            lowZ(pIdx) = ptZ(pIdx) - height
            topX(pIdx) = ptX(pIdx)
            topY(pIdx) = ptY(pIdx)
            topZ(pIdx) = ptZ(pIdx)
            ' The bounding box gathers the plan extent of the outline and is later used to drop
            ' test points that fall outside the slab.
            CoordTool.MinMax3D(New CoordTool.Point3D(ptX(pIdx), ptY(pIdx), ptZ(pIdx)), Tolerance, bbox)
        Next
        ' Side midpoints are measured against member axes when choosing a side; with 4 points,
        ' side 4 takes the midpoint of points 4 and 1.
        For pIdx As Integer = 1 To pointNum
            Dim sIdx As Integer = pIdx
            Dim eIdx As Integer = pIdx + 1
            If sIdx = pointNum Then eIdx = 1
            midX(pIdx) = (ptX(sIdx) + ptX(eIdx)) / 2.0#
            midY(pIdx) = (ptY(sIdx) + ptY(eIdx)) / 2.0#
            midZ(pIdx) = (ptZ(sIdx) + ptZ(eIdx)) / 2.0#
        Next
        ' Both planes come from the first three points, so the outline needs at least three points
        ' that are not collinear.
        Dim lowPlane As New CoordTool.Plane3D(lowX(1), lowY(1), lowZ(1), lowX(2), lowY(2), lowZ(2), lowX(3), lowY(3), lowZ(3))
        Dim topPlane As New CoordTool.Plane3D(topX(1), topY(1), topZ(1), topX(2), topY(2), topZ(2), topX(3), topY(3), topZ(3))
        ' These three lists grow in step from slot 1 and hold one entry per side and member pair.
        ' The extra lists keep sides that were replaced by a later, closer or equally close side
        ' of the same member.
        Dim sideList(0) As Integer
        Dim polyList(0) As Integer
        Dim distList(0) As Double
        Dim extraSide(0) As Integer
        Dim extraPoly(0) As Integer
        Dim extraDist(0) As Double
        ' Every other polygon is a candidate, but the Select below keeps only the four girder and
        ' beam line IDs.
        For polyIdx As Integer = 1 To Poly3D.PolygonCount
            If polyIdx <> selfIndex Then
                Dim hit As Boolean = False
                Select Case Poly3D.AllData.PolygonArray(polyIdx).LineID
                    Case CadLineID.RharID, CadLineID.RkobID, CadLineID.SharID, CadLineID.SkobID
                    Case Else : Continue For
                End Select
                ' For these two LineIDs the shared FileFormat.GirderGroupSettings is overwritten
                ' with the member's STA record before the state check. Anything that reads it
                ' after this call sees the last member loaded. An SRC member (StageNumber 3) is
                ' skipped here, as its RC polygon (2402, 2502) stands for it.
                Select Case Poly3D.AllData.PolygonArray(polyIdx).LineID
                    Case CadLineID.SharID
                        Select Case Poly3D.AllData.PolygonArray(polyIdx).StaFile
                            Case "GGGSTA"
                                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.GGGSTA(Poly3D.AllData.PolygonArray(polyIdx).StaRec))
                            Case "CGGSTA"
                                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CGGSTA(Poly3D.AllData.PolygonArray(polyIdx).StaRec))
                        End Select
                        If FileFormat.GirderGroupSettings.StageNumber = 3 Then Continue For
                    Case CadLineID.SkobID
                        Select Case Poly3D.AllData.PolygonArray(polyIdx).StaFile
                            Case "BBBSTA"
                                FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.BBBSTA(Poly3D.AllData.PolygonArray(polyIdx).StaRec))
                            Case "CBBSTA"
                                FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CBBSTA(Poly3D.AllData.PolygonArray(polyIdx).StaRec))
                        End Select
                        If FileFormat.GirderGroupSettings.StageNumber = 3 Then Continue For
                End Select
                ' The member must span the slab's floor: its FloorFrom..FloorTo range has to
                ' include the slab's FloorFrom.
                If (Poly3D.AllData.PolygonArray(polyIdx).FloorFrom <= poly.FloorFrom) And (poly.FloorFrom <= Poly3D.AllData.PolygonArray(polyIdx).FloorTo) Then hit = True
                If Not hit Then Continue For
                Dim cellX(,) As Double = New Double(0, 0) {}
                Dim cellY(,) As Double = New Double(0, 0) {}
                Dim cellZ(,) As Double = New Double(0, 0) {}
                Dim sinSx As Double = 0.0#
                Dim sinSy As Double = 0.0#
                Dim sinEx As Double = 0.0#
                Dim sinEy As Double = 0.0#
                sinSx = Poly3D.AllData.PolygonArray(polyIdx).SinSx
                sinSy = Poly3D.AllData.PolygonArray(polyIdx).SinSy
                Dim sinSz As Double = Poly3D.AllData.PolygonArray(polyIdx).SinSz
                sinEx = Poly3D.AllData.PolygonArray(polyIdx).SinEx
                sinEy = Poly3D.AllData.PolygonArray(polyIdx).SinEy
                Dim sinEz As Double = Poly3D.AllData.PolygonArray(polyIdx).SinEz
                ' SetPolygonPoint fills one row of eight corners per cell of the member, and the
                ' loop below reads corners 1 to 8 of each row.
                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(polyIdx), cellX, cellY, cellZ)
                hit = False
                For cellIdx As Integer = 1 To UBound(cellX, 1)
                    Dim pl1A As Double
                    Dim pl1B As Double
                    Dim pl1C As Double
                    Dim pl1D As Double
                    ' pl1 is built from corners 1, 5, 6 and pl2 from corners 3, 7, 8; a point
                    ' counts as inside the member when it lies on the non-negative side of both.
                    Call CoordTool.CalcMartinNewell(cellX(cellIdx, 1), cellY(cellIdx, 1), cellZ(cellIdx, 1), cellX(cellIdx, 5), cellY(cellIdx, 5), cellZ(cellIdx, 5), cellX(cellIdx, 6), cellY(cellIdx, 6), cellZ(cellIdx, 6), pl1A, pl1B, pl1C, pl1D)
                    Dim pl2A As Double
                    Dim pl2B As Double
                    Dim pl2C As Double
                    Dim pl2D As Double
                    Call CoordTool.CalcMartinNewell(cellX(cellIdx, 3), cellY(cellIdx, 3), cellZ(cellIdx, 3), cellX(cellIdx, 7), cellY(cellIdx, 7), cellZ(cellIdx, 7), cellX(cellIdx, 8), cellY(cellIdx, 8), cellZ(cellIdx, 8), pl2A, pl2B, pl2C, pl2D)
                    Dim cenX As Double = (cellX(cellIdx, 1) + cellX(cellIdx, 2) + cellX(cellIdx, 3) + cellX(cellIdx, 4) + cellX(cellIdx, 5) + cellX(cellIdx, 6) + cellX(cellIdx, 7) + cellX(cellIdx, 8)) / 8.0#
                    Dim cenY As Double = (cellY(cellIdx, 1) + cellY(cellIdx, 2) + cellY(cellIdx, 3) + cellY(cellIdx, 4) + cellY(cellIdx, 5) + cellY(cellIdx, 6) + cellY(cellIdx, 7) + cellY(cellIdx, 8)) / 8.0#
                    Dim cenZ As Double = (cellZ(cellIdx, 1) + cellZ(cellIdx, 2) + cellZ(cellIdx, 3) + cellZ(cellIdx, 4) + cellZ(cellIdx, 5) + cellZ(cellIdx, 6) + cellZ(cellIdx, 7) + cellZ(cellIdx, 8)) / 8.0#
                    ' If the cell centre lies on the plane (distance below 0.00001), the plane
                    ' cannot place the centre on either side, so it is rebuilt from corners 1, 2,
                    ' 6; pl2 is rebuilt from 3, 4, 8 the same way.
                    If CoordTool.PlanePointDist(pl1A, pl1B, pl1C, pl1D, cenX, cenY, cenZ) < 0.00001 Then
                        Call CoordTool.CalcMartinNewell(cellX(cellIdx, 1), cellY(cellIdx, 1), cellZ(cellIdx, 1), cellX(cellIdx, 2), cellY(cellIdx, 2), cellZ(cellIdx, 2), cellX(cellIdx, 6), cellY(cellIdx, 6), cellZ(cellIdx, 6), pl1A, pl1B, pl1C, pl1D)
                    End If
                    If CoordTool.PlanePointDist(pl2A, pl2B, pl2C, pl2D, cenX, cenY, cenZ) < 0.00001 Then
                        Call CoordTool.CalcMartinNewell(cellX(cellIdx, 3), cellY(cellIdx, 3), cellZ(cellIdx, 3), cellX(cellIdx, 4), cellY(cellIdx, 4), cellZ(cellIdx, 4), cellX(cellIdx, 8), cellY(cellIdx, 8), cellZ(cellIdx, 8), pl2A, pl2B, pl2C, pl2D)
                    End If
                    Dim testX As Double
                    Dim testY As Double
                    Dim testZ As Double
                    ' Six test points per cell: faces 1 to 4 use a single corner (4, 8, 7, 3), and
                    ' faces 5 and 6 use the midpoints of corner edges 4–8 and 3–7.
                    For faceIdx As Integer = 1 To 6
                        Select Case faceIdx
                            Case 1, 2, 3, 4
                                Dim cornerA As Integer = 0
                                Dim cornerB As Integer = 0
                                Select Case faceIdx
                                    Case 1 : cornerA = 4 : cornerB = 1
                                    Case 2 : cornerA = 8 : cornerB = 5
                                    Case 3 : cornerA = 7 : cornerB = 6
                                    Case 4 : cornerA = 3 : cornerB = 2
                                End Select
                                Dim startX As Double = cellX(cellIdx, cornerB)
                                Dim startY As Double = cellY(cellIdx, cornerB)
                                Dim startZ As Double = cellZ(cellIdx, cornerB)
                                testX = cellX(cellIdx, cornerA)
                                testY = cellY(cellIdx, cornerA)
                                testZ = cellZ(cellIdx, cornerA)
                            Case 5, 6
                                Dim cornerA As Integer = 0
                                Dim cornerB As Integer = 0
                                Select Case faceIdx
                                    Case 5 : cornerA = 1 : cornerB = 5
                                    Case 6 : cornerA = 2 : cornerB = 6
                                End Select
                                Dim baseX As Double = (cellX(cellIdx, cornerA) + cellX(cellIdx, cornerB)) / 2.0#
                                Dim baseY As Double = (cellY(cellIdx, cornerA) + cellY(cellIdx, cornerB)) / 2.0#
                                Dim baseZ As Double = (cellZ(cellIdx, cornerA) + cellZ(cellIdx, cornerB)) / 2.0#
                                Select Case faceIdx
                                    Case 5 : cornerA = 4 : cornerB = 8
                                    Case 6 : cornerA = 3 : cornerB = 7
                                End Select
                                testX = (cellX(cellIdx, cornerA) + cellX(cellIdx, cornerB)) / 2.0#
                                testY = (cellY(cellIdx, cornerA) + cellY(cellIdx, cornerB)) / 2.0#
                                testZ = (cellZ(cellIdx, cornerA) + cellZ(cellIdx, cornerB)) / 2.0#
                        End Select
                        ' Test points outside the slab's plan extent cannot touch it and are
                        ' skipped.
                        If (testX < bbox.Xmin Or bbox.Xmax < testX) OrElse (testY < bbox.Ymin Or bbox.Ymax < testY) Then Continue For
                        Dim lowHitX As Double
                        Dim lowHitY As Double
                        Dim lowHitZ As Double
                        ' A vertical line through the test point is cut against the low and top
                        ' slab planes; a -1 result from either cut drops the test point.
                        If CoordTool.CalcCrossLinePlane(testX, testY, testZ, testX, testY, testZ + 1000.0#, lowPlane.NormalX, lowPlane.NormalY, lowPlane.NormalZ, lowPlane.Offset, lowHitX, lowHitY, lowHitZ) = -1 Then Continue For
                        Dim topHitX As Double
                        Dim topHitY As Double
                        Dim topHitZ As Double
                        If CoordTool.CalcCrossLinePlane(testX, testY, testZ, testX, testY, testZ + 1000.0#, topPlane.NormalX, topPlane.NormalY, topPlane.NormalZ, topPlane.Offset, topHitX, topHitY, topHitZ) = -1 Then Continue For
                        Dim hitX As Double
                        Dim hitY As Double
                        Dim hitZ As Double
                        ' The member hits the slab when either cut point lies within -0.00001 on
                        ' the non-negative side of both cell planes. The first hit ends the search
                        ' for this member.
                        For planeIdx As Integer = 1 To 2
                            Select Case planeIdx
                                Case 1
                                    hitX = lowHitX : hitY = lowHitY : hitZ = lowHitZ
                                Case 2
                                    hitX = topHitX : hitY = topHitY : hitZ = topHitZ
                            End Select
                            Dim dist1 As Double = CoordTool.PlanePointDist(pl1A, pl1B, pl1C, pl1D, hitX, hitY, hitZ)
                            Dim dist2 As Double = CoordTool.PlanePointDist(pl2A, pl2B, pl2C, pl2D, hitX, hitY, hitZ)
                            If (dist1 >= -0.00001 And dist2 >= -0.00001) Then
                                hit = True
                                Exit For
                            End If
                        Next
                        If hit = True Then Exit For
                    Next
                    If hit = True Then Exit For
                Next
                ' Among sides that pass IsSegmentVisible against the member axis (SinS to SinE),
                ' the side whose midpoint is nearest the axis within Tolerance wins. A tie within
                ' 0.00001 goes to the later side. Each best side that gets replaced is pushed to
                ' the extra lists with its distance.
                If hit Then
                    Dim bestSide As Integer = 0
                    Dim bestDist As Double = Double.MaxValue
                    For sideIdx As Integer = 1 To pointNum
                        Dim sIdx As Integer = sideIdx
                        Dim eIdx As Integer = sideIdx + 1
                        If sIdx = pointNum Then eIdx = 1
                        If IsSegmentVisible(ptX(sIdx), ptY(sIdx), ptX(eIdx), ptY(eIdx), sinSx, sinSy, sinEx, sinEy) Then
                            Dim dist As Double = Math.Abs(CoordTool.LinePointDist(sinSx, sinSy, sinEx, sinEy, midX(sideIdx), midY(sideIdx)))
                            If dist <= Tolerance AndAlso (dist < bestDist Or Math.Abs(dist - bestDist) <= 0.00001) Then
                                If bestSide > 0 And bestSide <> sideIdx Then
                                    ReDim Preserve extraSide(UBound(extraSide, 1) + 1)
                                    extraSide(UBound(extraSide, 1)) = bestSide
                                    ReDim Preserve extraPoly(UBound(extraPoly, 1) + 1)
                                    extraPoly(UBound(extraPoly, 1)) = polyIdx
                                    ReDim Preserve extraDist(UBound(extraDist, 1) + 1)
                                    extraDist(UBound(extraDist, 1)) = bestDist
                                End If
                                bestSide = sideIdx
                                bestDist = dist
                            End If
                        End If
                    Next
                    ' When no side lies within Tolerance, the search is repeated with half the
                    ' member width as the limit, e.g. Buzai1 300 accepts sides up to 150 from the
                    ' axis.
                    If bestSide = 0 Then
                        Dim halfWidth As Double = Poly3D.AllData.PolygonArray(polyIdx).Buzai1 / 2.0#
                        bestDist = Double.MaxValue
                        For sideIdx As Integer = 1 To pointNum
                            Dim sIdx As Integer = sideIdx
                            Dim eIdx As Integer = sideIdx + 1
                            If sIdx = pointNum Then eIdx = 1
                            If IsSegmentVisible(ptX(sIdx), ptY(sIdx), ptX(eIdx), ptY(eIdx), sinSx, sinSy, sinEx, sinEy) Then
                                Dim dist As Double = Math.Abs(CoordTool.LinePointDist(sinSx, sinSy, sinEx, sinEy, midX(sideIdx), midY(sideIdx)))
                                If dist <= halfWidth AndAlso (dist < bestDist Or Math.Abs(dist - bestDist) <= 0.00001) Then
                                    If bestSide > 0 And bestSide <> sideIdx Then
                                        ReDim Preserve extraSide(UBound(extraSide, 1) + 1)
                                        extraSide(UBound(extraSide, 1)) = bestSide
                                        ReDim Preserve extraPoly(UBound(extraPoly, 1) + 1)
                                        extraPoly(UBound(extraPoly, 1)) = polyIdx
                                        ReDim Preserve extraDist(UBound(extraDist, 1) + 1)
                                        extraDist(UBound(extraDist, 1)) = bestDist
                                    End If
                                    bestSide = sideIdx
                                    bestDist = dist
                                End If
                            End If
                        Next
                    End If
                    ' An entry already listed for the same side and member, with a distance no
                    ' larger than the new one, stops a second entry from being added.
                    If bestSide > 0 Then
                        Dim isNew As Boolean = True
                        For listIdx As Integer = 1 To UBound(polyList, 1)
                            If sideList(listIdx) = bestSide And polyList(listIdx) = polyIdx Then
                                If (distList(listIdx) <= bestDist) Then
                                    isNew = False
                                    Exit For
                                Else
                                    polyList(listIdx) = polyIdx
                                    distList(listIdx) = bestDist
                                    Exit For
                                End If
                            End If
                        Next
                        If isNew = True Then
                            ReDim Preserve sideList(UBound(sideList, 1) + 1)
                            sideList(UBound(sideList, 1)) = bestSide
                            ReDim Preserve polyList(UBound(polyList, 1) + 1)
                            polyList(UBound(polyList, 1)) = polyIdx
                            ReDim Preserve distList(UBound(distList, 1) + 1)
                            distList(UBound(distList, 1)) = bestDist
                        End If
                    End If
                End If
            End If
        Next

        '複数の矩形に接続していた場合の処理
        If UBound(extraSide, 1) <> 0 Then
            ' Sides that got no main entry take every extra entry recorded for them; sides already
            ' present in sideList ignore their extras.
            Dim used(pointNum) As Integer
            For idx As Integer = 0 To pointNum
                used(idx) = 0
            Next
            For listIdx As Integer = 1 To UBound(polyList, 1)
                used(sideList(listIdx)) = 1
            Next
            For idx As Integer = 0 To pointNum
                If used(idx) = 0 Then
                    For listIdx As Integer = 1 To UBound(extraSide, 1)
                        If idx = extraSide(listIdx) Then
                            ReDim Preserve sideList(UBound(sideList, 1) + 1)
                            sideList(UBound(sideList, 1)) = extraSide(listIdx)
                            ReDim Preserve polyList(UBound(polyList, 1) + 1)
                            polyList(UBound(polyList, 1)) = extraPoly(listIdx)
                            ReDim Preserve distList(UBound(distList, 1) + 1)
                            distList(UBound(distList, 1)) = extraDist(listIdx)
                        End If
                    Next
                End If
            Next
        End If


        '中央に接続しているか判断する
        Dim bestConnect(pointNum) As Integer
        Dim bestCount(pointNum) As Integer
        ' For each side, nine sample points are placed at 10% to 90% of its length, e.g. every 500
        ' along a side of 5000. Each member on the side scores one point per sample that gives a
        ' result other than Double.MaxValue against its axis. Only the best-scoring member is
        ' kept, and a tie keeps the earlier one. Losing entries get side 0, and a member scoring 0
        ' is always dropped.
        For side As Integer = 1 To pointNum
            bestConnect(side) = 0
            bestCount(side) = 0
            Dim startIdx As Integer = side
            Dim endIdx As Integer = startIdx + 1
            If endIdx > pointNum Then endIdx = 1
            Dim x1 As Double = ptX(startIdx)
            Dim y1 As Double = ptY(startIdx)
            Dim x2 As Double = ptX(endIdx)
            Dim y2 As Double = ptY(endIdx)
            Dim sideLen As Double = CoordTool.PointPointDist(x1, y1, x2, y2)
            For listIdx As Integer = 1 To UBound(polyList, 1)
                If sideList(listIdx) = side Then
                    Dim sideNo As Integer = sideList(listIdx)
                    Dim memSx As Double = Poly3D.AllData.PolygonArray(polyList(listIdx)).SinSx
                    Dim memSy As Double = Poly3D.AllData.PolygonArray(polyList(listIdx)).SinSy
                    Dim memEx As Double = Poly3D.AllData.PolygonArray(polyList(listIdx)).SinEx
                    Dim memEy As Double = Poly3D.AllData.PolygonArray(polyList(listIdx)).SinEy
                    Dim moveX As Double = 0.0#
                    Dim moveY As Double = 0.0#
                    Dim count As Integer = 0
                    For stepNo As Integer = 1 To 9
                        ' The sample point is taken at stepNo tenths of the side's length from the
                        ' side's start toward its end.
                        CoordTool.CalcMove(x1, y1, x1, y1, x2, y2, sideLen * stepNo / 10.0#, moveX, moveY)
                        If System.Math.Abs(CoordTool.LinePointDistArea(memSx, memSy, memEx, memEy, moveX, moveY) - Double.MaxValue) < 0.00001 Then Continue For
                        count = count + 1
                    Next
                    If (bestCount(side) < count) Then
                        If bestConnect(side) > 0 Then
                            sideList(bestConnect(side)) = 0
                        End If
                        bestConnect(side) = listIdx
                        bestCount(side) = count
                    Else
                        sideList(listIdx) = 0
                    End If
                End If
            Next
        Next

        ' Entries whose side was set to 0 by the scoring above are left out of the result.
        If UBound(polyList, 1) > 0 Then
            For listIdx As Integer = 1 To UBound(polyList, 1)
                If sideList(listIdx) > 0 Then
                    ReDim Preserve connects(UBound(connects, 1) + 1)
                    connects(UBound(connects, 1)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(sideList(listIdx), polyList(listIdx))
                End If
            Next
        End If
        Return connects
    End Function

    ''' <summary>
    ''' Returns False when the absolute angle between the two lines is strictly between 45 and 135
    ''' degrees. Otherwise it samples 11 points along the second segment at 0%, 10% … 100% of its
    ''' length. It returns True only when more than one sample gets a result other than
    ''' Double.MaxValue against the first segment, so an overlap at a single sample, such as one
    ''' shared endpoint, gives False.
    ''' </summary>
    Friend Shared Function IsSegmentVisible(x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
        IsSegmentVisible = False
        Dim angle As Double = Math.Abs(CoordTool.LineLineDegree(x1, y1, x2, y2, x3, y3, x4, y4))
        If (45.0# < angle) AndAlso (angle < 135.0#) Then
            IsSegmentVisible = False
        Else
            Dim length As Double = CoordTool.PointPointDist(x3, y3, x4, y4)
            Dim moveX As Double = 0.0#
            Dim moveY As Double = 0.0#
            Dim count As Integer = 0
            For stepNo As Integer = 0 To 10
                CoordTool.CalcMove(x3, y3, x3, y3, x4, y4, length * (stepNo / 10.0#), moveX, moveY)
                If System.Math.Abs(CoordTool.LinePointDistArea(x1, y1, x2, y2, moveX, moveY) - Double.MaxValue) < 0.00001 Then Continue For
                count = count + 1
            Next
            If (1 < count) Then
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' For every polygon whose HaiRec equals startHaiRec, adds the first connected polygon whose
    ''' HaiRec is not yet in haiRecs, then moves to the next polygon. The five arrays are grown
    ''' together so one index describes one polygon: its file, record, FindPolygonIndex result and
    ''' axis start and end points.
    ''' </summary>
    Private Shared Sub CollectPolygonChain(ByVal startHaiRec As Integer, ByRef files() As String, ByRef haiRecs() As Integer, ByRef indices() As Integer, ByRef starts() As CoordTool.Point3D, ByRef ends() As CoordTool.Point3D)
        For polyIdx As Integer = 1 To Poly3D.PolygonCount
            If Poly3D.AllData.PolygonArray(polyIdx).HaiRec = startHaiRec Then
                For conIdx As Integer = 1 To UBound(Poly3D.AllData.PolygonArray(polyIdx).Connect)
                    ' ConnectHaiRec is used directly as an index into PolygonArray, and the record
                    ' found there is then searched again with SearchPolyData.
                    Dim conPoly As Integer = Poly3D.AllData.PolygonArray(polyIdx).Connect(conIdx).ConnectHaiRec
                    Dim conHai As Integer = Poly3D.AllData.PolygonArray(conPoly).HaiRec
                    If ContainsIndex(conHai, haiRecs) = False Then
                        Dim idCon As Integer = SetDataClass.SearchPolyData(conHai, Poly3D.AllData.PolygonArray)
                        ReDim Preserve files(UBound(files) + 1)
                        ReDim Preserve haiRecs(UBound(haiRecs) + 1)
                        ReDim Preserve indices(UBound(indices) + 1)
                        ReDim Preserve starts(UBound(starts) + 1)
                        ReDim Preserve ends(UBound(ends) + 1)
                        files(UBound(files)) = Poly3D.AllData.PolygonArray(idCon).HaiFile
                        haiRecs(UBound(haiRecs)) = conHai
                        indices(UBound(indices)) = FindPolygonIndex(Poly3D.AllData.PolygonArray(idCon).HaiFile, conHai)
                        starts(UBound(starts)) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(idCon).SinSx, Poly3D.AllData.PolygonArray(idCon).SinSy, Poly3D.AllData.PolygonArray(idCon).SinSz)
                        ends(UBound(ends)) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(idCon).SinEx, Poly3D.AllData.PolygonArray(idCon).SinEy, Poly3D.AllData.PolygonArray(idCon).SinEz)
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works like CollectPolygonChain but keeps only Connect entries whose BUI equals buildingId
    ''' and whose polygon comes from haiFile. It skips connect indices beyond the array, and it
    ''' appends every new match instead of stopping at the first.
    ''' </summary>
    Private Shared Sub CollectPolygonChainByBui(startHaiRec As Integer, buildingId As Integer, haiFile As String, ByRef files() As String, ByRef haiRecs() As Integer, ByRef indices() As Integer, ByRef starts() As CoordTool.Point3D, ByRef ends() As CoordTool.Point3D)
        For polyIdx As Integer = 1 To Poly3D.PolygonCount
            If Poly3D.AllData.PolygonArray(polyIdx).HaiRec = startHaiRec Then
                For conIdx As Integer = 1 To UBound(Poly3D.AllData.PolygonArray(polyIdx).Connect)
                    If Poly3D.AllData.PolygonArray(polyIdx).Connect(conIdx).BUI = buildingId Then
                        Dim conPoly As Integer = Poly3D.AllData.PolygonArray(polyIdx).Connect(conIdx).ConnectHaiRec
                        If conPoly > UBound(Poly3D.AllData.PolygonArray) Then Continue For
                        Dim conHai As Integer = Poly3D.AllData.PolygonArray(conPoly).HaiRec
                        If ContainsIndex(conHai, haiRecs) = False Then
                            Dim idCon As Integer = SetDataClass.SearchPolyData(conHai, Poly3D.AllData.PolygonArray)
                            If Poly3D.AllData.PolygonArray(idCon).HaiFile = haiFile Then
                                ReDim Preserve files(UBound(files) + 1)
                                ReDim Preserve haiRecs(UBound(haiRecs) + 1)
                                ReDim Preserve indices(UBound(indices) + 1)
                                ReDim Preserve starts(UBound(starts) + 1)
                                ReDim Preserve ends(UBound(ends) + 1)
                                files(UBound(files)) = Poly3D.AllData.PolygonArray(idCon).HaiFile
                                haiRecs(UBound(haiRecs)) = conHai
                                indices(UBound(indices)) = FindPolygonIndex(Poly3D.AllData.PolygonArray(idCon).HaiFile, conHai)
                                starts(UBound(starts)) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(idCon).SinSx, Poly3D.AllData.PolygonArray(idCon).SinSy, Poly3D.AllData.PolygonArray(idCon).SinSz)
                                ends(UBound(ends)) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(idCon).SinEx, Poly3D.AllData.PolygonArray(idCon).SinEy, Poly3D.AllData.PolygonArray(idCon).SinEz)
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub
End Class
End Namespace
