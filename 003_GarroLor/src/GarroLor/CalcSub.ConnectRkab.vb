' Finds, for each edge of one solid of a polygon, which other polygons in the shared Poly3D model
' it meets, and returns those pairs as Polygon3DConnect records. Each edge is sampled at its
' vertices, its midpoint and fixed fractions of its length, and other polygons' solids are tested
' against those samples. Every solid that passes adds one or more faces, each stored as a plane, a
' bounding box, a side flag, a depth and a polygon index in parallel arrays. A probe segment from
' each edge is then crossed with every stored face, and the nearest accepted hit, plus extra hits
' for LineID 2402/2502 and 2702 faces, becomes the result. Several hatch fields in FileFormat are
' overwritten along the way, and the slab layout settings are saved at the start and restored at
' the end.
Namespace GarroLor
Partial Public Class CalcSub


    ''' <summary>
    ''' tuusyou is the index in Poly3D.AllData.PolygonArray of a polygon that is never tested, and
    ''' the edges come from lb2's solid at index SolidNum. The result is 1-based: slot 0 is left
    ''' empty and never read, so an edge set with no connections yields an array holding only slot
    ''' 0.
    ''' </summary>
    Friend Shared Function BuildPolygonConnections(ByVal tuusyou As Integer, ByVal lb2 As FileFormat.Polygon3DArrayxStructure,
                       Optional ByVal gridN As Integer = 0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()

        ' Corner indices into pS(1..8) for the current side face and for the corners opposite it,
        ' used only by the LineID 2302 branch.
        Dim face1, face2, face3, face4, back1, back2, back3, back4 As Integer
        Dim PTsx(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect



        ' The slab branch reads FileFormat.SlabLayoutSettings right after calling SetSLABstaData,
        ' and this copy is written back before returning, so whatever that call leaves in the
        ' shared field does not outlive this method. When the shared value is Nothing, nothing is
        ' saved or restored.
        Dim SLScurrent As FileFormat.SSSSTAxStructure = Nothing
        If FileFormat.SlabLayoutSettings IsNot Nothing Then
            SLScurrent = FileFormat.SlabLayoutSettings.Clone()
        End If

        ' Only the solid at index SolidNum of lb2 is used. Its points are 1-based, and nP sizes
        ' every per-edge array below, so index i covers the edge that starts at point i.
        Dim nP As Integer = lb2.Solids(lb2.SolidNum).PointNum
        Dim p(nP) As CoordTool.Point3D
        Dim pm1(nP) As CoordTool.Point3D
        Dim pP(nP) As CoordTool.Point3D
        Dim p14(nP) As CoordTool.Point3D
        Dim p34(nP) As CoordTool.Point3D

        ' These points sit at eighths of the edge length. Only the LineID 2402/2502 branch
        ' searches them, and only after the vertices, midpoints and quarter points have missed.
        Dim p18(nP) As CoordTool.Point3D
        Dim p38(nP) As CoordTool.Point3D
        Dim p58(nP) As CoordTool.Point3D
        Dim p78(nP) As CoordTool.Point3D


        Dim nv As New CoordTool.Vector3D
        For i As Integer = 1 To nP
            p(i) = New CoordTool.Point3D(lb2.Solids(lb2.SolidNum).Points(i).x, lb2.Solids(lb2.SolidNum).Points(i).y, lb2.Solids(lb2.SolidNum).Points(i).z)
        Next
        Dim p3Vec As New CoordTool.Point3D
        Dim p4Vec As New CoordTool.Point3D
        Call CoordTool.KeiVec(p(2), p(1), p3Vec)
        ' Because p is sized nP, p(UBound(p)) is the last vertex p(nP).
        Call CoordTool.KeiVec(p(2), p(UBound(p)), p4Vec)

        Call CoordTool.KeiGaiseki(New CoordTool.Vector3D(p3Vec.x, p3Vec.y, p3Vec.z),
                                  New CoordTool.Vector3D(p4Vec.x, p4Vec.y, p4Vec.z), nv)

        ' Edge i runs from point i to point i+1, and the last edge wraps back to point 1. With nP
        ' = 4 the edges are 1-2, 2-3, 3-4 and 4-1.
        For i As Integer = 1 To nP
            Dim iP As Integer = i
            Dim iM1 As Integer = i + 1
            If iM1 > nP Then iM1 = 1
            pm1(i) = New CoordTool.Point3D((p(iP).x + p(iM1).x) / 2,
                                           (p(iP).y + p(iM1).y) / 2,
                                           (p(iP).z + p(iM1).z) / 2)
            Dim PPD As Double = CoordTool.PointPointDist3D(p(iP), p(iM1))
            ' The sample points are placed at fixed fractions of the edge length PPD, measured
            ' from point i. For an edge of length 8 the distances are 2 and 6 for the quarter
            ' points, and 1, 3, 5 and 7 for the eighth points.
            Call CoordTool.CalcMove3D(p(iP), p(iP), p(iM1), PPD * 1 / 4, p14(i))
            Call CoordTool.CalcMove3D(p(iP), p(iP), p(iM1), PPD * 3 / 4, p34(i))


            Call CoordTool.CalcMove3D(p(iP), p(iP), p(iM1), PPD * 1 / 8, p18(i))
            Call CoordTool.CalcMove3D(p(iP), p(iP), p(iM1), PPD * 3 / 8, p38(i))
            Call CoordTool.CalcMove3D(p(iP), p(iP), p(iM1), PPD * 5 / 8, p58(i))
            Call CoordTool.CalcMove3D(p(iP), p(iP), p(iM1), PPD * 7 / 8, p78(i))
            ' The point that FindEdgeIntersection returns for edge i becomes the far end pR of the
            ' probe segment in the final loop. The segment starts at the edge midpoint.
            pP(i) = FindEdgeIntersection(i, pm1(i), p)
        Next


        Dim p1 As New CoordTool.Point3D(lb2.Solids(lb2.SolidNum).Points(1).x, lb2.Solids(lb2.SolidNum).Points(1).y, lb2.Solids(lb2.SolidNum).Points(1).z)
        Dim p2 As New CoordTool.Point3D(lb2.Solids(lb2.SolidNum).Points(2).x, lb2.Solids(lb2.SolidNum).Points(2).y, lb2.Solids(lb2.SolidNum).Points(2).z)
        ' This is the plan direction of the first edge, taken from x and y only. The 2302 branch
        ' rotates its cylinder boxes by this angle about their axis. p1 and p2 also give the first
        ' edge for the parallel test in the 2402/2502 branch.
        Dim r As Double = CoordTool.PointPointDegree360(p1.x, p1.y, p2.x, p2.y)

        ' Loads the web wall hatch record whose GroupId equals lb2.HaiRec into the shared
        ' FileFormat.WebWallHatch field, stopping at the first match. When no record matches, the
        ' field keeps its earlier value.
        For i0 As Integer = 1 To UBound(Poly3D.CalcData.WWhai)
            If Poly3D.CalcData.WWhai(i0).GroupId = lb2.HaiRec Then
                FileFormat.WebWallHatch = SetDataClass.SetWWWhai(Poly3D.CalcData.WWhai(i0))
                Exit For
            End If
        Next

        ' These are parallel lists of candidate faces, and a face has the same index in every
        ' array: plane aP, box aB, side flag aF, polygon index aL, LineID a2L, depth a35 and
        ' sample code a25H. Slot 0 of each is never read, so faces start at 1. Every branch must
        ' grow all seven arrays together, or their indices drift apart.
        Dim aP(0) As CoordTool.Plane3D
        Dim aF(0) As Integer
        Dim aB(0) As CoordTool.BoundingBox3D
        Dim aL(0) As Integer
        Dim a2L(0) As Integer
        Dim a35(0) As Double
        Dim a25H(0) As Integer

        ' Every other polygon in the model is examined and tuusyou is skipped. LineIDs other than
        ' those listed add no faces.
        For L As Integer = 1 To Poly3D.PolygonCount
            If L = tuusyou Then Continue For


            Dim lntype As Integer = Poly3D.AllData.PolygonArray(L).LineID



            Select Case lntype
                Case 2302

                    Dim touches As Boolean = True

                    ' Floor ranges overlap unless one ends below where the other starts. L on
                    ' floors 3-5 touches lb2 on floors 5-6, but not lb2 on floors 6-7, because 5 <
                    ' 6.
                    If Poly3D.AllData.PolygonArray(L).FloorTo < lb2.FloorFrom Or lb2.FloorTo < Poly3D.AllData.PolygonArray(L).FloorFrom Then
                        touches = False
                    End If
                    ' Exit Select leaves this polygon without adding any faces.
                    If Not touches Then Exit Select

                    For i As Integer = 1 To Poly3D.AllData.PolygonArray(L).SolidNum
                        ' Solids flagged PointNot add nothing. touches is reset here so that the
                        ' floor result above does not carry into the per-solid test.
                        If Poly3D.AllData.PolygonArray(L).Solids(i).PointNot = True Then Continue For
                        touches = False

                        ' A solid counts as touching when one of lb2's vertices or edge midpoints
                        ' lies inside the solid's point box, padded through MinMax3D by Tolerance.
                        Dim b As New CoordTool.BoundingBox3D
                        For i0 As Integer = 1 To Poly3D.AllData.PolygonArray(L).Solids(i).PointNum
                            Call CoordTool.MinMax3D(New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).x,
                                                                         Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).y,
                                                                         Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).z),
                                                    Tolerance, b)
                        Next
                        For i2 As Integer = 1 To nP
                            If b.Xmin <= p(i2).x And p(i2).x <= b.Xmax AndAlso
                                        b.Ymin <= p(i2).y And p(i2).y <= b.Ymax AndAlso
                                        b.Zmin <= p(i2).z And p(i2).z <= b.Zmax Then
                                touches = True
                                Exit For
                            End If
                            If touches = False Then
                                If b.Xmin <= pm1(i2).x And pm1(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= pm1(i2).y And pm1(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= pm1(i2).z And pm1(i2).z <= b.Zmax Then
                                    touches = True
                                    Exit For
                                End If
                            End If
                        Next
                        ' A solid that misses is skipped, and the remaining solids of this
                        ' polygon are still examined. The girder, web wall and slab branches do
                        ' the same.
                        If Not touches Then Continue For
                        Dim pS As CoordTool.Point3D()
                        ReDim pS(8)
                        ' A PointNum of -1 marks a solid given by an axis from Points(1) to
                        ' Points(2) and a half-width in PointFlag. It is expanded into an
                        ' eight-corner box with four corners around each axis end in that end's z
                        ' plane, then rotated about the axis by r. For pp1 = (100,100,0) and d =
                        ' 25, the first four corners before rotation are (75,75,0), (125,75,0),
                        ' (125,125,0) and (75,125,0).
                        If Poly3D.AllData.PolygonArray(L).Solids(i).PointNum = -1 Then
                            Dim d As Double = Poly3D.AllData.PolygonArray(L).Solids(i).PointFlag
                            Dim pp1 As CoordTool.Point3D = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(1).x, Poly3D.AllData.PolygonArray(L).Solids(i).Points(1).y, Poly3D.AllData.PolygonArray(L).Solids(i).Points(1).z)
                            Dim pp2 As CoordTool.Point3D = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(2).x, Poly3D.AllData.PolygonArray(L).Solids(i).Points(2).y, Poly3D.AllData.PolygonArray(L).Solids(i).Points(2).z)

                            pS(1) = New CoordTool.Point3D(pp1.x - d, pp1.y - d, pp1.z)
                            pS(2) = New CoordTool.Point3D(pp1.x + d, pp1.y - d, pp1.z)
                            pS(3) = New CoordTool.Point3D(pp1.x + d, pp1.y + d, pp1.z)
                            pS(4) = New CoordTool.Point3D(pp1.x - d, pp1.y + d, pp1.z)
                            pS(5) = New CoordTool.Point3D(pp2.x - d, pp2.y - d, pp2.z)
                            pS(6) = New CoordTool.Point3D(pp2.x + d, pp2.y - d, pp2.z)
                            pS(7) = New CoordTool.Point3D(pp2.x + d, pp2.y + d, pp2.z)
                            pS(8) = New CoordTool.Point3D(pp2.x - d, pp2.y + d, pp2.z)
                            For i2 As Integer = 1 To 8
                                Dim pRot As CoordTool.Point3D = New CoordTool.Point3D(pS(i2))
                                Call CoordTool.AxisRotate(pS(i2), pp1, pp2, r, pRot)
                                pS(i2) = pRot
                            Next
                        Else
                            ' Other solids supply their first eight points directly, so they need
                            ' at least eight points. Corners 1-4 and 5-8 are treated as the two
                            ' rings of a box.
                            For i2 As Integer = 1 To 8
                                pS(i2) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).x, Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).y, Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).z)
                            Next
                        End If

                        ' Each side face joins ring edge k with the matching edge of the other
                        ' ring. The back corners are the same positions on the opposite side face,
                        ' so face 1 (corners 1,2,6,5) pairs with back corners 4,3,7,8.
                        For i2 As Integer = 1 To 4
                            Select Case i2
                                Case 1 : face1 = 1 : face2 = 2 : face3 = 6 : face4 = 5 : back1 = 4 : back2 = 3 : back3 = 7 : back4 = 8
                                Case 2 : face1 = 2 : face2 = 3 : face3 = 7 : face4 = 6 : back1 = 1 : back2 = 4 : back3 = 8 : back4 = 5
                                Case 3 : face1 = 3 : face2 = 4 : face3 = 8 : face4 = 7 : back1 = 2 : back2 = 1 : back3 = 5 : back4 = 6
                                Case 4 : face1 = 4 : face2 = 1 : face3 = 5 : face4 = 8 : back1 = 3 : back2 = 2 : back3 = 6 : back4 = 7
                            End Select

                            ReDim Preserve aB(UBound(aB) + 1)
                            aB(UBound(aB)) = New CoordTool.BoundingBox3D
                            ' The face box is the exact extent of its four corners, with no
                            ' padding.
                            Call CoordTool.MinMax3D(pS(face1), 0, aB(UBound(aB)))
                            Call CoordTool.MinMax3D(pS(face2), 0, aB(UBound(aB)))
                            Call CoordTool.MinMax3D(pS(face3), 0, aB(UBound(aB)))
                            Call CoordTool.MinMax3D(pS(face4), 0, aB(UBound(aB)))

                            ReDim Preserve aP(UBound(aP) + 1)
                            ' The plane passes through three of the four corners, so a face that
                            ' is not flat is represented by the plane of that triangle.
                            aP(UBound(aP)) = New CoordTool.Plane3D(pS(face1), pS(face2), pS(face3))

                            ReDim Preserve aF(UBound(aF) + 1)
                            ' Side flag 0 means the final loop accepts these faces for every edge
                            ' except edges 1 and 3.
                            aF(UBound(aF)) = 0

                            ReDim Preserve aL(UBound(aL) + 1)
                            aL(UBound(aL)) = L

                            ReDim Preserve a2L(UBound(a2L) + 1)
                            a2L(UBound(a2L)) = Poly3D.AllData.PolygonArray(L).LineID

                            ReDim Preserve a35(UBound(a35) + 1)

                            ' Depth is the largest distance from a face corner to its opposite
                            ' corner. With distances 200, 200, 210 and 200 it is 210. The final
                            ' loop accepts a hit only when it lies within Tolerance plus this
                            ' depth of the probe start.
                            Dim H1 As Double = 0
                            Dim H2 As Double = 0
                            H2 = CoordTool.PointPointDist3D(pS(face1), pS(back1))
                            If H1 < H2 Then H1 = H2
                            H2 = CoordTool.PointPointDist3D(pS(face2), pS(back2))
                            If H1 < H2 Then H1 = H2
                            H2 = CoordTool.PointPointDist3D(pS(face3), pS(back3))
                            If H1 < H2 Then H1 = H2
                            H2 = CoordTool.PointPointDist3D(pS(face4), pS(back4))
                            If H1 < H2 Then H1 = H2
                            a35(UBound(a35)) = H1

                            ReDim Preserve a25H(UBound(a25H) + 1)
                            a25H(UBound(a25H)) = 0

                        Next

                    Next
                    ' Ends the work for this polygon once its faces are collected.
                    Continue For

                Case 2402, 2502
                    Dim f1 As Boolean = False
                    Dim f2 As Boolean = False

                    ' f1 is set when lb2's lower floor falls in L's floor range, and f2 when lb2's
                    ' upper floor does. With L on floors 2-4 and lb2 on floors 1-3, only f2 is
                    ' set, so only the face with flag 3 is added below.
                    If Poly3D.AllData.PolygonArray(L).FloorFrom <= lb2.FloorFrom And lb2.FloorFrom <= Poly3D.AllData.PolygonArray(L).FloorTo Then
                        f1 = True
                    End If
                    If Poly3D.AllData.PolygonArray(L).FloorFrom <= lb2.FloorTo And lb2.FloorTo <= Poly3D.AllData.PolygonArray(L).FloorTo Then
                        f2 = True
                    End If
                    ' A polygon whose floor range contains neither of lb2's floors is skipped.
                    If f1 = False And f2 = False Then Continue For
                    ' These are the start and end of L's reference line, used only for the angle
                    ' test.
                    Dim p1p As CoordTool.Point3D = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).SinSx, Poly3D.AllData.PolygonArray(L).SinSy, Poly3D.AllData.PolygonArray(L).SinSz)
                    Dim p2p As CoordTool.Point3D = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).SinEx, Poly3D.AllData.PolygonArray(L).SinEy, Poly3D.AllData.PolygonArray(L).SinEz)

                    ' The angle between lb2's first edge and L's start-to-end line is taken as an
                    ' absolute value. An angle of 90 or 100 degrees drops the polygon, while 30,
                    ' 135 or 170 keeps it, because both bounds are strict.
                    Dim dkaku As Double = Math.Abs(CoordTool.LineLineDegree(p1.x, p1.y, p2.x, p2.y, p1p.x, p1p.y, p2p.x, p2p.y))
                    If 45 < dkaku AndAlso dkaku < 135 Then Continue For '平行に取り合っていないものは

                    Dim dzZg As Double = 0
                    Dim x1 As Double = 0, y1 As Double = 0, z1 As Double = 0

                    ' The hatch record named by HaiFile and HaiRec is loaded into the matching
                    ' shared FileFormat field. The midpoint of its OffsetRC start and end becomes
                    ' an offset vector, which stays zero for any other HaiFile.
                    Select Case Poly3D.AllData.PolygonArray(L).HaiFile
                        Case "GGGHAI"
                            FileFormat.GirderGroupHatch = GetGGGHaiByGid(Poly3D.AllData.PolygonArray(L).HaiRec)
                            x1 = (FileFormat.GirderGroupHatch.OffsetRC.SX + FileFormat.GirderGroupHatch.OffsetRC.EX) / 2
                            y1 = (FileFormat.GirderGroupHatch.OffsetRC.SY + FileFormat.GirderGroupHatch.OffsetRC.EY) / 2
                            z1 = (FileFormat.GirderGroupHatch.OffsetRC.SZ + FileFormat.GirderGroupHatch.OffsetRC.EZ) / 2
                        Case "KOBAHAI"
                            FileFormat.KobanHatch = GetKOBAhaiByGid(Poly3D.AllData.PolygonArray(L).HaiRec)
                            x1 = (FileFormat.KobanHatch.OffsetRC.SX + FileFormat.KobanHatch.OffsetRC.EX) / 2
                            y1 = (FileFormat.KobanHatch.OffsetRC.SY + FileFormat.KobanHatch.OffsetRC.EY) / 2
                            z1 = (FileFormat.KobanHatch.OffsetRC.SZ + FileFormat.KobanHatch.OffsetRC.EZ) / 2

                    End Select
                    ' dzZg is the length of that offset vector, for example 50 for (30, 40, 0). It
                    ' is added to every depth of this polygon.
                    dzZg = CoordTool.PointPointDist3D(0, 0, 0, x1, y1, z1)

                    For i As Integer = 1 To Poly3D.AllData.PolygonArray(L).SolidNum
                        If Poly3D.AllData.PolygonArray(L).Solids(i).PointNot = True Then Continue For
                        Dim touches As Boolean = False
                        Dim met As Integer = 0

                        ' The touch box here is padded by 10 rather than Tolerance, and then
                        ' stretched in z by |z1| on both sides.
                        Dim b As New CoordTool.BoundingBox3D
                        For i0 As Integer = 1 To Poly3D.AllData.PolygonArray(L).Solids(i).PointNum
                            Call CoordTool.MinMax3D(New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).x,
                                                                         Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).y,
                                                                         Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).z),
                                                    10, b)
                        Next
                        b.Zmin -= Math.Abs(z1)
                        b.Zmax += Math.Abs(z1)
                        ' Each edge is tried in turn: its vertex, its midpoint, then the quarter
                        ' and eighth points, and the first hit ends the search. met records which
                        ' sample hit: 0 for a vertex or midpoint, 1 and 2 for the 1/4 and 3/4
                        ' points, and 3 to 6 for the 1/8, 3/8, 5/8 and 7/8 points. A hit on an
                        ' earlier edge is therefore kept even if a later edge would hit at its
                        ' vertex.
                        For i2 As Integer = 1 To nP
                            If b.Xmin <= p(i2).x And p(i2).x <= b.Xmax AndAlso
                                        b.Ymin <= p(i2).y And p(i2).y <= b.Ymax AndAlso
                                        b.Zmin <= p(i2).z And p(i2).z <= b.Zmax Then
                                touches = True
                                Exit For
                            End If
                            If touches = False Then
                                If b.Xmin <= pm1(i2).x And pm1(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= pm1(i2).y And pm1(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= pm1(i2).z And pm1(i2).z <= b.Zmax Then
                                    touches = True
                                    Exit For
                                End If
                            End If
                            If touches = False Then
                                If b.Xmin <= p14(i2).x And p14(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= p14(i2).y And p14(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= p14(i2).z And p14(i2).z <= b.Zmax Then
                                    touches = True
                                    met = 1
                                    Exit For
                                End If
                            End If
                            If touches = False Then
                                If b.Xmin <= p34(i2).x And p34(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= p34(i2).y And p34(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= p34(i2).z And p34(i2).z <= b.Zmax Then
                                    touches = True
                                    met = 2
                                    Exit For
                                End If
                            End If


                            If touches = False Then
                                If b.Xmin <= p18(i2).x And p18(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= p18(i2).y And p18(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= p18(i2).z And p18(i2).z <= b.Zmax Then
                                    touches = True
                                    met = 3
                                    Exit For
                                End If
                            End If
                            If touches = False Then
                                If b.Xmin <= p38(i2).x And p38(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= p38(i2).y And p38(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= p38(i2).z And p38(i2).z <= b.Zmax Then
                                    touches = True
                                    met = 4
                                    Exit For
                                End If
                            End If
                            If touches = False Then
                                If b.Xmin <= p58(i2).x And p58(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= p58(i2).y And p58(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= p58(i2).z And p58(i2).z <= b.Zmax Then
                                    touches = True
                                    met = 5
                                    Exit For
                                End If
                            End If

                            If touches = False Then
                                If b.Xmin <= p78(i2).x And p78(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= p78(i2).y And p78(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= p78(i2).z And p78(i2).z <= b.Zmax Then
                                    touches = True
                                    met = 6
                                    Exit For
                                End If
                            End If

                        Next
                        If Not touches Then Continue For

                        Dim pS() As CoordTool.Point3D
                        If Poly3D.AllData.PolygonArray(L).Solids(i).PointNum = -1 Then

                            ReDim pS(8)

                            Dim d As Double = Poly3D.AllData.PolygonArray(L).Solids(i).PointFlag
                            Dim pp1 As CoordTool.Point3D = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(1).x, Poly3D.AllData.PolygonArray(L).Solids(i).Points(1).y, Poly3D.AllData.PolygonArray(L).Solids(i).Points(1).z)
                            Dim pp2 As CoordTool.Point3D = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(2).x, Poly3D.AllData.PolygonArray(L).Solids(i).Points(2).y, Poly3D.AllData.PolygonArray(L).Solids(i).Points(2).z)

                            ' Cylinder solids get their eight corners from SetCylinderBox. Other
                            ' solids use all their points, and the fixed corner indices below need
                            ' at least eight of them.
                            Call SetCylinderBox(pp1, pp2, d, pS)
                        Else

                            ReDim pS(Poly3D.AllData.PolygonArray(L).Solids(i).PointNum)
                            For i2 As Integer = 1 To Poly3D.AllData.PolygonArray(L).Solids(i).PointNum
                                pS(i2) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).x, Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).y, Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).z)
                            Next
                        End If

                        ' There are two candidate faces, and each is added only when its floor
                        ' flag allows. The face on corners 1,2,6,5 needs f2 and gets side flag 3.
                        ' The face on corners 4,3,7,8 needs f1 and gets side flag 1. p35 lists the
                        ' opposite corner for each face corner.
                        For i2 As Integer = 1 To 2
                            If i2 = 1 And f2 = False Then Continue For
                            If i2 = 2 And f1 = False Then Continue For
                            Dim p16(4) As Integer
                            Dim p35(4) As Integer
                            If i2 = 1 Then
                                p16(1) = 1 : p16(2) = 2 : p16(3) = 6 : p16(4) = 5
                                p35(1) = 4 : p35(2) = 3 : p35(3) = 7 : p35(4) = 8
                            Else
                                p16(1) = 4 : p16(2) = 3 : p16(3) = 7 : p16(4) = 8
                                p35(1) = 1 : p35(2) = 2 : p35(3) = 6 : p35(4) = 5
                            End If

                            ReDim Preserve aB(UBound(aB) + 1)
                            aB(UBound(aB)) = New CoordTool.BoundingBox3D
                            For i0 As Integer = 1 To UBound(p16)
                                Call CoordTool.MinMax3D(pS(p16(i0)), 0, aB(UBound(aB)))
                            Next

                            ReDim Preserve aP(UBound(aP) + 1)
                            aP(UBound(aP)) = New CoordTool.Plane3D(pS(p16(1)), pS(p16(2)), pS(p16(3)))

                            ReDim Preserve aF(UBound(aF) + 1)
                            If i2 = 1 Then
                                aF(UBound(aF)) = 3
                            End If
                            If i2 = 2 Then
                                aF(UBound(aF)) = 1
                            End If

                            ReDim Preserve aL(UBound(aL) + 1)
                            aL(UBound(aL)) = L

                            ReDim Preserve a2L(UBound(a2L) + 1)
                            a2L(UBound(a2L)) = Poly3D.AllData.PolygonArray(L).LineID


                            ReDim Preserve a35(UBound(a35) + 1)
                            Dim H1 As Double = 0
                            Dim H2 As Double = 0
                            H2 = CoordTool.PointPointDist3D(pS(p16(1)), pS(p35(1)))
                            If H1 < H2 Then H1 = H2
                            H2 = CoordTool.PointPointDist3D(pS(p16(2)), pS(p35(2)))
                            If H1 < H2 Then H1 = H2
                            H2 = CoordTool.PointPointDist3D(pS(p16(3)), pS(p35(3)))
                            If H1 < H2 Then H1 = H2
                            H2 = CoordTool.PointPointDist3D(pS(p16(4)), pS(p35(4)))
                            If H1 < H2 Then H1 = H2

                            ' Depth is the largest corner-to-opposite distance plus dzZg. With
                            ' corner distances up to 210 and an offset of length 50, a hit may lie
                            ' up to Tolerance + 260 from the probe start.
                            a35(UBound(a35)) = H1 + dzZg


                            ReDim Preserve a25H(UBound(a25H) + 1)
                            ' met is stored per face so that the final loop starts the probe from
                            ' the sample fraction that touched, instead of from the midpoint.
                            a25H(UBound(a25H)) = met

                        Next
                    Next

                Case 2602, 2702


                    Dim flagZ As Boolean = False
                    Dim flagB As Boolean = False

                    ' Only a LineID equal to RkabID or SlabID sets a floor flag, so a polygon in
                    ' this case with neither adds no faces. RkabID polygons must use the WWWHAI
                    ' hatch file, and their flags follow lb2's lower and upper floors falling in
                    ' their range. For SlabID, flagZ needs L's lower floor to equal lb2's lower
                    ' floor, and flagB needs it to equal lb2's upper floor.
                    Select Case Poly3D.AllData.PolygonArray(L).LineID
                        Case CadLineID.RkabID
                            If Poly3D.AllData.PolygonArray(L).HaiFile <> "WWWHAI" Then Continue For

                            If Poly3D.AllData.PolygonArray(L).FloorFrom <= lb2.FloorFrom And lb2.FloorFrom <= Poly3D.AllData.PolygonArray(L).FloorTo Then
                                flagZ = True
                            End If
                            If Poly3D.AllData.PolygonArray(L).FloorFrom <= lb2.FloorTo And lb2.FloorTo <= Poly3D.AllData.PolygonArray(L).FloorTo Then
                                flagB = True
                            End If

                        Case CadLineID.SlabID
                            If Poly3D.AllData.PolygonArray(L).FloorFrom = lb2.FloorFrom Then flagZ = True
                            If Poly3D.AllData.PolygonArray(L).FloorFrom = lb2.FloorTo Then flagB = True
                    End Select

                    If flagB = True Or flagZ = True Then
                        If Poly3D.AllData.PolygonArray(L).LineID = CadLineID.SlabID Then
                            ' A slab must also pass SolidsIntersect against lb2 as a whole before
                            ' any of its solids is examined.
                            If Not SolidsIntersect(lb2, Poly3D.AllData.PolygonArray(L)) Then
                                Exit Select
                            End If

                        End If

                        For i As Integer = 1 To Poly3D.AllData.PolygonArray(L).SolidNum
                            If Poly3D.AllData.PolygonArray(L).Solids(i).PointNot = True Then Continue For

                            ' When a slab's Buzai2 is nonzero, only its first solid can
                            ' contribute. The loop ends as soon as i passes 1, even if solid 1 was
                            ' skipped for PointNot.
                            If Poly3D.AllData.PolygonArray(L).LineID = CadLineID.SlabID Then
                                If Poly3D.AllData.PolygonArray(L).Buzai2 = 0 Then
                                Else
                                    If i > 1 Then Exit For
                                End If
                            End If


                            Dim touches As Boolean = False

                            ' This is the same vertex-or-midpoint touch test as in the 2302
                            ' branch, using a box padded by Tolerance.
                            Dim b As New CoordTool.BoundingBox3D
                            For i0 As Integer = 1 To Poly3D.AllData.PolygonArray(L).Solids(i).PointNum
                                Call CoordTool.MinMax3D(New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).x,
                                                                             Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).y,
                                                                             Poly3D.AllData.PolygonArray(L).Solids(i).Points(i0).z),
                                                        Tolerance, b)
                            Next

                            For i2 As Integer = 1 To nP
                                If b.Xmin <= p(i2).x And p(i2).x <= b.Xmax AndAlso
                                            b.Ymin <= p(i2).y And p(i2).y <= b.Ymax AndAlso
                                            b.Zmin <= p(i2).z And p(i2).z <= b.Zmax Then
                                    touches = True
                                    Exit For
                                End If
                                If touches = False Then
                                    If b.Xmin <= pm1(i2).x And pm1(i2).x <= b.Xmax AndAlso
                                                b.Ymin <= pm1(i2).y And pm1(i2).y <= b.Ymax AndAlso
                                                b.Zmin <= pm1(i2).z And pm1(i2).z <= b.Zmax Then
                                        touches = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If Not touches Then Continue For

                            Dim pS() As CoordTool.Point3D
                            ' All points of the solid are copied; the touch box above was built
                            ' from the same points.
                            ReDim pS(Poly3D.AllData.PolygonArray(L).Solids(i).PointNum)
                            For i2 As Integer = 1 To Poly3D.AllData.PolygonArray(L).Solids(i).PointNum
                                pS(i2) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).x, Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).y, Poly3D.AllData.PolygonArray(L).Solids(i).Points(i2).z)
                            Next

                            ' Each solid gives two faces. i2 = 1 uses the first half of the points
                            ' and i2 = 2 the second half, and each point is paired with the point
                            ' at the same position in the other half. Slabs add the first face
                            ' only when flagB is set and the second only when flagZ is set; RkabID
                            ' polygons always add both.
                            For i2 As Integer = 1 To 2

                                Select Case Poly3D.AllData.PolygonArray(L).LineID
                                    Case CadLineID.SlabID
                                        If i2 = 1 Then
                                            If Not flagB Then Continue For
                                        End If
                                        If i2 = 2 Then
                                            If Not flagZ Then Continue For
                                        End If
                                End Select

                                ' With PointNum = 8, i2 = 1 gives pn8 = 1..4 and pp8 = 5..8, and
                                ' i2 = 2 swaps them. The plane is built from pn8(1..3), so at
                                ' least six points are needed.
                                Dim pn8(Poly3D.AllData.PolygonArray(L).Solids(i).PointNum \ 2) As Integer
                                Dim pp8(Poly3D.AllData.PolygonArray(L).Solids(i).PointNum \ 2) As Integer

                                If i2 = 1 Then
                                    For i5 As Integer = 1 To Poly3D.AllData.PolygonArray(L).Solids(i).PointNum \ 2
                                        pn8(i5) = i5
                                        pp8(i5) = i5 + Poly3D.AllData.PolygonArray(L).Solids(i).PointNum \ 2
                                    Next
                                Else
                                    For i5 As Integer = 1 To Poly3D.AllData.PolygonArray(L).Solids(i).PointNum \ 2
                                        pn8(i5) = i5 + Poly3D.AllData.PolygonArray(L).Solids(i).PointNum \ 2
                                        pp8(i5) = i5

                                    Next
                                End If

                                ' The box padding is Tolerance for RkabID. For a slab with nonzero
                                ' Buzai2 it is HN1LNG from the shared slab settings, but only when
                                ' SetSLABstaData for its FgoName returns a positive value.
                                ' Otherwise the padding is 0.
                                Dim dsz As Double = 0
                                Select Case Poly3D.AllData.PolygonArray(L).LineID
                                    Case CadLineID.RkabID
                                        dsz = Tolerance
                                    Case CadLineID.SlabID
                                        If Poly3D.AllData.PolygonArray(L).Buzai2 <> 0 Then
                                            If SetDataClass.SetSLABstaData(Poly3D.AllData.PolygonArray(L).FgoName) > 0 Then
                                                dsz = FileFormat.SlabLayoutSettings.HN1LNG
                                            End If
                                        End If


                                End Select


                                ReDim Preserve aB(UBound(aB) + 1)
                                aB(UBound(aB)) = New CoordTool.BoundingBox3D
                                For i0 As Integer = 1 To UBound(pn8)
                                    Call CoordTool.MinMax3D(pS(pn8(i0)), dsz, aB(UBound(aB)))
                                Next

                                ReDim Preserve aP(UBound(aP) + 1)
                                aP(UBound(aP)) = New CoordTool.Plane3D(pS(pn8(1)), pS(pn8(2)), pS(pn8(3)))


                                ReDim Preserve aF(UBound(aF) + 1)
                                ' Slab faces get flag 3 for the first half and flag 1 for the
                                ' second, which ties them to edges 3 and 1. RkabID faces get flag
                                ' 0.
                                If Poly3D.AllData.PolygonArray(L).LineID = CadLineID.SlabID Then
                                    If i2 = 1 Then
                                        aF(UBound(aF)) = 3
                                    End If
                                    If i2 = 2 Then
                                        aF(UBound(aF)) = 1
                                    End If
                                Else
                                    aF(UBound(aF)) = 0
                                End If

                                ReDim Preserve aL(UBound(aL) + 1)
                                aL(UBound(aL)) = L

                                ReDim Preserve a2L(UBound(a2L) + 1)
                                a2L(UBound(a2L)) = Poly3D.AllData.PolygonArray(L).LineID

                                ReDim Preserve a35(UBound(a35) + 1)
                                ' Depth is the largest distance between paired points of the two
                                ' halves.
                                Dim H2 As Double = 0
                                For i5 As Integer = 1 To UBound(pn8)
                                    Dim H1 As Double = CoordTool.PointPointDist3D(pS(pn8(i5)), pS(pp8(i5)))
                                    If H2 < H1 Then H2 = H1
                                Next
                                a35(UBound(a35)) = H2

                                ReDim Preserve a25H(UBound(a25H) + 1)
                                a25H(UBound(a25H)) = 0


                            Next
                        Next
                    End If

                Case Else
                    Continue For

            End Select
        Next

        ' Connection records are collected from index 1 upward, and slot 0 stays empty.
        ReDim PTsx(0)
        ' For each edge, the probe segment runs from the midpoint pL to the point pR from
        ' FindEdgeIntersection, and every candidate face is tested against it.
        For i As Integer = 1 To nP
            Dim pL As New CoordTool.Point3D(pm1(i))
            Dim pR As New CoordTool.Point3D(pP(i))
            Dim PPD As Double = CoordTool.PointPointDist3D(pL, pR) / 2
            ' ToruMax tracks the nearest accepted hit over all faces (tornum). ToruMax1 holds the
            ' LineID 2402/2502 hit chosen for torn1, and ToruMax2 the nearest LineID 2702 hit
            ' (torn2). A polygon index of 0 means none was found.
            Dim ToruMax As Double = Double.MaxValue
            Dim tornum As Integer = 0

            Dim ToruMax1 As Double = Double.MaxValue
            Dim ToruMax2 As Double = Double.MaxValue
            Dim torn1 As Integer = 0
            Dim torn2 As Integer = 0
            For i2 As Integer = 1 To UBound(aP)

                ' pL and pR are reset for every face, because a 2402/2502 face with a nonzero met
                ' moves them.
                pL = New CoordTool.Point3D(pm1(i))
                pR = New CoordTool.Point3D(pP(i))
                Select Case a2L(i2)
                    Case 2402, 2502
                        Select Case a25H(i2)
                            Case 1
                                pL = New CoordTool.Point3D(p14(i))
                            Case 2
                                pL = New CoordTool.Point3D(p34(i))
                            Case 3
                                pL = New CoordTool.Point3D(p18(i))
                            Case 4
                                pL = New CoordTool.Point3D(p38(i))
                            Case 5
                                pL = New CoordTool.Point3D(p58(i))
                            Case 6
                                pL = New CoordTool.Point3D(p78(i))
                            Case 0

                        End Select

                        ' When a face's polygon touched at a quarter or eighth point, the probe
                        ' starts from that same fraction on this edge, and its far end is
                        ' recomputed with FindEdgeIntersection. A met of 0 keeps the midpoint
                        ' probe.
                        If a25H(i2) > 0 Then
                            pR = FindEdgeIntersection(i, pL, p)
                            PPD = CoordTool.PointPointDist3D(pL, pR) / 2
                        End If

                End Select


                ' Edge 1 accepts only faces with side flag 1, and edge 3 only faces with flag 3.
                ' Every other edge accepts faces with any flag, including 0.
                Select Case i
                    Case 1
                        If aF(i2) <> 1 Then Continue For
                    Case 3
                        If aF(i2) <> 3 Then Continue For
                End Select
                Dim sCross1 As New CoordTool.Point3D
                ' A return of -1 from CalcCrossLinePlane means there is no crossing point, so the
                ' face is skipped.
                If CoordTool.CalcCrossLinePlane(pL, pR, aP(i2), sCross1) = -1 Then
                    Continue For
                End If

                ' The crossing must also lie inside the face's bounding box, widened by 0.000001
                ' on each axis to absorb rounding.
                If aB(i2).Xmin - 0.000001 <= sCross1.x And sCross1.x <= aB(i2).Xmax + 0.000001 Then

                Else
                    Continue For
                End If
                If aB(i2).Ymin - 0.000001 <= sCross1.y And sCross1.y <= aB(i2).Ymax + 0.000001 Then

                Else
                    Continue For
                End If
                If aB(i2).Zmin - 0.000001 <= sCross1.z And sCross1.z <= aB(i2).Zmax + 0.000001 Then

                Else
                    Continue For
                End If

                ' TorSin is the distance from the probe start to the crossing, and TorCos the
                ' distance from the far end.
                Dim TorSin As Double = CoordTool.PointPointDist3D(pL, sCross1)
                Dim TorCos As Double = CoordTool.PointPointDist3D(pR, sCross1)

                ' The crossing must lie within Tolerance plus the face depth of the probe start. A
                ' crossing 300 from pL on a face of depth 210 passes only if Tolerance is at least
                ' 90.
                If TorSin <= Tolerance + a35(i2) + 0.000001 Then
                Else
                    Continue For
                End If

                ' Among accepted faces of every kind, the one whose crossing is closest to pR
                ' supplies tornum.
                If ToruMax > TorCos Then
                    ToruMax = TorCos
                    tornum = aL(i2)
                End If

                Select Case a2L(i2)
                    Case 2402, 2502
                        ' The first accepted 2402/2502 face is taken whatever its distance,
                        ' because ToruMax1 still holds Double.MaxValue. After that, a face
                        ' replaces it only when its crossing is farther from pR. With distances
                        ' 300, 120 and 450 in that order, torn1 ends as the polygon of the 450
                        ' face.
                        If Math.Abs(ToruMax1 - Double.MaxValue) < 0.00001 Then
                            If ToruMax1 > TorCos Then
                                ToruMax1 = TorCos
                                torn1 = aL(i2)
                            End If
                        Else
                            If ToruMax1 < TorCos Then
                                ToruMax1 = TorCos
                                torn1 = aL(i2)
                            End If
                        End If
                    ' Only LineID 2702 faces compete for torn2, which keeps the one closest to pR.
                    ' Faces from 2602 polygons take part only in tornum.
                    Case 2702
                        If ToruMax2 > TorCos Then
                            ToruMax2 = TorCos
                            torn2 = aL(i2)
                        End If
                End Select


            Next
            ' An edge with no accepted face adds nothing. Otherwise the nearest polygon is
            ' recorded, and torn1 and torn2 are added as further connections for the same edge
            ' when they exist and differ from it.
            If tornum > 0 Then
                ReDim Preserve PTsx(UBound(PTsx) + 1)
                PTsx(UBound(PTsx)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(i, tornum)

                If tornum <> torn1 Then
                    If torn1 > 0 Then
                        ReDim Preserve PTsx(UBound(PTsx) + 1)
                        PTsx(UBound(PTsx)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(i, torn1)
                    End If
                End If
                If tornum <> torn2 Then
                    If torn2 > 0 Then
                        ReDim Preserve PTsx(UBound(PTsx) + 1)
                        PTsx(UBound(PTsx)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(i, torn2)
                    End If
                End If
            End If
        Next


        ' Puts back the slab settings copied at the start, so the shared field matches what the
        ' caller had.
        If SLScurrent IsNot Nothing Then FileFormat.SlabLayoutSettings = SLScurrent.Clone()
        Return PTsx


    End Function

End Class
End Namespace
