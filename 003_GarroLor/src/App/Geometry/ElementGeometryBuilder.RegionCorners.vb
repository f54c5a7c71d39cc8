' Computes the four corner points of a planar region in two ways, and cuts 3D lines against a
' polygon or a set of rectangular openings. Each method moves points into a 2D plane with
' obsMatrix, works on x and y there, and maps results back with slopeMatrix. ComputeRegionCorners
' gathers outline edges and lines between nearby poly nodes, picks bottom, top, near and far
' lines, and intersects neighbouring pairs to get corners 1 to 4, with a bounding box supplying
' any corner not found. Both split methods sort crossings by distance from the line start and test
' each piece's midpoint against the region; ContainsLine is the duplicate test for the node-line
' list.
Option Strict Off
Option Explicit On

Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Imports GarroLor.DataIO
Imports GarroLor.Poly3D
Imports SCLib4
Imports SCSubWindow
Imports GarroLor

Namespace App.Geometry
    Partial Friend Class ElementGeometryBuilder

#Region "WWH関連"

        ''' <summary>
        '''   標準工区からWWH情報を計算する
        ''' </summary>
        Private Shared Sub ComputeRegionCorners(ByVal points() As Point3D, ByVal direction As Vector3D, _
                        ByVal obsMatrix(,) As Double, ByVal slopeMatrix(,) As Double, _
                        ByRef nodeCorners() As Point3D, ByRef edgeCorners() As Point3D)
            ' nodeCorners and edgeCorners come back with five slots: corners in 1 to 4, slot 0
            ' left unset. Each corner starts as a bounding-box corner and is replaced only where
            ' the matching pair of boundary lines is found and CalcCross does not return -1.
            Dim workPoint As New Point3D

            ReDim nodeCorners(4)
            ReDim edgeCorners(4)

            ' Copies of the first two outline points; they are only passed to CalcMove3D when the
            ' origin is placed.
            Dim startPoint As New Point3D(points(0))
            Dim endPoint As New Point3D(points(1))
            ' Longest of all outline edges and node lines seen; its negation is the distance
            ' handed to CalcMove3D for the origin.
            Dim maxLength As Double = 0
            Dim i As Integer


            ' One edge per vertex, including the closing edge from the last vertex back to the
            ' first, so a four-point outline gives four edges in slots 0 to 3.
            Dim edgeLines(points.Count - 1) As Line3D
            Dim edgeMids(points.Count - 1) As Point3D

            ' TProLine and TProPoint grow in step: slot 0 stays empty, and each accepted node line
            ' and its midpoint share the same slot from 1 upward.
            Dim TProLine(0) As Line3D
            Dim TProPoint(0) As Point3D

            For i = 0 To points.Count - 1

                Dim curIdx As Integer = i
                Dim nextIdx As Integer = i + 1
                ' Wraps the last vertex to vertex 0 so the outline is closed.
                If nextIdx > points.Count - 1 Then
                    nextIdx = 0
                End If
                Dim tmp As Double = 0
                edgeLines(i) = New Line3D(points(curIdx).x, points(curIdx).y, points(curIdx).z, points(nextIdx).x, points(nextIdx).y, points(nextIdx).z)
                edgeMids(i) = New Point3D((points(curIdx).x + points(nextIdx).x) / 2, (points(curIdx).y + points(nextIdx).y) / 2, (points(curIdx).z + points(nextIdx).z) / 2)
                tmp = edgeLines(i).Length

                If maxLength < tmp Then
                    maxLength = tmp
                End If
                ' The node arrays are read from index 1: an upper bound of 2 means two nodes at
                ' indices 1 and 2, and an upper bound above 0 means at least one.
                Dim node1() As PolyNodeClass = CalcSub.FindNearestNodes(points(curIdx).x, points(curIdx).y, points(curIdx).z)
                Dim node2() As PolyNodeClass = CalcSub.FindNearestNodes(points(nextIdx).x, points(nextIdx).y, points(nextIdx).z)

                ' Two nodes near one vertex give a line between them. Each vertex is visited both
                ' as curIdx and as nextIdx, so ContainsLine (which matches either direction) keeps
                ' the same pair from being stored twice.
                If UBound(node1) = 2 Then
                    Dim p1 As New Point3D(node1(1).Node.PosiX, node1(1).Node.PosiY, node1(1).Node.PosiZ)
                    Dim p2 As New Point3D(node1(2).Node.PosiX, node1(2).Node.PosiY, node1(2).Node.PosiZ)
                    Dim proLine As New Line3D(p1, p2)
                    Dim mid As New Point3D((p1.x + p2.x) / 2, (p1.y + p2.y) / 2, (p1.z + p2.z) / 2)
                    If ContainsLine(TProLine, proLine) = False Then
                        ReDim Preserve TProLine(UBound(TProLine) + 1)
                        ReDim Preserve TProPoint(UBound(TProPoint) + 1)
                        TProLine(UBound(TProLine)) = New Line3D(proLine)
                        TProPoint(UBound(TProPoint)) = New Point3D(mid)
                        tmp = proLine.Length
                        If maxLength < tmp Then
                            maxLength = tmp
                        End If
                    End If
                End If
                ' Same test for the far end of the edge.
                If UBound(node2) = 2 Then
                    Dim p1 As New Point3D(node2(1).Node.PosiX, node2(1).Node.PosiY, node2(1).Node.PosiZ)
                    Dim p2 As New Point3D(node2(2).Node.PosiX, node2(2).Node.PosiY, node2(2).Node.PosiZ)
                    Dim proLine As New Line3D(p1, p2)
                    Dim mid As New Point3D((p1.x + p2.x) / 2, (p1.y + p2.y) / 2, (p1.z + p2.z) / 2)
                    If ContainsLine(TProLine, proLine) = False Then
                        ReDim Preserve TProLine(UBound(TProLine) + 1)
                        ReDim Preserve TProPoint(UBound(TProPoint) + 1)
                        TProLine(UBound(TProLine)) = New Line3D(proLine)
                        TProPoint(UBound(TProPoint)) = New Point3D(mid)
                        tmp = proLine.Length
                        If maxLength < tmp Then
                            maxLength = tmp
                        End If
                    End If
                End If
                ' Joins the first node found at each end of the edge, giving at most one such line
                ' per outline edge.
                If (UBound(node1) > 0 And UBound(node2) > 0) Then
                    Dim p1 As New Point3D(node1(1).Node.PosiX, node1(1).Node.PosiY, node1(1).Node.PosiZ)
                    Dim p2 As New Point3D(node2(1).Node.PosiX, node2(1).Node.PosiY, node2(1).Node.PosiZ)
                    Dim proLine As New Line3D(p1, p2)
                    Dim mid As New Point3D((p1.x + p2.x) / 2, (p1.y + p2.y) / 2, (p1.z + p2.z) / 2)
                    If ContainsLine(TProLine, proLine) = False Then
                        ReDim Preserve TProLine(UBound(TProLine) + 1)
                        ReDim Preserve TProPoint(UBound(TProPoint) + 1)
                        TProLine(UBound(TProLine)) = New Line3D(proLine)
                        TProPoint(UBound(TProPoint)) = New Point3D(mid)
                        tmp = proLine.Length
                        If maxLength < tmp Then
                            maxLength = tmp
                        End If
                    End If
                End If
            Next
            ' The outline is projected into the plane to find its lowest x and y there.
            Dim projected(points.Count - 1) As Point3D

            Dim minX As Double = Double.MaxValue
            Dim minY As Double = Double.MaxValue
            For i = 0 To points.Count - 1
                CoordTool.Observation(points(i), obsMatrix, projected(i))
                If minX > projected(i).x Then
                    minX = projected(i).x
                End If
                If minY > projected(i).y Then
                    minY = projected(i).y
                End If

            Next
            Dim origin As New Point3D()
            ' The origin starts at (minX, minY, 0) in the plane, mapped back with slopeMatrix,
            ' then moved by CalcMove3D; it is the reference for SwapPoint and for the near/far
            ' distances below.
            Observation(minX, minY, 0, slopeMatrix, origin.x, origin.y, origin.z)
            CalcMove3D(origin, startPoint, endPoint, -maxLength, origin)
            ' Fallback corners: the plane bounding box at Zmin, in the order 1 (Xmin,Ymin), 2
            ' (Xmax,Ymin), 3 (Xmax,Ymax), 4 (Xmin,Ymax), matching the line pairs used for corners
            ' 1 to 4 below.
            Dim boxCorners(4) As Point3D
            Dim box As New BoundingBox3D
            For i = 0 To points.Count - 1
                Observation(points(i), obsMatrix, workPoint)
                MinMax3D(workPoint, 0, box)
            Next
            Observation(New Point3D(box.Xmin, box.Ymin, box.Zmin), slopeMatrix, boxCorners(1))
            Observation(New Point3D(box.Xmax, box.Ymin, box.Zmin), slopeMatrix, boxCorners(2))
            Observation(New Point3D(box.Xmax, box.Ymax, box.Zmin), slopeMatrix, boxCorners(3))
            Observation(New Point3D(box.Xmin, box.Ymax, box.Zmin), slopeMatrix, boxCorners(4))

            ' Each output gets its own new Point3D, so a later overwrite of one array's corner
            ' leaves the other array and boxCorners untouched.
            For i = 1 To 4
                nodeCorners(i) = New Point3D(boxCorners(i))
                edgeCorners(i) = New Point3D(boxCorners(i))
            Next i
            ' Sentinels. Because minZ and maxZ start at the extremes, the first horizontal line
            ' sets both bottom and top; with only one horizontal line, bottomLine and topLine are
            ' the same line.
            Dim minZ As Double = Double.MaxValue
            Dim maxZ As Double = Double.MinValue
            Dim minDist As Double = Double.MaxValue
            Dim maxDist As Double = Double.MinValue
            Dim bottomLine As New Line3D
            Dim farLine As New Line3D
            Dim topLine As New Line3D
            Dim nearLine As New Line3D
            Dim hasBottom As Boolean = False
            Dim hasFar As Boolean = False
            Dim hasTop As Boolean = False
            Dim hasNear As Boolean = False

            ' Starts at 1 to skip the empty slot. Each line is reoriented with SwapPoint against
            ' origin before it is classified and later intersected.
            For i = 1 To UBound(TProLine)
                TProLine(i).SwapPoint(origin)
                ' Lines passing Horizontal(45) compete on the model-space z of their midpoint:
                ' lowest is bottom, highest is top.
                If TProLine(i).Horizontal(45) Then
                    If minZ > TProPoint(i).z Then
                        minZ = TProPoint(i).z
                        bottomLine = New Line3D(TProLine(i))
                        hasBottom = True
                    End If
                    If maxZ < TProPoint(i).z Then
                        maxZ = TProPoint(i).z
                        topLine = New Line3D(TProLine(i))
                        hasTop = True
                    End If
                End If
                ' Lines passing Vertical(45) compete on the plan distance of their midpoint from
                ' origin: nearest is near, farthest is far.
                If TProLine(i).Vertical(45) Then
                    ' Plan distance uses x and y only, so z differences do not affect the choice.
                    Dim tmp As Double = PointPointDist(origin.x, origin.y, TProPoint(i).x, TProPoint(i).y)
                    If minDist > tmp Then
                        minDist = tmp
                        nearLine = New Line3D(TProLine(i))
                        hasNear = True
                    End If
                    If maxDist < tmp Then
                        maxDist = tmp
                        farLine = New Line3D(TProLine(i))
                        hasFar = True
                    End If
                End If
            Next
            Dim workLine1 As New Line3D
            Dim workLine2 As New Line3D
            Dim workLine3, workLine4 As New Line3D
            Dim bsX, bsY, bsZ As Double
            Dim beX, beY, beZ As Double
            Dim fsX, fsY, fsZ As Double
            Dim feX, feY, feZ As Double
            Dim tsX, tsY, tsZ As Double
            Dim teX, teY, teZ As Double
            Dim nsX, nsY, nsZ As Double
            Dim neX, neY, neZ As Double
            ' All four lines are projected even when a flag is False; an unset line keeps its
            ' default Line3D, but the flags below stop it from being used.
            Observation(bottomLine.sx, bottomLine.sy, bottomLine.sz, obsMatrix, bsX, bsY, bsZ)
            Observation(bottomLine.ex, bottomLine.ey, bottomLine.ez, obsMatrix, beX, beY, beZ)
            Observation(farLine.sx, farLine.sy, farLine.sz, obsMatrix, fsX, fsY, fsZ)
            Observation(farLine.ex, farLine.ey, farLine.ez, obsMatrix, feX, feY, feZ)

            Observation(topLine.sx, topLine.sy, topLine.sz, obsMatrix, tsX, tsY, tsZ)
            Observation(topLine.ex, topLine.ey, topLine.ez, obsMatrix, teX, teY, teZ)
            Observation(nearLine.sx, nearLine.sy, nearLine.sz, obsMatrix, nsX, nsY, nsZ)
            Observation(nearLine.ex, nearLine.ey, nearLine.ez, obsMatrix, neX, neY, neZ)
            ' Adjacent pairs give the corners: near with bottom is 1, bottom with far is 2, far
            ' with top is 3, top with near is 4. Any CalcCross result other than -1 is accepted
            ' here, whereas the split methods below accept only 0. The crossing keeps z from a new
            ' Point3D before slopeMatrix maps it back.
            If (hasNear And hasBottom) Then
                Dim cornerIdx As Integer = 1
                Dim cross As New Point3D
                If CalcCross(nsX, nsY, neX, neY, bsX, bsY, beX, beY, cross.x, cross.y) <> -1 Then
                    Observation(cross, slopeMatrix, nodeCorners(cornerIdx))

                End If
            End If
            If (hasBottom And hasFar) Then
                Dim cornerIdx As Integer = 2
                Dim cross As New Point3D
                If CalcCross(bsX, bsY, beX, beY, fsX, fsY, feX, feY, cross.x, cross.y) <> -1 Then
                    Observation(cross, slopeMatrix, nodeCorners(cornerIdx))

                End If
            End If
            If (hasFar And hasTop) Then
                Dim cornerIdx As Integer = 3
                Dim cross As New Point3D
                If CalcCross(fsX, fsY, feX, feY, tsX, tsY, teX, teY, cross.x, cross.y) <> -1 Then
                    Observation(cross, slopeMatrix, nodeCorners(cornerIdx))

                End If
            End If
            If (hasTop And hasNear) Then
                Dim cornerIdx As Integer = 4
                Dim cross As New Point3D
                If CalcCross(tsX, tsY, teX, teY, nsX, nsY, neX, neY, cross.x, cross.y) <> -1 Then
                    Observation(cross, slopeMatrix, nodeCorners(cornerIdx))
                End If
            End If

            ' When the shared WebWallHatch holds exactly four points, the node corners are
            ' replaced by the positions of those points' poly nodes, discarding the intersections
            ' above; edgeCorners are not affected.
            If WebWallHatch.Corner = 4 Then
                For i = 1 To WebWallHatch.Corner

                    Dim node As KEINODExStructure = CalcSub.GetPolyNode(WebWallHatch.Point(i).NodeID)
                    nodeCorners(i) = New Point3D(node.PosiX, node.PosiY, node.PosiZ)
                Next

            End If


            ' Reset so the edge pass does not inherit lines or extremes from the node pass.
            minZ = Double.MaxValue
            maxZ = Double.MinValue
            minDist = Double.MaxValue
            maxDist = Double.MinValue

            bottomLine = New Line3D
            farLine = New Line3D
            topLine = New Line3D
            nearLine = New Line3D
            hasBottom = False
            hasFar = False
            hasTop = False
            hasNear = False

            ' Same classification over the outline edges, which are 0-based and have no empty
            ' slot, using edgeMids for z and distance.
            For i = 0 To edgeLines.Count - 1
                edgeLines(i).SwapPoint(origin)
                If edgeLines(i).Horizontal(45) Then


                    If minZ > edgeMids(i).z Then
                        minZ = edgeMids(i).z

                        bottomLine = New Line3D(edgeLines(i))
                        hasBottom = True
                    End If
                    If maxZ < edgeMids(i).z Then
                        maxZ = edgeMids(i).z
                        topLine = New Line3D(edgeLines(i))
                        hasTop = True
                    End If
                End If
                If edgeLines(i).Vertical(45) Then
                    Dim tmp As Double = PointPointDist(origin.x, origin.y, edgeMids(i).x, edgeMids(i).y)
                    If minDist > tmp Then
                        minDist = tmp
                        nearLine = New Line3D(edgeLines(i))
                        hasNear = True
                    End If
                    If maxDist < tmp Then
                        maxDist = tmp
                        farLine = New Line3D(edgeLines(i))
                        hasFar = True
                    End If
                End If
            Next

            workLine1 = New Line3D
            workLine2 = New Line3D
            workLine3 = New Line3D()
            workLine4 = New Line3D()
            ' Same pairing as the node pass, but the results go to edgeCorners.
            Observation(bottomLine.sx, bottomLine.sy, bottomLine.sz, obsMatrix, bsX, bsY, bsZ)
            Observation(bottomLine.ex, bottomLine.ey, bottomLine.ez, obsMatrix, beX, beY, beZ)
            Observation(farLine.sx, farLine.sy, farLine.sz, obsMatrix, fsX, fsY, fsZ)
            Observation(farLine.ex, farLine.ey, farLine.ez, obsMatrix, feX, feY, feZ)
            Observation(topLine.sx, topLine.sy, topLine.sz, obsMatrix, tsX, tsY, tsZ)
            Observation(topLine.ex, topLine.ey, topLine.ez, obsMatrix, teX, teY, teZ)
            Observation(nearLine.sx, nearLine.sy, nearLine.sz, obsMatrix, nsX, nsY, nsZ)
            Observation(nearLine.ex, nearLine.ey, nearLine.ez, obsMatrix, neX, neY, neZ)
            If (hasNear And hasBottom) Then
                Dim cornerIdx As Integer = 1
                Dim cross As New Point3D
                If CalcCross(nsX, nsY, neX, neY, bsX, bsY, beX, beY, cross.x, cross.y) <> -1 Then
                    Observation(cross, slopeMatrix, edgeCorners(cornerIdx))
                End If
            End If
            If (hasBottom And hasFar) Then
                Dim cornerIdx As Integer = 2
                Dim cross As New Point3D
                If CalcCross(bsX, bsY, beX, beY, fsX, fsY, feX, feY, cross.x, cross.y) <> -1 Then
                    Observation(cross, slopeMatrix, edgeCorners(cornerIdx))
                End If
            End If
            If (hasFar And hasTop) Then
                Dim cornerIdx As Integer = 3
                Dim cross As New Point3D
                If CalcCross(fsX, fsY, feX, feY, tsX, tsY, teX, teY, cross.x, cross.y) <> -1 Then
                    Observation(cross, slopeMatrix, edgeCorners(cornerIdx))
                End If
            End If
            If (hasTop And hasNear) Then
                Dim cornerIdx As Integer = 4
                Dim cross As New Point3D
                If CalcCross(tsX, tsY, teX, teY, nsX, nsY, neX, neY, cross.x, cross.y) <> -1 Then
                    Observation(cross, slopeMatrix, edgeCorners(cornerIdx))
                End If
            End If

        End Sub
        ''' <summary>
        ''' 線分を多角形で区切り、多角形の内側にある部分を追加する
        ''' </summary>
        ''' <param name="line">線データ</param>
        ''' <param name="polygon">頂点座標</param>
        ''' <param name="obsMatrix">観測行列</param>
        ''' <param name="slopeMatrix">傾斜観測行列</param>
        Private Shared Sub SplitLineByPolygon(ByVal line As Line3D, ByVal polygon() As Point3D, ByVal obsMatrix(,) As Double, _
                          ByVal slopeMatrix(,) As Double, ByRef resultLines() As Line3D)
            ' polygon is 0-based and closed implicitly from its last vertex back to vertex 0.
            ' resultLines must already be an array, since UBound is taken on it; its entries are
            ' kept and inside pieces go after its last index.
            Dim startPoint As New Point3D(line.sx, line.sy, line.sz)
            Dim endPoint As New Point3D(line.ex, line.ey, line.ez)
            Dim obsStart As New Point3D
            Dim obsEnd As New Point3D
            Dim lastIndex As Integer
            lastIndex = UBound(polygon)
            Observation(startPoint, obsMatrix, obsStart)
            Observation(endPoint, obsMatrix, obsEnd)
            Dim obsPolygon(lastIndex) As Point3D
            For i As Integer = 0 To lastIndex
                obsPolygon(i) = New Point3D
                Observation(polygon(i), obsMatrix, obsPolygon(i))
            Next

            ' Index 1 is the line start at distance 0 and index 2 the end at the full plane
            ' length; crossings are appended from index 3.
            Dim crossPoints(2) As Point3D
            Dim crossDists(2) As Double

            crossPoints(1) = New Point3D(obsStart)
            crossDists(1) = 0
            crossPoints(2) = New Point3D(obsEnd)
            crossDists(2) = PointPointDist(crossPoints(1).x, crossPoints(1).y, crossPoints(2).x, crossPoints(2).y)

            For i As Integer = 0 To lastIndex
                Dim curIdx As Integer = i
                Dim nextIdx As Integer = i + 1
                If nextIdx > lastIndex Then
                    nextIdx = 0
                End If
                ' Edges lying along the line, with both ends within 0.000001 of it, are skipped
                ' and add no crossing.
                Dim d1 As Double = Math.Abs(LinePointDist(obsStart.x, obsStart.y, obsEnd.x, obsEnd.y, obsPolygon(curIdx).x, obsPolygon(curIdx).y))
                Dim d2 As Double = Math.Abs(LinePointDist(obsStart.x, obsStart.y, obsEnd.x, obsEnd.y, obsPolygon(nextIdx).x, obsPolygon(nextIdx).y))
                If d1 <= 0.000001 And d2 <= 0.000001 Then
                    Continue For
                End If

                Dim cross As New Point3D
                ' Only a CalcCross result of 0 adds a crossing. Crossings carry z 0, while the
                ' start and end keep their projected z.
                If CalcCross(obsStart.x, obsStart.y, obsEnd.x, obsEnd.y, obsPolygon(curIdx).x, obsPolygon(curIdx).y, obsPolygon(nextIdx).x, obsPolygon(nextIdx).y, cross.x, cross.y) = 0 Then

                    ReDim Preserve crossPoints(UBound(crossPoints) + 1)
                    ReDim Preserve crossDists(UBound(crossDists) + 1)
                    crossPoints(UBound(crossPoints)) = New Point3D(cross.x, cross.y, 0)
                    crossDists(UBound(crossDists)) = PointPointDist(crossPoints(1).x, crossPoints(1).y, cross.x, cross.y)
                End If

            Next
            ' Sorts slots 1 to UBound by distance; slot 0 is not moved. Example: a line from (0,0)
            ' to (10,0) and a square spanning x 2 to 6, y -1 to 1: if both crossings are reported,
            ' the distances sort to 0, 2, 6, 10.
            Array.Sort(crossDists, crossPoints, 1, UBound(crossPoints))
            Dim insideLines() As Line3D
            Dim baseIndex As Integer
            ReDim insideLines(0)
            For i As Integer = 1 To UBound(crossPoints) - 1
                Dim curIdx As Integer = i
                Dim nextIdx As Integer = i + 1
                ' Pieces of near-zero length, by distance or by point spacing, are skipped, so a
                ' crossing at a vertex reported by two edges gives no empty piece.
                If Math.Abs(crossDists(curIdx) - crossDists(nextIdx)) < 0.000001 Then
                    Continue For
                End If
                If Math.Abs(PointPointDist(crossPoints(curIdx).x, crossPoints(curIdx).y, crossPoints(nextIdx).x, crossPoints(nextIdx).y)) < 0.000001 Then
                    Continue For
                End If

                ' Midpoint test: in the example the pieces have midpoints x = 1, 4 and 8, and only
                ' the piece from 2 to 6 lies in the square, so it alone is kept.
                Dim mid As New Point2D((crossPoints(curIdx).x + crossPoints(nextIdx).x) / 2, (crossPoints(curIdx).y + crossPoints(nextIdx).y) / 2)
                ' CalcPointIntoRegion is given the polygon as a 1-based Point2D array, so slot 0
                ' stays empty.
                Dim region(lastIndex + 1) As Point2D
                For idx As Integer = 0 To lastIndex
                    region(idx + 1) = (New Point2D(obsPolygon(idx).x, obsPolygon(idx).y))
                Next
                If CalcPointIntoRegion(region, mid, True) = True Then
                    ReDim Preserve insideLines(UBound(insideLines) + 1)

                    insideLines(UBound(insideLines)) = New Line3D(crossPoints(curIdx), crossPoints(nextIdx))
                End If

            Next
            ' If no piece was inside, insideLines still has only slot 0 and resultLines keeps its
            ' size.
            baseIndex = UBound(resultLines)
            ReDim Preserve resultLines(UBound(resultLines) + UBound(insideLines))

            For i As Integer = 1 To UBound(insideLines)
                Dim p1 As New Point3D
                Dim p2 As New Point3D
                ' Pieces are mapped back from the plane with slopeMatrix, each end with the z it
                ' carries in the plane.
                Observation(insideLines(i).sx, insideLines(i).sy, insideLines(i).sz, slopeMatrix, p1.x, p1.y, p1.z)
                Observation(insideLines(i).ex, insideLines(i).ey, insideLines(i).ez, slopeMatrix, p2.x, p2.y, p2.z)
                resultLines(baseIndex + i) = New Line3D(p1, p2)
            Next

        End Sub
        ''' <summary>
        ''' Splits the line where it crosses the outlines of the openings and appends the pieces
        ''' lying outside every opening to resultLines, after the entries it already holds. Row i
        ''' (1 to openCount) of the corner tables is one opening, corners 1 to 4 on one wall face.
        ''' The test runs in the wall plane given by obsMatrix; pieces along an opening's edge count
        ''' as inside, and kept pieces are mapped back with slopeMatrix.
        ''' </summary>
        Private Shared Sub SplitLineByInflowLines(ByVal line As Line3D, ByVal openCount As Integer,
                          ByVal cornerX(,) As Double, ByVal cornerY(,) As Double, ByVal cornerZ(,) As Double,
                          ByVal obsMatrix(,) As Double, ByVal slopeMatrix(,) As Double, ByRef resultLines() As Line3D)
            ' Line ends are projected into the wall plane with obsMatrix; crossings and midpoints
            ' are all worked out there.
            Dim obsStart As New Point3D
            Dim obsEnd As New Point3D
            Observation(New Point3D(line.sx, line.sy, line.sz), obsMatrix, obsStart)
            Observation(New Point3D(line.ex, line.ey, line.ez), obsMatrix, obsEnd)

            ' As in SplitLineByPolygon: index 1 is the start, index 2 the end, crossings follow.
            Dim crossPoints(2) As Point3D
            Dim crossDists(2) As Double
            crossPoints(1) = New Point3D(obsStart)
            crossDists(1) = 0
            crossPoints(2) = New Point3D(obsEnd)
            crossDists(2) = PointPointDist(obsStart.x, obsStart.y, obsEnd.x, obsEnd.y)

            ' Each opening as a 1-based region in the wall plane.
            Dim regions(openCount)() As Point2D
            ' The corner tables are read at (i, c) for i 1 to openCount and c 1 to 4, so they need
            ' at least those bounds; regions slot 0 stays unset. With openCount 0 there are no
            ' crossings, and the whole line from start to end is appended as one piece.
            For i As Integer = 1 To openCount
                Dim region(4) As Point2D
                For c As Integer = 1 To 4
                    Dim corner As New Point3D
                    Observation(New Point3D(cornerX(i, c), cornerY(i, c), cornerZ(i, c)), obsMatrix, corner)
                    region(c) = New Point2D(corner.x, corner.y)
                Next
                regions(i) = region
                ' Four edges per opening, with the closing edge from corner 4 back to corner 1;
                ' only a CalcCross result of 0 adds a crossing, with z 0.
                For c As Integer = 1 To 4
                    Dim nextC As Integer = c + 1
                    If nextC > 4 Then nextC = 1
                    Dim cross As New Point3D
                    If CalcCross(obsStart.x, obsStart.y, obsEnd.x, obsEnd.y, region(c).x, region(c).y, region(nextC).x, region(nextC).y, cross.x, cross.y) = 0 Then
                        ReDim Preserve crossPoints(UBound(crossPoints) + 1)
                        ReDim Preserve crossDists(UBound(crossDists) + 1)
                        crossPoints(UBound(crossPoints)) = New Point3D(cross.x, cross.y, 0)
                        crossDists(UBound(crossDists)) = PointPointDist(obsStart.x, obsStart.y, cross.x, cross.y)
                    End If
                Next
            Next
            ' Distances are measured from the start, so after sorting each consecutive pair bounds
            ' a piece with no crossing inside it.
            Array.Sort(crossDists, crossPoints, 1, UBound(crossPoints))

            For i As Integer = 1 To UBound(crossPoints) - 1
                ' Unlike SplitLineByPolygon, only the distance gap is checked for zero-length
                ' pieces.
                If Math.Abs(crossDists(i) - crossDists(i + 1)) < 0.000001 Then Continue For
                Dim mid As New Point2D((crossPoints(i).x + crossPoints(i + 1).x) / 2, (crossPoints(i).y + crossPoints(i + 1).y) / 2)
                Dim inside As Boolean = False
                For j As Integer = 1 To openCount
                    ' A piece is dropped as soon as its midpoint lies in any one opening; the loop
                    ' stops at the first match.
                    If CalcPointIntoRegion(regions(j), mid, True) Then
                        inside = True
                        Exit For
                    End If
                Next
                If inside Then Continue For
                Dim p1 As New Point3D
                Dim p2 As New Point3D
                Observation(crossPoints(i).x, crossPoints(i).y, crossPoints(i).z, slopeMatrix, p1.x, p1.y, p1.z)
                Observation(crossPoints(i + 1).x, crossPoints(i + 1).y, crossPoints(i + 1).z, slopeMatrix, p2.x, p2.y, p2.z)
                ' Kept pieces are appended one at a time after the existing entries; UBound on
                ' resultLines means the caller must pass an array.
                ReDim Preserve resultLines(UBound(resultLines) + 1)
                resultLines(UBound(resultLines)) = New Line3D(p1, p2)
            Next
        End Sub

        ''' <summary>
        ''' 線が既に登録されているか判定する
        ''' </summary>
        ''' <param name="lines">線データ</param>
        ''' <param name="line">判定する線</param>
        Private Shared Function ContainsLine(ByVal lines() As Line3D, ByVal line As Line3D) As Boolean
            ' Two lines match when all six coordinates agree within 0.00001, in the same direction
            ' or reversed. Example: a stored line (0,0,0)-(1,0,0) matches a query
            ' (1,0,0)-(0,0,0.000005) through the reversed test. Slot 0 is never checked.
            ContainsLine = False

            For i As Integer = 1 To UBound(lines)
                If Math.Abs(lines(i).sx - line.sx) <= 0.00001 AndAlso Math.Abs(lines(i).sy - line.sy) <= 0.00001 _
                AndAlso Math.Abs(lines(i).sz - line.sz) <= 0.00001 _
                AndAlso Math.Abs(lines(i).ex - line.ex) <= 0.00001 AndAlso Math.Abs(lines(i).ey - line.ey) <= 0.00001 _
                AndAlso Math.Abs(lines(i).ez - line.ez) <= 0.00001 Then

                    ContainsLine = True
                    Exit For
                End If
                If Math.Abs(lines(i).sx - line.ex) <= 0.00001 AndAlso Math.Abs(lines(i).sy - line.ey) <= 0.00001 AndAlso Math.Abs(lines(i).sz - line.ez) <= 0.00001 _
                AndAlso Math.Abs(lines(i).ex - line.sx) <= 0.00001 AndAlso Math.Abs(lines(i).ey - line.sy) <= 0.00001 _
                AndAlso Math.Abs(lines(i).ez - line.sz) <= 0.00001 Then

                    ContainsLine = True
                    Exit For
                End If
            Next
        End Function


#End Region

    End Class
End Namespace
