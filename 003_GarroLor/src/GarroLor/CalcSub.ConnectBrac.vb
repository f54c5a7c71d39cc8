' Finds, for the element markSlab, the other elements in the shared Poly3D model that it meets at
' its start end (tied to its FloorFrom) and at its end end (tied to its FloorTo), and returns them
' as connection records. BuildPolygonConnections first gets markSlab's corner box through
' GetBraceBoxCoordinate and uses the slope angle of its centre line to pick ccCount, which fixes
' the result slots and plane pairs for the whole call. It then scans every other polygon in
' Poly3D.AllData. ShasID and SpstID candidates are tested by crossing markSlab's centre line with
' each side face of their box, while line IDs 3102 and 3202 are tested by crossing markSlab's box
' edges with planes of the candidate's box segments. For each end it keeps only the candidate
' whose crossing lies nearest the opposite end, and it returns a 1-based array whose slot 0 is
' Nothing.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports SCLib4
Imports SCLib4.SPException
Imports System.Math
Imports System.Data.SQLite

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    '''     ブレース・コンバージョンコラムとブレース及びコンバージョンコラムに対して上下階に関連付く配列要素を検出します.
    ''' </summary>
    ''' <param name="BaseNum">検出の基本となる配列要素番号を指定します.</param>
    ''' <param name="markSlab">検出の基本となる配列要素を指定します.</param>
    ''' <param name="brathai">[in] ブレース配列</param>
    ''' <param name="cccHai">[in] コンバージョンコラム配列</param>
    ''' <param name="pptHai">[in] 小梁配列</param>
    Friend Shared Function BuildPolygonConnections(ByVal BaseNum As Integer,
                                            ByVal markSlab As FileFormat.Polygon3DArrayxStructure,
                                            ByVal brathai As FileFormat.BRATHAIxStructure(),
                                            ByVal cccHai As FileFormat.CCCHAIxStructure(),
                                            ByVal pptHai As FileFormat.PPTHAIxStructure(),
                                            ByVal gggHai As FileFormat.GGGHAIxStructure(),
                                            ByVal kobtHai As FileFormat.KOBTHAIxStructure()) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()

        ' p1 to p8 and s1 to s4 are scratch values shared by both branches: in the ShasID/SpstID
        ' branch s1 to s4 receive a face plane and p1 to p3 the crossing point, while in the
        ' 3102/3202 branch p1 to p4 and p5 to p8 carry the plane chosen for the start-end and
        ' end-end tests.
        Dim p1 As Double
        Dim p2 As Double
        Dim p3 As Double
        Dim p4 As Double
        Dim p5 As Double
        Dim p6 As Double
        Dim p7 As Double
        Dim p8 As Double
        Dim s1 As Double
        Dim s2 As Double
        Dim s3 As Double
        Dim s4 As Double

        ' bx1..bz1 and bx2..bz2 are the start and end of markSlab's centre line; the
        ' bx1Array..bz1Array sets are filled by GetBraceBoxCoordinate and read later at indices 1
        ' to 8, with 1 to 4 used for the start end and 5 to 8 for the end end.
        Dim bx1, by1, bz1, bx2, by2, bz2 As Double
        Dim bx1Array(0) As Double
        Dim by1Array(0) As Double
        Dim bz1Array(0) As Double

        'ブレース及びコンバージョンコラムのブレース座標を求める
        Dim ccCount As Integer
        ' This must run before the scan, because the 3102/3202 branch reads bx1Array..bz1Array at
        ' indices 1 to 8 for its bounding-box and edge-crossing tests.
        GetBraceBoxCoordinate(brathai, markSlab, bx1Array, by1Array, bz1Array)

        bx1 = markSlab.SinSx
        by1 = markSlab.SinSy
        bz1 = markSlab.SinSz
        bx2 = markSlab.SinEx
        by2 = markSlab.SinEy
        bz2 = markSlab.SinEz

        ' ccCount decides which result slots and which plane pair are used: a slope angle below 20
        ' gives 1 (at most one connection per end, in the UpBrace slots), any other angle gives 2
        ' (up to two per end, in the UpCCC and DownCCC slots). For example, an angle of 15 gives 1
        ' and an angle of exactly 20 gives 2.
        If CoordTool.SlopeAngle(bx1, by1, bz1, bx2, by2, bz2) < 20 Then
            ccCount = 1
        Else
            ccCount = 2
        End If

        ' A member slot stays 0 when nothing is found; since scanned indices start at 1, the > 0
        ' tests at the end tell found from not found. Each length starts at Double.MaxValue so the
        ' first accepted crossing always fills the slot, and a later one replaces it only when
        ' strictly shorter, so on a tie the lower index is kept.
        Dim kai1UpBraceMember As Integer
        Dim kai1UpCCCMember As Integer
        Dim kai1DownCCCMember As Integer
        Dim kai2UpBraceMember As Integer
        Dim kai2UpCCCMember As Integer
        Dim kai2DownCCCMember As Integer
        Dim kai1UpBraceLength As Double = Double.MaxValue
        Dim kai1UpCCCLength As Double = Double.MaxValue
        Dim kai1DownCCCLength As Double = Double.MaxValue
        Dim kai2UpBraceLength As Double = Double.MaxValue
        Dim kai2UpCCCLength As Double = Double.MaxValue
        Dim kai2DownCCCLength As Double = Double.MaxValue

        ' Scans every polygon of the shared Poly3D model by 1-based index and skips BaseNum, so
        ' BaseNum has to be markSlab's own index for markSlab not to be tested against itself.
        For i1 As Integer = 1 To Poly3D.PolygonCount
            If i1 = BaseNum Then
                Continue For
            End If
            ' roofFlag asks for a connection at markSlab's start end and floorFlag for one at its
            ' end end; both are reset for each candidate.
            Dim roofFlag As Boolean = False
            Dim floorFlag As Boolean = False
            Select Case Poly3D.AllData.PolygonArray(i1).LineID
                Case CadLineID.ShasID, CadLineID.SpstID 'ブレース、コンバーコラム
                    ' Each flag needs one of markSlab's floors to fall inside the candidate's
                    ' inclusive FloorFrom..FloorTo range. For example, a candidate on floors 2 to
                    ' 4 sets roofFlag for a markSlab FloorFrom of 3 and floorFlag for a FloorTo of
                    ' 4, but neither for a markSlab on floors 5 to 6, which is then skipped.
                    If Poly3D.AllData.PolygonArray(i1).FloorFrom <= markSlab.FloorFrom And markSlab.FloorFrom <= Poly3D.AllData.PolygonArray(i1).FloorTo Then
                        roofFlag = True
                    End If
                    If Poly3D.AllData.PolygonArray(i1).FloorFrom <= markSlab.FloorTo And markSlab.FloorTo <= Poly3D.AllData.PolygonArray(i1).FloorTo Then
                        floorFlag = True
                    End If
                    If Not (roofFlag Or floorFlag) Then
                        Continue For
                    End If
                    Dim ix1 As Double = 0.0
                    Dim iy1 As Double = 0.0
                    Dim iz1 As Double = 0.0
                    Dim ix2 As Double = 0.0
                    Dim iy2 As Double = 0.0
                    Dim iz2 As Double = 0.0
                    Dim sx1(0) As Double
                    Dim sy1(0) As Double
                    Dim sz1(0) As Double
                    Dim Pminz As Double
                    Dim Pmaxz As Double
                    Dim Px As Double
                    Dim Py As Double
                    Dim Pz As Double
                    Dim mFlag As Boolean = False
                    Dim bFlag As Boolean = False

                    ' The candidate's own centre line is used in this branch only to tell whether
                    ' it is vertical in plan.
                    ix1 = Poly3D.AllData.PolygonArray(i1).SinSx
                    iy1 = Poly3D.AllData.PolygonArray(i1).SinSy
                    iz1 = Poly3D.AllData.PolygonArray(i1).SinSz
                    ix2 = Poly3D.AllData.PolygonArray(i1).SinEx
                    iy2 = Poly3D.AllData.PolygonArray(i1).SinEy
                    iz2 = Poly3D.AllData.PolygonArray(i1).SinEz

                    ' Fills sx1..sz1 with the candidate's box corners; the loops below read
                    ' indices 1 to 8, taking 1 to 4 as one ring and 5 to 8 as the other.
                    Select Case Poly3D.AllData.PolygonArray(i1).LineID
                        Case CadLineID.ShasID
                            GetShasiBoxCoordinate(cccHai, Poly3D.AllData.PolygonArray(i1), sx1, sy1, sz1, 0)
                        Case CadLineID.SpstID
                            GetShasiBoxCoordinate(pptHai, Poly3D.AllData.PolygonArray(i1), sx1, sy1, sz1)
                    End Select
                    Dim mPlaneApart As Double = 0.0
                    ' panelYouso is the corner count of one ring; BarArray and BarArray2 hold the
                    ' plan (x, y) section used for the point-in-region tests and start as ring
                    ' corners 1 to 4, which stay in use when the candidate is vertical in plan.
                    Dim panelYouso As Integer = 4
                    Dim BarArray(panelYouso) As Double
                    Dim BarArray2(panelYouso) As Double
                    ReDim BarArray(panelYouso)
                    ReDim BarArray2(panelYouso)
                    For corner As Integer = 1 To panelYouso
                        BarArray(corner) = sx1(corner)
                        BarArray2(corner) = sy1(corner)
                    Next
                    ' Pminz and Pmaxz span the z range of all eight corners, so a centre-line
                    ' crossing above or below the candidate's box is ignored.
                    Pminz = Double.MaxValue
                    Pmaxz = Double.MinValue
                    For corner As Integer = 1 To panelYouso * 2 'ブレース配列
                        If Pminz > sz1(corner) Then
                            Pminz = sz1(corner)
                        End If
                        If Pmaxz < sz1(corner) Then
                            Pmaxz = sz1(corner)
                        End If
                    Next
                    ' Each side face is the plane through corner, the next corner round the
                    ' ring, and the next corner on the other ring. For example, corner = 4 gives
                    ' corners 4, 1 and 5, because ibu wraps from 5 to 1 and iU wraps from 9 to 5.
                    For corner As Integer = 1 To panelYouso
                        Dim iby As Integer = corner
                        Dim ibu As Integer = corner + 1
                        If ibu > panelYouso Then
                            ibu = 1
                        End If
                        Dim iU As Integer = panelYouso + corner + 1
                        If iU > panelYouso * 2 Then
                            iU = panelYouso + 1
                        End If
                        Dim iD As Integer = panelYouso + corner
                        ' s1 to s4 receive the plane of this side face.
                        CoordTool.CalcMartinNewell(sx1(iby), sy1(iby), sz1(iby), sx1(ibu), sy1(ibu), sz1(ibu),
                                    sx1(iU), sy1(iU), sz1(iU), s1, s2, s3, s4)
                        ' Crosses markSlab's centre line, start to end, with the face plane; -1
                        ' means no crossing and the face is passed over, otherwise p1..p3 is the
                        ' crossing point.
                        If CoordTool.CalcCrossLinePlane(bx1, by1, bz1, bx2, by2, bz2, s1, s2, s3, s4, p1, p2, p3) <> -1 Then
                            'ブレース中心と徔壁面までの法線座標
                            Dim iWx As Double
                            Dim iWy As Double
                            Dim iWz As Double
                            Dim iDz As Double
                            Dim fKa As Boolean = False
                            'コラム面と中心軸線の交点がコラムのＺ座標範囲内
                            If Not (p3 < Pminz Or Pmaxz < p3) Then
                                ' When the candidate's centre line is not vertical in plan its box
                                ' sides lean, so the plan section is recomputed at the crossing
                                ' height; a candidate whose ends differ by no more than 0.00001 in
                                ' both x and y keeps the ring 1 to 4 section.
                                If Math.Abs(ix1 - ix2) > 0.00001 Or Math.Abs(iy1 - iy2) > 0.00001 Then
                                    '同じＺレベル座標を求める
                                    CoordTool.CalcMartinNewell(0, 0, p3, 1000, 0, p3, 0, 1000, p3, iWx, iWy,
                                                     iWz, iDz)
                                    ' iWx..iDz now hold the horizontal plane z = p3, built from
                                    ' the points (0, 0), (1000, 0) and (0, 1000) at that level, so
                                    ' the section below is taken at the same height as the
                                    ' crossing.
                                    Dim bitCount As Integer = panelYouso
                                    Dim i9 As Integer
                                    ' Each edge from corner k to corner k + 4 is cut at the
                                    ' crossing height to give the plan section. When an edge gives
                                    ' no crossing, that corner takes back its value from corners 1
                                    ' to 4.
                                    For i9 = 1 To bitCount
                                        If CoordTool.CalcCrossLinePlane(sx1(i9), sy1(i9), sz1(i9), sx1(panelYouso + i9),
                                                              sy1(panelYouso + i9), sz1(panelYouso + i9), iWx, iWy,
                                                              iWz, iDz, Px, Py, Pz) <> -1 Then
                                            BarArray(i9) = Px
                                            BarArray2(i9) = Py
                                        Else
                                            BarArray(i9) = sx1(i9)
                                            BarArray2(i9) = sy1(i9)
                                        End If
                                    Next
                                End If
                                'ブレースと交点がコラムの後ろ又は前で接触
                                If CoordTool.CalcPointIntoRegion(BarArray, BarArray2, p1, p2, True) Then
                                    ' Start-end test: markSlab's start point must either coincide
                                    ' with the crossing within Tolerance or lie in plan inside the
                                    ' section, so a crossing far from the start end is not taken.
                                    If roofFlag Then
                                        fKa = False
                                        If CoordTool.PointPointDist3D(bx1, by1, bz1, p1, p2, p3) <= Tolerance Then
                                            fKa = True
                                        Else
                                            If CoordTool.CalcPointIntoRegion(BarArray, BarArray2, bx1, by1, True) Then
                                                fKa = True
                                            End If
                                        End If
                                        If fKa Then
                                            ' The score is the distance from the crossing to
                                            ' markSlab's end point, and the smallest score over
                                            ' all candidates keeps the slot (kai1UpBrace for
                                            ' ccCount 1, kai1UpCCC for ccCount 2). For example,
                                            ' crossings 2500 and 2400 from the end point leave the
                                            ' second candidate in the slot.
                                            mPlaneApart = CoordTool.PointPointDist3D(p1, p2, p3, bx2, by2, bz2)
                                            Select Case ccCount
                                                Case 1
                                                    If kai1UpBraceLength > mPlaneApart Then
                                                        kai1UpBraceLength = mPlaneApart
                                                        kai1UpBraceMember = i1
                                                    End If
                                                Case 2
                                                    If kai1UpCCCLength > mPlaneApart Then
                                                        kai1UpCCCLength = mPlaneApart
                                                        kai1UpCCCMember = i1
                                                    End If
                                            End Select
                                            ' mFlag records that this candidate gave a start-end
                                            ' match; it is not cleared between faces, and it
                                            ' drives the early exit below.
                                            mFlag = True
                                        End If
                                    End If
                                    ' End-end mirror of the test above: the end point must meet
                                    ' the crossing or lie inside the section, and the score is the
                                    ' distance back to markSlab's start point, kept in the kai2
                                    ' slots.
                                    If floorFlag Then
                                        fKa = False
                                        If CoordTool.PointPointDist3D(bx2, by2, bz2, p1, p2, p3) <= Tolerance Then
                                            fKa = True
                                        Else
                                            If CoordTool.CalcPointIntoRegion(BarArray, BarArray2, bx2, by2, True) Then
                                                fKa = True
                                            End If
                                        End If
                                        If fKa Then
                                            mPlaneApart = CoordTool.PointPointDist3D(p1, p2, p3, bx1, by1, bz1)
                                            Select Case ccCount
                                                Case 1
                                                    If kai2UpBraceLength > mPlaneApart Then
                                                        kai2UpBraceLength = mPlaneApart
                                                        kai2UpBraceMember = i1
                                                    End If
                                                Case 2
                                                    If kai2UpCCCLength > mPlaneApart Then
                                                        kai2UpCCCLength = mPlaneApart
                                                        kai2UpCCCMember = i1
                                                    End If
                                            End Select
                                            bFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Stops trying faces once every end this candidate could serve is matched:
                        ' with only roofFlag set mFlag is enough, with both set both mFlag and
                        ' bFlag are needed. Until then all four faces are tried, and since the
                        ' start-end block has no mFlag guard, later faces may still lower the
                        ' stored length.
                        If (Not roofFlag Or (roofFlag And mFlag)) And (Not floorFlag Or (floorFlag And bFlag)) Then
                            Exit For
                        End If
                    Next
                ' Line IDs 3102 and 3202 are tested against markSlab's box edges instead of its
                ' centre line.
                Case 3102, 3202 'ブレース、コンバーコラム
                    ' The empty branches act only as a filter: the candidate is skipped unless
                    ' markSlab's FloorFrom or FloorTo lies inside its floor range; roofFlag and
                    ' floorFlag are set further down from a bounding-box test.
                    If (Poly3D.AllData.PolygonArray(i1).FloorFrom <= markSlab.FloorFrom And markSlab.FloorFrom <= Poly3D.AllData.PolygonArray(i1).FloorTo) Then
                    ElseIf (Poly3D.AllData.PolygonArray(i1).FloorFrom <= markSlab.FloorTo And markSlab.FloorTo <= Poly3D.AllData.PolygonArray(i1).FloorTo) Then
                    Else
                        Continue For
                    End If

                    Dim ix1 As Double = 0.0
                    Dim iy1 As Double = 0.0
                    Dim iz1 As Double = 0.0
                    Dim ix2 As Double = 0.0
                    Dim iy2 As Double = 0.0
                    Dim iz2 As Double = 0.0
                    ' boxX..boxZ are read as (segment, corner), with segments from 1 to
                    ' UBound(boxX, 1) and corners 1 to 8.
                    Dim boxX(0, 0) As Double
                    Dim boxY(0, 0) As Double
                    Dim boxZ(0, 0) As Double
                    Dim mFlag As Boolean = False
                    Dim bFlag As Boolean = False

                    ' The candidate's centre-line ends are used to pick its nearest box segments
                    ' and to widen bBox.
                    ix1 = Poly3D.AllData.PolygonArray(i1).SinSx
                    iy1 = Poly3D.AllData.PolygonArray(i1).SinSy
                    iz1 = Poly3D.AllData.PolygonArray(i1).SinSz
                    ix2 = Poly3D.AllData.PolygonArray(i1).SinEx
                    iy2 = Poly3D.AllData.PolygonArray(i1).SinEy
                    iz2 = Poly3D.AllData.PolygonArray(i1).SinEz

                    ' For any line ID other than SharID or SkobID the box arrays keep their single
                    ' (0, 0) element, so UBound(boxX, 1) is 0 and every segment loop below runs no
                    ' times.
                    Select Case Poly3D.AllData.PolygonArray(i1).LineID
                        Case CadLineID.SharID
                            GetShariBoxCoordinate(gggHai, Poly3D.AllData.PolygonArray(i1), boxX, boxY, boxZ)
                        Case CadLineID.SkobID
                            GetShariBoxCoordinate(kobtHai, Poly3D.AllData.PolygonArray(i1), boxX, boxY, boxZ)
                    End Select

                    ' cP0x1..cP0z1 receive each edge crossing; the bCp values hold the four
                    ' outputs of CalcMartinNewell for the four planes of the current segment:
                    ' plane 0 in bCpx1, bCpy1, bCpz1, bCpx2, plane 1 in bCpx3, bCpy3, bCpz3,
                    ' bCpx4, plane 2 in bCpx5, bCpy5, bCpz5, bCpx6, and plane 3 in bCpx7, bCpy7,
                    ' bCpz7, bCpx8.
                    Dim cP0x1 As Double
                    Dim cP0y1 As Double
                    Dim cP0z1 As Double
                    Dim bCpx1 As Double
                    Dim bCpx2 As Double
                    Dim bCpx3 As Double
                    Dim bCpx4 As Double
                    Dim bCpy1 As Double
                    Dim bCpy3 As Double
                    Dim bCpz1 As Double
                    Dim bCpz3 As Double
                    Dim bCpx5 As Double
                    Dim bCpy5 As Double
                    Dim bCpz5 As Double
                    Dim bCpx6 As Double
                    Dim bCpx7 As Double
                    Dim bCpy7 As Double
                    Dim bCpz7 As Double
                    Dim bCpx8 As Double
                    ' nList and nList2 keep, as (corner, 1..3) = x, y, z, the eight corners of the
                    ' segment nearest the candidate's start and end respectively; nList4 and
                    ' nList5 hold one segment's plan quad.
                    Dim nList(8, 8) As Double
                    Dim nList2(8, 8) As Double
                    Dim nList4(4) As Double
                    Dim nList5(4) As Double
                    Dim disPlayApart As Double
                    Dim minDisPlayApart As Double = Double.MaxValue
                    Dim minDisPlayApart2 As Double = Double.MaxValue


                    '値の初期化
                    ReDim nList(8, 8)
                    ReDim nList2(8, 8)
                    '[nDisPlayApart]のナンバーに近い平面配列を取得
                    Dim aveX1 As Double
                    Dim aveY1 As Double
                    Dim aveZ1 As Double
                    ' For each segment, the midpoint of corners 3 and 4 is measured from the
                    ' candidate's start point and the midpoint of corners 7 and 8 from its end
                    ' point, and the nearest segment on each side is copied. For example,
                    ' midpoints 40 and 900 from the start point put segment 1 into nList; strict >
                    ' keeps the earlier segment on a tie.
                    For segNo As Integer = 1 To UBound(boxX, 1)
                        aveX1 = (boxX(segNo, 3) + boxX(segNo, 4)) / 2
                        aveY1 = (boxY(segNo, 3) + boxY(segNo, 4)) / 2
                        aveZ1 = (boxZ(segNo, 3) + boxZ(segNo, 4)) / 2
                        disPlayApart = CoordTool.PointPointDist3D(ix1, iy1, iz1, aveX1, aveY1, aveZ1)
                        If minDisPlayApart > disPlayApart Then
                            minDisPlayApart = disPlayApart
                            For corner As Integer = 1 To 8
                                nList(corner, 1) = boxX(segNo, corner)
                                nList(corner, 2) = boxY(segNo, corner)
                                nList(corner, 3) = boxZ(segNo, corner)
                            Next
                        End If
                        aveX1 = (boxX(segNo, 7) + boxX(segNo, 8)) / 2
                        aveY1 = (boxY(segNo, 7) + boxY(segNo, 8)) / 2
                        aveZ1 = (boxZ(segNo, 7) + boxZ(segNo, 8)) / 2
                        disPlayApart = CoordTool.PointPointDist3D(ix2, iy2, iz2, aveX1, aveY1, aveZ1)
                        If minDisPlayApart2 > disPlayApart Then
                            minDisPlayApart2 = disPlayApart
                            For corner As Integer = 1 To 8
                                nList2(corner, 1) = boxX(segNo, corner)
                                nList2(corner, 2) = boxY(segNo, corner)
                                nList2(corner, 3) = boxZ(segNo, corner)
                            Next
                        End If
                    Next
                    ' bBox is fed corners 1 to 4 of the start-side segment, corners 5 to 8 of the
                    ' end-side segment and both candidate endpoints, each through MinMax3D with
                    ' Tolerance; only its x and y limits are read below.
                    Dim bBox As CoordTool.BoundingBox3D = New CoordTool.BoundingBox3D()
                    For hi As Integer = 1 To 4
                        CoordTool.MinMax3D(New CoordTool.Point3D(nList(hi, 1), nList(hi, 2), nList(hi, 3)), Tolerance, bBox)
                    Next
                    For hi As Integer = 5 To 8
                        CoordTool.MinMax3D(New CoordTool.Point3D(nList2(hi, 1), nList2(hi, 2), nList2(hi, 3)), Tolerance, bBox)
                    Next
                    CoordTool.MinMax3D(New CoordTool.Point3D(ix1, iy1, iz1), Tolerance, bBox)
                    CoordTool.MinMax3D(New CoordTool.Point3D(ix2, iy2, iz2), Tolerance, bBox)
                    ' Start-end match: markSlab's FloorFrom must be in the candidate's floor range
                    ' and, in plan, either its start point or one of its box corners 1 to 4 must
                    ' lie inside bBox; the first hit sets roofFlag and the remaining checks are
                    ' skipped.
                    If Poly3D.AllData.PolygonArray(i1).FloorFrom <= markSlab.FloorFrom And markSlab.FloorFrom <= Poly3D.AllData.PolygonArray(i1).FloorTo Then  '階範囲内にマスト判定
                        If (bBox.Xmin <= bx1 And bx1 <= bBox.Xmax) And (bBox.Ymin <= by1 And by1 <= bBox.Ymax) Then
                            roofFlag = True
                        ElseIf (bBox.Xmin <= bx1Array(1) And bx1Array(1) <= bBox.Xmax) And (bBox.Ymin <= by1Array(1) And by1Array(1) <= bBox.Ymax) Then
                            roofFlag = True
                        ElseIf (bBox.Xmin <= bx1Array(2) And bx1Array(2) <= bBox.Xmax) And (bBox.Ymin <= by1Array(2) And by1Array(2) <= bBox.Ymax) Then
                            roofFlag = True
                        ElseIf (bBox.Xmin <= bx1Array(3) And bx1Array(3) <= bBox.Xmax) And (bBox.Ymin <= by1Array(3) And by1Array(3) <= bBox.Ymax) Then
                            roofFlag = True
                        ElseIf (bBox.Xmin <= bx1Array(4) And bx1Array(4) <= bBox.Xmax) And (bBox.Ymin <= by1Array(4) And by1Array(4) <= bBox.Ymax) Then
                            roofFlag = True
                        End If
                    End If
                    ' End-end match, the same way: FloorTo must be in range and the end point or
                    ' one of box corners 5 to 8 must lie inside bBox in plan.
                    If Poly3D.AllData.PolygonArray(i1).FloorFrom <= markSlab.FloorTo And markSlab.FloorTo <= Poly3D.AllData.PolygonArray(i1).FloorTo Then  '階範囲内にマスト判定
                        If (bBox.Xmin <= bx2 And bx2 <= bBox.Xmax) And (bBox.Ymin <= by2 And by2 <= bBox.Ymax) Then
                            floorFlag = True
                        ElseIf (bBox.Xmin <= bx1Array(5) And bx1Array(5) <= bBox.Xmax) And (bBox.Ymin <= by1Array(5) And by1Array(5) <= bBox.Ymax) Then
                            floorFlag = True
                        ElseIf (bBox.Xmin <= bx1Array(6) And bx1Array(6) <= bBox.Xmax) And (bBox.Ymin <= by1Array(6) And by1Array(6) <= bBox.Ymax) Then
                            floorFlag = True
                        ElseIf (bBox.Xmin <= bx1Array(7) And bx1Array(7) <= bBox.Xmax) And (bBox.Ymin <= by1Array(7) And by1Array(7) <= bBox.Ymax) Then
                            floorFlag = True
                        ElseIf (bBox.Xmin <= bx1Array(8) And bx1Array(8) <= bBox.Xmax) And (bBox.Ymin <= by1Array(8) And by1Array(8) <= bBox.Ymax) Then
                            floorFlag = True
                        End If
                    End If
                    ' A candidate that matches neither end in plan is dropped before any plane is
                    ' built.
                    If (roofFlag = False) And (floorFlag = False) Then
                        Continue For
                    End If
                    ' Tries each of the four long edges of markSlab's box, corner idan to corner
                    ' idan + 4. The start-end test runs the edge from idan towards idan + 4 and
                    ' checks corner idan against the crossing; the end-end test runs it from idan
                    ' + 4 towards idan and checks corner idan + 4. For example, idan = 2 gives
                    ' corners 2 to 6 for the start end and 6 to 2 for the end end.
                    For idan As Integer = 1 To 4
                        Dim iidan As Integer = idan
                        Dim iidan2 As Integer = idan + 4
                        Dim iidan3 As Integer = idan + 4
                        Dim iidan4 As Integer = idan

                        ' Every segment of the candidate is tried here, not only the nearest ones
                        ' picked above.
                        For segNo As Integer = 1 To UBound(boxX, 1)
                            ReDim nList4(4)
                            ReDim nList5(4)
                            ' The plan quad taken from corners 3, 4, 8 and 7, in that ring order,
                            ' is the region a crossing must fall in; the four planes below come
                            ' from corners (1, 4, 8), (2, 6, 7), (1, 5, 6) and (3, 7, 8).
                            nList4(1) = boxX(segNo, 3)
                            nList5(1) = boxY(segNo, 3)
                            nList4(2) = boxX(segNo, 4)
                            nList5(2) = boxY(segNo, 4)
                            nList4(3) = boxX(segNo, 8)
                            nList5(3) = boxY(segNo, 8)
                            nList4(4) = boxX(segNo, 7)
                            nList5(4) = boxY(segNo, 7)

                            'ﾊﾞｯﾃﾝ0
                            CoordTool.CalcMartinNewell(boxX(segNo, 1), boxY(segNo, 1), boxZ(segNo, 1),
                                        boxX(segNo, 4), boxY(segNo, 4), boxZ(segNo, 4),
                                        boxX(segNo, 8), boxY(segNo, 8), boxZ(segNo, 8),
                                        bCpx1, bCpy1, bCpz1, bCpx2)
                            'ﾊﾞｯﾃﾝ1
                            CoordTool.CalcMartinNewell(boxX(segNo, 2), boxY(segNo, 2), boxZ(segNo, 2),
                                        boxX(segNo, 6), boxY(segNo, 6), boxZ(segNo, 6),
                                        boxX(segNo, 7), boxY(segNo, 7), boxZ(segNo, 7),
                                        bCpx3, bCpy3, bCpz3, bCpx4)
                            'ﾊﾞｯﾃﾝ2
                            CoordTool.CalcMartinNewell(boxX(segNo, 1), boxY(segNo, 1), boxZ(segNo, 1),
                                      boxX(segNo, 5), boxY(segNo, 5), boxZ(segNo, 5),
                                      boxX(segNo, 6), boxY(segNo, 6), boxZ(segNo, 6),
                                      bCpx5, bCpy5, bCpz5, bCpx6)
                            'ﾊﾞｯﾃﾝ3
                            CoordTool.CalcMartinNewell(boxX(segNo, 3), boxY(segNo, 3), boxZ(segNo, 3),
                                        boxX(segNo, 7), boxY(segNo, 7), boxZ(segNo, 7),
                                        boxX(segNo, 8), boxY(segNo, 8), boxZ(segNo, 8),
                                        bCpx7, bCpy7, bCpz7, bCpx8)
                            ' aveX..aveZ is the mean of the segment's eight corners, used to check
                            ' which side of planes 2 and 3 the box lies on.
                            Dim aveX As Double = (boxX(segNo, 1) + boxX(segNo, 2) + boxX(segNo, 3) + boxX(segNo, 4) + boxX(segNo, 5) +
                                                  boxX(segNo, 6) + boxX(segNo, 7) + boxX(segNo, 8)) / 8
                            Dim aveY As Double = (boxY(segNo, 1) + boxY(segNo, 2) + boxY(segNo, 3) + boxY(segNo, 4) + boxY(segNo, 5) +
                                                  boxY(segNo, 6) + boxY(segNo, 7) + boxY(segNo, 8)) / 8
                            Dim aveZ As Double = (boxZ(segNo, 1) + boxZ(segNo, 2) + boxZ(segNo, 3) + boxZ(segNo, 4) + boxZ(segNo, 5) +
                                                  boxZ(segNo, 6) + boxZ(segNo, 7) + boxZ(segNo, 8)) / 8
                            ' When the centroid's distance to plane 2 is below 0.00001, plane 2 is
                            ' rebuilt from corners 1, 2 and 6 instead of 1, 5 and 6; plane 3 is
                            ' treated the same way from corners 3, 4 and 8. The rebuilt plane is
                            ' not checked again.
                            If CoordTool.PlanePointDist(bCpx5, bCpy5, bCpz5, bCpx6, aveX, aveY, aveZ) < 0.00001 Then
                                CoordTool.CalcMartinNewell(boxX(segNo, 1), boxY(segNo, 1), boxZ(segNo, 1),
                                       boxX(segNo, 2), boxY(segNo, 2), boxZ(segNo, 2),
                                       boxX(segNo, 6), boxY(segNo, 6), boxZ(segNo, 6),
                                       bCpx5, bCpy5, bCpz5, bCpx6)
                            End If
                            If CoordTool.PlanePointDist(bCpx7, bCpy7, bCpz7, bCpx8, aveX, aveY, aveZ) < 0.00001 Then
                                CoordTool.CalcMartinNewell(boxX(segNo, 3), boxY(segNo, 3), boxZ(segNo, 3),
                                        boxX(segNo, 4), boxY(segNo, 4), boxZ(segNo, 4),
                                        boxX(segNo, 8), boxY(segNo, 8), boxZ(segNo, 8),
                                        bCpx7, bCpy7, bCpz7, bCpx8)
                            End If
                            ' Start-end test, run only until this candidate has given a start-end
                            ' match: ccCount 1 tries planes 0 and 1, ccCount 2 tries planes 2 and
                            ' 3, each loaded into p1..p4 before crossing the edge.
                            If roofFlag = True And mFlag = False Then
                                For i31 As Integer = 1 To 2
                                    Select Case ccCount
                                        Case 1
                                            Select Case i31
                                                Case 1
                                                    p1 = bCpx1
                                                    p2 = bCpy1
                                                    p3 = bCpz1
                                                    p4 = bCpx2
                                                Case 2
                                                    p1 = bCpx3
                                                    p2 = bCpy3
                                                    p3 = bCpz3
                                                    p4 = bCpx4
                                            End Select
                                        Case 2
                                            Select Case i31
                                                Case 1
                                                    p1 = bCpx5
                                                    p2 = bCpy5
                                                    p3 = bCpz5
                                                    p4 = bCpx6
                                                Case 2
                                                    p1 = bCpx7
                                                    p2 = bCpy7
                                                    p3 = bCpz7
                                                    p4 = bCpx8
                                            End Select
                                    End Select
                                    ' cP0x1..cP0z1 is where the edge meets the chosen plane; -1
                                    ' means no crossing and the plane is passed over.
                                    If CoordTool.CalcCrossLinePlane(bx1Array(iidan), by1Array(iidan), bz1Array(iidan), bx1Array(iidan2),
                                                          by1Array(iidan2), bz1Array(iidan2), p1, p2, p3, p4, cP0x1,
                                                          cP0y1, cP0z1) <> -1 Then
                                        Dim dis As Double = CoordTool.PlanePointDist(bCpx5, bCpy5, bCpz5, bCpx6, cP0x1, cP0y1,
                                                                           cP0z1)
                                        Dim dis2 As Double = CoordTool.PlanePointDist(bCpx7, bCpy7, bCpz7, bCpx8, cP0x1, cP0y1,
                                                                           cP0z1)
                                        ' Whatever plane was crossed, the crossing must not lie
                                        ' more than 0.00001 below zero distance from plane 2 or
                                        ' plane 3, and must then fall in plan inside the segment's
                                        ' quad.
                                        If dis >= -0.00001 And dis2 >= -0.00001 Then
                                            '面内に交点があれば
                                            If CoordTool.CalcPointIntoRegion(nList4, nList5, cP0x1, cP0y1, True) Then
                                                ' c5Shoki is set when the edge's start-side corner
                                                ' either coincides with the crossing within
                                                ' Tolerance or lies in plan inside the quad.
                                                Dim c5Shoki As Boolean = False
                                                '点と線の判定
                                                If CoordTool.PointPointDist3D(bx1Array(iidan), by1Array(iidan), bz1Array(iidan),
                                                                    cP0x1, cP0y1, cP0z1) <= Tolerance Then
                                                    c5Shoki = True
                                                Else
                                                    If CoordTool.CalcPointIntoRegion(nList4, nList5, bx1Array(iidan),
                                                                           by1Array(iidan), True) Then
                                                        c5Shoki = True
                                                    End If
                                                End If
                                                If c5Shoki Then
                                                    '交点と端部との距離
                                                    Dim distWork As Double = 0.0
                                                    ' Scored by the distance from the crossing to
                                                    ' markSlab's end point. With ccCount 1 this shares
                                                    ' kai1UpBrace with the face test above, so both
                                                    ' kinds of candidate compete for one slot; with
                                                    ' ccCount 2 it uses the separate kai1DownCCC slot.
                                                    distWork = CoordTool.PointPointDist3D(cP0x1, cP0y1, cP0z1, bx2, by2, bz2)
                                                    Select Case ccCount
                                                        Case 1
                                                            If kai1UpBraceLength > distWork Then
                                                                kai1UpBraceLength = distWork
                                                                kai1UpBraceMember = i1
                                                            End If
                                                        Case 2
                                                            If kai1DownCCCLength > distWork Then
                                                                kai1DownCCCLength = distWork
                                                                kai1DownCCCMember = i1
                                                            End If
                                                    End Select
                                                    ' Once set, mFlag stops further start-end tests on
                                                    ' this candidate.
                                                    mFlag = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            ' End-end mirror: the same plane pairs go into p5..p8, the edge runs
                            ' from corner idan + 4 towards idan, corner idan + 4 is checked, and
                            ' the score is taken to markSlab's start point into kai2UpBrace or
                            ' kai2DownCCC.
                            If floorFlag = True And bFlag = False Then
                                For i31 As Integer = 1 To 2
                                    Select Case ccCount
                                        Case 1
                                            Select Case i31
                                                Case 1
                                                    p5 = bCpx1
                                                    p6 = bCpy1
                                                    p7 = bCpz1
                                                    p8 = bCpx2
                                                Case 2
                                                    p5 = bCpx3
                                                    p6 = bCpy3
                                                    p7 = bCpz3
                                                    p8 = bCpx4
                                            End Select
                                        Case 2
                                            Select Case i31
                                                Case 1
                                                    p5 = bCpx5
                                                    p6 = bCpy5
                                                    p7 = bCpz5
                                                    p8 = bCpx6
                                                Case 2
                                                    p5 = bCpx7
                                                    p6 = bCpy7
                                                    p7 = bCpz7
                                                    p8 = bCpx8
                                            End Select
                                    End Select
                                    If CoordTool.CalcCrossLinePlane(bx1Array(iidan3), by1Array(iidan3), bz1Array(iidan3), bx1Array(iidan4),
                                                          by1Array(iidan4), bz1Array(iidan4), p5, p6, p7, p8, cP0x1,
                                                          cP0y1, cP0z1) <> -1 Then
                                        Dim dis As Double = CoordTool.PlanePointDist(bCpx5, bCpy5, bCpz5, bCpx6, cP0x1, cP0y1,
                                                                           cP0z1)
                                        Dim dis2 As Double = CoordTool.PlanePointDist(bCpx7, bCpy7, bCpz7, bCpx8, cP0x1, cP0y1,
                                                                           cP0z1)
                                        If dis >= -0.00001 And dis2 >= -0.00001 Then
                                            '面内に交点があれば
                                            If CoordTool.CalcPointIntoRegion(nList4, nList5, cP0x1, cP0y1, True) Then
                                                Dim c5Shoki As Boolean = False
                                                '点と線の判定
                                                If CoordTool.PointPointDist3D(bx1Array(iidan3), by1Array(iidan3),
                                                                    bz1Array(iidan3), cP0x1, cP0y1, cP0z1) <= Tolerance Then
                                                    c5Shoki = True
                                                Else
                                                    If CoordTool.CalcPointIntoRegion(nList4, nList5, bx1Array(iidan3),
                                                                           by1Array(iidan3), True) Then
                                                        c5Shoki = True
                                                    End If
                                                End If
                                                If c5Shoki Then
                                                    '交点と端部との距離
                                                    Dim distWork As Double = 0.0
                                                    distWork = CoordTool.PointPointDist3D(cP0x1, cP0y1, cP0z1, bx1, by1, bz1)
                                                    Select Case ccCount
                                                        Case 1
                                                            If kai2UpBraceLength > distWork Then
                                                                kai2UpBraceLength = distWork
                                                                kai2UpBraceMember = i1
                                                            End If
                                                        Case 2
                                                            If kai2DownCCCLength > distWork Then
                                                                kai2DownCCCLength = distWork
                                                                kai2DownCCCMember = i1
                                                            End If
                                                    End Select
                                                    bFlag = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                            ' Leaves the segment loop once every needed end is matched; the
                            ' identical test after it then leaves the edge loop, so nothing more
                            ' of this candidate is tried.
                            If ((roofFlag = False) Or (roofFlag = True And mFlag = True)) _
                                And ((floorFlag = False) Or (floorFlag = True And bFlag = True)) Then
                                Exit For
                            End If
                        Next
                        If ((roofFlag = False) Or (roofFlag = True And mFlag = True)) _
                            And ((floorFlag = False) Or (floorFlag = True And bFlag = True)) Then
                            Exit For
                        End If
                    Next
            End Select
        Next

        ' Slot 0 is a Nothing placeholder, so the returned array is 1-based; when nothing is found
        ' it is just {Nothing}.
        Dim nCount As Integer = 1
        Dim inputMaterials As New List(Of FileFormat.Polygon3DArrayxStructure.Polygon3DConnect) From {
            Nothing
        }

        ' Start-end connections are tagged 1 and end-end ones 2; ccCount 1 adds at most one per
        ' end, ccCount 2 up to two per end in Up then Down order. For example, ccCount 2 with
        ' kai1UpCCCMember 5, kai1DownCCCMember 0, kai2UpCCCMember 0 and kai2DownCCCMember 9
        ' returns {Nothing, (1, 5), (2, 9)}.
        Select Case ccCount
            Case 1

                If kai1UpBraceMember > 0 Then
                    inputMaterials.Add(New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(nCount,
                                                                                                kai1UpBraceMember))
                End If
            Case 2
                If kai1UpCCCMember > 0 Then
                    inputMaterials.Add(New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(nCount,
                                                                                                kai1UpCCCMember))
                End If
                If kai1DownCCCMember > 0 Then
                    inputMaterials.Add(New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(nCount,
                                                                                                kai1DownCCCMember))
                End If
        End Select
        ' From here on entries are tagged 2, marking them as end-end connections.
        nCount = 2
        Select Case ccCount
            Case 1
                If kai2UpBraceMember > 0 Then
                    inputMaterials.Add(New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(nCount,
                                                                                                kai2UpBraceMember))
                End If
            Case 2
                If kai2UpCCCMember > 0 Then
                    inputMaterials.Add(New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(nCount,
                                                                                                kai2UpCCCMember))
                End If
                If kai2DownCCCMember > 0 Then
                    inputMaterials.Add(New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(nCount,
                                                                                                kai2DownCCCMember))
                End If
        End Select


        ' The array keeps insertion order, so every tag-1 entry comes before every tag-2 entry.
        Return inputMaterials.ToArray

    End Function


End Class
End Namespace
