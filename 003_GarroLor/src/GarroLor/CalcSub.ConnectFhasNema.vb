' Picks, for one polygon, a single neighbouring polygon to connect to by scanning the shared
' Poly3D.AllData.PolygonArray, so Poly3D must already hold the model before either function is
' called. Each function builds a four-corner XY region from the given polygon's first point row.
' It then filters the other polygons by LineID and floor, tests overlap through RegionsOverlap,
' and keeps, per LineID, the candidate with the smallest ranking value. The per-kind winners are
' resolved by a fixed priority into one Polygon3DConnect of kind 2, returned in a 1-based array:
' upper bound 0 means no connection, upper bound 1 means element 1 holds it.
Imports SCLib4

Namespace GarroLor
    Partial Public Class CalcSub

        ''' <summary>
        ''' Candidates are the LineID 2002, 2402 and 2702 polygons other than polygonIndex itself;
        ''' when several kinds match, 2002 wins over 2402, which wins over 2702.
        ''' </summary>
        Friend Shared Function FindFirstSideConnect(polygonIndex As Integer, polygon As FileFormat.Polygon3DArrayxStructure) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()
            ' Slot 0 is never filled, so returning this one-slot array unchanged is how the caller
            ' learns that nothing was found.
            Dim connects(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
            Dim baseX, baseY As Double
            Dim pointsX(0, 0), pointsY(0, 0) As Double
            Dim pointsZ(0, 0) As Double
            Dim regionX(0) As Double, regionY(0) As Double
            ' The polygon's SinSx/SinSy point is the reference passed to every RegionsOverlap call
            ' and tested against the LineID 2402 bounding box.
            baseX = polygon.SinSx
            baseY = polygon.SinSy
            Dim startZ As Double
            startZ = polygon.SinSz
            Dim endX, endY As Double
            endX = polygon.SinEx
            endY = polygon.SinEy
            Dim endZ As Double
            endZ = polygon.SinEz
            ' SetPolygonPoint fills the 2-D point arrays row by row; here row 1, columns 1 to 4,
            ' become the corners of the search region.
            Call SetDataClass.SetPolygonPoint(polygon, pointsX, pointsY, pointsZ)
            ' Index 0 is left unused so the corners sit at 1..4, matching the 1-based layout of
            ' the other arrays in this file.
            ReDim regionX(4), regionY(4)
            regionX(1) = pointsX(1, 1)
            regionY(1) = pointsY(1, 1)
            regionX(2) = pointsX(1, 2)
            regionY(2) = pointsY(1, 2)
            regionX(3) = pointsX(1, 3)
            regionY(3) = pointsY(1, 3)
            regionX(4) = pointsX(1, 4)
            regionY(4) = pointsY(1, 4)

            ' Each kind keeps its own best match. Index 0 means none yet, which works because
            ' candidate indexes start at 1, and Double.MaxValue lets the first qualifying
            ' candidate win.
            Dim index2002, index2402, index2702 As Integer
            Dim min2002 As Double, min2402 As Double, min2702 As Double

            index2002 = 0
            min2002 = Double.MaxValue
            index2402 = 0
            min2402 = Double.MaxValue
            index2702 = 0
            min2702 = Double.MaxValue
            Dim idx, lineId As Integer
            ' Polygons are numbered 1 to PolygonCount; the polygon being connected is skipped by
            ' index only, so the same shape stored at another index would still be tested.
            For idx = 1 To Poly3D.PolygonCount
                If idx <> polygonIndex Then
                    lineId = Poly3D.AllData.PolygonArray(idx).LineID
                    Select Case lineId
                        Case Is = 2002
                            ' LineID 2002 candidates must start on exactly the same floor and must
                            ' also pass ContainsGidForKind on their HaiRec before any geometry is
                            ' computed.
                            If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                                If ContainsGidForKind(2002, Poly3D.AllData.PolygonArray(idx).HaiRec) = True Then
                                    Dim tdx1, tdx2, ThkHai As Double
                                    tdx1 = 0
                                    tdx2 = 0
                                    ThkHai = 0
                                    Dim mu2(0, 0), mv2(0, 0) As Double, mw2(0, 0) As Double
                                    Dim sx2(0) As Double, sy2(0) As Double
                                    Dim sz2 As Double
                                    sz2 = Poly3D.AllData.PolygonArray(idx).SinSx
                                    sz2 = Poly3D.AllData.PolygonArray(idx).SinSy
                                    sz2 = Poly3D.AllData.PolygonArray(idx).SinSz
                                    ' The candidate's SinEx/SinEy become the point given to
                                    ' RegionsOverlap, and its SinEz is the value used to rank 2002
                                    ' matches.
                                    tdx1 = Poly3D.AllData.PolygonArray(idx).SinEx
                                    tdx2 = Poly3D.AllData.PolygonArray(idx).SinEy
                                    ThkHai = Poly3D.AllData.PolygonArray(idx).SinEz
                                    Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), mu2, mv2, mw2)
                                    Dim tI1 As Integer
                                    ' Column 0 of row 1 is read as that row's point count, and
                                    ' only the second half of the row is copied into the outline.
                                    ' A count of 8 gives sx2(1..4) from columns 5..8; an odd count
                                    ' of 7 gives 3 points from columns 4..6.
                                    tI1 = mu2(1, 0)
                                    ReDim sx2(tI1 \ 2), sy2(tI1 \ 2)
                                    For tI2 As Integer = 1 To tI1 \ 2
                                        sx2(tI2) = mu2(1, tI1 \ 2 + tI2)
                                        sy2(tI2) = mv2(1, tI1 \ 2 + tI2)
                                    Next
                                    ' Among overlapping 2002 polygons the lowest SinEz wins; the
                                    ' strict comparison keeps the earlier index on ties.
                                    If RegionsOverlap(baseX, baseY, regionX, regionY, tdx1, tdx2, sx2, sy2) = True Then
                                        If min2002 > ThkHai Then
                                            min2002 = ThkHai
                                            index2002 = idx
                                        End If
                                    End If
                                End If
                            End If
                        Case Is = 2402
                            ' LineID 2402 candidates qualify when the polygon's FloorFrom lies
                            ' within their FloorFrom..FloorTo span, with both ends inclusive.
                            If Poly3D.AllData.PolygonArray(idx).FloorFrom <= polygon.FloorFrom And polygon.FloorFrom <= Poly3D.AllData.PolygonArray(idx).FloorTo Then
                                Dim tdx1, tdx2, tdx3, tdx4 As Double
                                tdx1 = 0
                                tdx2 = 0
                                tdx3 = 0
                                tdx4 = 0
                                Dim mu2(0, 0), mv2(0, 0) As Double, mw2(0, 0) As Double
                                Dim sx2(0) As Double, sy2(0) As Double
                                Dim sz2 As Double
                                tdx1 = Poly3D.AllData.PolygonArray(idx).SinSx
                                tdx2 = Poly3D.AllData.PolygonArray(idx).SinSy
                                sz2 = Poly3D.AllData.PolygonArray(idx).SinSz
                                tdx3 = Poly3D.AllData.PolygonArray(idx).SinEx
                                tdx4 = Poly3D.AllData.PolygonArray(idx).SinEy
                                sz2 = Poly3D.AllData.PolygonArray(idx).SinEz
                                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), mu2, mv2, mw2)

                                ' Four corners at indexes 1..4 are filled below.
                                ReDim sx2(4), sy2(4)
                                Dim ThkHai As Double

                                ' Half of Buzai1 is the sideways offset that widens the
                                ' candidate's start–end line into a four-corner outline.
                                ThkHai = Poly3D.AllData.PolygonArray(idx).Buzai1 / 2
                                Dim dx3, dy3 As Double
                                dx3 = tdx3
                                dy3 = tdx4

                                Dim bb3 As New CoordTool.BoundingBox3D
                                Dim dx5, dy5, dx6, dy6 As Double

                                ' dx5/dy5 and dx6/dy6 are the start and end points, each passed
                                ' through CalcMove with Tolerance; the outline corners are built
                                ' from these adjusted endpoints.
                                Call CoordTool.CalcMove(tdx1, tdx2, tdx3, tdx4, tdx1, tdx2, Tolerance, dx5, dy5)
                                Call CoordTool.CalcMove(tdx3, tdx4, tdx1, tdx2, tdx3, tdx4, Tolerance, dx6, dy6)

                                ' dx3/dy3 are preloaded with the end point and then handed to
                                ' Rotate with the start point and 90, and the values left in them
                                ' are the reference point the side offsets below are measured
                                ' toward.
                                Call CoordTool.Rotate(tdx1, tdx2, 90, dx3, dy3)
                                ' Corners go start, end, end, start, offset by -(ThkHai +
                                ' Tolerance) for the first two and +(ThkHai + Tolerance) for the
                                ' last two, so they trace a closed outline. With Buzai1 = 200 and
                                ' Tolerance = 1, the offsets are -101 and +101.
                                Call CoordTool.CalcMove(dx5, dy5, tdx1, tdx2, dx3, dy3, -ThkHai - Tolerance, sx2(1), sy2(1))
                                Call CoordTool.CalcMove(dx6, dy6, tdx1, tdx2, dx3, dy3, -ThkHai - Tolerance, sx2(2), sy2(2))
                                Call CoordTool.CalcMove(dx6, dy6, tdx1, tdx2, dx3, dy3, ThkHai + Tolerance, sx2(3), sy2(3))
                                Call CoordTool.CalcMove(dx5, dy5, tdx1, tdx2, dx3, dy3, ThkHai + Tolerance, sx2(4), sy2(4))

                                ' The four corners are folded into bb3 with zero Z so the base
                                ' point can be tested against the outline's XY extent.
                                Call CoordTool.MinMax3D(New CoordTool.Point3D(sx2(1), sy2(1), 0), 0, bb3)
                                Call CoordTool.MinMax3D(New CoordTool.Point3D(sx2(2), sy2(2), 0), 0, bb3)
                                Call CoordTool.MinMax3D(New CoordTool.Point3D(sx2(3), sy2(3), 0), 0, bb3)
                                Call CoordTool.MinMax3D(New CoordTool.Point3D(sx2(4), sy2(4), 0), 0, bb3)
                                Dim inRange As Boolean
                                inRange = False
                                ' A 2402 candidate counts as in range if any one of three tests
                                ' passes: the base point lies inside this box, edges included, or
                                ' RegionsOverlap succeeds at the start point or at the end point.
                                If bb3.Xmin <= baseX And baseX <= bb3.Xmax Then
                                    If bb3.Ymin <= baseY And baseY <= bb3.Ymax Then
                                        inRange = True
                                    End If
                                End If
                                If RegionsOverlap(baseX, baseY, regionX, regionY, tdx1, tdx2, sx2, sy2) = True Then
                                    inRange = True
                                End If
                                If RegionsOverlap(baseX, baseY, regionX, regionY, tdx3, tdx4, sx2, sy2) = True Then
                                    inRange = True
                                End If


                                If inRange = True Then
                                    ' For an in-range candidate, the ranking value is the Z of the
                                    ' midpoint nearest the base point in XY; nearZ stays 0 when
                                    ' mu2 has no rows above 0.
                                    Dim nearZ As Double = 0
                                    Dim nearDist As Double = Double.MaxValue
                                    ' Each row contributes two candidate midpoints, one of columns
                                    ' 1-2 and one of columns 5-6; the 3-4 and 7-8 midpoints are
                                    ' worked out too but do not change nearZ here.
                                    For row As Integer = 1 To UBound(mu2, 1)
                                        For js As Integer = 1 To 2
                                            Dim mcL1, mcL2, mcL3, mcL4 As Integer
                                            mcL1 = 0
                                            mcL2 = 0
                                            mcL3 = 0
                                            mcL4 = 0
                                            Select Case js
                                                Case 1
                                                    mcL1 = 1
                                                    mcL2 = 2
                                                    mcL3 = 3
                                                    mcL4 = 4
                                                Case 2
                                                    mcL1 = 5
                                                    mcL2 = 6
                                                    mcL3 = 7
                                                    mcL4 = 8
                                            End Select
                                            Dim dmvx1 As Double, dmvy1 As Double, dmvz1 As Double, dmvx2 As Double, dmvy2 As Double, dmvz2 As Double
                                            dmvx1 = (mu2(row, mcL1) + mu2(row, mcL2)) / 2
                                            dmvy1 = (mv2(row, mcL1) + mv2(row, mcL2)) / 2
                                            dmvz1 = (mw2(row, mcL1) + mw2(row, mcL2)) / 2
                                            dmvx2 = (mu2(row, mcL3) + mu2(row, mcL4)) / 2
                                            dmvy2 = (mv2(row, mcL3) + mv2(row, mcL4)) / 2
                                            dmvz2 = (mw2(row, mcL3) + mw2(row, mcL4)) / 2
                                            Dim dmvxy1 As Double
                                            dmvxy1 = CoordTool.PointPointDist(baseX, baseY, dmvx1, dmvy1)
                                            ' The strict comparison keeps the first midpoint found
                                            ' at the smallest distance. For example, distances 3,
                                            ' then 1, then 1 give the Z of the second.
                                            If nearDist > dmvxy1 Then
                                                nearDist = dmvxy1
                                                nearZ = dmvz1
                                            End If
                                        Next
                                    Next
                                    ' 2402 matches are ranked by that nearest-midpoint Z, and the
                                    ' lowest is kept.
                                    If min2402 > nearZ Then
                                        min2402 = nearZ
                                        index2402 = idx

                                    End If
                                End If
                            End If
                        Case Is = 2702
                            ' LineID 2702 candidates need an exact FloorFrom match and are
                            ' described by the second-to-last row of their point arrays.
                            If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                                Dim mu2(0, 0), mv2(0, 0) As Double, mw2(0, 0) As Double
                                Dim pa1(0) As Double, pa2(0) As Double
                                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), mu2, mv2, mw2)
                                Dim tI1 As Integer
                                ' UBound minus 1 selects the second-to-last row; with rows 1..3
                                ' that is row 2.
                                tI1 = UBound(mu2, 1) - 1
                                Dim dlengthA As Integer
                                ' Column 0 of that row is read as its point count. The points
                                ' become the overlap outline, and their averages become the test
                                ' point and the ranking Z; for example, Z values 0, 0, 2, 2 give
                                ' mvz = 1.
                                dlengthA = mu2(tI1, 0)
                                ReDim pa1(dlengthA), pa2(dlengthA)
                                Dim mvx, mvy, mvz As Double
                                mvx = 0
                                mvy = 0
                                mvz = 0
                                For tI2 As Integer = 1 To dlengthA
                                    pa1(tI2) = mu2(tI1, tI2)
                                    mvx = mvx + mu2(tI1, tI2)
                                    pa2(tI2) = mv2(tI1, tI2)
                                    mvy = mvy + mv2(tI1, tI2)
                                    mvz = mvz + mw2(tI1, tI2)
                                Next
                                ' A count of 0 leaves the sums at 0, and 0/0 yields NaN, so the
                                ' min2702 comparison below is false and the candidate is never
                                ' chosen.
                                mvx = mvx / dlengthA
                                mvy = mvy / dlengthA
                                mvz = mvz / dlengthA
                                ' Overlapping 2702 polygons are ranked by average Z, and the
                                ' lowest is kept.
                                If RegionsOverlap(baseX, baseY, regionX, regionY, mvx, mvy, pa1, pa2) = True Then
                                    If min2702 > mvz Then
                                        min2702 = mvz
                                        index2702 = idx
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next

            ' Priority order is 2002, then 2402, then 2702, whatever the ranking values of the
            ' other kinds; the connection kind is fixed at 2.
            If index2002 > 0 Or index2402 > 0 Or index2702 > 0 Then
                Dim connectKind, connectIndex As Integer
                connectKind = 2
                connectIndex = 0
                If index2002 > 0 Then
                    connectIndex = index2002
                ElseIf index2402 > 0 Then
                    connectIndex = index2402
                ElseIf index2702 > 0 Then
                    connectIndex = index2702
                End If
                ' Growing to two slots puts the result at index 1 and leaves slot 0 at its
                ' default, keeping the same 1-based convention as the empty result.
                ReDim connects(1)
                connects(1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(connectKind, connectIndex)
            End If


            Return connects
        End Function

        ''' <summary>
        ''' Runs the same search as FindFirstSideConnect, but over LineID 2002, 2102 and 2402
        ''' candidates. The region can also come from a radius, the floor rules for 2402 differ, and
        ''' the priority is 2102, then 2002, then 2402.
        ''' </summary>
        Friend Shared Function FindSecondSideConnect(polygonIndex As Integer, polygon As FileFormat.Polygon3DArrayxStructure) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()
            Dim connects(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
            Dim baseX, baseY, endZ As Double
            Dim pointsX(0, 0), pointsY(0, 0), pointsZ(0, 0) As Double
            Dim regionX(0) As Double, regionY(0) As Double
            baseX = polygon.SinSx
            baseY = polygon.SinSy
            Dim startZ As Double
            startZ = polygon.SinSz
            Dim endX, endY As Double
            endX = polygon.SinEx
            endY = polygon.SinEy
            endZ = polygon.SinEz
            Call SetDataClass.SetPolygonPoint(polygon, pointsX, pointsY, pointsZ)
            ReDim regionX(4), regionY(4)
            ' When column 0 of row 1 holds -1, the region is a square centred on row 1's first
            ' point, with half-side pointsY(1, 0). For example, centre (10, 5) and value 2 give
            ' corners (8, 3), (12, 3), (12, 7), (8, 7).
            If pointsX(1, 0) = -1 Then
                Dim radius As Double
                radius = pointsY(1, 0)
                regionX(1) = pointsX(1, 1) - radius
                regionY(1) = pointsY(1, 1) - radius
                regionX(2) = pointsX(1, 1) + radius
                regionY(2) = pointsY(1, 1) - radius
                regionX(3) = pointsX(1, 1) + radius
                regionY(3) = pointsY(1, 1) + radius
                regionX(4) = pointsX(1, 1) - radius
                regionY(4) = pointsY(1, 1) + radius
            Else
                ' Otherwise the first four points of row 1 are used as corners, as in
                ' FindFirstSideConnect.
                regionX(1) = pointsX(1, 1)
                regionY(1) = pointsY(1, 1)
                regionX(2) = pointsX(1, 2)
                regionY(2) = pointsY(1, 2)
                regionX(3) = pointsX(1, 3)
                regionY(3) = pointsY(1, 3)
                regionX(4) = pointsX(1, 4)
                regionY(4) = pointsY(1, 4)
            End If

            Dim index2002, index2102, index2402 As Integer
            Dim min2002, min2102, min2402 As Double

            index2002 = 0
            min2002 = Double.MaxValue
            index2102 = 0
            min2102 = Double.MaxValue
            index2402 = 0
            min2402 = Double.MaxValue
            Dim idx, lineId As Integer
            For idx = 1 To Poly3D.PolygonCount
                If idx <> polygonIndex Then
                    lineId = Poly3D.AllData.PolygonArray(idx).LineID
                    Select Case lineId
                        Case Is = 2002
                            ' LineID 2002 candidates here need only an exact FloorFrom match;
                            ' there is no ContainsGidForKind filter in this function.
                            If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                                Dim tdx1, tdx2, ThkHai As Double
                                tdx1 = 0
                                tdx2 = 0
                                ThkHai = 0
                                Dim mu2(0, 0), mv2(0, 0) As Double, mw2(0, 0) As Double
                                Dim sx2(0) As Double, sy2(0) As Double
                                Dim sz2 As Double
                                sz2 = Poly3D.AllData.PolygonArray(idx).SinSx
                                sz2 = Poly3D.AllData.PolygonArray(idx).SinSy
                                sz2 = Poly3D.AllData.PolygonArray(idx).SinSz
                                tdx1 = Poly3D.AllData.PolygonArray(idx).SinEx
                                tdx2 = Poly3D.AllData.PolygonArray(idx).SinEy
                                ThkHai = Poly3D.AllData.PolygonArray(idx).SinEz
                                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), mu2, mv2, mw2)
                                Dim tI1 As Integer
                                ' Same second-half outline extraction as in FindFirstSideConnect:
                                ' a count of 6 yields points from columns 4..6.
                                tI1 = mu2(1, 0)
                                ReDim sx2(tI1 \ 2), sy2(tI1 \ 2)
                                For tI2 As Integer = 1 To tI1 \ 2
                                    sx2(tI2) = mu2(1, tI1 \ 2 + tI2)
                                    sy2(tI2) = mv2(1, tI1 \ 2 + tI2)
                                Next
                                If RegionsOverlap(baseX, baseY, regionX, regionY, tdx1, tdx2, sx2, sy2) = True Then
                                    ' endZ belongs to the polygon being connected, so it is the
                                    ' same for every candidate, and the strict comparison keeps
                                    ' the lowest-index overlapping 2002 polygon.
                                    If min2002 > endZ Then
                                        min2002 = endZ
                                        index2002 = idx
                                    End If
                                End If
                            End If
                        Case Is = 2102
                            ' LineID 2102 is handled exactly like 2002, with its own index and
                            ' minimum.
                            If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                                Dim tdx1, tdx2, ThkHai As Double
                                tdx1 = 0
                                tdx2 = 0
                                ThkHai = 0
                                Dim mu2(0, 0), mv2(0, 0) As Double, mw2(0, 0) As Double
                                Dim sx2(0) As Double, sy2(0) As Double
                                Dim sz2 As Double
                                sz2 = Poly3D.AllData.PolygonArray(idx).SinSx
                                sz2 = Poly3D.AllData.PolygonArray(idx).SinSy
                                sz2 = Poly3D.AllData.PolygonArray(idx).SinSz
                                tdx1 = Poly3D.AllData.PolygonArray(idx).SinEx
                                tdx2 = Poly3D.AllData.PolygonArray(idx).SinEy
                                ThkHai = Poly3D.AllData.PolygonArray(idx).SinEz
                                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), mu2, mv2, mw2)
                                Dim tI1 As Integer
                                tI1 = mu2(1, 0)
                                ReDim sx2(tI1 \ 2), sy2(tI1 \ 2)
                                For tI2 As Integer = 1 To tI1 \ 2
                                    sx2(tI2) = mu2(1, tI1 \ 2 + tI2)
                                    sy2(tI2) = mv2(1, tI1 \ 2 + tI2)
                                Next
                                If RegionsOverlap(baseX, baseY, regionX, regionY, tdx1, tdx2, sx2, sy2) = True Then
                                    ' As for 2002, endZ is the same for every candidate, so the
                                    ' first overlapping 2102 polygon in index order is kept.
                                    If min2102 > endZ Then
                                        min2102 = endZ
                                        index2102 = idx
                                    End If
                                End If
                            End If
                        Case Is = 2402
                            ' LineID 2402 candidates must start or end exactly on the polygon's
                            ' floor; intermediate floors are not accepted here, unlike the range
                            ' check in FindFirstSideConnect.
                            If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorFrom Or polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorTo Then
                                Dim tdx1, tdx2, tdx3, tdx4, tdz1, tdz2 As Double
                                tdx1 = 0
                                tdx2 = 0
                                tdz1 = 0
                                tdx3 = 0
                                tdx4 = 0
                                tdz2 = 0
                                Dim mu2(0, 0), mv2(0, 0) As Double, mw2(0, 0) As Double
                                Dim sx2(0) As Double, sy2(0) As Double
                                tdx1 = Poly3D.AllData.PolygonArray(idx).SinSx
                                tdx2 = Poly3D.AllData.PolygonArray(idx).SinSy
                                tdz1 = Poly3D.AllData.PolygonArray(idx).SinSz
                                tdx3 = Poly3D.AllData.PolygonArray(idx).SinEx
                                tdx4 = Poly3D.AllData.PolygonArray(idx).SinEy
                                tdz2 = Poly3D.AllData.PolygonArray(idx).SinEz
                                Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), mu2, mv2, mw2)

                                ' Four corners at indexes 1..4 are filled below.
                                ReDim sx2(4), sy2(4)
                                Dim ThkHai As Double

                                ThkHai = Poly3D.AllData.PolygonArray(idx).Buzai1 / 2
                                Dim dx3, dy3 As Double
                                dx3 = tdx3
                                dy3 = tdx4
                                ' This outline uses the raw endpoints and a ±ThkHai offset with no
                                ' Tolerance margin, in the same start, end, end, start corner
                                ' order.
                                Call CoordTool.Rotate(tdx1, tdx2, 90, dx3, dy3)
                                Call CoordTool.CalcMove(tdx1, tdx2, tdx1, tdx2, dx3, dy3, -ThkHai, sx2(1), sy2(1))
                                Call CoordTool.CalcMove(tdx3, tdx4, tdx1, tdx2, dx3, dy3, -ThkHai, sx2(2), sy2(2))
                                Call CoordTool.CalcMove(tdx3, tdx4, tdx1, tdx2, dx3, dy3, ThkHai, sx2(3), sy2(3))
                                Call CoordTool.CalcMove(tdx1, tdx2, tdx1, tdx2, dx3, dy3, ThkHai, sx2(4), sy2(4))
                                ' A match on the candidate's FloorFrom tests overlap at its start
                                ' point, and a match on FloorTo tests its end point. When both
                                ' floors are equal, both blocks run and the second may replace the
                                ' first result.
                                If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                                    If RegionsOverlap(baseX, baseY, regionX, regionY, tdx1, tdx2, sx2, sy2) = True Then
                                        ' The gate compares the start Z against min2402, but the
                                        ' value stored is tdz1 minus nearDz, so later candidates
                                        ' are compared against that adjusted value.
                                        If min2402 > tdz1 Then
                                            Dim nearDz As Double = 0
                                            Dim nearDist As Double = Double.MaxValue
                                            ' Midpoints here are measured from the candidate's
                                            ' start point, not from the base point. nearDz is the
                                            ' Z rise from the 1-2 (or 5-6) midpoint to the 3-4 (or
                                            ' 7-8) midpoint of the nearest pair.
                                            For row As Integer = 1 To UBound(mu2, 1)
                                                For js As Integer = 1 To 2
                                                    Dim mcL1, mcL2, mcL3, mcL4 As Integer
                                                    mcL1 = 0
                                                    mcL2 = 0
                                                    mcL3 = 0
                                                    mcL4 = 0
                                                    Select Case js
                                                        Case 1
                                                            mcL1 = 1
                                                            mcL2 = 2
                                                            mcL3 = 3
                                                            mcL4 = 4
                                                        Case 2
                                                            mcL1 = 5
                                                            mcL2 = 6
                                                            mcL3 = 7
                                                            mcL4 = 8
                                                    End Select
                                                    Dim dmvx1 As Double, dmvy1 As Double, dmvz1 As Double, dmvx2 As Double, dmvy2 As Double, dmvz2 As Double
                                                    dmvx1 = (mu2(row, mcL1) + mu2(row, mcL2)) / 2
                                                    dmvy1 = (mv2(row, mcL1) + mv2(row, mcL2)) / 2
                                                    dmvz1 = (mw2(row, mcL1) + mw2(row, mcL2)) / 2
                                                    dmvx2 = (mu2(row, mcL3) + mu2(row, mcL4)) / 2
                                                    dmvy2 = (mv2(row, mcL3) + mv2(row, mcL4)) / 2
                                                    dmvz2 = (mw2(row, mcL3) + mw2(row, mcL4)) / 2
                                                    Dim dmvxy1 As Double
                                                    dmvxy1 = CoordTool.PointPointDist(tdx1, tdx2, dmvx1, dmvy1)
                                                    If nearDist > dmvxy1 Then
                                                        nearDist = dmvxy1
                                                        nearDz = dmvz2 - dmvz1
                                                    End If
                                                Next
                                            Next
                                            ' For example, tdz1 = 10 with nearest-pair midpoint Z
                                            ' values 4 and 7 gives nearDz = 3 and min2402 = 7.
                                            min2402 = tdz1 - nearDz
                                            index2402 = idx
                                        End If
                                    End If
                                End If
                                ' Same calculation at the candidate's end point, gated on its
                                ' SinEz.
                                If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorTo Then
                                    If RegionsOverlap(baseX, baseY, regionX, regionY, tdx3, tdx4, sx2, sy2) = True Then
                                        If min2402 > tdz2 Then
                                            Dim nearDz As Double = 0
                                            Dim nearDist As Double = Double.MaxValue
                                            For row As Integer = 1 To UBound(mu2, 1)
                                                For js As Integer = 1 To 2
                                                    Dim mcL1, mcL2, mcL3, mcL4 As Integer
                                                    mcL1 = 0
                                                    mcL2 = 0
                                                    mcL3 = 0
                                                    mcL4 = 0
                                                    Select Case js
                                                        Case 1
                                                            mcL1 = 1
                                                            mcL2 = 2
                                                            mcL3 = 3
                                                            mcL4 = 4
                                                        Case 2
                                                            mcL1 = 5
                                                            mcL2 = 6
                                                            mcL3 = 7
                                                            mcL4 = 8
                                                    End Select
                                                    Dim dmvx1 As Double, dmvy1 As Double, dmvz1 As Double, dmvx2 As Double, dmvy2 As Double, dmvz2 As Double
                                                    dmvx1 = (mu2(row, mcL1) + mu2(row, mcL2)) / 2
                                                    dmvy1 = (mv2(row, mcL1) + mv2(row, mcL2)) / 2
                                                    dmvz1 = (mw2(row, mcL1) + mw2(row, mcL2)) / 2
                                                    dmvx2 = (mu2(row, mcL3) + mu2(row, mcL4)) / 2
                                                    dmvy2 = (mv2(row, mcL3) + mv2(row, mcL4)) / 2
                                                    dmvz2 = (mw2(row, mcL3) + mw2(row, mcL4)) / 2
                                                    Dim dmvxy1 As Double
                                                    ' Distances here are taken from the end point, so
                                                    ' the nearest midpoint pair can differ from the one
                                                    ' found in the start-side search.
                                                    dmvxy1 = CoordTool.PointPointDist(tdx3, tdx4, dmvx1, dmvy1)
                                                    If nearDist > dmvxy1 Then
                                                        nearDist = dmvxy1
                                                        nearDz = dmvz2 - dmvz1
                                                    End If
                                                Next
                                            Next

                                            ' For example, tdz2 = 12 with pair midpoint Z values 5
                                            ' and 6 stores 11.
                                            min2402 = tdz2 - nearDz
                                            index2402 = idx
                                        End If
                                    End If
                                End If
                            End If
                    End Select

                End If
            Next

            ' Priority is 2102, then 2002, then 2402, so a 2402 match is used only when neither of
            ' the other kinds overlapped; the connection kind is again 2.
            If index2002 > 0 Or index2102 > 0 Or index2402 > 0 Then
                Dim connectKind, connectIndex As Integer
                connectKind = 2
                connectIndex = 0
                If index2102 > 0 Then
                    connectIndex = index2102
                ElseIf index2002 > 0 Then
                    connectIndex = index2002
                ElseIf index2402 > 0 Then
                    connectIndex = index2402
                End If
                ' Uses the same 1-based result layout as FindFirstSideConnect, with slot 0 left at
                ' its default.
                ReDim connects(1)
                connects(1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(connectKind, connectIndex)

            End If

            Return connects
        End Function
    End Class
End Namespace
