' Finds which other members of the shared Poly3D model touch the start or end face of one PT
' member, and returns those links as Polygon3DConnect records. The member's start and end
' cross-section outlines are built in XY first. Each other polygon is then tested by kind: RharID
' and RkobID members by their two end faces, and slabs by their top face and a lowered copy of it.
' A match needs the point to lie within Tolerance of a face plane and RegionsOverlap to accept the
' outlines. Matches are gathered in six index lists, then flattened, with start-side links tagged
' 2 and end-side links tagged 1.
Namespace GarroLor
Partial Public Class CalcSub

    'Module  4.3.5 断面PT外形との接続情報抽出
    Friend Shared Function BuildConnects(ByVal selfIndex As Integer, ByVal poly As FileFormat.Polygon3DArrayxStructure) _
        As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()

        ' Element 0 is never filled here and connections are appended after it, so a member with
        ' no matches returns an array whose UBound is 0.
        Dim pc(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
        Dim zSx, zSy, zSz, zEx, zEy, zEz As Double
        Dim ptX(0, 0), ptY(0, 0), ptZ(0, 0) As Double
        Dim ul(0), ur(0), ll(0), lr(0) As Double

        ' zS* is the member's start point and zE* its end point; these two points are what get
        ' tested against the faces of other polygons.
        zSx = poly.SinSx : zSy = poly.SinSy : zSz = poly.SinSz
        zEx = poly.SinEx : zEy = poly.SinEy : zEz = poly.SinEz

        '対象PT部材点:ptX(1,1)-ptX(1,4)
        SetDataClass.SetPolygonPoint(poly, ptX, ptY, ptZ)

        ' Slots 1 to 4 are used: ul/ur hold X/Y of the start outline's corners and ll/lr hold X/Y
        ' of the end outline's corners, while slot 0 stays 0.
        ReDim ul(4), ur(4), ll(4), lr(4)

        '******** 外形RC柱(切断) or BRCG(PT符号UC)該当時処理
        If ptX(1, 0) = -1 Then
            ' When ptX(1,0) is -1, ptY(1,0) is read as a half width, and each outline becomes an
            ' axis-aligned square around point 1 (start) or point 2 (end), with corners in the
            ' order (-,-), (+,-), (+,+), (-,+). Example: half width 0.5 about (10, 20) gives
            ' (9.5,19.5), (10.5,19.5), (10.5,20.5), (9.5,20.5).
            Dim a1 As Double
            a1 = ptY(1, 0)
            ul(1) = ptX(1, 1) - a1
            ur(1) = ptY(1, 1) - a1
            ll(1) = ptX(1, 2) - a1
            lr(1) = ptY(1, 2) - a1
            ul(2) = ptX(1, 1) + a1
            ur(2) = ptY(1, 1) - a1
            ll(2) = ptX(1, 2) + a1
            lr(2) = ptY(1, 2) - a1
            ul(3) = ptX(1, 1) + a1
            ur(3) = ptY(1, 1) + a1
            ll(3) = ptX(1, 2) + a1
            lr(3) = ptY(1, 2) + a1
            ul(4) = ptX(1, 1) - a1
            ur(4) = ptY(1, 1) + a1
            ll(4) = ptX(1, 2) - a1
            lr(4) = ptY(1, 2) + a1
            '******** その他処理
        Else
            ' Otherwise points 1-4 of row 1 form the start outline and points 5-8 form the end
            ' outline, keeping only their X and Y.
            ul(1) = ptX(1, 1) : ur(1) = ptY(1, 1) : ll(1) = ptX(1, 5) : lr(1) = ptY(1, 5)
            ul(2) = ptX(1, 2) : ur(2) = ptY(1, 2) : ll(2) = ptX(1, 6) : lr(2) = ptY(1, 6)
            ul(3) = ptX(1, 3) : ur(3) = ptY(1, 3) : ll(3) = ptX(1, 7) : lr(3) = ptY(1, 7)
            ul(4) = ptX(1, 4) : ur(4) = ptY(1, 4) : ll(4) = ptX(1, 8) : lr(4) = ptY(1, 8)
        End If

        ' Index lists filled through AddUnique: iU1, jR1 and jR2 collect start-side hits from
        ' RharID, RkobID and slab polygons, and iD1, jL1 and jL2 collect the matching end-side
        ' hits.
        Dim iU1(0), iD1(0), jR1(0), jL1(0) As Integer
        Dim jR2(0), jL2(0) As Integer

        For iA = 1 To Poly3D.PolygonCount

            If iA = selfIndex Then Continue For '自断面は除外
            Select Case Poly3D.AllData.PolygonArray(iA).LineID

                '******** Module  4.3.5.2 １方向外形との接続情報抽出
                Case CadLineID.RharID, CadLineID.RkobID
                    ' The floor ranges must overlap, both bounds inclusive.
                    If poly.FloorFrom <= Poly3D.AllData.PolygonArray(iA).FloorTo And Poly3D.AllData.PolygonArray(iA).FloorFrom <= poly.FloorTo Then
                    Else
                        ' Reached when the floor ranges are disjoint. Example: this member on
                        ' floors 2-4 and another on 4-5 pass, since 2 <= 5 and 4 <= 4, but one on
                        ' 5-6 is skipped.
                        Continue For
                    End If
                    Dim ptX1(0, 0), ptY1(0, 0), ptZ1(0, 0) As Double
                    Dim ul1(0), ur1(0), ll1(0), lr1(0), ly1(0), lz1(0) As Double
                    Dim avgX1 As Double = 0
                    Dim avgY1 As Double = 0
                    Dim avgX2 As Double = 0
                    Dim avgY2 As Double = 0
                    Dim a1 As Double = 0

                    Dim bSx, bSy, bSz, bEx, bEy, bEz As Double
                    bSx = Poly3D.AllData.PolygonArray(iA).SinSx
                    bSy = Poly3D.AllData.PolygonArray(iA).SinSy
                    bSz = Poly3D.AllData.PolygonArray(iA).SinSz
                    bEx = Poly3D.AllData.PolygonArray(iA).SinEx
                    bEy = Poly3D.AllData.PolygonArray(iA).SinEy
                    bEz = Poly3D.AllData.PolygonArray(iA).SinEz
                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(iA), ptX1, ptY1, ptZ1)

                    ' Flags for this polygon only: once the start or end point has matched one of
                    ' its faces, that point is not tested again, and the row loop stops when both
                    ' have matched.
                    Dim mSFlagSx, mSFlagEx As Boolean
                    mSFlagSx = False : mSFlagEx = False

                    For i = 1 To UBound(ptX1, 1)

                        ' Each row i of the other polygon yields two quadrilateral faces: X/Y/Z of
                        ' points 1,5,6,2 go into ul1/ur1/ll1, and X/Y/Z of points 4,8,7,3 go into
                        ' lr1/ly1/lz1.
                        ReDim ul1(4), ur1(4), ll1(4), lr1(4), ly1(4), lz1(4)
                        ul1(1) = ptX1(i, 1) : ur1(1) = ptY1(i, 1) : ll1(1) = ptZ1(i, 1)
                        ul1(2) = ptX1(i, 5) : ur1(2) = ptY1(i, 5) : ll1(2) = ptZ1(i, 5)
                        ul1(3) = ptX1(i, 6) : ur1(3) = ptY1(i, 6) : ll1(3) = ptZ1(i, 6)
                        ul1(4) = ptX1(i, 2) : ur1(4) = ptY1(i, 2) : ll1(4) = ptZ1(i, 2)

                        lr1(1) = ptX1(i, 4) : ly1(1) = ptY1(i, 4) : lz1(1) = ptZ1(i, 4)
                        lr1(2) = ptX1(i, 8) : ly1(2) = ptY1(i, 8) : lz1(2) = ptZ1(i, 8)
                        lr1(3) = ptX1(i, 7) : ly1(3) = ptY1(i, 7) : lz1(3) = ptZ1(i, 7)
                        lr1(4) = ptX1(i, 3) : ly1(4) = ptY1(i, 3) : lz1(4) = ptZ1(i, 3)
                        ' Each plane passes through the first three corners of its face; the
                        ' fourth corner only enters the centroids below.
                        Dim ep As New CoordTool.Plane3D(ul1(1), ur1(1), ll1(1), ul1(2), ur1(2), ll1(2), ul1(3), ur1(3), ll1(3))

                        Dim er As New CoordTool.Plane3D(lr1(1), ly1(1), lz1(1), lr1(2), ly1(2), lz1(2), lr1(3), ly1(3), lz1(3))
                        ' Face centroids that RegionsOverlap uses as reference points: avgX1/avgY1
                        ' for the ep face and avgX2/avgY2 for the er face.
                        avgX1 = (ul1(1) + ul1(2) + ul1(3) + ul1(4)) / 4.0#
                        avgY1 = (ur1(1) + ur1(2) + ur1(3) + ur1(4)) / 4.0#
                        Dim avgZ1 As Double = (ll1(1) + ll1(2) + ll1(3) + ll1(4)) / 4.0#
                        avgX2 = (lr1(1) + lr1(2) + lr1(3) + lr1(4)) / 4.0#
                        avgY2 = (ly1(1) + ly1(2) + ly1(3) + ly1(4)) / 4.0#
                        Dim avgZ2 As Double = (lz1(1) + lz1(2) + lz1(3) + lz1(4)) / 4.0#

                        If mSFlagSx = False Then
                            Dim sp1 As New CoordTool.Point3D(zSx, zSy, zSz)
                            ' The start point counts as touching when it lies within Tolerance of
                            ' either plane, with er tried first; the overlap test that follows
                            ' compares the start outline with the er face's corners and centroid.
                            a1 = Math.Abs(CoordTool.PlanePointDist(er, sp1))
                            If a1 > Tolerance Then
                                Dim sp2 As New CoordTool.Point3D(zSx, zSy, zSz)
                                a1 = Math.Abs(CoordTool.PlanePointDist(ep, sp2))
                            End If
                            If a1 <= Tolerance Then
                                Dim a2 As Boolean
                                a2 = RegionsOverlap(zSx, zSy, ul, ur, avgX2, avgY2, lr1, ly1)
                                If a2 = True Then
                                    ' The polygon's kind decides the list: RharID hits go to iU1
                                    ' and RkobID hits go to jR1.
                                    If Poly3D.AllData.PolygonArray(iA).LineID = CadLineID.RharID Then
                                        Call AddUnique(iA, iU1)
                                    ElseIf Poly3D.AllData.PolygonArray(iA).LineID = CadLineID.RkobID Then
                                        Call AddUnique(iA, jR1)
                                    End If
                                    mSFlagSx = True
                                End If
                            End If
                        End If

                        If mSFlagEx = False Then
                            Dim ep1 As New CoordTool.Point3D(zEx, zEy, zEz)
                            ' Same plane test for the end point, but the overlap compares the end
                            ' outline (ll/lr) with the ep face's corners (ul1/ur1) and centroid,
                            ' and matches go to iD1 or jL1.
                            a1 = Math.Abs(CoordTool.PlanePointDist(er, ep1))
                            If a1 > Tolerance Then
                                Dim ep2 As New CoordTool.Point3D(zEx, zEy, zEz)
                                a1 = Math.Abs(CoordTool.PlanePointDist(ep, ep2))
                            End If
                            If a1 <= Tolerance Then
                                Dim a9 As Boolean
                                a9 = RegionsOverlap(zEx, zEy, ll, lr, avgX1, avgY1, ul1, ur1)
                                If a9 = True Then
                                    If Poly3D.AllData.PolygonArray(iA).LineID = CadLineID.RharID Then
                                        Call AddUnique(iA, iD1)
                                    ElseIf Poly3D.AllData.PolygonArray(iA).LineID = CadLineID.RkobID Then
                                        Call AddUnique(iA, jL1)
                                    End If

                                    mSFlagEx = True
                                End If
                            End If
                        End If

                        '対象PTの始点・終点の接続断面を検索
                        If mSFlagSx = True And mSFlagEx = True Then
                            Exit For
                        End If
                    Next
                    '********************************************************

                Case CadLineID.SlabID
                    ' Slabs use a different floor rule: only the slab's FloorFrom must lie in this
                    ' member's range. Example: a member on floors 2-4 keeps a slab starting on
                    ' floor 3 and skips one starting on floor 5.
                    If poly.FloorFrom <= Poly3D.AllData.PolygonArray(iA).FloorFrom And Poly3D.AllData.PolygonArray(iA).FloorFrom <= poly.FloorTo Then
                    Else
                        Continue For
                    End If

                    Dim qx(0, 0), qy(0, 0), qz(0, 0) As Double
                    Dim eX(0), eY(0), eZ(0), sX(0), sY(0), sZ(0) As Double
                    Dim n1, n2, n3, n4, n5, n6 As Double
                    n1 = 0 : n2 = 0 : n3 = 0 : n4 = 0 : n5 = 0 : n6 = 0
                    ' Buzai1 is used as a depth, subtracted from Z to build the second face.
                    Dim st As Double = Poly3D.AllData.PolygonArray(iA).Buzai1
                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(iA), qx, qy, qz)
                    ' Only the second-last row of the slab's point table is used, and column 0 of
                    ' that row is read as its point count.
                    Dim row As Integer = UBound(qx, 1) - 1
                    Dim cnt As Integer = CInt(qx(row, 0))
                    ReDim eX(cnt), eY(cnt), eZ(cnt), sX(cnt), sY(cnt), sZ(cnt)
                    ' s* copies the outline as given and e* holds the same outline shifted down by
                    ' st, e.g. Z 3.0 with st 0.2 gives 2.8; X and Y are identical in both.
                    For i = 1 To cnt
                        eX(i) = qx(row, i) : n1 = n1 + eX(i)
                        sX(i) = qx(row, i) : n2 = n2 + sX(i)
                        eY(i) = qy(row, i) : n3 = n3 + eY(i)
                        sY(i) = qy(row, i) : n4 = n4 + sY(i)
                        eZ(i) = qz(row, i) - st : n5 = n5 + eZ(i)
                        sZ(i) = qz(row, i) : n6 = n6 + sZ(i)
                    Next i
                    ' n1/n3 and n2/n4 are the XY centroids of the two faces, passed to
                    ' RegionsOverlap; cnt must be at least 3 for the planes built below.
                    n1 = n1 / cnt : n3 = n3 / cnt : n5 = n5 / cnt
                    n2 = n2 / cnt : n4 = n4 / cnt : n6 = n6 / cnt 'PT軸

                    Dim a3 As New CoordTool.Plane3D(eX(1), eY(1), eZ(1), eX(2), eY(2), eZ(2), eX(3), eY(3), eZ(3))
                    Dim a4 As New CoordTool.Plane3D(sX(1), sY(1), sZ(1), sX(2), sY(2), sZ(2), sX(3), sY(3), sZ(3))

                    ' The member's start point is tested against the unshifted face and its end
                    ' point against the shifted face, with hits going to jR2 and jL2.
                    Dim sp As New CoordTool.Point3D(zSx, zSy, zSz)
                    '始点断面診断
                    If Math.Abs(CoordTool.PlanePointDist(a4, sp)) <= Tolerance Then
                        Dim a7 As Boolean
                        a7 = RegionsOverlap(zSx, zSy, ul, ur, n2, n4, sX, sY)
                        If a7 = True Then
                            Call AddUnique(iA, jR2)
                        End If
                    End If
                    Dim ep As New CoordTool.Point3D(zEx, zEy, zEz)
                    '終点断面診断
                    If Math.Abs(CoordTool.PlanePointDist(a3, ep)) <= Tolerance Then
                        Dim a8 As Boolean
                        a8 = RegionsOverlap(zEx, zEy, ll, lr, n1, n3, eX, eY)
                        If a8 = True Then
                            Call AddUnique(iA, jL2)
                        End If
                    End If

                ' Polygons of any other kind are never linked.
                Case Else
                    Continue For

            End Select
        Next
        ' Start-side links are written first with section code 2, in the order iU1, jR1, jR2; each
        ' append grows pc by one slot with ReDim Preserve.
        If UBound(iU1) > 0 Or UBound(jR1) > 0 Or UBound(jR2) > 0 Then
            Dim Sec As Integer = 2
            For i = 1 To UBound(iU1)
                ReDim Preserve pc(UBound(pc) + 1)
                pc(UBound(pc)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Sec, iU1(i))
            Next
            For i = 1 To UBound(jR1)
                ReDim Preserve pc(UBound(pc) + 1)
                pc(UBound(pc)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Sec, jR1(i))
            Next

            For i = 1 To UBound(jR2)
                ReDim Preserve pc(UBound(pc) + 1)
                pc(UBound(pc)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Sec, jR2(i))
            Next
        End If
        ' End-side links follow with section code 1, in the order iD1, jL1, jL2, so a polygon that
        ' matches both ends appears twice, once under each code.
        If UBound(iD1) > 0 Or UBound(jL1) > 0 Or UBound(jL2) > 0 Then
            Dim Sec As Integer = 1
            For i = 1 To UBound(iD1)
                ReDim Preserve pc(UBound(pc) + 1)
                pc(UBound(pc)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Sec, iD1(i))
            Next
            For i = 1 To UBound(jL1)
                ReDim Preserve pc(UBound(pc) + 1)
                pc(UBound(pc)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Sec, jL1(i))
            Next

            For i = 1 To UBound(jL2)
                ReDim Preserve pc(UBound(pc) + 1)
                pc(UBound(pc)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(Sec, jL2(i))
            Next
        End If

        ' The caller receives the array including the unfilled slot 0.
        Return pc

    End Function
End Class
End Namespace
