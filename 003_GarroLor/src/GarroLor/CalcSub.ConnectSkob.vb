' Finds which other columns and beams the member pl touches at its start and at its end, and
' returns one connection record per touching member. Boxes for the member are built first, and the
' box nearest each end is kept. Every other polygon in Poly3D is then tested: columns by cutting
' the member's line with each side face, and beams by cutting the end boxes' long edges with the
' other beam's faces. A plain endpoint-distance check backs up the beam test. GirderGroupSettings
' is copied on entry and put back before returning, so it leaves with the value it had on entry.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports SCLib4.CoordTool
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' 部材の接続関係を検索  '2014/12/19 ADD オラクル対応　ＳＢＩＭ法と同じ
    ''' </summary>
    ''' <param name="pl">対象ポリゴンNo</param>
    ''' <param name="Pa">対象ポリゴン属性</param>
    ''' <param name="KOBPolygon">小梁の部材寸法配列</param>
    ''' <param name="GGGPolygon">大梁の部材寸法配列</param>
    ''' <param name="CCCPolygon">柱の部材寸法配列</param>
    ''' <param name="PPTPolygon">柱（3702）の部材寸法配列</param>
    Friend Shared Function FindConnectedPolygons(ByVal pl As Integer, ByVal Pa As Polygon3DArrayxStructure,
                                              ByVal KOBPolygon() As KOBTHAIxStructure,
                                              ByVal GGGPolygon() As GGGHAIxStructure,
                                              ByVal CCCPolygon() As CCCHAIxStructure,
                                              ByVal PPTPolygon() As PPTHAIxStructure) As Polygon3DArrayxStructure.Polygon3DConnect()
        ' OKx1, OKy11 and OKx12 receive the x, y and z of the latest line–plane intersection. The
        ' K*, S* and HK* groups each receive the four values CalcMartinNewell returns for one
        ' plane.
        Dim OKx1, OKy11, OKx12 As Double
        Dim Kx1, Ky11, Kx11, Ky12 As Double
        Dim Kx2, Ky21, Kx22, Ky22 As Double
        Dim Sx1, Sy21, Sx2, Sy22 As Double
        Dim HKx1, HKy11, HKx12, HKy12 As Double
        Dim SKx1, SKy21, SKx2 As Double
        ' CL starts with a single default element at index 0 that is never filled. Real connection
        ' records are appended from index 1, so callers get at least one element even when nothing
        ' connects.
        Dim CL As Polygon3DArrayxStructure.Polygon3DConnect() = New Polygon3DArrayxStructure.Polygon3DConnect(0) {}
        Dim Ks1x, Ks1y, Ks1z As Double
        Dim Ke1x, Ke1y, Ke1z As Double
        ' These single-element placeholders are handed to GetShariBoxCoordinate, which fills them.
        ' The first index selects a box and the second selects one of its corners 1 to 8.
        Dim X(0, 0), Y(0, 0), Z(0, 0) As Double
        Dim PKX() As Double = New Double(0) {}
        Dim PKY() As Double = New Double(0) {}
        Dim PKZ() As Double = New Double(0) {}
        Dim PHX() As Double = New Double(0) {}
        Dim PHY() As Double = New Double(0) {}
        Dim PHZ() As Double = New Double(0) {}
        Dim PKK(), PHK() As Integer

        '２００９／０３／２５ ADD 部材への包絡処理追加===========================================ここから
        Dim GGSSav As GGGSTAxStructure = GirderGroupSettings.Clone
        '２００９／０３／２５ ADD 部材への包絡処理追加===========================================ここまで

        Ks1x = Pa.SinSx
        ' Ks1 is the member's start point and Ke1 its end point, both read from the Sin
        ' coordinates. Every distance and intersection test below is measured against these two
        ' points.
        Ks1y = Pa.SinSy
        Ks1z = Pa.SinSz
        Ke1x = Pa.SinEx
        Ke1y = Pa.SinEy
        Ke1z = Pa.SinEz

        ' The code below treats the midpoint of corners 3 and 4 of each box as lying on the start
        ' side, and the midpoint of corners 7 and 8 as lying on the end side.
        Call CalcSub.GetShariBoxCoordinate(KOBPolygon, Pa, X, Y, Z)


        '１６個の座標から２個取り出して、各点からＰＯＣ１点までの距離の合計を求め
        '一番短い2点を使う。距離の合計が１対１対称で距離が同じでも、距離１が小さいほうを採用する
        ReDim PKX(8) '梁の始点 距離基準
        ReDim PKY(8)
        ReDim PKZ(8)
        ReDim PHX(8) '梁の終点 距離基準
        ReDim PHY(8)
        ReDim PHZ(8)

        ' PD1 and PD2 hold the smallest start-side and end-side distances found so far. They begin
        ' at Double.MaxValue, so the first box always wins.
        Dim PD1, PD2 As Double
        Dim PDD As Double
        PD1 = Double.MaxValue
        PD2 = Double.MaxValue
        ' For each box, the midpoint of corners 3–4 is measured to the start point and the
        ' midpoint of corners 7–8 to the end point. The 8 corners of the nearest box are copied
        ' into PK or PH. The two winners may be the same box.
        For i As Integer = 1 To UBound(X, 1)
            Dim ZX, ZY, ZZ As Double
            ZX = (X(i, 3) + X(i, 4)) / 2
            ZY = (Y(i, 3) + Y(i, 4)) / 2
            ZZ = (Z(i, 3) + Z(i, 4)) / 2
            PDD = CoordTool.PointPointDist3D(Ks1x, Ks1y, Ks1z, ZX, ZY, ZZ)

            ' The comparison is strict, so ties keep the earlier box. For example, if boxes 2 and
            ' 3 are both 0.0 from the start point, box 2 stays in PK.
            If PD1 > PDD Then
                PD1 = PDD
                For li As Integer = 1 To 8
                    PKX(li) = X(i, li)
                    PKY(li) = Y(i, li)
                    PKZ(li) = Z(i, li)
                Next
            End If
            ZX = (X(i, 7) + X(i, 8)) / 2
            ZY = (Y(i, 7) + Y(i, 8)) / 2
            ZZ = (Z(i, 7) + Z(i, 8)) / 2
            PDD = CoordTool.PointPointDist3D(Ke1x, Ke1y, Ke1z, ZX, ZY, ZZ)
            If PD2 > PDD Then
                PD2 = PDD
                For li As Integer = 1 To 8
                    PHX(li) = X(i, li)
                    PHY(li) = Y(i, li)
                    PHZ(li) = Z(i, li)
                Next

            End If
        Next

        Dim Kd1 = CoordTool.PointPointDegree(Ks1x, Ks1y, Ke1x, Ke1y) '梁主方向
        ' PKK collects members found at the start and PHK those found at the end. Index 0 holds 0
        ' and is skipped when building CL. Real polygon numbers are at least 1, so that slot never
        ' matches the Contains duplicate check.
        ReDim PKK(0) : ReDim PHK(0)
        Dim ExpUp As Double = Tolerance
        Dim ExpDown As Double = Tolerance
        ' Every polygon except pl itself is examined. BlnK and BlnH are reset for each one and
        ' mean the start or end is a candidate for contact with it.
        For i As Integer = 1 To Poly3D.PolygonCount
            '対象が柱か梁（大梁/小梁）の場合
            If i <> pl Then
                Dim BlnK, BlnH As Boolean
                BlnK = False : BlnH = False
                Select Case Poly3D.AllData.PolygonArray(i).LineID '線分のID
                    ' A column becomes a start candidate when Pa.FloorFrom lies in its
                    ' FloorFrom..FloorTo range, and an end candidate when Pa.FloorTo does. For
                    ' example, a column on floors 2 to 5 with Pa on floors 5 to 6 gives BlnK True
                    ' and BlnH False.
                    Case 3002, 3702 '柱部材   バイリニア追加３７

                        '取り付いていれば
                        '同じ位置の伏図のときアウト-柱は取り付かない
                        If Poly3D.AllData.PolygonArray(i).FloorFrom <= Pa.FloorFrom And Pa.FloorFrom <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                            BlnK = True
                        End If
                        If Poly3D.AllData.PolygonArray(i).FloorFrom <= Pa.FloorTo And Pa.FloorTo <= Poly3D.AllData.PolygonArray(i).FloorTo Then
                            BlnH = True
                        End If
                        ' If neither end lies in the column's floor range, no geometry is computed
                        ' for this column.
                        If Not (BlnK Or BlnH) Then Continue For
                        Dim ks2x, ks2y, ks2z As Double
                        Dim ke2x, ke2y, ke2z As Double
                        Dim CBX() As Double = New Double(0) {}
                        Dim CBY() As Double = New Double(0) {}
                        Dim CBZ() As Double = New Double(0) {}
                        Dim PX() As Double = New Double(0) {}
                        Dim PY() As Double = New Double(0) {}
                        Dim BlnK2, BlnH2 As Boolean
                        BlnK2 = False : BlnH2 = False
                        ks2x = Poly3D.AllData.PolygonArray(i).SinSx
                        ks2y = Poly3D.AllData.PolygonArray(i).SinSy
                        ks2z = Poly3D.AllData.PolygonArray(i).SinSz
                        ke2x = Poly3D.AllData.PolygonArray(i).SinEx
                        ke2y = Poly3D.AllData.PolygonArray(i).SinEy
                        ke2z = Poly3D.AllData.PolygonArray(i).SinEz

                        '柱をAREAで処理
                        Select Case Poly3D.AllData.PolygonArray(i).LineID
                            ' The column's box comes from CCCPolygon or PPTPolygon, depending on
                            ' its LineID. Corners 1 to 4 form one end face and corners 5 to 8 the
                            ' other.
                            Case CadLineID.ShasID
                                Call GetShasiBoxCoordinate(CCCPolygon, Poly3D.AllData.PolygonArray(i), CBX, CBY, CBZ, 0) '断面形状別に取得
                            Case CadLineID.SpstID
                                Call GetShasiBoxCoordinate(PPTPolygon, Poly3D.AllData.PolygonArray(i), CBX, CBY, CBZ) '断面形状別に取得
                        End Select

                        Dim HH As Integer
                        ' PX and PY start as the plan outline given by corners 1 to 4. For an
                        ' inclined column they are replaced below by the outline cut at the
                        ' intersection height.
                        HH = 4

                        '断面座標配列の数（１つに断面と面積で2枚の面の情報）
                        ReDim PX(HH)
                        ReDim PY(HH)
                        For ni As Integer = 1 To HH
                            PX(ni) = CBX(ni)
                            PY(ni) = CBY(ni)
                        Next

                        Dim ihz, HZ As Double
                        ' HZ and ihz are the lowest and highest z over all 8 corners. An
                        ' intersection outside this height range is ignored.
                        HZ = Double.MaxValue
                        ihz = Double.MinValue
                        For hxy As Integer = 1 To HH * 2
                            If HZ > CBZ(hxy) Then HZ = CBZ(hxy)
                            If ihz < CBZ(hxy) Then ihz = CBZ(hxy)
                        Next
                        Dim BlnD As Boolean
                        ' Each side face is spanned by corner hxy, the next corner and the
                        ' matching corner on the far face, with wrap-around. hxy = 1 uses corners
                        ' 1, 2 and 6. hxy = 4 wraps to corners 4, 1 and 5.
                        For hxy As Integer = 1 To HH
                            Dim hxy1, hxy2, hxy3 As Integer
                            hxy1 = hxy
                            hxy2 = hxy + 1
                            If hxy2 > HH Then
                                hxy2 = 1
                            End If
                            hxy3 = HH + hxy + 1
                            If hxy3 > HH * 2 Then
                                hxy3 = HH + 1
                            End If
                            Dim hxy4 As Integer = HH + hxy

                            ' The face plane is cut with the member's own line from Ks1 to Ke1. A
                            ' return of -1 means there is no intersection, and the face is passed
                            ' over.
                            CalcMartinNewell(CBX(hxy1), CBY(hxy1), CBZ(hxy1), CBX(hxy2), CBY(hxy2), CBZ(hxy2), CBX(hxy3), CBY(hxy3), CBZ(hxy3), Kx1, Ky11, Kx11, Ky12)
                            Dim KK As Integer
                            KK = CalcCrossLinePlane(Ks1x, Ks1y, Ks1z, Ke1x, Ke1y, Ke1z, Kx1, Ky11, Kx11, Ky12, OKx1, OKy11, OKx12)

                            If KK <> -1 Then
                                BlnD = False
                                '交点座標と面座標が合えば
                                If Not (OKx12 < HZ Or ihz < OKx12) Then
                                    '斜め面のとき
                                    If Math.Abs(ks2x - ke2x) > 0.00001 Or Math.Abs(ks2y - ke2y) > 0.00001 Then
                                        '交点の高さで面の再計算
                                        CalcMartinNewell(0, 0, OKx12, 1000, 0, OKx12, 0, 1000, OKx12, Sx1, Sy21, Sx2, Sy22)
                                        ' This runs only when the column's start and end differ in
                                        ' plan by more than 0.00001. Each vertical edge from
                                        ' corner ng to ng+4 is cut by the horizontal plane at the
                                        ' intersection height, built just above from three points.
                                        ' Where an edge misses the plane, the corner's own xy is
                                        ' kept. The shifted outline stays in PX/PY for the
                                        ' remaining faces.
                                        For ng As Integer = 1 To HH
                                            Dim KKS As Integer = CalcCrossLinePlane(CBX(ng), CBY(ng), CBZ(ng), CBX(HH + ng), CBY(HH + ng), CBZ(HH + ng), Sx1, Sy21, Sx2, Sy22, SKx1, SKy21, SKx2)
                                            '交点が合ったら
                                            If KKS <> -1 Then
                                                PX(ng) = SKx1 : PY(ng) = SKy21
                                            Else
                                                PX(ng) = CBX(ng) : PY(ng) = CBY(ng)
                                            End If
                                        Next
                                    End If
                                    ' The intersection must fall inside the column outline. The
                                    ' start or end then counts only if it is within Tolerance of
                                    ' that intersection, or if its own plan position also lies
                                    ' inside the outline.
                                    If CalcPointIntoRegion(PX, PY, OKx1, OKy11, True) Then
                                        If BlnK Then
                                            BlnD = False
                                            If CoordTool.PointPointDist3D(Ks1x, Ks1y, Ks1z, OKx1, OKy11, OKx12) <= Tolerance Then
                                                BlnD = True
                                            ElseIf CalcPointIntoRegion(PX, PY, Ks1x, Ks1y, True) Then
                                                BlnD = True
                                            End If
                                            If BlnD Then
                                                BlnK2 = True
                                                Dim isE As Boolean = System.Linq.Enumerable.Contains(PKK, i)
                                                If isE = False Then
                                                    ReDim Preserve PKK(UBound(PKK) + 1)
                                                    PKK(UBound(PKK)) = i
                                                End If
                                                ' Once the start connection is recorded, the face
                                                ' loop for this column ends, so no later face or
                                                ' end-side test runs for it.
                                                Exit For
                                            End If
                                        End If
                                        ' This is the same test for the end point Ke1, recording
                                        ' into PHK. Its Exit For likewise ends the face loop.
                                        If BlnH Then
                                            BlnD = False
                                            If CoordTool.PointPointDist3D(Ke1x, Ke1y, Ke1z, OKx1, OKy11, OKx12) <= Tolerance Then
                                                BlnD = True
                                            ElseIf CalcPointIntoRegion(PX, PY, Ke1x, Ke1y, True) Then
                                                BlnD = True
                                            End If
                                            If BlnD Then
                                                BlnH2 = True
                                                Dim isE As Boolean = System.Linq.Enumerable.Contains(PHK, i)
                                                If isE = False Then
                                                    ReDim Preserve PHK(UBound(PHK) + 1)
                                                    PHK(UBound(PHK)) = i
                                                End If
                                                Exit For
                                            End If
                                        End If

                                    End If
                                End If
                            End If

                            ' Once both ends are attached to this column, the remaining faces are
                            ' not tested.
                            If BlnK2 And BlnH2 Then
                                Exit For
                            End If
                        Next
                    ' A beam is pre-screened when Pa's start or end floor lies in its floor range.
                    ' It also passes when Pa's start or end height lies within its z span widened
                    ' by Tolerance. For example, a beam with z from 3.0 to 3.2 accepts heights
                    ' from 3.0 minus Tolerance up to 3.2 plus Tolerance.
                    Case 3102, 3202  '大梁,小梁部材
                        Dim MX(0, 0), MY(0, 0), MZ(0, 0) As Double
                        Dim DM As Double = Math.Min(Poly3D.AllData.PolygonArray(i).SinSz, Poly3D.AllData.PolygonArray(i).SinEz) - Tolerance
                        Dim DMa As Double = Math.Max(Poly3D.AllData.PolygonArray(i).SinSz, Poly3D.AllData.PolygonArray(i).SinEz) + Tolerance

                        If (Poly3D.AllData.PolygonArray(i).FloorFrom <= Pa.FloorFrom And Pa.FloorFrom <= Poly3D.AllData.PolygonArray(i).FloorTo) Or (Poly3D.AllData.PolygonArray(i).FloorFrom <= Pa.FloorTo And Pa.FloorTo <= Poly3D.AllData.PolygonArray(i).FloorTo) Or _
                            (Pa.SinSz >= DM And Pa.SinSz <= DMa) Or (Pa.SinEz >= DM And Pa.SinEz <= DMa) Then
                            Dim ks2x, ks2y, ks2z As Double
                            Dim ke2x, ke2y, ke2z As Double
                            Dim BlnK2, BlnH2 As Boolean
                            BlnK2 = False : BlnH2 = False
                            ks2x = Poly3D.AllData.PolygonArray(i).SinSx
                            ks2y = Poly3D.AllData.PolygonArray(i).SinSy
                            ks2z = Poly3D.AllData.PolygonArray(i).SinSz
                            ke2x = Poly3D.AllData.PolygonArray(i).SinEx
                            ke2y = Poly3D.AllData.PolygonArray(i).SinEy
                            ke2z = Poly3D.AllData.PolygonArray(i).SinEz
                            ' The other beam's boxes come from GGGPolygon or KOBPolygon, depending
                            ' on its LineID.
                            Select Case Poly3D.AllData.PolygonArray(i).LineID
                                Case CadLineID.SharID
                                    Call GetShariBoxCoordinate(GGGPolygon, Poly3D.AllData.PolygonArray(i), MX, MY, MZ)
                                Case CadLineID.SkobID
                                    '小梁の場合
                                    Call GetShariBoxCoordinate(KOBPolygon, Poly3D.AllData.PolygonArray(i), MX, MY, MZ)
                            End Select

                            '主方向に最短の２点を取得（2点の場合と4点の場合がある）
                            Dim PMX() As Double = New Double(0) {}
                            Dim PMY() As Double = New Double(0) {}
                            Dim PMZ() As Double = New Double(0) {}
                            Dim PMMX() As Double = New Double(0) {}
                            Dim PMMY() As Double = New Double(0) {}
                            Dim PMMZ() As Double = New Double(0) {}
                            ReDim PMX(8)
                            ReDim PMY(8)
                            ReDim PMZ(8)
                            ReDim PMMX(8)
                            ReDim PMMY(8)
                            ReDim PMMZ(8)
                            Dim PMD1 As Double = Double.MaxValue
                            Dim PMD2 As Double = Double.MaxValue
                            ' The selection is the same as for the member itself. PM gets the box
                            ' whose corner 3–4 midpoint is nearest the other beam's start, and PMM
                            ' the box whose corner 7–8 midpoint is nearest its end.
                            For im As Integer = 1 To UBound(MX, 1)
                                Dim MDD As Double
                                Dim ZX, ZY, ZZ As Double
                                ZX = (MX(im, 3) + MX(im, 4)) / 2
                                ZY = (MY(im, 3) + MY(im, 4)) / 2
                                ZZ = (MZ(im, 3) + MZ(im, 4)) / 2
                                MDD = CoordTool.PointPointDist3D(ks2x, ks2y, ks2z, ZX, ZY, ZZ)
                                If PMD1 > MDD Then
                                    PMD1 = MDD
                                    For li As Integer = 1 To 8
                                        PMX(li) = MX(im, li)
                                        PMY(li) = MY(im, li)
                                        PMZ(li) = MZ(im, li)
                                    Next
                                End If
                                ZX = (MX(im, 7) + MX(im, 8)) / 2
                                ZY = (MY(im, 7) + MY(im, 8)) / 2
                                ZZ = (MZ(im, 7) + MZ(im, 8)) / 2
                                MDD = CoordTool.PointPointDist3D(ke2x, ke2y, ke2z, ZX, ZY, ZZ)
                                If PMD2 > MDD Then
                                    PMD2 = MDD
                                    For li As Integer = 1 To 8
                                        PMMX(li) = MX(im, li)
                                        PMMY(li) = MY(im, li)
                                        PMMZ(li) = MZ(im, li)
                                    Next
                                End If
                            Next
                            ' HH3d gathers, through MinMax3D with Tolerance, corners 1–4 of PM,
                            ' corners 5–8 of PMM and both of the other beam's endpoints. Its
                            ' ranges serve as the coarse contact zone below.
                            Dim HH3d As New CoordTool.BoundingBox3D
                            For ni As Integer = 1 To 4
                                CoordTool.MinMax3D(New CoordTool.Point3D(PMX(ni), PMY(ni), PMZ(ni)), Tolerance, HH3d)
                            Next
                            For ni As Integer = 5 To 8
                                CoordTool.MinMax3D(New CoordTool.Point3D(PMMX(ni), PMMY(ni), PMMZ(ni)), Tolerance, HH3d)
                            Next

                            ' Adding the endpoints keeps the zone covering the beam's line even
                            ' where the chosen boxes fall short of it.
                            CoordTool.MinMax3D(New CoordTool.Point3D(ks2x, ks2y, ks2z), Tolerance, HH3d)
                            CoordTool.MinMax3D(New CoordTool.Point3D(ke2x, ke2y, ke2z), Tolerance, HH3d)


                            ' The start becomes a candidate when the floor or height test passes
                            ' and the start point, or any of corners 1 to 4 of PK, lies inside the
                            ' zone in plan.
                            If (Poly3D.AllData.PolygonArray(i).FloorFrom <= Pa.FloorFrom And Pa.FloorFrom <= Poly3D.AllData.PolygonArray(i).FloorTo) Or
                        (Pa.SinSz >= HH3d.Zmin And Pa.SinSz <= HH3d.Zmax) Or (Pa.SinEz >= HH3d.Zmin And Pa.SinEz <= HH3d.Zmax) Then
                                If ((HH3d.Xmin <= Ks1x And Ks1x <= HH3d.Xmax) And (HH3d.Ymin <= Ks1y And Ks1y <= HH3d.Ymax)) Then
                                    BlnK = True
                                ElseIf (HH3d.Xmin <= PKX(1) And PKX(1) <= HH3d.Xmax) And (HH3d.Ymin <= PKY(1) And PKY(1) <= HH3d.Ymax) Then
                                    BlnK = True
                                ElseIf (HH3d.Xmin <= PKX(2) And PKX(2) <= HH3d.Xmax) And (HH3d.Ymin <= PKY(2) And PKY(2) <= HH3d.Ymax) Then
                                    BlnK = True
                                ElseIf (HH3d.Xmin <= PKX(3) And PKX(3) <= HH3d.Xmax) And (HH3d.Ymin <= PKY(3) And PKY(3) <= HH3d.Ymax) Then
                                    BlnK = True
                                ElseIf (HH3d.Xmin <= PKX(4) And PKX(4) <= HH3d.Xmax) And (HH3d.Ymin <= PKY(4) And PKY(4) <= HH3d.Ymax) Then
                                    BlnK = True
                                End If
                            End If


                            ' The end becomes a candidate by the same rule, using Ke1 and corners
                            ' 5 to 8 of PH.
                            If (Poly3D.AllData.PolygonArray(i).FloorFrom <= Pa.FloorTo And Pa.FloorTo <= Poly3D.AllData.PolygonArray(i).FloorTo) Or
                        (Pa.SinSz >= HH3d.Zmin And Pa.SinSz <= HH3d.Zmax) Or (Pa.SinEz >= HH3d.Zmin And Pa.SinEz <= HH3d.Zmax) Then
                                If ((HH3d.Xmin <= Ke1x And Ke1x <= HH3d.Xmax) And (HH3d.Ymin <= Ke1y And Ke1y <= HH3d.Ymax)) Then
                                    BlnH = True
                                ElseIf (HH3d.Xmin <= PHX(5) And PHX(5) <= HH3d.Xmax) And (HH3d.Ymin <= PHY(5) And PHY(5) <= HH3d.Ymax) Then
                                    BlnH = True
                                ElseIf (HH3d.Xmin <= PHX(6) And PHX(6) <= HH3d.Xmax) And (HH3d.Ymin <= PHY(6) And PHY(6) <= HH3d.Ymax) Then
                                    BlnH = True
                                ElseIf (HH3d.Xmin <= PHX(7) And PHX(7) <= HH3d.Xmax) And (HH3d.Ymin <= PHY(7) And PHY(7) <= HH3d.Ymax) Then
                                    BlnH = True
                                ElseIf (HH3d.Xmin <= PHX(8) And PHX(8) <= HH3d.Xmax) And (HH3d.Ymin <= PHY(8) And PHY(8) <= HH3d.Ymax) Then
                                    BlnH = True
                                End If
                            End If

                            Dim SSx1, SSy1, SSx2, SSy2, SSx12 As Double

                            '大梁,小梁の処理
                            If Not (BlnK = False And BlnH = False) Then
                                ' Edge j runs from corner j to corner j+4 of the member's box,
                                ' along its length. The start side walks it from j to j+4 and the
                                ' end side walks it backwards. For example, j = 2 gives 2→6 at the
                                ' start and 6→2 at the end.
                                For j As Integer = 1 To 4
                                    Dim st As Integer
                                    st = j
                                    Dim en As Integer
                                    en = j + 4
                                    Dim stH As Integer
                                    stH = j + 4
                                    Dim enH As Integer
                                    enH = j
                                    ' Every box of the other beam is tried against the current
                                    ' edge. The first contact found for each end stops further
                                    ' tries for that end.
                                    For k As Integer = 1 To UBound(MX, 1)
                                        Dim SnX() As Double = New Double(0) {}
                                        Dim SnY() As Double = New Double(0) {}
                                        ReDim SnX(4)
                                        ReDim SnY(4)
                                        ' SnX/SnY list corners 3, 4, 8 and 7 in that order, so
                                        ' they trace the box's closed outline in plan.
                                        ' Intersections must land inside this outline.
                                        SnX(1) = MX(k, 3)
                                        SnY(1) = MY(k, 3)
                                        SnX(2) = MX(k, 4)
                                        SnY(2) = MY(k, 4)
                                        SnX(3) = MX(k, 8)
                                        SnY(3) = MY(k, 8)
                                        SnX(4) = MX(k, 7)
                                        SnY(4) = MY(k, 7)

                                        ' Four face planes are formed here, through corners 1-4-8,
                                        ' 2-6-7, 1-5-6 and 3-7-8. Only the first two are used in
                                        ' the edge tests below.
                                        CoordTool.CalcMartinNewell(MX(k, 1), MY(k, 1), MZ(k, 1), MX(k, 4), MY(k, 4), MZ(k, 4), MX(k, 8), MY(k, 8), MZ(k, 8), Kx1, Ky11, Kx11, Ky12)
                                        CoordTool.CalcMartinNewell(MX(k, 2), MY(k, 2), MZ(k, 2), MX(k, 6), MY(k, 6), MZ(k, 6), MX(k, 7), MY(k, 7), MZ(k, 7), Kx2, Ky21, Kx22, Ky22)
                                        CoordTool.CalcMartinNewell(MX(k, 1), MY(k, 1), MZ(k, 1), MX(k, 5), MY(k, 5), MZ(k, 5), MX(k, 6), MY(k, 6), MZ(k, 6), Sx1, Sy21, Sx2, Sy22)
                                        CoordTool.CalcMartinNewell(MX(k, 3), MY(k, 3), MZ(k, 3), MX(k, 7), MY(k, 7), MZ(k, 7), MX(k, 8), MY(k, 8), MZ(k, 8), HKx1, HKy11, HKx12, HKy12)

                                        Dim P1x, P1y, P1z As Double
                                        P1x = (MX(k, 1) + MX(k, 2) + MX(k, 3) + MX(k, 4) + MX(k, 5) + MX(k, 6) + MX(k, 7) + MX(k, 8)) / 8
                                        P1y = (MY(k, 1) + MY(k, 2) + MY(k, 3) + MY(k, 4) + MY(k, 5) + MY(k, 6) + MY(k, 7) + MY(k, 8)) / 8
                                        P1z = (MZ(k, 1) + MZ(k, 2) + MZ(k, 3) + MZ(k, 4) + MZ(k, 5) + MZ(k, 6) + MZ(k, 7) + MZ(k, 8)) / 8
                                        ' When the box centre lies within 0.00001 of a plane, that
                                        ' plane is rebuilt from a different corner triple: 1-2-6
                                        ' or 3-4-8.
                                        Dim HsDist As Double = CoordTool.PlanePointDist(Sx1, Sy21, Sx2, Sy22, P1x, P1y, P1z)
                                        If HsDist < 0.00001 Then
                                            CoordTool.CalcMartinNewell(MX(k, 1), MY(k, 1), MZ(k, 1), MX(k, 2), MY(k, 2), MZ(k, 2), MX(k, 6), MY(k, 6), MZ(k, 6), Sx1, Sy21, Sx2, Sy22)
                                        End If
                                        Dim HHsDist As Double = CoordTool.PlanePointDist(HKx1, HKy11, HKx12, HKy12, P1x, P1y, P1z)
                                        If HHsDist < 0.00001 Then
                                            CoordTool.CalcMartinNewell(MX(k, 3), MY(k, 3), MZ(k, 3), MX(k, 4), MY(k, 4), MZ(k, 4), MX(k, 8), MY(k, 8), MZ(k, 8), HKx1, HKy11, HKx12, HKy12)
                                        End If


                                        ' Skipped once the start is already connected. Otherwise
                                        ' the start-side edge is cut with each of the two face
                                        ' planes in turn.
                                        If BlnK = True And BlnK2 = False Then
                                            Dim JJJ As Integer
                                            For JJJ = 1 To 2
                                                Dim HKX As Double
                                                Dim HKY As Double
                                                Dim HKZ As Double
                                                Dim HKK As Double
                                                '交点平面と交点と向きを選択
                                                Select Case JJJ
                                                    Case 1
                                                        HKX = Kx1
                                                        HKY = Ky11
                                                        HKZ = Kx11
                                                        HKK = Ky12
                                                    Case 2
                                                        HKX = Kx2
                                                        HKY = Ky21
                                                        HKZ = Kx22
                                                        HKK = Ky22
                                                End Select
                                                Dim KK As Integer = CalcCrossLinePlane(PKX(st), PKY(st), PKZ(st), PKX(en), PKY(en), PKZ(en), HKX, HKY, HKZ, HKK, OKx1, OKy11, OKx12)

                                                If KK <> -1 Then
                                                    '交点座標と面座標が合えば
                                                    If CalcPointIntoRegion(SnX, SnY, OKx1, OKy11, True) Then
                                                        Dim Bln As Boolean = False
                                                        ' A hit inside the outline counts only if the edge's
                                                        ' starting corner is within Tolerance of the hit or
                                                        ' itself lies inside the outline in plan.
                                                        If CoordTool.PointPointDist3D(PKX(st), PKY(st), PKZ(st), OKx1, OKy11, OKx12) <= Tolerance Then
                                                            Bln = True
                                                        ElseIf CalcPointIntoRegion(SnX, SnY, PKX(st), PKY(st), True) Then
                                                            Bln = True
                                                        End If
                                                        If Bln Then
                                                            BlnK2 = True
                                                            Dim isE As Boolean = System.Linq.Enumerable.Contains(PKK, i)
                                                            If isE = False Then
                                                                ReDim Preserve PKK(UBound(PKK) + 1)
                                                                PKK(UBound(PKK)) = i
                                                            End If
                                                            ' The first accepted plane stops the two-plane loop
                                                            ' for the start side.
                                                            Exit For
                                                        End If

                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' The end side repeats the test with PH and the reversed
                                        ' edge stH→enH, recording into PHK.
                                        If BlnH = True And BlnH2 = False Then
                                            Dim JJJ As Integer
                                            For JJJ = 1 To 2
                                                Dim HKX As Double
                                                Dim HKY As Double
                                                Dim HKZ As Double
                                                Dim HKK As Double
                                                '交点平面と交点と向きを選択
                                                Select Case JJJ
                                                    Case 1
                                                        HKX = Kx1
                                                        HKY = Ky11
                                                        HKZ = Kx11
                                                        HKK = Ky12
                                                    Case 2
                                                        HKX = Kx2
                                                        HKY = Ky21
                                                        HKZ = Kx22
                                                        HKK = Ky22
                                                End Select
                                                Dim KK As Integer = CalcCrossLinePlane(PHX(stH), PHY(stH), PHZ(stH), PHX(enH), PHY(enH), PHZ(enH), HKX, HKY, HKZ, HKK, OKx1, OKy11, OKx12)
                                                If KK <> -1 Then
                                                    '交点座標と面座標が合えば
                                                    If CalcPointIntoRegion(SnX, SnY, OKx1, OKy11, True) Then
                                                        Dim Bln As Boolean = False
                                                        If CoordTool.PointPointDist3D(PHX(stH), PHY(stH), PHZ(stH), OKx1, OKy11, OKx12) <= Tolerance Then
                                                            Bln = True
                                                        ElseIf CalcPointIntoRegion(SnX, SnY, PHX(stH), PHY(stH), True) Then
                                                            Bln = True
                                                        End If
                                                        If Bln Then
                                                            BlnH2 = True
                                                            Dim isE As Boolean = System.Linq.Enumerable.Contains(PHK, i)
                                                            If isE = False Then
                                                                ReDim Preserve PHK(UBound(PHK) + 1)
                                                                PHK(UBound(PHK)) = i
                                                            End If
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' The box loop and then the edge loop end as soon as every
                                        ' end that was a candidate has been connected.
                                        If (BlnK = False Or (BlnK = True And BlnK2 = True)) And _
                                            (BlnH = False Or (BlnH = True And BlnH2 = True)) Then Exit For
                                    Next

                                    If (BlnK = False Or (BlnK = True And BlnK2 = True)) And _
                                        (BlnH = False Or (BlnH = True And BlnH2 = True)) Then Exit For
                                Next
                            End If


                            '全ての梁交わる点が梁外にある場合の開始終了があるとき
                            If BlnK2 = False Then
                                If BlnK Then
                                    Dim RR1 As Double = CoordTool.PointPointDist3D(Ks1x, Ks1y, Ks1z, ks2x, ks2y, ks2z)
                                    Dim RR2 As Double = CoordTool.PointPointDist3D(Ks1x, Ks1y, Ks1z, ke2x, ke2y, ke2z)
                                    If (RR1 <= Tolerance) Or (RR2 <= Tolerance) Then
                                        BlnK2 = True
                                        Dim isE As Boolean = System.Linq.Enumerable.Contains(PKK, i)
                                        If isE = False Then
                                            ReDim Preserve PKK(UBound(PKK) + 1)
                                            PKK(UBound(PKK)) = i
                                        End If
                                    End If
                                End If
                            End If
                            If BlnH2 = False Then
                                If BlnH Then
                                    Dim RR1 As Double = CoordTool.PointPointDist3D(Ke1x, Ke1y, Ke1z, ks2x, ks2y, ks2z)
                                    Dim RR2 As Double = CoordTool.PointPointDist3D(Ke1x, Ke1y, Ke1z, ke2x, ke2y, ke2z)
                                    If (RR1 <= Tolerance) Or (RR2 <= Tolerance) Then
                                        BlnH2 = True
                                        Dim isE As Boolean = System.Linq.Enumerable.Contains(PHK, i)
                                        If isE = False Then
                                            ReDim Preserve PHK(UBound(PHK) + 1)
                                            PHK(UBound(PHK)) = i
                                        End If
                                    End If
                                End If
                            End If
                        End If
                End Select
            End If
        Next

        ' Start contacts are tagged 1. For example, PKK = {0, 12, 15} and PHK = {0, 20} give CL =
        ' {default, (1, 12), (1, 15), (2, 20)}.
        If UBound(PKK) > 0 Then
            Dim cKK As Integer = 1
            For i As Integer = 1 To UBound(PKK)
                ReDim Preserve CL(UBound(CL) + 1)
                CL(UBound(CL)) = New Polygon3DArrayxStructure.Polygon3DConnect(cKK, PKK(i))
            Next
        End If
        If UBound(PHK) > 0 Then
            ' End contacts are tagged 2 and come after all start contacts, each member number once
            ' per end.
            Dim cHK As Integer = 2
            For i As Integer = 1 To UBound(PHK)
                ReDim Preserve CL(UBound(CL) + 1)
                CL(UBound(CL)) = New Polygon3DArrayxStructure.Polygon3DConnect(cHK, PHK(i))
            Next
        End If

        '２００９／０３／２５ ADD 部材への包絡処理追加===========================================ここから
        GirderGroupSettings = GGSSav.Clone
        '２００９／０３／２５ ADD 部材への包絡処理追加===========================================ここまで

        Return CL
    End Function


End Class
End Namespace
