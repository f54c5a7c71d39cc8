' Finds which neighbouring members touch each edge of a target polygon and returns one connection
' record per found neighbour, each pairing an edge number with that neighbour's polygon index. The
' target's last solid supplies the vertices, edge midpoints and a probe segment for each edge.
' Every other polygon on a compatible floor is turned into candidate face planes: beams give four
' side faces, columns and walls give bottom and top faces, and the other wall kind and slabs give
' faces from their halved point lists. Each face is kept with its bounding box, an axis tag, its
' owner, its LineID and a reach distance. Each edge's probe segment is then intersected with these
' planes, and the owner of the nearest accepted face is recorded, plus the nearest faces of two
' raw LineID groups. The shared slab settings are copied at the start and put back before
' returning.
Option Strict Off
Option Explicit On

Imports SCLib4

Namespace GarroLor
Partial Public Class CalcSub

    '指定ポリゴンの接続ポリゴン情報を取得
    Friend Shared Function FindConnectedPolygons2(ByVal PNo As Integer, _
                                             ByVal Polygon3DArray As FileFormat.Polygon3DArrayxStructure, _
                                             Optional ByVal Mode As Integer = 0) _
                                             As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()

        ' Result list, 1-based like the other arrays here; index 0 is a placeholder and real
        ' entries start at 1.
        Dim Polygon3DConnect(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect

        Dim PNum As Integer
        Dim PlotPolygonArray() As CoordTool.Point3D
        Dim PlotPolygon3DArray() As CoordTool.Point3D
        Dim PlotPolygonNull() As CoordTool.Point3D
        Dim PlotNormalV As New CoordTool.Vector3D
        Dim PlotPoint_A, PlotPoint_B As CoordTool.Point3D
        Dim Degree As Double
        ' Snapshot of the shared slab settings, written back just before returning, so whatever
        ' the slab lookups below leave in FileFormat.SlabLayoutSettings does not outlast this
        ' call; if the field was Nothing on entry, it is left as the calls leave it.
        Dim bbSLS As FileFormat.SSSSTAxStructure = Nothing
        If FileFormat.SlabLayoutSettings IsNot Nothing Then
            bbSLS = FileFormat.SlabLayoutSettings.Clone
        End If

        ' Only the solid at index SolidNum of the target is used, and PNum is both its vertex
        ' count and its edge count; all three arrays are sized PNum and used from 1, so slot 0
        ' stays empty.
        PNum = Polygon3DArray.Solids(Polygon3DArray.SolidNum).PointNum
        ReDim PlotPolygonArray(PNum)
        ReDim PlotPolygon3DArray(PNum)
        ReDim PlotPolygonNull(PNum)

        '対象ポリゴンの情報を設定
        For i As Integer = 1 To PNum
            PlotPolygonArray(i) = New CoordTool.Point3D(Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(i).x, _
                                                        Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(i).y, _
                                                        Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(i).z)
        Next i
        Dim S1 As New CoordTool.Point3D
        Dim S2 As New CoordTool.Point3D
        CoordTool.KeiVec(PlotPolygonArray(2), PlotPolygonArray(1), S1)
        CoordTool.KeiVec(PlotPolygonArray(2), PlotPolygonArray(UBound(PlotPolygonArray)), S2)
        CoordTool.KeiGaiseki(New CoordTool.Vector3D(S1.x, S1.y, S1.z), New CoordTool.Vector3D(S2.x, S2.y, S2.z), PlotNormalV)
        For i As Integer = 1 To PNum
            Dim j As Integer = i
            Dim j1 As Integer = j + 1
            If j1 > PNum Then j1 = 1
            ' Edge i runs from vertex i to vertex i+1 and the last edge wraps to vertex 1; with
            ' PNum = 4, edge 4 is the midpoint of vertices 4 and 1.
            PlotPolygon3DArray(i) = New CoordTool.Point3D((PlotPolygonArray(j).x + PlotPolygonArray(j1).x) / 2, _
                                                          (PlotPolygonArray(j).y + PlotPolygonArray(j1).y) / 2, _
                                                          (PlotPolygonArray(j).z + PlotPolygonArray(j1).z) / 2)
            ' The returned point is the far end of edge i's probe segment, which runs from this
            ' midpoint; the matching loop at the end intersects that segment with the candidate
            ' planes.
            PlotPolygonNull(i) = FindEdgeIntersection(i, PlotPolygon3DArray(i), PlotPolygonArray)
        Next i
        PlotPoint_A = New CoordTool.Point3D(Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(1).x, Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(1).y, Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(1).z)
        PlotPoint_B = New CoordTool.Point3D(Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(2).x, Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(2).y, Polygon3DArray.Solids(Polygon3DArray.SolidNum).Points(2).z)
        ' Plan angle of edge 1 (vertex 1 to vertex 2), using x and y only; it is used only to turn
        ' the beam cylinder boxes below.
        Degree = CoordTool.PointPointDegree360(PlotPoint_A.x, PlotPoint_A.y, PlotPoint_B.x, PlotPoint_B.y)

        'PolygonAの梁軸材料
        For i As Integer = 1 To UBound(Poly3D.CalcData.XWhai)
            ' The first XWhai group whose GroupId equals the target's HaiRec sets the shared
            ' CrossWallHatch, and later matches are ignored; with no match the field keeps its
            ' earlier value. The scan starts at 1, like the other 1-based arrays.
            If Poly3D.CalcData.XWhai(i).GroupId = Polygon3DArray.HaiRec Then
                FileFormat.CrossWallHatch = SetDataClass.SetXWWhai(Poly3D.CalcData.XWhai(i))
                Exit For
            End If
        Next i
        ' Six parallel candidate arrays, one entry per face: box, plane, axis tag, owner polygon,
        ' owner LineID and reach. Each face grows all six by one, so a given index means the same
        ' face in each; slot 0 of each is a placeholder.
        Dim GPlane3DArray(0) As CoordTool.Plane3D
        Dim GAxType(0) As Integer
        Dim GBoundBox3DArray(0) As CoordTool.BoundingBox3D
        Dim GpolyNo(0) As Integer
        Dim GpCNo(0) As Integer
        Dim GHani(0) As Double
        ' Every polygon except PNo is considered; a LineID not listed in the cases below adds no
        ' faces.
        For i As Integer = 1 To Poly3D.PolygonCount
            If i = PNo Then
                Continue For
            End If
            Select Case Poly3D.AllData.PolygonArray(i).LineID
                Case CadLineID.RhasID
                    Dim Kai As Boolean = True
                    '階
                    If Poly3D.AllData.PolygonArray(i).FloorTo < Polygon3DArray.FloorFrom Or Polygon3DArray.FloorTo < Poly3D.AllData.PolygonArray(i).FloorFrom Then
                        Kai = False
                    End If
                    If Kai = False Then Continue For
                    For j As Integer = 1 To Poly3D.AllData.PolygonArray(i).SolidNum
                        ' Solids flagged PointNot are left out of every test below.
                        If Poly3D.AllData.PolygonArray(i).Solids(j).PointNot = True Then
                            Continue For
                        End If
                        ' Kai now flags closeness of this solid rather than the floor test.
                        Kai = False
                        ' The solid's box is grown by Tolerance on each side while its points are
                        ' added.
                        Dim BBox3D As New CoordTool.BoundingBox3D
                        For n As Integer = 1 To Poly3D.AllData.PolygonArray(i).Solids(j).PointNum
                            CoordTool.MinMax3D(New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).z), Tolerance, BBox3D)
                        Next n
                        ' The solid is near the target when its grown box holds any target vertex
                        ' or any edge midpoint; the first hit ends the scan.
                        For n As Integer = 1 To PNum
                            If (BBox3D.Xmin <= PlotPolygonArray(n).x And PlotPolygonArray(n).x <= BBox3D.Xmax) AndAlso
                               (BBox3D.Ymin <= PlotPolygonArray(n).y And PlotPolygonArray(n).y <= BBox3D.Ymax) AndAlso
                               (BBox3D.Zmin <= PlotPolygonArray(n).z And PlotPolygonArray(n).z <= BBox3D.Zmax) Then
                                Kai = True
                                Exit For
                            End If
                            If Kai = False AndAlso _
                                (BBox3D.Xmin <= PlotPolygon3DArray(n).x And PlotPolygon3DArray(n).x <= BBox3D.Xmax) AndAlso _
                                (BBox3D.Ymin <= PlotPolygon3DArray(n).y And PlotPolygon3DArray(n).y <= BBox3D.Ymax) AndAlso _
                                (BBox3D.Zmin <= PlotPolygon3DArray(n).z And PlotPolygon3DArray(n).z <= BBox3D.Zmax) Then
                                Kai = True
                                Exit For
                            End If
                        Next n
                        ' A solid that is not near the target is skipped; this member's later
                        ' solids are still scanned.
                        If Kai = False Then
                            Continue For
                        End If
                        Dim G3DPoint(8) As CoordTool.Point3D

                        ' PointNum = -1 marks a cylinder: points 1 and 2 are the two axis ends and
                        ' PointFlag holds the radius.
                        If Poly3D.AllData.PolygonArray(i).Solids(j).PointNum = -1 Then
                            '円柱の場合
                            Dim Hankei As Double
                            Dim CP1 As CoordTool.Point3D
                            Dim CP2 As CoordTool.Point3D

                            Hankei = Poly3D.AllData.PolygonArray(i).Solids(j).PointFlag
                            CP1 = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(1).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(1).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(1).z)
                            CP2 = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(2).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(2).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(2).z)
                            ' Each axis end gets a square of side 2×Hankei in x and y at that
                            ' end's own z. Corners 1–4 go around CP1 and 5–8 around CP2 in the
                            ' same order, so corner n faces corner n+4.
                            G3DPoint(1) = New CoordTool.Point3D(CP1.x - Hankei, CP1.y - Hankei, CP1.z)
                            G3DPoint(2) = New CoordTool.Point3D(CP1.x + Hankei, CP1.y - Hankei, CP1.z)
                            G3DPoint(3) = New CoordTool.Point3D(CP1.x + Hankei, CP1.y + Hankei, CP1.z)
                            G3DPoint(4) = New CoordTool.Point3D(CP1.x - Hankei, CP1.y + Hankei, CP1.z)
                            G3DPoint(5) = New CoordTool.Point3D(CP2.x - Hankei, CP2.y - Hankei, CP2.z)
                            G3DPoint(6) = New CoordTool.Point3D(CP2.x + Hankei, CP2.y - Hankei, CP2.z)
                            G3DPoint(7) = New CoordTool.Point3D(CP2.x + Hankei, CP2.y + Hankei, CP2.z)
                            G3DPoint(8) = New CoordTool.Point3D(CP2.x - Hankei, CP2.y + Hankei, CP2.z)

                            ' Each corner is passed to CoordTool.AxisRotate with the CP1–CP2 axis
                            ' and the edge-1 angle Degree.
                            For n As Integer = 1 To 8
                                Dim G3DStart = New CoordTool.Point3D(G3DPoint(n))
                                CoordTool.AxisRotate(G3DPoint(n), CP1, CP2, Degree, G3DStart)
                            Next n
                        Else

                            ' Other beam solids read points 1–8 directly. They are taken as two
                            ' end loops, 1–4 and 5–8, with point n joined to point n+4, which is
                            ' the layout the face table below relies on.
                            For n As Integer = 1 To 8
                                G3DPoint(n) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).z)
                            Next n
                        End If
                        Dim GFace1, GFace2, GFace3, GFace4 As Integer
                        Dim GBack1, GBack2, GBack3, GBack4 As Integer

                        ' The four side faces are 1-2-6-5, 2-3-7-6, 3-4-8-7 and 4-1-5-8, each
                        ' paired with its opposite face corner by corner. For a cylinder of radius
                        ' 150, face 1 lies at y−150 and its back face at y+150 before turning, so
                        ' the reach is 300.
                        For n As Integer = 1 To 4
                            Select Case n
                                Case 1
                                    GFace1 = 1
                                    GFace2 = 2
                                    GFace3 = 6
                                    GFace4 = 5

                                    GBack1 = 4
                                    GBack2 = 3
                                    GBack3 = 7
                                    GBack4 = 8
                                Case 2
                                    GFace1 = 2
                                    GFace2 = 3
                                    GFace3 = 7
                                    GFace4 = 6

                                    GBack1 = 1
                                    GBack2 = 4
                                    GBack3 = 8
                                    GBack4 = 5
                                Case 3
                                    GFace1 = 3
                                    GFace2 = 4
                                    GFace3 = 8
                                    GFace4 = 7

                                    GBack1 = 2
                                    GBack2 = 1
                                    GBack3 = 5
                                    GBack4 = 6
                                Case 4
                                    GFace1 = 4
                                    GFace2 = 1
                                    GFace3 = 5
                                    GFace4 = 8

                                    GBack1 = 3
                                    GBack2 = 2
                                    GBack3 = 6
                                    GBack4 = 7
                            End Select
                            ReDim Preserve GBoundBox3DArray(UBound(GBoundBox3DArray) + 1)
                            GBoundBox3DArray(UBound(GBoundBox3DArray)) = New CoordTool.BoundingBox3D
                            ' Face box built from its four corners with no widening; the final
                            ' match widens it only by 1e-6.
                            CoordTool.MinMax3D(G3DPoint(GFace1), 0, GBoundBox3DArray(UBound(GBoundBox3DArray)))
                            CoordTool.MinMax3D(G3DPoint(GFace2), 0, GBoundBox3DArray(UBound(GBoundBox3DArray)))
                            CoordTool.MinMax3D(G3DPoint(GFace3), 0, GBoundBox3DArray(UBound(GBoundBox3DArray)))
                            CoordTool.MinMax3D(G3DPoint(GFace4), 0, GBoundBox3DArray(UBound(GBoundBox3DArray)))

                            ReDim Preserve GPlane3DArray(UBound(GPlane3DArray) + 1)
                            ' The plane passes through the face's first three corners; the fourth
                            ' corner is assumed to lie in that plane.
                            GPlane3DArray(UBound(GPlane3DArray)) = New CoordTool.Plane3D(G3DPoint(GFace1), G3DPoint(GFace2), G3DPoint(GFace3))
                            ReDim Preserve GAxType(UBound(GAxType) + 1)
                            ' Tag 0 means edges 1 and 3 never match this face; other edges accept
                            ' it.
                            GAxType(UBound(GAxType)) = 0
                            ReDim Preserve GpolyNo(UBound(GpolyNo) + 1)
                            GpolyNo(UBound(GpolyNo)) = i
                            ReDim Preserve GpCNo(UBound(GpCNo) + 1)
                            GpCNo(UBound(GpCNo)) = Poly3D.AllData.PolygonArray(i).LineID

                            ReDim Preserve GHani(UBound(GHani) + 1)
                            Dim Haba, Haba1 As Double
                            Haba = 0
                            Haba1 = 0
                            ' Reach is the largest of the four corner-to-opposite-corner
                            ' distances, so a tapered member uses its thickest side.
                            Haba1 = CoordTool.PointPointDist3D(G3DPoint(GFace1), G3DPoint(GBack1))
                            If Haba < Haba1 Then Haba = Haba1
                            Haba1 = CoordTool.PointPointDist3D(G3DPoint(GFace2), G3DPoint(GBack2))
                            If Haba < Haba1 Then Haba = Haba1
                            Haba1 = CoordTool.PointPointDist3D(G3DPoint(GFace3), G3DPoint(GBack3))
                            If Haba < Haba1 Then Haba = Haba1
                            Haba1 = CoordTool.PointPointDist3D(G3DPoint(GFace4), G3DPoint(GBack4))
                            If Haba < Haba1 Then Haba = Haba1
                            GHani(UBound(GHani)) = Haba
                        Next n
                    Next j
                Case CadLineID.RharID, CadLineID.RkobID
                    '柱・壁
                    Dim Kai1 As Boolean = False
                    Dim Kai2 As Boolean = False
                    '階
                    If Poly3D.AllData.PolygonArray(i).FloorFrom <= Polygon3DArray.FloorFrom And Polygon3DArray.FloorFrom <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                        Kai1 = True
                    End If
                    If Poly3D.AllData.PolygonArray(i).FloorFrom <= Polygon3DArray.FloorTo And Polygon3DArray.FloorTo <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                        Kai2 = True
                    End If
                    If Kai1 = False AndAlso Kai2 = False Then Continue For
                    Dim SPoint, EPoint As CoordTool.Point3D
                    Dim Degree1 As Double

                    SPoint = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).SinSx, Poly3D.AllData.PolygonArray(i).SinSy, Poly3D.AllData.PolygonArray(i).SinSz)
                    EPoint = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).SinEx, Poly3D.AllData.PolygonArray(i).SinEy, Poly3D.AllData.PolygonArray(i).SinEz)
                    ' Members whose plan line crosses edge 1 at between 45° and 135° are skipped.
                    ' A line at 30° or at 150° to edge 1 is kept, and one at 90° is dropped.
                    Degree1 = Math.Abs(CoordTool.LineLineDegree(PlotPoint_A.x, PlotPoint_A.y, PlotPoint_B.x, PlotPoint_B.y, SPoint.x, SPoint.y, EPoint.x, EPoint.y))
                    If 45 < Degree1 AndAlso Degree1 < 135 Then Continue For

                    Dim Haba4 As Double
                    Dim x1, y1, z1 As Double
                    Haba4 = 0
                    x1 = 0
                    y1 = 0
                    z1 = 0


                    ' Haba4 is added to this member's reach. Looking up the hatch also overwrites
                    ' the shared GirderGroupHatch or KobanHatch field. Any HaiFile other than the
                    ' two names leaves z1 at 0, so Haba4 is 0.
                    Select Case Poly3D.AllData.PolygonArray(i).HaiFile
                        Case "GGGHAI"
                            FileFormat.GirderGroupHatch = GetGGGHaiByGid(Poly3D.AllData.PolygonArray(i).HaiRec)
                            x1 = 0
                            y1 = 0
                            z1 = (FileFormat.GirderGroupHatch.OffsetRC.SZ + FileFormat.GirderGroupHatch.OffsetRC.EZ) / 2
                        Case "KOBAHAI"
                            FileFormat.KobanHatch = GetKOBAhaiByGid(Poly3D.AllData.PolygonArray(i).HaiRec)
                            x1 = 0
                            y1 = 0
                            z1 = (FileFormat.KobanHatch.OffsetRC.SZ + FileFormat.KobanHatch.OffsetRC.EZ) / 2
                    End Select

                    ' With x1 and y1 at 0 this is |z1|; offsets SZ = 100 and EZ = −300 give z1 =
                    ' −100 and Haba4 = 100.
                    Haba4 = CoordTool.PointPointDist3D(0, 0, 0, x1, y1, z1)

                    For j As Integer = 1 To Poly3D.AllData.PolygonArray(i).SolidNum
                        If Poly3D.AllData.PolygonArray(i).Solids(j).PointNot = True Then
                            Continue For
                        End If
                        Dim Kai As Boolean = False
                        Dim BBox3D As New CoordTool.BoundingBox3D
                        For n As Integer = 1 To Poly3D.AllData.PolygonArray(i).Solids(j).PointNum
                            ' Columns and walls get twice the beam margin, 2×Tolerance, when the
                            ' nearness box is built.
                            CoordTool.MinMax3D(New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).z), Tolerance * 2, BBox3D)
                        Next n
                        For n As Integer = 1 To PNum
                            If (BBox3D.Xmin <= PlotPolygonArray(n).x And PlotPolygonArray(n).x <= BBox3D.Xmax) AndAlso
                               (BBox3D.Ymin <= PlotPolygonArray(n).y And PlotPolygonArray(n).y <= BBox3D.Ymax) AndAlso
                               (BBox3D.Zmin <= PlotPolygonArray(n).z And PlotPolygonArray(n).z <= BBox3D.Zmax) Then
                                Kai = True
                                Exit For
                            End If
                            If (BBox3D.Xmin <= PlotPolygon3DArray(n).x And PlotPolygon3DArray(n).x <= BBox3D.Xmax) AndAlso
                                (BBox3D.Ymin <= PlotPolygon3DArray(n).y And PlotPolygon3DArray(n).y <= BBox3D.Ymax) AndAlso
                                (BBox3D.Zmin <= PlotPolygon3DArray(n).z And PlotPolygon3DArray(n).z <= BBox3D.Zmax) Then
                                Kai = True
                                Exit For
                            End If
                        Next n
                        If Kai = False Then
                            Continue For
                        End If
                        Dim G3DPoint() As CoordTool.Point3D
                        If Poly3D.AllData.PolygonArray(i).Solids(j).PointNum = -1 Then
                            '円柱の場合
                            Dim Hankei As Double
                            Dim CP1 As CoordTool.Point3D
                            Dim CP2 As CoordTool.Point3D

                            ReDim G3DPoint(8)

                            Hankei = Poly3D.AllData.PolygonArray(i).Solids(j).PointFlag
                            CP1 = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(1).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(1).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(1).z)
                            CP2 = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(2).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(2).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(2).z)
                            ' SetCylinderBox fills corners 1–8 of the cylinder, which the 1-2-6-5
                            ' / 4-3-7-8 tables below then index.
                            SetCylinderBox(CP1, CP2, Hankei, G3DPoint)
                        Else
                            ' Other solids copy every point, though only points 1–8 are read by
                            ' the face tables.
                            ReDim G3DPoint(Poly3D.AllData.PolygonArray(i).Solids(j).PointNum)
                            For n As Integer = 1 To Poly3D.AllData.PolygonArray(i).Solids(j).PointNum
                                G3DPoint(n) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).z)
                            Next n
                        End If
                        ' Pass k = 1 adds the face 1-2-6-5, with 4-3-7-8 as its back face, and
                        ' needs Kai2. Pass k = 2 swaps the two faces and needs Kai1. So a member
                        ' spanning only the target's lowest floor gives just the k = 2 face.
                        For k As Integer = 1 To 2
                            Dim GTable1(), GTable2() As Integer

                            If k = 1 And Kai2 = False Then Continue For
                            If k = 2 And Kai1 = False Then Continue For

                            ReDim GTable1(4)
                            ReDim GTable2(4)
                            If k = 1 Then
                                '下部
                                GTable1(1) = 1
                                GTable1(2) = 2
                                GTable1(3) = 6
                                GTable1(4) = 5

                                GTable2(1) = 4
                                GTable2(2) = 3
                                GTable2(3) = 7
                                GTable2(4) = 8
                            Else
                                '上部
                                GTable1(1) = 4
                                GTable1(2) = 3
                                GTable1(3) = 7
                                GTable1(4) = 8

                                GTable2(1) = 1
                                GTable2(2) = 2
                                GTable2(3) = 6
                                GTable2(4) = 5
                            End If
                            ReDim Preserve GBoundBox3DArray(UBound(GBoundBox3DArray) + 1)
                            GBoundBox3DArray(UBound(GBoundBox3DArray)) = New CoordTool.BoundingBox3D
                            For n As Integer = 1 To UBound(GTable1)
                                CoordTool.MinMax3D(G3DPoint(GTable1(n)), 0, GBoundBox3DArray(UBound(GBoundBox3DArray)))
                            Next n
                            ReDim Preserve GPlane3DArray(UBound(GPlane3DArray) + 1)
                            GPlane3DArray(UBound(GPlane3DArray)) = New CoordTool.Plane3D(G3DPoint(GTable1(1)), G3DPoint(GTable1(2)), G3DPoint(GTable1(3)))
                            ReDim Preserve GAxType(UBound(GAxType) + 1)
                            ' Tag 3 goes to the k = 1 face and tag 1 to the k = 2 face. In the
                            ' final loop only edge 3 accepts tag 3 and only edge 1 accepts tag 1.
                            If k = 1 Then
                                GAxType(UBound(GAxType)) = 3
                            End If
                            If k = 2 Then
                                GAxType(UBound(GAxType)) = 1
                            End If
                            ReDim Preserve GpolyNo(UBound(GpolyNo) + 1)
                            GpolyNo(UBound(GpolyNo)) = i
                            ReDim Preserve GpCNo(UBound(GpCNo) + 1)
                            GpCNo(UBound(GpCNo)) = Poly3D.AllData.PolygonArray(i).LineID

                            ReDim Preserve GHani(UBound(GHani) + 1)
                            Dim Haba, Haba1 As Double
                            Haba = 0
                            Haba1 = 0
                            Haba1 = CoordTool.PointPointDist3D(G3DPoint(GTable1(1)), G3DPoint(GTable2(1)))
                            If Haba < Haba1 Then Haba = Haba1
                            Haba1 = CoordTool.PointPointDist3D(G3DPoint(GTable1(2)), G3DPoint(GTable2(2)))
                            If Haba < Haba1 Then Haba = Haba1
                            Haba1 = CoordTool.PointPointDist3D(G3DPoint(GTable1(3)), G3DPoint(GTable2(3)))
                            If Haba < Haba1 Then Haba = Haba1
                            Haba1 = CoordTool.PointPointDist3D(G3DPoint(GTable1(4)), G3DPoint(GTable2(4)))
                            If Haba < Haba1 Then Haba = Haba1
                            ' Reach of a column or wall face is its thickness plus the hatch
                            ' offset Haba4 worked out above.
                            GHani(UBound(GHani)) = Haba + Haba4
                        Next k
                    Next j

                Case CadLineID.RkabID, CadLineID.SlabID
                    Dim KaiJOG1, KaiJOG2 As Boolean
                    KaiJOG1 = False
                    KaiJOG2 = False
                    '階
                    Select Case Poly3D.AllData.PolygonArray(i).LineID
                        Case CadLineID.RkabID
                            ' This wall kind uses the same floor containment as columns, with
                            ' KaiJOG1 for the target's lowest floor and KaiJOG2 for its highest.
                            If Poly3D.AllData.PolygonArray(i).FloorFrom <= Polygon3DArray.FloorFrom And Polygon3DArray.FloorFrom <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                                KaiJOG1 = True
                            End If
                            If Poly3D.AllData.PolygonArray(i).FloorFrom <= Polygon3DArray.FloorTo And Polygon3DArray.FloorTo <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                                KaiJOG2 = True
                            End If
                        Case CadLineID.SlabID
                            ' Slabs need an exact match: the slab's FloorFrom must equal the
                            ' target's FloorFrom (KaiJOG1) or the target's FloorTo (KaiJOG2).
                            If Poly3D.AllData.PolygonArray(i).FloorFrom = Polygon3DArray.FloorFrom Then
                                KaiJOG1 = True
                            End If
                            If Poly3D.AllData.PolygonArray(i).FloorFrom = Polygon3DArray.FloorTo Then
                                KaiJOG2 = True
                            End If
                    End Select

                    If KaiJOG1 = True OrElse KaiJOG2 = True Then
                        If Poly3D.AllData.PolygonArray(i).LineID = CadLineID.SlabID Then
                            ' A slab that SolidsIntersect reports as not meeting the target is
                            ' dropped whole; Exit Select jumps to the next polygon.
                            If SolidsIntersect(Polygon3DArray, Poly3D.AllData.PolygonArray(i)) = False Then
                                Exit Select
                            End If
                        End If
                        For j As Integer = 1 To Poly3D.AllData.PolygonArray(i).SolidNum
                            If Poly3D.AllData.PolygonArray(i).Solids(j).PointNot = False Then
                                If Poly3D.AllData.PolygonArray(i).LineID = CadLineID.SlabID Then
                                    ' For a slab with non-zero Buzai2, only solid 1 can add faces;
                                    ' reaching solid 2 ends the scan even when solid 1 was flagged
                                    ' PointNot.
                                    If Poly3D.AllData.PolygonArray(i).Buzai2 <> 0 And j > 1 Then
                                        Exit For
                                    End If
                                End If
                                Dim Kai As Boolean = False
                                Dim BBox3D As New CoordTool.BoundingBox3D
                                For n As Integer = 1 To Poly3D.AllData.PolygonArray(i).Solids(j).PointNum
                                    CoordTool.MinMax3D(New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).z), Tolerance, BBox3D)
                                Next n
                                For n As Integer = 1 To PNum
                                    If (BBox3D.Xmin <= PlotPolygonArray(n).x And PlotPolygonArray(n).x <= BBox3D.Xmax) AndAlso
                                       (BBox3D.Ymin <= PlotPolygonArray(n).y And PlotPolygonArray(n).y <= BBox3D.Ymax) AndAlso
                                       (BBox3D.Zmin <= PlotPolygonArray(n).z And PlotPolygonArray(n).z <= BBox3D.Zmax) Then
                                        Kai = True
                                        Exit For
                                    End If
                                    If (BBox3D.Xmin <= PlotPolygon3DArray(n).x And PlotPolygon3DArray(n).x <= BBox3D.Xmax) AndAlso _
                                        (BBox3D.Ymin <= PlotPolygon3DArray(n).y And PlotPolygon3DArray(n).y <= BBox3D.Ymax) AndAlso _
                                        (BBox3D.Zmin <= PlotPolygon3DArray(n).z And PlotPolygon3DArray(n).z <= BBox3D.Zmax) Then
                                        Kai = True
                                        Exit For
                                    End If
                                Next n
                                If Kai = False Then
                                    Continue For
                                End If
                                Dim G3DPoint() As CoordTool.Point3D
                                ReDim G3DPoint(Poly3D.AllData.PolygonArray(i).Solids(j).PointNum)
                                For n As Integer = 1 To Poly3D.AllData.PolygonArray(i).Solids(j).PointNum
                                    G3DPoint(n) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).x, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).y, Poly3D.AllData.PolygonArray(i).Solids(j).Points(n).z)
                                Next n
                                ' Slabs take face k = 1 only with KaiJOG2 and face k = 2 only with
                                ' KaiJOG1. This wall kind takes both faces whenever either flag
                                ' passed.
                                For k As Integer = 1 To 2
                                    If Poly3D.AllData.PolygonArray(i).LineID = CadLineID.SlabID Then
                                        If k = 1 And KaiJOG2 = False Then Continue For
                                        If k = 2 And KaiJOG1 = False Then Continue For
                                    End If
                                    Dim CNum As Integer
                                    Dim GTable1(), GTable2() As Integer

                                    ' The point list is split into halves that face each other,
                                    ' with point n paired to point n+CNum. With PointNum = 8, pass
                                    ' 1 uses face 1-2-3-4 against 5-6-7-8; with 9 points, CNum is
                                    ' 4 and point 9 is ignored.
                                    CNum = Poly3D.AllData.PolygonArray(i).Solids(j).PointNum \ 2
                                    ReDim GTable1(CNum)
                                    ReDim GTable2(CNum)
                                    If k = 1 Then
                                        For n As Integer = 1 To CNum
                                            GTable1(n) = n
                                            GTable2(n) = n + CNum
                                        Next n
                                    Else
                                        For n As Integer = 1 To CNum
                                            GTable1(n) = n + CNum
                                            GTable2(n) = n
                                        Next n
                                    End If
                                    Dim Haba As Double
                                    Haba = 0
                                    ' Haba widens this face's box: by Tolerance for walls, and by
                                    ' the slab layout's HN1LNG for a slab with non-zero Buzai2
                                    ' whose FgoName lookup returns more than 0. Otherwise it is 0.
                                    Select Case Poly3D.AllData.PolygonArray(i).LineID
                                        Case CadLineID.RkabID
                                            Haba = Tolerance
                                        Case CadLineID.SlabID
                                            If Poly3D.AllData.PolygonArray(i).Buzai2 <> 0 Then
                                                ' The width is read from the shared
                                                ' SlabLayoutSettings right after this lookup
                                                ' returns, which is why the field is restored at the
                                                ' end.
                                                If SetDataClass.SetSLABstaData(Poly3D.AllData.PolygonArray(i).FgoName) > 0 Then
                                                    Haba = FileFormat.SlabLayoutSettings.HN1LNG
                                                End If
                                            End If
                                    End Select
                                    ReDim Preserve GBoundBox3DArray(UBound(GBoundBox3DArray) + 1)
                                    GBoundBox3DArray(UBound(GBoundBox3DArray)) = New CoordTool.BoundingBox3D
                                    For n As Integer = 1 To UBound(GTable1)
                                        CoordTool.MinMax3D(G3DPoint(GTable1(n)), Haba, GBoundBox3DArray(UBound(GBoundBox3DArray)))
                                    Next n
                                    ReDim Preserve GPlane3DArray(UBound(GPlane3DArray) + 1)
                                    ' The plane uses the first three face points, so these solids
                                    ' need PointNum of at least 6 (CNum ≥ 3).
                                    GPlane3DArray(UBound(GPlane3DArray)) = New CoordTool.Plane3D(G3DPoint(GTable1(1)), G3DPoint(GTable1(2)), G3DPoint(GTable1(3)))
                                    ReDim Preserve GAxType(UBound(GAxType) + 1)
                                    ' Slab faces get tag 3 (k = 1) or 1 (k = 2) like columns; wall
                                    ' faces get 0 and so are offered only to edges other than 1
                                    ' and 3.
                                    If Poly3D.AllData.PolygonArray(i).LineID = CadLineID.SlabID Then
                                        If k = 1 Then
                                            GAxType(UBound(GAxType)) = 3
                                        End If
                                        If k = 2 Then
                                            GAxType(UBound(GAxType)) = 1
                                        End If
                                    Else
                                        GAxType(UBound(GAxType)) = 0
                                    End If
                                    ReDim Preserve GpolyNo(UBound(GpolyNo) + 1)
                                    GpolyNo(UBound(GpolyNo)) = i
                                    ReDim Preserve GpCNo(UBound(GpCNo) + 1)
                                    GpCNo(UBound(GpCNo)) = Poly3D.AllData.PolygonArray(i).LineID

                                    ReDim Preserve GHani(UBound(GHani) + 1)
                                    Dim HabaMax As Double
                                    HabaMax = 0
                                    ' Reach is the largest distance between paired points of the
                                    ' two halves.
                                    For n As Integer = 1 To UBound(GTable1)
                                        Dim Haba1 As Double = CoordTool.PointPointDist3D(G3DPoint(GTable1(n)), G3DPoint(GTable2(n)))
                                        If HabaMax < Haba1 Then
                                            HabaMax = Haba1
                                        End If
                                    Next n
                                    GHani(UBound(GHani)) = HabaMax
                                Next k
                            End If
                        Next j
                    End If
            End Select
        Next i

        ' Dropping any earlier contents leaves only the placeholder slot 0.
        ReDim Polygon3DConnect(0)

        ' For each edge, three winners are tracked: the nearest accepted face of any kind, the
        ' nearest one from a LineID 2402 or 2502 owner, and the nearest one from a LineID 2702
        ' owner. Nearness is measured from the probe end P2.
        For i As Integer = 1 To PNum
            Dim P1 As New CoordTool.Point3D(PlotPolygon3DArray(i))
            Dim P2 As New CoordTool.Point3D(PlotPolygonNull(i))
            Dim PHani As Double = Double.MaxValue
            Dim PPlanePoint As Integer = 0
            Dim PCrossHani As Double = Double.MaxValue
            Dim PCrossPoint As Double = Double.MaxValue
            Dim PCrossPlanePoint1 As Integer = 0
            Dim PCrossPlanePoint2 As Integer = 0

            For j As Integer = 1 To UBound(GPlane3DArray)
                ' Edge 1 accepts only tag-1 faces and edge 3 only tag-3 faces; every other edge
                ' accepts faces with any tag.
                Select Case i
                    Case 1
                        If GAxType(j) <> 1 Then
                            Continue For
                        End If
                    Case 3
                        If GAxType(j) <> 3 Then
                            Continue For
                        End If
                End Select
                Dim NullP As New CoordTool.Point3D
                Dim Degree1 As Integer
                ' -1 means the probe segment gives no crossing with this plane, so the face is
                ' passed over.
                Degree1 = CoordTool.CalcCrossLinePlane(P1, P2, GPlane3DArray(j), NullP)
                If Degree1 = -1 Then Continue For
                ' The crossing point must fall inside the face's bounding box, widened by 1e-6 on
                ' each side to absorb rounding.
                If (GBoundBox3DArray(j).Xmin - 0.000001 <= NullP.x And NullP.x <= GBoundBox3DArray(j).Xmax + 0.000001) AndAlso _
                   (GBoundBox3DArray(j).Ymin - 0.000001 <= NullP.y And NullP.y <= GBoundBox3DArray(j).Ymax + 0.000001) AndAlso _
                   (GBoundBox3DArray(j).Zmin - 0.000001 <= NullP.z And NullP.z <= GBoundBox3DArray(j).Zmax + 0.000001) Then
                Else
                    Continue For
                End If
                Dim Haba2 As Double
                Haba2 = CoordTool.PointPointDist3D(P1, NullP)
                ' The crossing must lie within the face's reach of the edge midpoint. With
                ' Tolerance = 10 and GHani = 200, crossings up to 210.000001 from P1 are accepted.
                If Haba2 > Tolerance + GHani(j) + 0.000001 Then Continue For

                ' Accepted faces are ranked by distance from P2 to the crossing. The strict
                ' comparison keeps the first candidate found when two are equally near.
                Haba2 = CoordTool.PointPointDist3D(P2, NullP)
                If PHani > Haba2 Then
                    PHani = Haba2
                    PPlanePoint = GpolyNo(j)
                End If
                ' GpCNo holds the owner's LineID, and these raw values are compared as they stand;
                ' each group keeps its own nearest owner.
                Select Case GpCNo(j)
                    Case 2402, 2502
                        If PCrossHani > Haba2 Then
                            PCrossHani = Haba2
                            PCrossPlanePoint1 = GpolyNo(j)
                        End If
                    Case 2702
                        If PCrossPoint > Haba2 Then
                            PCrossPoint = Haba2
                            PCrossPlanePoint2 = GpolyNo(j)
                        End If
                End Select
            Next j
            ' An edge with no accepted face adds nothing. Otherwise it adds the nearest owner,
            ' then each group winner that is a different polygon, so one edge can add up to three
            ' records.
            If PPlanePoint > 0 Then
                ReDim Preserve Polygon3DConnect(UBound(Polygon3DConnect) + 1)
                Polygon3DConnect(UBound(Polygon3DConnect)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(i, PPlanePoint)
                If PPlanePoint <> PCrossPlanePoint1 AndAlso PCrossPlanePoint1 > 0 Then
                    ReDim Preserve Polygon3DConnect(UBound(Polygon3DConnect) + 1)
                    Polygon3DConnect(UBound(Polygon3DConnect)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(i, PCrossPlanePoint1)
                End If
                If PPlanePoint <> PCrossPlanePoint2 AndAlso PCrossPlanePoint2 > 0 Then
                    ReDim Preserve Polygon3DConnect(UBound(Polygon3DConnect) + 1)
                    Polygon3DConnect(UBound(Polygon3DConnect)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(i, PCrossPlanePoint2)
                End If
            End If
        Next i
        ' Restores the settings captured on entry, undoing any change made by the slab lookups.
        If bbSLS IsNot Nothing Then
            FileFormat.SlabLayoutSettings = bbSLS.Clone
        End If
        ' Entries run from index 1; when no edge found a neighbour, the array holds only the
        ' placeholder slot 0.
        Return Polygon3DConnect
    End Function

End Class
End Namespace
