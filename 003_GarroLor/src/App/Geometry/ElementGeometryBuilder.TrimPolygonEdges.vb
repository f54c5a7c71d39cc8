' Clips the end points of polygon members where they meet cylinder-type polygons, and tests
' whether slice points lie on one line. TrimPolygonEdges first pairs each outline point with the
' upper and lower slice points that map onto it. It then clips the edges beside each listed
' member's vertex against the side faces of boxes built from the matching polygon. Last, it writes
' the clipped pairs back into the ByRef slice arrays. HasLineDeviation reads the same slice
' layout: a count in column 0, upper points in the first half and their lower partners in the
' second.
Imports SCLib4
Imports System.Data.SQLite
Imports System.Math
Imports GarroLor.SCPolyLine

Namespace App.Geometry
Partial Class ElementGeometryBuilder
    ''' <summary>
    ''' outline is 0-based while upperPts and lowerPts are 1-based, so outline(k) pairs with index
    ''' k+1; polyIds and vertexIndices are read from index 1, and each vertexIndices entry is a
    ''' 1-based outline index.
    ''' </summary>
    Private Shared Sub TrimPolygonEdges(ByVal polyIds As Integer(), ByVal vertexIndices As Integer(), ByVal outline As GarroLor.CoordTool.Point3D(), ByVal boxOffset As Double, ByVal moveDist As Double, ByVal spare As Double, ByVal sliceCount As Integer, ByRef xs As Double(,), ByRef ys As Double(,), ByRef zs As Double(,))
        '地上部材PolyLine構成点
        '地上部材PolyLine構成点
        Dim upperPts(UBound(outline) + 1) As GarroLor.CoordTool.Point3D
        Dim lowerPts(UBound(outline) + 1) As GarroLor.CoordTool.Point3D
        Dim pointOwner(UBound(xs), UBound(xs, 2)) As Integer
        For pointIdx As Integer = 0 To UBound(outline)
            ' Both entries start as copies of the outline point, so a point that no slice matches
            ' keeps its own position.
            upperPts(pointIdx + 1) = New GarroLor.CoordTool.Point3D(outline(pointIdx)) : lowerPts(pointIdx + 1) = New GarroLor.CoordTool.Point3D(outline(pointIdx))
            For slice As Integer = 1 To sliceCount
                ' Column 0 of a slice row holds its point count; indexes 1 to half are upper
                ' points and half+1 to 2*half are their lower partners in the same order.
                Dim half As Integer = xs(slice, 0) / 2
                For idx As Integer = 1 To half
                    Dim moved As New GarroLor.CoordTool.Point3D
                    ' CalcMove3D takes the upper point, its lower partner and moveDist; the
                    ' resulting point is what gets compared with the outline.
                    GarroLor.CoordTool.CalcMove3D(xs(slice, idx), ys(slice, idx), zs(slice, idx), xs(slice, idx), ys(slice, idx), zs(slice, idx), xs(slice, idx + half), ys(slice, idx + half), zs(slice, idx + half), moveDist, moved.x, moved.y, moved.z)
                    ' A match within 1e-6 claims the pair; if several slices match the same
                    ' outline point, the last one checked wins.
                    If GarroLor.CoordTool.PointPointDist3D(outline(pointIdx), moved) < 0.000001 Then
                        upperPts(pointIdx + 1) = New GarroLor.CoordTool.Point3D(xs(slice, idx), ys(slice, idx), zs(slice, idx)) : lowerPts(pointIdx + 1) = New GarroLor.CoordTool.Point3D(xs(slice, idx + half), ys(slice, idx + half), zs(slice, idx + half)) : pointOwner(slice, idx) = pointIdx + 1 : pointOwner(slice, idx + half) = pointIdx + 1
                    End If
                Next
            Next
        Next
        ' Index 0 of polyIds is skipped.
        For member As Integer = 1 To UBound(polyIds)  '外周複数＝複数部材数繰返し
            Dim pointCount As Integer = UBound(outline) + 1
            Dim cur As Integer = vertexIndices(member)
            Dim prev As Integer = vertexIndices(member) - 1
            Dim nxt As Integer = vertexIndices(member) + 1
            Dim nxt2 As Integer = vertexIndices(member) + 2
            ' Neighbours wrap around the closed outline: with 5 points and cur = 5, nxt becomes 1
            ' and nxt2 becomes 2; with cur = 1, prev becomes 5.
            If prev < 1 Then prev = pointCount
            If nxt > pointCount Then nxt = nxt - pointCount
            If nxt2 > pointCount Then nxt2 = nxt2 - pointCount
            ' Linear search for the first polygon whose HaiRec equals the member id; if none is
            ' found, polyIndex stays 0 and the member is skipped.
            Dim polyIndex As Integer = 0 : For polyIdx As Integer = 1 To GarroLor.Poly3D.PolygonCount
                If GarroLor.Poly3D.AllData.PolygonArray(polyIdx).HaiRec = polyIds(member) Then polyIndex = polyIdx : Exit For
            Next
            If polyIndex > 0 Then
                Dim lineKind As Integer = GarroLor.Poly3D.AllData.PolygonArray(polyIndex).LineID 'ポリライン区分
                ' Only RhasID polygons are handled; members of any other line kind keep their
                ' points unchanged.
                Select Case lineKind
                    Case GarroLor.CadLineID.RhasID '円筒形
                        '円筒形の箱入れ
                        Dim px(,) As Double = New Double(0, 0) {}
                        Dim py(,) As Double = New Double(0, 0) {}
                        Dim pz(,) As Double = New Double(0, 0) {}

                        Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(polyIndex), px, py, pz)
                        For row As Integer = 1 To UBound(px)
                            Dim box(8) As GarroLor.CoordTool.Point3D
                            ' A -1 in column 0 flags a row given as a radius in py(row, 0) and
                            ' axis end points in columns 1 and 2, which SetCylinderBox turns into
                            ' box corners using boxOffset.
                            If px(row, 0) = -1.0# Then
                                Dim radius As Double = py(row, 0)
                                Dim axisStart As New GarroLor.CoordTool.Point3D(px(row, 1), py(row, 1), pz(row, 1))
                                Dim axisEnd As New GarroLor.CoordTool.Point3D(px(row, 2), py(row, 2), pz(row, 2))
                                GarroLor.CalcSub.SetCylinderBox(axisStart, axisEnd, radius, boxOffset, box)
                            Else
                                ' Otherwise the row already holds the eight box corners in columns
                                ' 1 to 8.
                                For corner As Integer = 1 To 8 'マニュアル入力の場合は8点すべて使用　RECは2～8
                                    box(corner) = New GarroLor.CoordTool.Point3D(px(row, corner), py(row, corner), pz(row, corner))
                                Next corner
                            End If
                            '成分進行線
                            For edge As Integer = 1 To 4
                                Dim lineStart As New GarroLor.CoordTool.Point3D
                                Dim lineEnd As New GarroLor.CoordTool.Point3D
                                ' Each edge runs from a vertex point (cur or nxt) toward its outer
                                ' neighbour (prev or nxt2), on both the upper and the lower side;
                                ' only the vertex end is ever replaced.
                                Select Case edge
                                    Case 1
                                        lineStart = New GarroLor.CoordTool.Point3D(upperPts(cur)) : lineEnd = New GarroLor.CoordTool.Point3D(upperPts(prev))
                                    Case 2
                                        lineStart = New GarroLor.CoordTool.Point3D(upperPts(nxt)) : lineEnd = New GarroLor.CoordTool.Point3D(upperPts(nxt2))
                                    Case 3
                                        lineStart = New GarroLor.CoordTool.Point3D(lowerPts(cur)) : lineEnd = New GarroLor.CoordTool.Point3D(lowerPts(prev))
                                    Case 4
                                        lineStart = New GarroLor.CoordTool.Point3D(lowerPts(nxt)) : lineEnd = New GarroLor.CoordTool.Point3D(lowerPts(nxt2))
                                End Select
                                Dim minDist As Double = Double.MaxValue '距離
                                ' Starting at lineStart means that an edge which crosses no face
                                ' keeps its point.
                                Dim nearest As New GarroLor.CoordTool.Point3D(lineStart)
                                For face As Integer = 1 To 4
                                    Dim corner1, corner2, corner3, corner4 As Integer
                                    ' Each face joins two adjacent corners of 1 to 4 with their
                                    ' partners among 5 to 8, so only the four side faces are
                                    ' tested; the end faces are not.
                                    Select Case face
                                        Case 1
                                            corner1 = 1 : corner2 = 2 : corner3 = 6 : corner4 = 5
                                        Case 2
                                            corner1 = 2 : corner2 = 3 : corner3 = 7 : corner4 = 6
                                        Case 3
                                            corner1 = 3 : corner2 = 4 : corner3 = 8 : corner4 = 7
                                        Case 4
                                            corner1 = 4 : corner2 = 1 : corner3 = 5 : corner4 = 8
                                    End Select
                                    Dim bounds As New GarroLor.CoordTool.BoundingBox3D
                                    ' The bounds of the face's four corners, built with a 1e-6
                                    ' tolerance, decide whether a crossing with the unbounded
                                    ' plane lies on the face.
                                    Call GarroLor.CoordTool.MinMax3D(box(corner1), 0.000001, bounds)
                                    Call GarroLor.CoordTool.MinMax3D(box(corner2), 0.000001, bounds)
                                    Call GarroLor.CoordTool.MinMax3D(box(corner3), 0.000001, bounds)
                                    Call GarroLor.CoordTool.MinMax3D(box(corner4), 0.000001, bounds)
                                    Dim facePlane As New GarroLor.CoordTool.Plane3D(box(corner1), box(corner2), box(corner3))
                                    Dim crossPt As New GarroLor.CoordTool.Point3D
                                    ' A result of -1 is treated as no crossing.
                                    If GarroLor.CoordTool.CalcCrossLinePlane(lineStart, lineEnd, facePlane, crossPt) <> -1 Then
                                        ' Only the X and Y ranges are checked; the Z of the
                                        ' crossing is not compared with the bounds.
                                        If bounds.Xmin <= crossPt.x And crossPt.x <= bounds.Xmax Then
                                            If bounds.Ymin <= crossPt.y And crossPt.y <= bounds.Ymax Then
                                                ' Distance is measured from the neighbour end, so
                                                ' among the faces crossed, the one closest to the
                                                ' neighbour is chosen.
                                                Dim dist As Double = GarroLor.CoordTool.PointPointDist3D(lineEnd, crossPt)
                                                If minDist > dist Then
                                                    minDist = dist : nearest = New GarroLor.CoordTool.Point3D(crossPt)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next face
                                ' Later rows start from the point already updated here, so each
                                ' row of the polygon can clip the same edge again.
                                Select Case edge
                                    Case 1 : upperPts(cur) = New GarroLor.CoordTool.Point3D(nearest)
                                    Case 2 : upperPts(nxt) = New GarroLor.CoordTool.Point3D(nearest)
                                    Case 3 : lowerPts(cur) = New GarroLor.CoordTool.Point3D(nearest)
                                    Case 4 : lowerPts(nxt) = New GarroLor.CoordTool.Point3D(nearest)
                                End Select
                            Next edge
                        Next row
                End Select
            End If
        Next member
        ' Matches slice pairs to the outline again with the same test as at the start; the outline
        ' itself is unchanged, so the matching still works after clipping.
        For slice2 As Integer = 1 To sliceCount
            Dim half2 As Integer = xs(slice2, 0) / 2
            For idx2 As Integer = 1 To half2
                Dim moved2 As New GarroLor.CoordTool.Point3D
                GarroLor.CoordTool.CalcMove3D(xs(slice2, idx2), ys(slice2, idx2), zs(slice2, idx2), xs(slice2, idx2), ys(slice2, idx2), zs(slice2, idx2), xs(slice2, idx2 + half2), ys(slice2, idx2 + half2), zs(slice2, idx2 + half2), moveDist, moved2.x, moved2.y, moved2.z)
                For pointIdx2 As Integer = 1 To UBound(outline) + 1
                    If GarroLor.CoordTool.PointPointDist3D(outline(pointIdx2 - 1), moved2) < 0.000001 Then
                        ' Both the upper point and its lower partner are overwritten with the
                        ' clipped pair.
                        xs(slice2, idx2) = upperPts(pointIdx2).x : ys(slice2, idx2) = upperPts(pointIdx2).y : zs(slice2, idx2) = upperPts(pointIdx2).z : xs(slice2, idx2 + half2) = lowerPts(pointIdx2).x : ys(slice2, idx2 + half2) = lowerPts(pointIdx2).y : zs(slice2, idx2 + half2) = lowerPts(pointIdx2).z
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns True when any slice's upper points stray from the line through its first two points.
    ''' </summary>
    Private Shared Function HasLineDeviation(ByRef count As Integer, ByRef xs As Double(,), ByRef ys As Double(,), ByRef zs As Double(,)) As Boolean
        HasLineDeviation = False
        '①                  点間距離計算
        For slice As Integer = 1 To count
            Dim half As Integer = xs(slice, 0) / 2
            ' Starts at 3 because points 1 and 2 define the line; a slice with fewer than three
            ' upper points never reports a deviation, and lower points are not checked.
            For idx As Integer = 3 To half
                ' Any distance above 1e-5 returns at once without checking the remaining slices.
                If GarroLor.CoordTool.LinePointDist3D(xs(slice, 1), ys(slice, 1), zs(slice, 1), xs(slice, 2), ys(slice, 2), zs(slice, 2), xs(slice, idx), ys(slice, idx), zs(slice, idx)) > 0.00001 Then Return True '不整形許容値
            Next
        Next
        ' Reached only when every checked point lies within tolerance, or when count is 0.
        Return False
    End Function
End Class
End Namespace
