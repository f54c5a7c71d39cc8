' Finds which neighbouring polygon touches the first edge of a given polygon's outline by probing
' just beyond that edge. The method takes the outline from the polygon's last solid and computes a
' plane normal and, for each edge, a midpoint and a probe point. It then scans the other polygons
' in Poly3D with line ID 2402 or 2502 whose floor range overlaps this one. For each nearby solid
' of those polygons it records one end face as a plane, box, owner and depth in four parallel
' arrays. Finally it casts the midpoint-to-probe segment against those faces and reports the
' closest owner.
Imports System.Math

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' The result is 1-based with slot 0 left empty, so a caller finding no connection gets an
    ''' array whose upper bound is 0.
    ''' </summary>
    Friend Shared Function FindConnectedPolygons(ByVal polygonIndex As Integer, ByVal polygon As FileFormat.Polygon3DArrayxStructure, Optional ByVal reserved As Integer = 0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()
        Dim connections(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
        ' Only the solid at index SolidNum, the last one, supplies the outline; its points are
        ' copied into 1-based arrays sized to match.
        Dim pointCount As Integer = polygon.Solids(polygon.SolidNum).PointNum
        Dim points(pointCount) As CoordTool.Point3D
        Dim midPoints(pointCount) As CoordTool.Point3D
        Dim probePoints(pointCount) As CoordTool.Point3D
        For i As Integer = 1 To pointCount
            points(i) = New CoordTool.Point3D(polygon.Solids(polygon.SolidNum).Points(i).x, polygon.Solids(polygon.SolidNum).Points(i).y, polygon.Solids(polygon.SolidNum).Points(i).z)
        Next
        Dim normal As New CoordTool.Vector3D
        Dim vecA As New CoordTool.Point3D
        Dim vecB As New CoordTool.Point3D
        ' The normal is the cross product of the vectors between vertex 2 and vertex 1 and between
        ' vertex 2 and the last vertex, so the outline needs at least three non-collinear points
        ' to give a usable axis.
        CoordTool.KeiVec(points(2), points(1), vecA)
        CoordTool.KeiVec(points(2), points(UBound(points)), vecB)
        CoordTool.KeiGaiseki(New CoordTool.Vector3D(vecA.x, vecA.y, vecA.z), New CoordTool.Vector3D(vecB.x, vecB.y, vecB.z), normal)
        For edge As Integer = 1 To pointCount
            Dim startIdx As Integer = edge, endIdx As Integer = edge + 1
            ' The last edge wraps back to vertex 1; for a 4-point outline, edge 4 runs from point
            ' 4 to point 1.
            If endIdx > pointCount Then endIdx = 1
            midPoints(edge) = New CoordTool.Point3D((points(startIdx).x + points(endIdx).x) / 2, (points(startIdx).y + points(endIdx).y) / 2, (points(startIdx).z + points(endIdx).z) / 2)
            Dim movedPoint As New CoordTool.Point3D
            Dim edgeVec As New CoordTool.Point3D
            Dim edgeDir As New CoordTool.Vector3D
            CoordTool.KeiVec(points(startIdx), points(endIdx), edgeVec)
            edgeDir = New CoordTool.Vector3D(edgeVec.x, edgeVec.y, edgeVec.z)
            ' The midpoint is moved along the edge direction using Tolerance as the move amount.
            ' The -90 degree turn about the normal axis below then swings that offset
            ' perpendicular to the edge within the polygon's plane.
            CoordTool.CalcMove3D(midPoints(edge), edgeDir, Tolerance, movedPoint)
            Dim axisEnd As New CoordTool.Point3D
            ' The 1000 only sets the length of the rotation axis, so it has no effect on the probe
            ' position beyond fixing the axis direction.
            CoordTool.CalcMove3D(midPoints(edge), normal, 1000, axisEnd)
            Dim axis As New CoordTool.Line3D(midPoints(edge), axisEnd)
            CoordTool.AxisRotate(movedPoint, axis, -90, movedPoint)
            probePoints(edge) = New CoordTool.Point3D(movedPoint)
        Next
        Dim firstPoint As New CoordTool.Point3D(polygon.Solids(polygon.SolidNum).Points(1).x, polygon.Solids(polygon.SolidNum).Points(1).y, polygon.Solids(polygon.SolidNum).Points(1).z)
        Dim secondPoint As New CoordTool.Point3D(polygon.Solids(polygon.SolidNum).Points(2).x, polygon.Solids(polygon.SolidNum).Points(2).y, polygon.Solids(polygon.SolidNum).Points(2).z)
        CoordTool.PointPointDegree360(firstPoint.x, firstPoint.y, secondPoint.x, secondPoint.y)
        ' These four arrays stay index-aligned: entry i of planes, boxes, owners and depths all
        ' describe the same candidate face, and slot 0 is never used.
        Dim planes(0) As CoordTool.Plane3D
        Dim boxes(0) As CoordTool.BoundingBox3D
        Dim owners(0) As Integer
        Dim depths(0) As Double
        For other As Integer = 1 To Poly3D.PolygonCount
            If other <> polygonIndex Then
                Dim lineId As Integer = Poly3D.AllData.PolygonArray(other).LineID
                ' Only polygons with line ID 2402 or 2502 are treated as candidates; all others
                ' are ignored.
                Select Case lineId
                    Case 2402, 2502
                        Dim hitsFrom As Boolean = False
                        Dim hitsTo As Boolean = False
                        ' The floor test checks whether each end of this polygon's floor range
                        ' lies inside the other's range. For example, with this polygon at 2..3
                        ' and the other at 1..2, hitsFrom is true and hitsTo is false.
                        If Poly3D.AllData.PolygonArray(other).FloorFrom <= polygon.FloorFrom And polygon.FloorFrom <= Poly3D.AllData.PolygonArray(other).FloorTo Then hitsFrom = True
                        If Poly3D.AllData.PolygonArray(other).FloorFrom <= polygon.FloorTo And polygon.FloorTo <= Poly3D.AllData.PolygonArray(other).FloorTo Then hitsTo = True
                        If hitsFrom Or hitsTo Then
                            For solid As Integer = 1 To Poly3D.AllData.PolygonArray(other).SolidNum
                                ' Solids flagged with PointNot are excluded from matching.
                                If Poly3D.AllData.PolygonArray(other).Solids(solid).PointNot = False Then
                                    Dim near As Boolean = False
                                    Dim box As New CoordTool.BoundingBox3D
                                    ' The other solid's points build a box that is expanded by the
                                    ' Tolerance margin passed to MinMax3D.
                                    For pt As Integer = 1 To Poly3D.AllData.PolygonArray(other).Solids(solid).PointNum
                                        CoordTool.MinMax3D(New CoordTool.Point3D(Poly3D.AllData.PolygonArray(other).Solids(solid).Points(pt).x, Poly3D.AllData.PolygonArray(other).Solids(solid).Points(pt).y, Poly3D.AllData.PolygonArray(other).Solids(solid).Points(pt).z), Tolerance, box)
                                    Next
                                    ' A solid counts as near when any vertex or edge midpoint of
                                    ' this outline falls inside that box; otherwise its faces are
                                    ' never added.
                                    For k As Integer = 1 To pointCount
                                        If box.Xmin <= points(k).x And points(k).x <= box.Xmax And box.Ymin <= points(k).y And points(k).y <= box.Ymax And box.Zmin <= points(k).z And points(k).z <= box.Zmax Then
                                            near = True
                                            Exit For
                                        End If
                                        If box.Xmin <= midPoints(k).x And midPoints(k).x <= box.Xmax And box.Ymin <= midPoints(k).y And midPoints(k).y <= box.Ymax And box.Zmin <= midPoints(k).z And midPoints(k).z <= box.Zmax Then
                                            near = True
                                            Exit For
                                        End If
                                    Next
                                    If near = False Then Continue For
                                    Dim corners(8) As CoordTool.Point3D
                                    ' A PointNum of -1 marks a cylinder. Points 1 and 2 are its
                                    ' axis ends and PointFlag holds the radius, and SetCylinderBox
                                    ' turns these into the eight corners used below.
                                    If Poly3D.AllData.PolygonArray(other).Solids(solid).PointNum = -1 Then
                                        Dim radius As Double = Poly3D.AllData.PolygonArray(other).Solids(solid).PointFlag
                                        Dim cylStart As New CoordTool.Point3D(Poly3D.AllData.PolygonArray(other).Solids(solid).Points(1).x, Poly3D.AllData.PolygonArray(other).Solids(solid).Points(1).y, Poly3D.AllData.PolygonArray(other).Solids(solid).Points(1).z)
                                        Dim cylEnd As New CoordTool.Point3D(Poly3D.AllData.PolygonArray(other).Solids(solid).Points(2).x, Poly3D.AllData.PolygonArray(other).Solids(solid).Points(2).y, Poly3D.AllData.PolygonArray(other).Solids(solid).Points(2).z)
                                        SetCylinderBox(cylStart, cylEnd, radius, corners)
                                    Else
                                        ReDim corners(Poly3D.AllData.PolygonArray(other).Solids(solid).PointNum)
                                        For n As Integer = 1 To Poly3D.AllData.PolygonArray(other).Solids(solid).PointNum
                                            corners(n) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(other).Solids(solid).Points(n).x, Poly3D.AllData.PolygonArray(other).Solids(solid).Points(n).y, Poly3D.AllData.PolygonArray(other).Solids(solid).Points(n).z)
                                        Next
                                    End If

                                    ' Side 1 uses face corners 1,2,6,5 and is taken only when
                                    ' hitsTo is set. Side 2 uses corners 4,3,7,8 and needs
                                    ' hitsFrom. In the 2..3 over 1..2 example above, only side 2
                                    ' is added.
                                    For side As Integer = 1 To 2
                                        If side = 1 And hitsTo = False Then Continue For
                                        If side = 2 And hitsFrom = False Then Continue For
                                        Dim faceIdx(4) As Integer
                                        Dim oppIdx(4) As Integer
                                        If side = 1 Then
                                            faceIdx(1) = 1 : faceIdx(2) = 2 : faceIdx(3) = 6 : faceIdx(4) = 5
                                            oppIdx(1) = 4 : oppIdx(2) = 3 : oppIdx(3) = 7 : oppIdx(4) = 8
                                        Else
                                            faceIdx(1) = 4 : faceIdx(2) = 3 : faceIdx(3) = 7 : faceIdx(4) = 8
                                            oppIdx(1) = 1 : oppIdx(2) = 2 : oppIdx(3) = 6 : oppIdx(4) = 5
                                        End If
                                        ' Each side appends one entry to every parallel array,
                                        ' keeping their upper bounds equal.
                                        ReDim Preserve boxes(UBound(boxes) + 1)
                                        boxes(UBound(boxes)) = New CoordTool.BoundingBox3D
                                        For k As Integer = 1 To UBound(faceIdx)
                                            CoordTool.MinMax3D(corners(faceIdx(k)), 0, boxes(UBound(boxes)))
                                        Next
                                        ReDim Preserve planes(UBound(planes) + 1)
                                        ' The plane is built from the first three face corners,
                                        ' which assumes the four corners are coplanar.
                                        planes(UBound(planes)) = New CoordTool.Plane3D(corners(faceIdx(1)), corners(faceIdx(2)), corners(faceIdx(3)))

                                        ReDim Preserve owners(UBound(owners) + 1)
                                        owners(UBound(owners)) = other
                                        ReDim Preserve depths(UBound(depths) + 1)
                                        ' Depth is the largest distance between a face corner and
                                        ' its opposite corner, which approximates the solid's
                                        ' thickness; for a wall 0.2 thick it comes out as 0.2.
                                        Dim depth As Double = 0.0#
                                        Dim dist As Double = 0.0#
                                        dist = CoordTool.PointPointDist3D(corners(faceIdx(1)), corners(oppIdx(1)))
                                        If depth < dist Then depth = dist
                                        dist = CoordTool.PointPointDist3D(corners(faceIdx(2)), corners(oppIdx(2)))
                                        If depth < dist Then depth = dist
                                        dist = CoordTool.PointPointDist3D(corners(faceIdx(3)), corners(oppIdx(3)))
                                        If depth < dist Then depth = dist
                                        dist = CoordTool.PointPointDist3D(corners(faceIdx(4)), corners(oppIdx(4)))
                                        If depth < dist Then depth = dist
                                        depths(UBound(depths)) = depth
                                    Next
                                End If
                            Next
                        End If
                End Select
            End If
        Next
        ReDim connections(0)
        ' Only edge 1 is tested, so at most one connection is ever returned.
        For edgeNo As Integer = 1 To 1
            Dim origin As New CoordTool.Point3D(midPoints(edgeNo))
            Dim target As New CoordTool.Point3D(probePoints(edgeNo))
            Dim bestDist As Double = Double.MaxValue
            Dim bestOwner As Integer = 0
            For idx As Integer = 1 To UBound(planes)
                Dim hit As New CoordTool.Point3D
                ' A return of -1 means the segment's line does not cross the plane, so that face
                ' is skipped.
                If CoordTool.CalcCrossLinePlane(origin, target, planes(idx), hit) = -1 Then Continue For
                ' The hit must lie inside the face's box, widened by 1e-6 so that points exactly
                ' on a face edge still count despite rounding.
                If boxes(idx).Xmin - 0.000001 <= hit.x And hit.x <= boxes(idx).Xmax + 0.000001 And boxes(idx).Ymin - 0.000001 <= hit.y And hit.y <= boxes(idx).Ymax + 0.000001 And boxes(idx).Zmin - 0.000001 <= hit.z And hit.z <= boxes(idx).Zmax + 0.000001 Then
                    Dim distance As Double = 0.0#
                    distance = CoordTool.PointPointDist3D(origin, hit)
                    ' A hit counts only when it is within Tolerance plus the solid's depth of the
                    ' midpoint; for a depth of 0.2, that is Tolerance + 0.2.
                    If distance <= Tolerance + depths(idx) + 0.000001 Then
                        ' Among accepted hits, the one nearest the probe point wins, and ties keep
                        ' the earlier face.
                        distance = CoordTool.PointPointDist3D(target, hit)
                        If bestDist > distance Then
                            bestDist = distance
                            bestOwner = owners(idx)
                        End If
                    End If
                End If
            Next
            ' An owner of 0 means no face qualified, so nothing is appended.
            If bestOwner > 0 Then
                ReDim Preserve connections(UBound(connections) + 1)
                connections(UBound(connections)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(edgeNo, bestOwner)
            End If
        Next
        Return connections

    End Function

End Class
End Namespace
