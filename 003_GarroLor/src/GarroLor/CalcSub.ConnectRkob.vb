' Finds which other polygons touch the start or the end of a source member and returns them as
' connection records, with tag 1 for the start and tag 2 for the end. The source's box rows are
' read through SetDataClass.SetPolygonPoint. The row nearest each end point is kept for the later
' tests. Each other polygon whose floor range covers the source's FloorFrom or FloorTo is then
' tested by a routine chosen by its LineID. SharID and RharID use a crossing of the S→E line with
' the side faces. ShasID and RhasID use a plan bounding-box prefilter followed by
' edge-against-face crossings. Matches collect in two index lists whose slot 0 is unused, and
' these are flattened into the result with all start matches first.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' 始点終点の接続点を検索メイン
    ''' </summary>
    ''' <param name="selfIndex">辺番号(自身を省く為)</param>
    ''' <param name="source">辺情報</param>
    ''' <remarks>接続されている面情報を取得する</remarks>
    Friend Shared Function FindConnectedPolygons(ByVal selfIndex As Integer, ByVal source As FileFormat.Polygon3DArrayxStructure) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()

        ' Tx, Ty and Tz are scratch outputs shared by every line-plane crossing and axis rotation
        ' below. Their value holds only until the next call that fills them.
        Dim Tx As Double
        Dim Ty As Double
        Dim Tz As Double

        ' J is where the source line S→E crosses a side-face plane in the SharID/RharID branch. It
        ' is read only after a call that did not return -1.
        Dim Jx As Double
        Dim Jy As Double
        Dim Jz As Double

        ' r is the result. ReDim r(0) leaves one default element at index 0, so real entries start
        ' at index 1, and a search with no matches returns a one-element array.
        Dim r() As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect

        ReDim r(0)

        Dim Sx As Double
        Dim Sy As Double
        Dim Sz As Double

        Dim Ex As Double
        Dim Ey As Double
        Dim Ez As Double

        ' The start point serves both as the first end of the S→E line and as the reference for
        ' the nearest-row and tolerance tests of the start side.
        Sx = source.SinSx
        Sy = source.SinSy
        Sz = source.SinSz

        ' The end point plays the same roles for the end side.
        Ex = source.SinEx
        Ey = source.SinEy
        Ez = source.SinEz

        ' The code reads these arrays as rows 1 to UBound and columns 1 to 8. Corners 1–4 form one
        ' end face and corners 5–8 the other, with corner k on one face paired with corner k+4 on
        ' the other.
        Dim xx1(0, 0) As Double                 '元のポインタデータの記録
        Dim xy1(0, 0) As Double
        Dim xz1(0, 0) As Double

        '面情報ポインタを取得する
        SetDataClass.SetPolygonPoint(source, xx1, xy1, xz1)

        ' Receives a copy of the source row whose 3–4 edge midpoint lies nearest S. Index 0 stays
        ' unused, and if the source has no rows the loop below never runs and all eight values
        ' stay 0.
        Dim rr1(8) As Double                    '新しいポインタデータを入れる配列X
        Dim ry1(8) As Double                    '新しいポインタデータを入れる配列Y
        Dim rz1(8) As Double                    '新しいポインタデータを入れる配列Z

        ' Receives a copy of the source row whose 7–8 edge midpoint lies nearest E. The end-side
        ' tests of the ShasID/RhasID branch use its corners 5 to 8.
        Dim hr1(8) As Double                    '検索終点のジョイントを求める
        Dim hy1(8) As Double                    '検索終点のジョイントを求める
        Dim hz1(8) As Double                    '検索終点のジョイントを求める

        Dim L As Double, M As Double, i As Double, ir As Double

        ' L and M hold the smallest distances seen so far. Starting at Double.MaxValue lets the
        ' first row always win, and the strict comparison keeps the earlier row on a tie.
        L = Double.MaxValue
        M = Double.MaxValue
        For cc As Integer = 1 To UBound(xx1)

            ' For example, vertex 3 at x=4 and vertex 4 at x=6 give a midpoint x of 5. The row
            ' whose 3D midpoint is closest to S is kept.
            i = (xx1(cc, 3) + xx1(cc, 4)) / 2           '面のX中点距離を求める
            ir = (xy1(cc, 3) + xy1(cc, 4)) / 2
            Dim id As Double = (xz1(cc, 3) + xz1(cc, 4)) / 2
            Dim L1 As Double = CoordTool.PointPointDist3D(Sx, Sy, Sz, i, ir, id)
            If L > L1 Then
                L = L1
                For jj As Integer = 1 To 8
                    rr1(jj) = xx1(cc, jj)
                    ry1(jj) = xy1(cc, jj)
                    rz1(jj) = xz1(cc, jj)
                Next
            End If

            ' The same selection is made for the end, using the 7–8 midpoint against E. One row
            ' can be chosen for both ends.
            i = (xx1(cc, 7) + xx1(cc, 8)) / 2           '面のX中点距離を求める
            ir = (xy1(cc, 7) + xy1(cc, 8)) / 2
            id = (xz1(cc, 7) + xz1(cc, 8)) / 2
            Dim M1 As Double = CoordTool.PointPointDist3D(Ex, Ey, Ez, i, ir, id)
            If M > M1 Then
                M = M1
                For jj As Integer = 1 To 8
                    hr1(jj) = xx1(cc, jj)
                    hy1(jj) = xy1(cc, jj)
                    hz1(jj) = xz1(cc, jj)
                Next
            End If
        Next

        Dim Rad As Double
        ' Rad is the plan direction from S to E as PointPointDegree gives it. It is later passed
        ' to AxisRotate so the square sections of other members are turned to follow the source's
        ' direction.
        Rad = CoordTool.PointPointDegree(Sx, Sy, Ex, Ey)

        Dim en() As Integer, em() As Integer
        ' en collects the indices of polygons connected at the start and em those connected at the
        ' end. Slot 0 holds 0 and is never emitted, and because cx starts at 1 the Contains checks
        ' are never matched by it.
        ReDim en(0), em(0)

        Dim xk, xj As Double

        xk = Tolerance
        xj = Tolerance

        '点データが取れた所から終点を求める
        For cx As Integer = 1 To Poly3D.PolygonCount
            ' selfIndex must be the source's own position in PolygonArray, or the source could be
            ' reported as connected to itself.
            If cx <> selfIndex Then

                ' Dim with an initializer inside the loop resets these flags on every pass. st
                ' means the source's FloorFrom lies within this polygon's floor range, and ed
                ' means the same for FloorTo.
                Dim st As Boolean = False
                Dim ed As Boolean = False

                ' Only the four LineIDs in the cases below are ever tested. A polygon of any other
                ' line type falls through and never appears in the result.
                Select Case Poly3D.AllData.PolygonArray(cx).LineID

                    Case CadLineID.SharID, CadLineID.RharID 'Rsunauchi
                        ' Both range checks are inclusive. With this polygon on floors 2 to 4, a
                        ' source FloorFrom of 4 sets st, while a FloorTo of 5 leaves ed False.
                        If Poly3D.AllData.PolygonArray(cx).FloorFrom <= source.FloorFrom And source.FloorFrom <= Poly3D.AllData.PolygonArray(cx).FloorTo Then st = True
                        If Poly3D.AllData.PolygonArray(cx).FloorFrom <= source.FloorTo And source.FloorTo <= Poly3D.AllData.PolygonArray(cx).FloorTo Then ed = True

                        '開始と終点ともに範囲外の場合は除去する
                        If st = False And ed = False Then
                            ' The GoTo skips straight to the label before Next cx when neither end
                            ' of the source lies on this polygon's floors.
                            GoTo nxt
                        End If

                        ' These are the candidate's own start and end. In this branch they only
                        ' decide whether the candidate moves in plan or stands vertical.
                        Dim usx As Double = 0
                        Dim usy As Double = 0
                        Dim usz As Double = 0
                        Dim uex As Double = 0
                        Dim uey As Double = 0
                        Dim uez As Double = 0
                        Dim xx(0, 0) As Double                 '元のポインタデータの記録
                        Dim xy(0, 0) As Double
                        Dim xz(0, 0) As Double
                        ' xxt and xyt hold the candidate's four-point section in plan, at indices
                        ' 1 to 4. This is the region that the crossing point J must fall inside.
                        Dim xxt() As Double
                        Dim xyt() As Double
                        ' These flags end the row loop once either end of the source has matched
                        ' on this candidate.
                        Dim startFound As Boolean = False            '開始点が含まれた場合、trueに変化する
                        Dim endFound As Boolean = False

                        usx = Poly3D.AllData.PolygonArray(cx).SinSx
                        usy = Poly3D.AllData.PolygonArray(cx).SinSy
                        usz = Poly3D.AllData.PolygonArray(cx).SinSz

                        uex = Poly3D.AllData.PolygonArray(cx).SinEx
                        uey = Poly3D.AllData.PolygonArray(cx).SinEy
                        uez = Poly3D.AllData.PolygonArray(cx).SinEz
                        '面情報ポインタを取得する
                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(cx), xx, xy, xz)

                        Dim vtx As Double, vty As Double, vtz As Double

                        '面の数だけ移動した点を射影するため移動する
                        Dim nn As Integer = UBound(xx, 1)
                        ' Rows of the candidate are tested in order. The loop stops at the first
                        ' row on which either end matches.
                        For j As Integer = 1 To nn

                            Dim ax As Double, ay As Double, az As Double
                            Dim bx As Double, by As Double, bz As Double

                            ' A first column of -1 marks a row stored as a centre line plus size.
                            ' Column 1 holds the start centre, column 2 the end centre, and
                            ' xy(j,0) the half-width ta. The row is expanded here into eight box
                            ' corners.
                            If xx(j, 0) = -1 Then

                                Dim ta As Double = xy(j, 0)
                                ax = xx(j, 1) '中心座標
                                ay = xy(j, 1)
                                az = xz(j, 1)

                                bx = xx(j, 2) '中心座標
                                by = xy(j, 2)
                                bz = xz(j, 2)

                                ' ReDim Preserve may only grow the last dimension, which is the
                                ' only one grown here. Without this step, the writes to columns
                                ' 3–8 would be out of range for rows that arrive with fewer
                                ' columns.
                                If UBound(xx, 2) < 8 Then
                                    ReDim Preserve xx(nn, 8)
                                    ReDim Preserve xy(nn, 8)
                                    ReDim Preserve xz(nn, 8)
                                End If

                                ' Corners 1–4 form a square of side 2*ta around the start centre
                                ' at its Z. For example, centre (10,20) with ta 5 gives (5,15),
                                ' (15,15), (15,25) and (5,25). Corners 5–8 repeat this around the
                                ' end centre.
                                xx(j, 1) = ax - ta
                                xy(j, 1) = ay - ta
                                xz(j, 1) = az
                                xx(j, 2) = ax + ta
                                xy(j, 2) = ay - ta
                                xz(j, 2) = az
                                xx(j, 3) = ax + ta
                                xy(j, 3) = ay + ta
                                xz(j, 3) = az
                                xx(j, 4) = ax - ta
                                xy(j, 4) = ay + ta
                                xz(j, 4) = az

                                xx(j, 5) = bx - ta
                                xy(j, 5) = by - ta
                                xz(j, 5) = bz
                                xx(j, 6) = bx + ta
                                xy(j, 6) = by - ta
                                xz(j, 6) = bz
                                xx(j, 7) = bx + ta
                                xy(j, 7) = by + ta
                                xz(j, 7) = bz
                                xx(j, 8) = bx - ta
                                xy(j, 8) = by + ta
                                xz(j, 8) = bz

                                'OK線形で回転している
                                If Abs(Rad) > 0.00001 And (Abs(ax - bx) < 0.00001 And Abs(ay - by) < 0.00001) Then
                                    For z1 As Integer = 1 To 8
                                        CoordTool.AxisRotate(xx(j, z1), xy(j, z1), xz(j, z1), ax, ay, az, bx, by, bz, Rad, vtx, vty, vtz)
                                        xx(j, z1) = vtx
                                        xy(j, z1) = vty
                                        xz(j, z1) = vtz
                                    Next
                                End If

                            End If

                            Dim x1 As Double, xa As Double

                            Dim ii As Integer
                            ' ii is fixed at 4, so every row is treated as a four-sided section
                            ' with eight corners.
                            ii = 4

                            ' The section starts as the plan of corners 1–4. For a candidate that
                            ' does not move in plan, this stays the outline used for the
                            ' containment test.
                            ReDim xxt(ii)
                            ReDim xyt(ii)

                            '4角形だと4点のため、4角形のときは4になる
                            For pn As Integer = 1 To ii
                                xxt(pn) = xx(j, pn)
                                xyt(pn) = xy(j, pn)
                            Next
                            ' x1 and xa become the lowest and highest Z over all eight corners. A
                            ' crossing point outside that band is ignored.
                            x1 = Double.MaxValue
                            xa = Double.MinValue

                            For pn As Integer = 1 To ii * 2
                                If x1 > xz(j, pn) Then
                                    x1 = xz(j, pn)
                                End If
                                If xa < xz(j, pn) Then
                                    xa = xz(j, pn)
                                End If
                            Next pn

                            ' Each pn picks one side face through corners pn, pn+1 and pn+5, with
                            ' wrap-around. For pn=1 this is corners 1, 2 and 6. For pn=4 the
                            ' indices 4, 5 and 9 wrap to 4, 1 and 5.
                            For pn As Integer = 1 To ii
                                Dim x As Integer = pn
                                Dim y As Integer = pn + 1
                                If y > ii Then
                                    y = 1
                                End If

                                Dim z As Integer = ii + pn + 1
                                If z > ii * 2 Then
                                    z = ii + 1
                                End If

                                Dim xz2 As Integer = ii + pn

                                Dim rx As Double, ry As Double, rz As Double, lx As Double

                                ' The three corners give the side face's plane coefficients rx,
                                ' ry, rz and lx. The source line is then cut against that plane.
                                CoordTool.CalcMartinNewell(xx(j, x), xy(j, x), xz(j, x), xx(j, y), xy(j, y), xz(j, y), xx(j, z), xy(j, z), xz(j, z), rx, ry, rz, lx)
                                '求める始点と終点が面と交差している
                                Dim a1 = CoordTool.CalcCrossLinePlane(Sx, Sy, Sz, Ex, Ey, Ez, rx, ry, rz, lx, Jx, Jy, Jz)

                                ' A return of -1 is treated as no crossing between the S→E line
                                ' and this face plane. J is only used on the other path.
                                If a1 <> -1 Then
                                    Dim rat As Boolean = False

                                    ' The crossing point must lie within the Z band of the
                                    ' candidate's corners before any plan test is made.
                                    If Not (Jz < x1 Or xa < Jz) Then

                                        ' When the candidate's start and end differ in X or Y by
                                        ' more than 0.00001, its section is rebuilt at the height
                                        ' Jz. For a member that runs in plan, the outline seen in
                                        ' plan depends on where it is cut.
                                        If Abs(usx - uex) > 0.00001 Or Abs(usy - uey) > 0.00001 Then
                                            If xx(j, 0) = -1 Then
                                                Dim ta As Double = xy(j, 0)
                                                Dim pa As Double, pb As Double, pc As Double, pd As Double
                                                ' The points (0,0,Jz), (1000,0,Jz) and (0,1000,Jz)
                                                ' define the horizontal plane at height Jz.
                                                CoordTool.CalcMartinNewell(0, 0, Jz, 1000, 0, Jz, 0, 1000, Jz, pa, pb, pc, pd)
                                                ' The centre line a→b is cut by that plane to find
                                                ' the section centre T, and the square of half-width
                                                ' ta is redrawn around it. If the cut returns -1,
                                                ' the outline stays as corners 1–4.
                                                Dim a2 = CoordTool.CalcCrossLinePlane(ax, ay, az, bx, by, bz, pa, pb, pc, pd, Tx, Ty, Tz)
                                                If a2 <> -1 Then
                                                    xxt(1) = Tx - ta
                                                    xyt(1) = Ty - ta
                                                    xxt(2) = Tx + ta
                                                    xyt(2) = Ty - ta
                                                    xxt(3) = Tx + ta
                                                    xyt(3) = Ty + ta
                                                    xxt(4) = Tx - ta
                                                    xyt(4) = Ty + ta
                                                    'OK線形で回転している
                                                    If Abs(Rad) > 0.00001 Then
                                                        For z1 As Integer = 1 To 4
                                                            ' Z is passed as the section height Jz and only the
                                                            ' rotated X and Y are kept, because the section is
                                                            ' tested in plan. Tx, Ty and Tz are reused as
                                                            ' outputs, so the centre found above is overwritten
                                                            ' here.
                                                            CoordTool.AxisRotate(xxt(z1), xyt(z1), Jz, ax, ay, az, bx, by, bz, Rad, Tx, Ty, Tz)
                                                            xxt(z1) = Tx
                                                            xyt(z1) = Ty
                                                        Next
                                                    End If
                                                End If
                                            Else

                                                Dim pa As Double, pb As Double, pc As Double, pd As Double

                                                ' For ordinary rows, each long edge from corner z1
                                                ' to corner z1+4 is cut by the plane at Jz. Where an
                                                ' edge gives no cut, the corner from face 1–4 is
                                                ' kept, so the outline can mix cut points and
                                                ' original corners.
                                                CoordTool.CalcMartinNewell(0, 0, Jz, 1000, 0, Jz, 0, 1000, Jz, pa, pb, pc, pd)

                                                For z1 As Integer = 1 To ii
                                                    If CoordTool.CalcCrossLinePlane(xx(j, z1), xy(j, z1), xz(j, z1), xx(j, ii + z1), xy(j, ii + z1), xz(j, ii + z1), pa, pb, pc, pd, Tx, Ty, Tz) <> -1 Then
                                                        xxt(z1) = Tx
                                                        xyt(z1) = Ty
                                                    Else
                                                        xxt(z1) = xx(j, z1)
                                                        xyt(z1) = xy(j, z1)
                                                    End If
                                                Next
                                            End If
                                        End If

                                        ' J must fall inside the candidate's section in plan. This
                                        ' is the main containment test for both ends.
                                        If CoordTool.CalcPointIntoRegion(xxt, xyt, Jx, Jy, True) = True Then

                                            ' The start is accepted when S lies within Tolerance
                                            ' of J, or when S itself falls inside the section in
                                            ' plan.
                                            If st = True Then           '開始点が含まれる
                                                rat = False
                                                If CoordTool.PointPointDist3D(Sx, Sy, Sz, Jx, Jy, Jz) <= Tolerance Then
                                                    rat = True
                                                Else
                                                    If CoordTool.CalcPointIntoRegion(xxt, xyt, Sx, Sy, True) = True Then
                                                        rat = True
                                                    End If
                                                End If

                                                ' Exit For leaves the pn loop, so once the start
                                                ' matches, the end test for this row is never
                                                ' reached. Together with the exit after the row
                                                ' loop, this branch puts a candidate into at most
                                                ' one of en and em, with the start tried first.
                                                If rat = True Then
                                                    startFound = True
                                                    If en.Contains(cx) Then
                                                        Exit For
                                                    End If
                                                    '開始点が含まれている
                                                    ReDim Preserve en(UBound(en) + 1)
                                                    en(UBound(en)) = cx
                                                    Exit For
                                                End If
                                            End If

                                            ' The end side mirrors the start test, using E with
                                            ' the same tolerance and plan containment rules.
                                            If ed = True Then          '終点が含まれる
                                                rat = False
                                                If CoordTool.PointPointDist3D(Ex, Ey, Ez, Jx, Jy, Jz) <= Tolerance Then
                                                    rat = True
                                                Else
                                                    If CoordTool.CalcPointIntoRegion(xxt, xyt, Ex, Ey, True) = True Then
                                                        rat = True
                                                    End If
                                                End If

                                                If rat = True Then
                                                    endFound = True
                                                    If em.Contains(cx) Then
                                                        Exit For
                                                    End If
                                                    '終点が含まれている
                                                    ReDim Preserve em(UBound(em) + 1)
                                                    em(UBound(em)) = cx
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next pn
                            ' Once any end has matched, the remaining rows of this candidate are
                            ' skipped.
                            If startFound = True Or endFound = True Then
                                Exit For
                            End If
                        Next j
                    ' The floor check here is the same as above but merged into one condition. st
                    ' and ed are set only later, after the plan bounding-box test.
                    Case CadLineID.ShasID, CadLineID.RhasID
                        '開始と終点ともに範囲外の場合は除去する
                        If (Poly3D.AllData.PolygonArray(cx).FloorFrom <= source.FloorFrom And source.FloorFrom <= Poly3D.AllData.PolygonArray(cx).FloorTo) Or (Poly3D.AllData.PolygonArray(cx).FloorFrom <= source.FloorTo And source.FloorTo <= Poly3D.AllData.PolygonArray(cx).FloorTo) Then

                            Dim Usx As Double
                            Dim Usy As Double
                            Dim Usz As Double
                            Dim Uex As Double
                            Dim Uey As Double
                            Dim Uez As Double
                            Dim xx(0, 0) As Double                 '元のポインタデータの記録
                            Dim xy(0, 0) As Double
                            Dim xz(0, 0) As Double

                            ' sr1 receives the candidate's row nearest its own start by the 3–4
                            ' midpoint, and er1 its row nearest its own end by the 7–8 midpoint.
                            ' Both use the same rule as the source's nearest rows.
                            Dim sr1() As Double
                            Dim sy1() As Double
                            Dim sz1() As Double

                            Dim er1() As Double
                            Dim ey1() As Double
                            Dim ez1() As Double

                            Dim Ttbd3 As CoordTool.BoundingBox3D

                            Dim startFound As Boolean = False
                            Dim endFound As Boolean = False

                            ' na to nd hold four plane coefficient sets per candidate row. sa and
                            ' ea select either na or nb as the plane the source edge is cut
                            ' against.
                            Dim na1, na2, na3, na4 As Double
                            Dim nb1, nb2, nb3, nb4 As Double
                            Dim nc1, nc2, nc3, nc4 As Double
                            Dim nd1, nd2, nd3, nd4 As Double
                            Dim sa1, sa2, sa3, sa4 As Double
                            Dim ea1, ea2, ea3, ea4 As Double

                            Usx = Poly3D.AllData.PolygonArray(cx).SinSx
                            Usy = Poly3D.AllData.PolygonArray(cx).SinSy
                            Usz = Poly3D.AllData.PolygonArray(cx).SinSz

                            Uex = Poly3D.AllData.PolygonArray(cx).SinEx
                            Uey = Poly3D.AllData.PolygonArray(cx).SinEy
                            Uez = Poly3D.AllData.PolygonArray(cx).SinEz '面情報ポインタを取得する
                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(cx), xx, xy, xz)

                            ' ReDim clears these arrays to zero on each pass, so values never
                            ' carry over from a previous candidate.
                            ReDim sr1(8)
                            ReDim sy1(8)
                            ReDim sz1(8)

                            ReDim er1(8)
                            ReDim ey1(8)
                            ReDim ez1(8)

                            ' rr2 and rr3 track the smallest midpoint distances. The strict
                            ' comparison keeps the earliest row on a tie.
                            Dim rr2 As Double = Double.MaxValue
                            Dim rr3 As Double = Double.MaxValue
                            Dim rr4, hr4, hr5 As Double
                            Dim cc, vc As Integer

                            '面の数だけ移動した点を射影するため移動する
                            For cc = 1 To UBound(xx)

                                rr4 = (xx(cc, 3) + xx(cc, 4)) / 2
                                hr4 = (xy(cc, 3) + xy(cc, 4)) / 2
                                hr5 = (xz(cc, 3) + xz(cc, 4)) / 2

                                Dim rr5 As Double = CoordTool.PointPointDist3D(Usx, Usy, Usz, rr4, hr4, hr5)

                                If rr2 > rr5 Then
                                    rr2 = rr5
                                    For vc = 1 To 8
                                        sr1(vc) = xx(cc, vc)
                                        sy1(vc) = xy(cc, vc)
                                        sz1(vc) = xz(cc, vc)
                                    Next
                                End If

                                rr4 = (xx(cc, 7) + xx(cc, 8)) / 2
                                hr4 = (xy(cc, 7) + xy(cc, 8)) / 2
                                hr5 = (xz(cc, 7) + xz(cc, 8)) / 2
                                Dim rr6 As Double = CoordTool.PointPointDist3D(Uex, Uey, Uez, rr4, hr4, hr5)
                                If rr3 > rr6 Then
                                    rr3 = rr6
                                    For vc = 1 To 8
                                        er1(vc) = xx(cc, vc)
                                        ey1(vc) = xy(cc, vc)
                                        ez1(vc) = xz(cc, vc)
                                    Next
                                End If

                            Next

                            'ここで求めた面に含まれているかを求める
                            Ttbd3 = New CoordTool.BoundingBox3D
                            ' The box takes in the start face of the candidate's start row, the
                            ' end face of its end row and its own two end points, each added with
                            ' Tolerance passed in. Only its X and Y limits are used below.
                            For cc = 1 To 4
                                CoordTool.MinMax3D(New CoordTool.Point3D(sr1(cc), sy1(cc), sz1(cc)), Tolerance, Ttbd3)
                            Next cc

                            For cc = 5 To 8
                                CoordTool.MinMax3D(New CoordTool.Point3D(er1(cc), ey1(cc), ez1(cc)), Tolerance, Ttbd3)
                            Next cc

                            'ジョイントの始終点の追加
                            CoordTool.MinMax3D(New CoordTool.Point3D(Usx, Usy, Usz), Tolerance, Ttbd3)
                            CoordTool.MinMax3D(New CoordTool.Point3D(Uex, Uey, Uez), Tolerance, Ttbd3)

                            ' st is set only when the source's FloorFrom lies in this polygon's
                            ' floor range, and S or one of corners 1–4 of the source's start row
                            ' falls inside the box in plan. The first hit ends the chain.
                            If Poly3D.AllData.PolygonArray(cx).FloorFrom <= source.FloorFrom And source.FloorFrom <= Poly3D.AllData.PolygonArray(cx).FloorTo Then
                                If Ttbd3.Xmin <= Sx And Sx <= Ttbd3.Xmax And Ttbd3.Ymin <= Sy And Sy <= Ttbd3.Ymax Then
                                    st = True           '開始点が含まれる
                                ElseIf Ttbd3.Xmin <= rr1(1) And rr1(1) <= Ttbd3.Xmax And Ttbd3.Ymin <= ry1(1) And ry1(1) <= Ttbd3.Ymax Then
                                    st = True           '開始点が含まれる
                                ElseIf Ttbd3.Xmin <= rr1(2) And rr1(2) <= Ttbd3.Xmax And Ttbd3.Ymin <= ry1(2) And ry1(2) <= Ttbd3.Ymax Then
                                    st = True           '開始点が含まれる
                                ElseIf Ttbd3.Xmin <= rr1(3) And rr1(3) <= Ttbd3.Xmax And Ttbd3.Ymin <= ry1(3) And ry1(3) <= Ttbd3.Ymax Then
                                    st = True           '開始点が含まれる
                                ElseIf Ttbd3.Xmin <= rr1(4) And rr1(4) <= Ttbd3.Xmax And Ttbd3.Ymin <= ry1(4) And ry1(4) <= Ttbd3.Ymax Then
                                    st = True           '開始点が含まれる
                                End If
                            End If

                            ' The end side mirrors this: E, or one of corners 5–8 of the source's
                            ' end row, must fall inside the box in plan.
                            If Poly3D.AllData.PolygonArray(cx).FloorFrom <= source.FloorTo And source.FloorTo <= Poly3D.AllData.PolygonArray(cx).FloorTo Then
                                If Ttbd3.Xmin <= Ex And Ex <= Ttbd3.Xmax And Ttbd3.Ymin <= Ey And Ey <= Ttbd3.Ymax Then
                                    ed = True           '終点が含まれる
                                ElseIf Ttbd3.Xmin <= hr1(5) And hr1(5) <= Ttbd3.Xmax And Ttbd3.Ymin <= hy1(5) And hy1(5) <= Ttbd3.Ymax Then
                                    ed = True           '終点が含まれる
                                ElseIf Ttbd3.Xmin <= hr1(6) And hr1(6) <= Ttbd3.Xmax And Ttbd3.Ymin <= hy1(6) And hy1(6) <= Ttbd3.Ymax Then
                                    ed = True           '終点が含まれる
                                ElseIf Ttbd3.Xmin <= hr1(7) And hr1(7) <= Ttbd3.Xmax And Ttbd3.Ymin <= hy1(7) And hy1(7) <= Ttbd3.Ymax Then
                                    ed = True           '終点が含まれる
                                ElseIf Ttbd3.Xmin <= hr1(8) And hr1(8) <= Ttbd3.Xmax And Ttbd3.Ymin <= hy1(8) And hy1(8) <= Ttbd3.Ymax Then
                                    ed = True           '終点が含まれる
                                End If
                            End If

                            ' When neither end passes the box test, the Then branch is empty and
                            ' the candidate is left out.
                            If st = False And ed = False Then

                            Else
                                '面の台数分繰り返す

                                For cc = 1 To 4
                                    ' For each cc, sFrom→sTo is a long edge of the source's start
                                    ' row, running from face 1–4 to face 5–8. eFrom→eTo is the
                                    ' same edge of the end row, walked the other way. For example,
                                    ' cc=2 gives 2→6 and 6→2.
                                    Dim sFrom, sTo, eFrom, eTo As Integer

                                    sFrom = cc
                                    sTo = cc + 4

                                    eFrom = cc + 4
                                    eTo = cc

                                    ' Every candidate row is tried against the current source
                                    ' edge, until all requested ends are found.
                                    For jkl As Integer = 1 To UBound(xx)
                                        Dim CrffN(0), CrffM(0) As Double

                                        ' The plan quad is built from corners 3, 4, 8 and 7 in
                                        ' that order, so its points go around the quad rather than
                                        ' across it. Index 0 stays unused.
                                        ReDim CrffN(4), CrffM(4)

                                        CrffN(1) = xx(jkl, 3)
                                        CrffM(1) = xy(jkl, 3)
                                        CrffN(2) = xx(jkl, 4)
                                        CrffM(2) = xy(jkl, 4)
                                        CrffN(3) = xx(jkl, 8)
                                        CrffM(3) = xy(jkl, 8)
                                        CrffN(4) = xx(jkl, 7)
                                        CrffM(4) = xy(jkl, 7)

                                        ' The source edge is cut against na, through corners 1, 4
                                        ' and 8, and against nb, through 2, 6 and 7. nc, through
                                        ' 1, 5 and 6, and nd, through 3, 7 and 8, bound the side
                                        ' on which a crossing is accepted.
                                        CoordTool.CalcMartinNewell(xx(jkl, 1), xy(jkl, 1), xz(jkl, 1), xx(jkl, 4), xy(jkl, 4), xz(jkl, 4), xx(jkl, 8), xy(jkl, 8), xz(jkl, 8), na1, na2, na3, na4)
                                        CoordTool.CalcMartinNewell(xx(jkl, 2), xy(jkl, 2), xz(jkl, 2), xx(jkl, 6), xy(jkl, 6), xz(jkl, 6), xx(jkl, 7), xy(jkl, 7), xz(jkl, 7), nb1, nb2, nb3, nb4)
                                        CoordTool.CalcMartinNewell(xx(jkl, 1), xy(jkl, 1), xz(jkl, 1), xx(jkl, 5), xy(jkl, 5), xz(jkl, 5), xx(jkl, 6), xy(jkl, 6), xz(jkl, 6), nc1, nc2, nc3, nc4)
                                        CoordTool.CalcMartinNewell(xx(jkl, 3), xy(jkl, 3), xz(jkl, 3), xx(jkl, 7), xy(jkl, 7), xz(jkl, 7), xx(jkl, 8), xy(jkl, 8), xz(jkl, 8), nd1, nd2, nd3, nd4)

                                        Dim centroidX As Double
                                        Dim centroidY As Double
                                        Dim centroidZ As Double

                                        'ジョイント上の1点
                                        centroidX = (xx(jkl, 1) + xx(jkl, 2) + xx(jkl, 3) + xx(jkl, 4) + xx(jkl, 5) + xx(jkl, 6) + xx(jkl, 7) + xx(jkl, 8)) / 8
                                        centroidY = (xy(jkl, 1) + xy(jkl, 2) + xy(jkl, 3) + xy(jkl, 4) + xy(jkl, 5) + xy(jkl, 6) + xy(jkl, 7) + xy(jkl, 8)) / 8
                                        centroidZ = (xz(jkl, 1) + xz(jkl, 2) + xz(jkl, 3) + xz(jkl, 4) + xz(jkl, 5) + xz(jkl, 6) + xz(jkl, 7) + xz(jkl, 8)) / 8
                                        '上記の点が平面にあるか? (FALSE:平面上にない, TRUE:平面上にある)
                                        If CoordTool.PlanePointDist(nc1, nc2, nc3, nc4, centroidX, centroidY, centroidZ) < 1.0E-05 Then
                                            CoordTool.CalcMartinNewell(xx(jkl, 1), xy(jkl, 1), xz(jkl, 1), xx(jkl, 2), xy(jkl, 2), xz(jkl, 2), xx(jkl, 6), xy(jkl, 6), xz(jkl, 6), nc1, nc2, nc3, nc4)
                                        End If
                                        If CoordTool.PlanePointDist(nd1, nd2, nd3, nd4, centroidX, centroidY, centroidZ) < 1.0E-05 Then
                                            CoordTool.CalcMartinNewell(xx(jkl, 3), xy(jkl, 3), xz(jkl, 3), xx(jkl, 4), xy(jkl, 4), xz(jkl, 4), xx(jkl, 8), xy(jkl, 8), xz(jkl, 8), nd1, nd2, nd3, nd4)
                                        End If

                                        ' The start test runs only until the start is found on
                                        ' this candidate. t1=1 tries plane na and t1=2 tries plane
                                        ' nb.
                                        If st = True And startFound = False Then        'P線と面が交差する点
                                            For t1 As Integer = 1 To 2
                                                '面の数だけ移動した点を射影するため移動する
                                                Select Case t1
                                                    Case 1
                                                        sa1 = na1
                                                        sa2 = na2
                                                        sa3 = na3
                                                        sa4 = na4

                                                    Case 2
                                                        sa1 = nb1
                                                        sa2 = nb2
                                                        sa3 = nb3
                                                        sa4 = nb4
                                                End Select

                                                Dim Hc As Double, Tc As Double

                                                ' The source's start-row edge is cut against the
                                                ' chosen plane. A return of -1 means no crossing and
                                                ' skips to the next plane.
                                                Dim cr = CoordTool.CalcCrossLinePlane(rr1(sFrom), ry1(sFrom), rz1(sFrom), rr1(sTo), ry1(sTo), rz1(sTo), sa1, sa2, sa3, sa4, Tx, Ty, Tz)

                                                If cr <> -1 Then

                                                    Hc = CoordTool.PlanePointDist(nc1, nc2, nc3, nc4, Tx, Ty, Tz)
                                                    Tc = CoordTool.PlanePointDist(nd1, nd2, nd3, nd4, Tx, Ty, Tz)

                                                    ' Crossings are kept only on the non-negative side
                                                    ' of both nc and nd, allowing -1e-5 for rounding.
                                                    ' Which side counts as non-negative follows from how
                                                    ' CalcMartinNewell orients the planes.
                                                    If Hc >= -1.0E-05 And Tc >= -1.0E-05 Then
                                                        '内点かどうか
                                                        If CoordTool.CalcPointIntoRegion(CrffN, CrffM, Tx, Ty, True) = True Then
                                                            Dim cornerAccepted As Boolean = False

                                                            ' The start is accepted when the edge's starting
                                                            ' corner lies within Tolerance of the crossing, or
                                                            ' falls inside the plan quad.
                                                            If CoordTool.PointPointDist3D(rr1(sFrom), ry1(sFrom), rz1(sFrom), Tx, Ty, Tz) <= Tolerance Then
                                                                cornerAccepted = True
                                                            Else
                                                                If CoordTool.CalcPointIntoRegion(CrffN, CrffM, rr1(sFrom), ry1(sFrom), True) = True Then
                                                                    cornerAccepted = True
                                                                End If
                                                            End If

                                                            ' Exit For leaves only the t1 loop. Unlike the
                                                            ' SharID branch, the end test still runs afterwards,
                                                            ' so a candidate here can enter both en and em.
                                                            If cornerAccepted = True Then
                                                                startFound = True
                                                                If en.Contains(cx) Then
                                                                    Exit For
                                                                End If

                                                                '開始点が含まれている
                                                                ReDim Preserve en(UBound(en) + 1)
                                                                en(UBound(en)) = cx
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If

                                        ' The end test mirrors the start test, using the end-row
                                        ' edge eFrom→eTo and the same two planes, side checks and
                                        ' quad.
                                        If ed = True And endFound = False Then          '終点が含まれる
                                            For t2 As Integer = 1 To 2
                                                '面の数だけ移動した点を射影するため移動する
                                                Select Case t2
                                                    Case 1
                                                        ea1 = na1
                                                        ea2 = na2
                                                        ea3 = na3
                                                        ea4 = na4

                                                    Case 2
                                                        ea1 = nb1
                                                        ea2 = nb2
                                                        ea3 = nb3
                                                        ea4 = nb4
                                                End Select

                                                Dim Hc As Double, Tc As Double

                                                ' The source's end-row edge is cut against the
                                                ' chosen plane. As above, a return of -1 skips this
                                                ' plane.
                                                Dim cr = CoordTool.CalcCrossLinePlane(hr1(eFrom), hy1(eFrom), hz1(eFrom), hr1(eTo), hy1(eTo), hz1(eTo), ea1, ea2, ea3, ea4, Tx, Ty, Tz)
                                                If cr <> -1 Then

                                                    Hc = CoordTool.PlanePointDist(nc1, nc2, nc3, nc4, Tx, Ty, Tz)
                                                    Tc = CoordTool.PlanePointDist(nd1, nd2, nd3, nd4, Tx, Ty, Tz)

                                                    If Hc >= -1.0E-05 And Tc >= -1.0E-05 Then
                                                        '内点かどうか
                                                        If CoordTool.CalcPointIntoRegion(CrffN, CrffM, Tx, Ty, True) = True Then
                                                            Dim cornerAccepted As Boolean = False

                                                            If CoordTool.PointPointDist3D(hr1(eFrom), hy1(eFrom), hz1(eFrom), Tx, Ty, Tz) <= Tolerance Then
                                                                cornerAccepted = True
                                                            Else
                                                                If CoordTool.CalcPointIntoRegion(CrffN, CrffM, hr1(eFrom), hy1(eFrom), True) = True Then
                                                                    cornerAccepted = True
                                                                End If
                                                            End If

                                                            If cornerAccepted = True Then
                                                                endFound = True
                                                                If em.Contains(cx) Then
                                                                    Exit For
                                                                End If

                                                                '終点が含まれている
                                                                ReDim Preserve em(UBound(em) + 1)
                                                                em(UBound(em)) = cx
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' And binds tighter than Or, so each bracket reads as "not
                                        ' requested, or requested and found". The row loop stops
                                        ' once both brackets hold.
                                        If (st = False Or st = True And startFound = True) And (ed = False Or ed = True And endFound = True) Then
                                            Exit For
                                        End If
                                    Next
                                    ' The same condition also ends the loop over the four source
                                    ' edges, so no further edges are tried after every requested
                                    ' end is matched.
                                    If (st = False Or st = True And startFound = True) And (ed = False Or ed = True And endFound = True) Then
                                        Exit For
                                    End If
                                Next cc

                                ' When the edge tests miss the start, the candidate is still
                                ' accepted if S lies within Tolerance of its own start or end
                                ' point. The Contains check keeps a single entry per polygon.
                                If startFound = False Then
                                    'P線が角の近距離に存在する
                                    If st = True Then           '開始点が含まれる
                                        Dim jointStartDist As Double, jointEndDist As Double
                                        jointStartDist = CoordTool.PointPointDist3D(Sx, Sy, Sz, Usx, Usy, Usz)
                                        jointEndDist = CoordTool.PointPointDist3D(Sx, Sy, Sz, Uex, Uey, Uez)
                                        If jointStartDist <= Tolerance Or jointEndDist <= Tolerance Then
                                            startFound = True
                                            If en.Contains(cx) = False Then
                                                '開始点が含まれている
                                                ReDim Preserve en(UBound(en) + 1)
                                                en(UBound(en)) = cx
                                            End If
                                        End If
                                    End If
                                End If

                                ' The same fallback applies to the end, comparing E with the
                                ' candidate's own two end points.
                                If endFound = False Then
                                    If ed = True Then          '終点が含まれる
                                        Dim jointStartDist As Double, jointEndDist As Double
                                        jointStartDist = CoordTool.PointPointDist3D(Ex, Ey, Ez, Usx, Usy, Usz)
                                        jointEndDist = CoordTool.PointPointDist3D(Ex, Ey, Ez, Uex, Uey, Uez)
                                        If jointStartDist <= Tolerance Or jointEndDist <= Tolerance Then
                                            endFound = True
                                            If em.Contains(cx) = False Then
                                                '終点が含まれている
                                                ReDim Preserve em(UBound(em) + 1)
                                                em(UBound(em)) = cx
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                End Select
            End If
' This label is the GoTo target. Placing it before Next cx means a skipped candidate still
' advances the loop.
nxt:
        Next cx

        ' Start matches are emitted first, tagged 1, in the order they were found, which follows
        ' cx. End matches follow, tagged 2. A polygon matched at both ends therefore appears
        ' twice.
        If UBound(en) > 0 Then
            Dim hn As Integer = 1
            For idx As Integer = 1 To UBound(en)
                ReDim Preserve r(UBound(r) + 1)
                r(UBound(r)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(hn, en(idx))
            Next
        End If

        If UBound(em) > 0 Then
            Dim hn As Integer = 2
            For idx As Integer = 1 To UBound(em)
                ReDim Preserve r(UBound(r) + 1)
                r(UBound(r)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(hn, em(idx))
            Next
        End If
        ' The returned array always keeps its default element at index 0. Entries from index 1
        ' onward are the real connections.
        Return r
    End Function

End Class
End Namespace
