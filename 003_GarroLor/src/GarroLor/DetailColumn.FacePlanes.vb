' Private shared helpers of DetailColumn that turn structural polygons and girder data into column
' detail geometry. They count segments for a length, find the lowest point where line sets in
' SCHX/SCHY/SCHZ cross a connected slab solid, derive six normalized face planes for an
' eight-point solid with the side faces pushed in by _cornerPlate amounts, locate a girder by
' group id and tell which end lies at a point, and append hoop elements between a HeadFlag entry
' and a KoshiFlag entry. FindNearestSolid drives IsPointInFace. When the two bar sizes differ,
' AddHoopElements calls ComputeHoopLength, then IsOutsideJointRange, then possibly
' ResolveBarJointType. Class state is shared throughout: PolygonArray, GGhai, KeiNode and
' DetailArray are read, SLABH is overwritten, and AddHoopElements edits DetailArray main-bar
' points and zeroes the Tkei of the flags it uses.
Option Strict Off
Option Explicit On

Imports SCLib4

Namespace GarroLor
Partial Public Class DetailColumn


    '######################################################################################
    '   クラス内関数

    Private Shared Function CountSegments(ByVal CL As Double, ByVal HaiichiRange As Integer) As Integer
        Dim SU As Integer
        Dim su1 As Double

        ' The first test wins. CL at or below DefaultColumnHeight gives 0 even when it is also
        ' below HaiichiRange. Otherwise CL below HaiichiRange gives 1, and anything longer goes to
        ' the loop.
        If CL <= DefaultColumnHeight Then '継手禁止の場合は、0本
            SU = 0
        ElseIf CL < HaiichiRange Then '1本のもの
            SU = 1
        Else '2本以上のもの
            su1 = CL / HaiichiRange
            SU = Fix(su1)
            If SU < CLng(su1) Then SU = SU + 1
            If SU < 1 Then SU = 1

            ' SU restarts at 1 and rises until HaiichiRange*SU reaches CL, so the result is
            ' CL/HaiichiRange rounded up. CL 2500 with range 1000 goes 1, 2, 3 and stops because
            ' 2500 > 3000 is false. CL 2000 stops at 2 because the test is strict.
            SU = 1
            Do While (CL > CDbl(HaiichiRange) * SU)
                SU = SU + 1
            Loop
        End If

        CountSegments = SU
    End Function

    ''' <summary>
    ''' Copies every solid of each connected polygon with LineID 2702 into PolyX/PolyY/PolyZ rows
    ''' and asks IsPointInFace whether the SCHX lines cross that solid inside its section.
    ''' KeiainaisenH must be seeded by the caller, since it is only lowered. When it is lowered,
    ''' KeiainaisenJointRec gets the polygon number. True means at least one lowering happened.
    ''' </summary>
    Private Shared Function FindNearestSolid(ByVal Connect As FileFormat.Polygon3DArrayxStructure, ByVal PnumMax As Integer, ByVal XXXDanMax As Integer, ByVal SCHCornerMax As Integer, ByVal PolyX(,) As Double, ByVal PolyY(,) As Double, ByVal PolyZ(,) As Double, ByVal SCHX(,) As Double, ByVal SCHY(,) As Double, ByVal SCHZ(,) As Double, ByRef KeiainaisenH As Double, ByRef KeiainaisenJointRec As Integer) As Boolean
        Dim Check As Boolean = False

        '目的のコネクト番号に梁ポリゴンが接しているか？
        If Connect.Connect Is Nothing Then Return Check
        ' Connect entries are read from index 1, so an upper bound of 0 means nothing to check and
        ' returns False, as Nothing does.
        If UBound(Connect.Connect) = 0 Then Return Check

        Dim ConnectNo As Integer
        For k As Integer = 1 To UBound(Connect.Connect)

            '接しているポリゴン番号
            ConnectNo = Connect.Connect(k).ConnectHaiRec

            '接しているポリゴンの種類を判定
            If 2702 = PolygonArray(ConnectNo).LineID Then
                '接しているポリゴンの構造部材
                Dim HaiichiSearch As Integer = PolygonArray(ConnectNo).HaiRec
                '接している配置部材
                Dim HaiichiIndex As Integer = SetDataClass.SearchSLABhaiIndex(HaiichiSearch)
                ' SLABH is class-level, so this replaces the slab placement data other members
                ' see. Its Corner sizes the first pass of the coordinate arrays.
                SLABH = SetDataClass.SetSLABhai(SLABhai(HaiichiIndex))


                'ソリッド数
                Dim SolidNum As Integer = PolygonArray(ConnectNo).SolidNum

                'ポリゴンの座標配列
                ReDim PolyX(SolidNum, SLABH.Corner)
                ReDim PolyY(SolidNum, SLABH.Corner)
                ReDim PolyZ(SolidNum, SLABH.Corner)
                ' PolyX, PolyY and PolyZ are ByVal, so these ReDims give the method its own arrays
                ' and the caller's arrays keep their contents. Column 0 of each solid row stores
                ' that solid's point count, which IsPointInFace reads back as its total.
                PolyX(0, 0) = SLABH.Corner
                For sn As Integer = 1 To SolidNum
                    ' ReDim Preserve may change only the last dimension, so the point columns
                    ' follow this solid's PointNum while the row count stays SolidNum.
                    ReDim Preserve PolyX(SolidNum, PolygonArray(ConnectNo).Solids(sn).PointNum)
                    ReDim Preserve PolyY(SolidNum, PolygonArray(ConnectNo).Solids(sn).PointNum)
                    ReDim Preserve PolyZ(SolidNum, PolygonArray(ConnectNo).Solids(sn).PointNum)
                    PolyX(sn, 0) = PolygonArray(ConnectNo).Solids(sn).PointNum

                    For pi As Integer = 1 To PolygonArray(ConnectNo).Solids(sn).PointNum
                        PolyX(sn, pi) = PolygonArray(ConnectNo).Solids(sn).Points(pi).x
                        PolyY(sn, pi) = PolygonArray(ConnectNo).Solids(sn).Points(pi).y
                        PolyZ(sn, pi) = PolygonArray(ConnectNo).Solids(sn).Points(pi).z
                    Next pi

                    '継手が範囲内にあるか？二次元の内外判定
                    Dim LineKeiainaisenH As Double
                    ' Changer 0 makes IsPointInFace build its plane from points 1-3 of row sn. On
                    ' True, LineKeiainaisenH is the crossing Z.
                    If IsPointInFace(0, sn, PolyX, PolyY, PolyZ, SCHX, SCHY, SCHZ, LineKeiainaisenH) = True Then
                        ' Only a strictly lower height replaces the current one, so the lowest
                        ' crossing over all connected solids wins, and on a tie the earlier
                        ' polygon stays recorded.
                        If KeiainaisenH > LineKeiainaisenH Then
                            KeiainaisenH = LineKeiainaisenH
                            KeiainaisenJointRec = ConnectNo
                            Check = True
                        End If


                    End If

                Next sn

            End If

        Next k

        Return Check
    End Function


    ''' <summary>
    ''' Builds a plane through three points of row solidNo and uses the second half of that row's
    ''' points as a 2D section outline. Each SCHX line set is tested for a plane crossing inside
    ''' that outline. On True, LineKeiainaisenH holds the Z of the last accepted crossing; if
    ''' nothing matched, it holds Double.MaxValue.
    ''' </summary>
    Private Shared Function IsPointInFace(ByVal Changer As Integer, ByVal solidNo As Integer, ByVal PolyX(,) As Double, ByVal PolyY(,) As Double, ByVal PolyZ(,) As Double, ByVal SCHX(,) As Double, ByVal SCHY(,) As Double, ByVal SCHZ(,) As Double, ByRef LineKeiainaisenH As Double) As Boolean
        Dim CrossX, CrossY, CrossZ As Double
        Dim Check As Boolean = False


        LineKeiainaisenH = Double.MaxValue
        Dim KeiVx, KeiVy, KeiVz, Kei As Double
        Dim Str, Stp, CrossLineSu As Integer
        Dim X1, X2 As Integer
        Dim CornerDim As Integer

        ' Column 0 of row solidNo is read as the total point count. With Changer 0 the plane comes
        ' from points 1-3. With Changer 1 it comes from the first three points of the second half.
        CornerDim = CInt(PolyX(solidNo, 0) / 2 * Changer)

        '継手線の平面の方程式係数の取得
        CoordTool.CalcMartinNewell(PolyX(solidNo, 1 + CornerDim), PolyY(solidNo, 1 + CornerDim), PolyZ(solidNo, 1 + CornerDim), PolyX(solidNo, 2 + CornerDim), PolyY(solidNo, 2 + CornerDim), PolyZ(solidNo, 2 + CornerDim), PolyX(solidNo, 3 + CornerDim), PolyY(solidNo, 3 + CornerDim), PolyZ(solidNo, 3 + CornerDim), KeiVx, KeiVy, KeiVz, Kei)

        '交差する梁があるか線の数だけチェックする
        Str = 1
        ' Rows 1 to UBound(SCHX, 1) are line sets. Column 0 tells how a row is read: -1 means a
        ' circle given by points 1 and 2; any other value is the point count of a rectangular set.
        Stp = UBound(SCHX, 1)

        '柱の断面形状の配列をつくる
        CornerDim = CInt(PolyX(solidNo, 0) / 2)
        Dim DanmenX(), DanmenY() As Double

        ' CornerDim is now half the stored count, so an 8-point row builds DanmenX/DanmenY from
        ' points 5-8. Only X and Y are kept because the inside test is two-dimensional.
        ReDim DanmenX(CornerDim)
        ReDim DanmenY(CornerDim)
        For dan1 As Integer = 1 To CornerDim
            DanmenX(dan1) = PolyX(solidNo, dan1 + CornerDim)
            DanmenY(dan1) = PolyY(solidNo, dan1 + CornerDim)
        Next dan1

        Dim RRR As Double
        Dim HalfNum As Integer
        For CrossLineSu = Str To Stp
            RRR = SCHX(CrossLineSu, 0)
            If RRR = -1 Then
                'RRR = - 1 の時は円の開始・終了座標の場合なので円としてまとめて計算する
                X1 = 1
                X2 = 2
                ' The circle segment from point 1 to point 2 is cut by the plane. The crossing is
                ' accepted when its distance from the point in row CornerDim, column 2 is at most
                ' PolyY(CornerDim, 0). Unlike the rectangular case, this does not return, so later
                ' rows can still replace the result.
                CoordTool.CalcCrossLinePlane(SCHX(CrossLineSu, X1), SCHY(CrossLineSu, X1), SCHZ(CrossLineSu, X1), SCHX(CrossLineSu, X2), SCHY(CrossLineSu, X2), SCHZ(CrossLineSu, X2), KeiVx, KeiVy, KeiVz, Kei, CrossX, CrossY, CrossZ)

                '中心位置より、円半径かそれ以上の場合 Checkは False
                If CoordTool.PointPointDist(PolyX(CornerDim, 2),
                             PolyY(CornerDim, 2),
                             CrossX, CrossY) <= PolyY(CornerDim, 0) Then
                    LineKeiainaisenH = CrossZ
                    Check = True
                End If
            Else
                '長方形の梁の場合
                HalfNum = CInt(RRR / 2)

                ' HalfNum is half the column-0 count, and point X1 is paired with X1 + HalfNum. A
                ' count of 8 therefore tests segments 1-5, 2-6, 3-7 and 4-8 against the plane.
                For X1 = 1 To HalfNum
                    X2 = X1 + HalfNum

                    '梁と継手平面の交差する交点座標を求める
                    CoordTool.CalcCrossLinePlane(SCHX(CrossLineSu, X1), SCHY(CrossLineSu, X1), SCHZ(CrossLineSu, X1), SCHX(CrossLineSu, X2), SCHY(CrossLineSu, X2), SCHZ(CrossLineSu, X2), KeiVx, KeiVy, KeiVz, Kei, CrossX, CrossY, CrossZ)

                    '柱の内部に交差点があるか判定
                    If CoordTool.CalcPointIntoRegion(DanmenX, DanmenY, CrossX, CrossY, True) Then
                        ' The first rectangular crossing inside the section ends the search with
                        ' its Z, so later rows are not examined.
                        LineKeiainaisenH = CrossZ
                        Check = True
                        Return Check
                    End If
                Next X1
            End If
        Next CrossLineSu
        Return Check
    End Function


    ''' <summary>
    ''' Cuts the segment from (SCHX1, SCHY1, SCHZ1) to (SCHX2, SCHY2, SCHZ2) with one face of an
    ''' eight-point solid and writes the crossing Z only when it lies inside that face's outline.
    ''' Otherwise LineKeiainaisenH keeps the caller's value.
    ''' </summary>
    Private Shared Sub GetFaceIntersection(ByVal SCHX1 As Double, ByVal SCHY1 As Double, ByVal SCHZ1 As Double, ByVal SCHX2 As Double, ByVal SCHY2 As Double, ByVal SCHZ2 As Double, ByVal HOKO As Integer, ByVal PolyX() As Double, ByVal PolyY() As Double, ByVal PolyZ() As Double, ByRef LineKeiainaisenH As Double)
        Dim CrossX, CrossY, CrossZ As Double
        Dim CrossLineSu As Integer


        Dim KeiVx, KeiVy, KeiVz, Kei As Double
        Dim X2, Y2 As Integer

        Dim i1, i2 As Integer '対象の辺を表す点の番号

        ' HOKO 3, 4, 7 or 8 selects points 4, 3, 7, 8, and HOKO 1, 2, 5 or 6 selects points 1, 2,
        ' 6, 5. Any other value leaves all four indices at 0, so element 0 of each array is used.
        Select Case HOKO
            Case 3, 4, 7, 8  '上面
                i1 = 4
                i2 = 3
                X2 = 7
                Y2 = 8
            Case 1, 2, 5, 6  '下面
                i1 = 1
                i2 = 2
                X2 = 6
                Y2 = 5
        End Select

        '継手線の平面の方程式係数の取得
        CoordTool.CalcMartinNewell(PolyX(i1), PolyY(i1), PolyZ(i1), PolyX(i2), PolyY(i2), PolyZ(i2), PolyX(X2), PolyY(X2), PolyZ(X2), KeiVx, KeiVy, KeiVz, Kei)

        '継手線と交差する位置を求める
        CrossLineSu = CoordTool.CalcCrossLinePlane(SCHX1, SCHY1, SCHZ1, SCHX2, SCHY2, SCHZ2, KeiVx, KeiVy, KeiVz, Kei, CrossX, CrossY, CrossZ)
        '交差している場合
        If CrossLineSu <> -1 Then
            ' The face outline is stored from index 1 in the order i1, i2, X2, Y2 with X and Y
            ' only, so the inside test is a plan-view check. A -1 from CalcCrossLinePlane or
            ' CalcAreaInside leaves the height unwritten.
            Dim PolyX2(4), PolyY2(4) As Double
            '継手線の柱断面座標を格納
            PolyX2(1) = PolyX(i1)
            PolyY2(1) = PolyY(i1)
            PolyX2(2) = PolyX(i2)
            PolyY2(2) = PolyY(i2)
            PolyX2(3) = PolyX(X2)
            PolyY2(3) = PolyY(X2)
            PolyX2(4) = PolyX(Y2)
            PolyY2(4) = PolyY(Y2)
            '交点が柱の面に内在しているか
            If CoordTool.CalcAreaInside(PolyX2, PolyY2, CrossX, CrossY) <> -1 Then
                LineKeiainaisenH = CrossZ
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the lowest index from 1 upward whose GroupId equals EdaNo. Index 0 is never
    ''' examined, so 0 is the not-found result, and with duplicates the first match wins.
    ''' </summary>
    Private Shared Function FindGirderIndex(ByVal EdaNo As Integer) As Integer
        Dim EdaYesNo As Integer

        For GCounter As Integer = 1 To UBound(GGhai)
            If EdaNo = GGhai(GCounter).GroupId Then
                EdaYesNo = GCounter
                Return EdaYesNo
            End If
        Next GCounter
        EdaYesNo = 0
        Return EdaYesNo
    End Function

    ''' <summary>
    ''' Both girder ends are KeiNode positions plus the OffsetRC start and end offsets. Correction 0
    ''' compares along X and gives 1 or 2; any other Correction compares along Y and gives 3 or 4. 5
    ''' means the point is at neither end.
    ''' </summary>
    Private Shared Function GetConnectDirection(ByVal X As Double, ByVal Y As Double, ByVal CGCounter As Integer) As Integer

        Dim EdgePoint As Integer = 5

        Dim Ho As Integer
        Dim SNodeID As Integer
        Dim ENodeID As Integer

        Ho = GGhai(CGCounter).Correction
        SNodeID = GGhai(CGCounter).SNodeID
        ENodeID = GGhai(CGCounter).ENodeID

        Dim HaitigostaX As Double
        Dim HaitigostaY As Double
        Dim HaitigenX As Double
        Dim HaitigenY As Double

        HaitigostaX = KeiNode(SNodeID).PosiX + GGhai(CGCounter).OffsetRC.SX
        HaitigostaY = KeiNode(SNodeID).PosiY + GGhai(CGCounter).OffsetRC.SY
        HaitigenX = KeiNode(ENodeID).PosiX + GGhai(CGCounter).OffsetRC.EX
        HaitigenY = KeiNode(ENodeID).PosiY + GGhai(CGCounter).OffsetRC.EY

        If Ho = 0 Then        '水平梁の場合

            '梁の断面座標が逆転している場合、座標を逆転する。
            If HaitigostaX > HaitigenX Then CoordTool.SwapValue(HaitigostaX, HaitigenX) : CoordTool.SwapValue(HaitigostaY, HaitigenY)
            '左端にある場合
            If (HaitigostaX - X < -BuildSettings.Kutai.BuzaiConnectDist) And (Math.Abs(HaitigenX - X) <= BuildSettings.Kutai.BuzaiConnectDist) Then
                ' After the swap the start has the smaller X, and Y is swapped with it so each end
                ' stays whole. Result 1 is the larger-X end: with BuzaiConnectDist 50, ends 0 and
                ' 5000 and X 4980, 0-4980 < -50 and |5000-4980| = 20 ≤ 50.
                EdgePoint = 1
                '右端にある場合
            ElseIf (HaitigenX - X > BuildSettings.Kutai.BuzaiConnectDist) And (Math.Abs(HaitigostaX - X) <= BuildSettings.Kutai.BuzaiConnectDist) Then
                ' Mirror case at the smaller-X end. With the same girder, X 10 fails the first
                ' test (0-10 is not below -50), but 5000-10 > 50 and |0-10| = 10 ≤ 50, so the
                ' result is 2.
                EdgePoint = 2

            End If

        Else                        '垂直梁の場合

            '梁の断面座標が逆転している場合、座標を逆転する。
            If HaitigostaY > HaitigenY Then CoordTool.SwapValue(HaitigostaX, HaitigenX) : CoordTool.SwapValue(HaitigostaY, HaitigenY)

            '左端にある場合
            If (HaitigostaY - Y < -BuildSettings.Kutai.BuzaiConnectDist) And (Math.Abs(HaitigenY - Y) <= BuildSettings.Kutai.BuzaiConnectDist) Then

                ' The same tests run on Y after ordering the ends by Y: 3 at the higher-Y end, and
                ' 4 at the lower-Y end below.
                EdgePoint = 3

                '右端にある場合
            ElseIf (HaitigenY - Y > BuildSettings.Kutai.BuzaiConnectDist) And (Math.Abs(HaitigostaY - Y) <= BuildSettings.Kutai.BuzaiConnectDist) Then
                EdgePoint = 4

            End If
        End If

        Return EdgePoint
    End Function

    ''' <summary>
    ''' Fills PlaneA-D at indexes 0-5 with unit-normal equations A*x + B*y + C*z + D = 0 for the six
    ''' faces of the first solid of TargetPoly. The four side faces are pushed in by _cornerPlate
    ''' values. It returns False when any face's points cannot define a normal. A solid without
    ''' exactly eight points returns True at once with RCCKAxH untouched.
    ''' </summary>
    Private Shared Function ComputeFacePlanes(ByVal TargetPoly As Integer, ByRef RCCKAxH As DetailColumn.PlaneCoefficients) As Boolean

        Dim Exact As Boolean = True

        Dim BArrayNum As Integer    '断面座標NO
        Dim Bx As Integer           '距離を計算する始点
        Dim By As Integer           '距離を計算する終点
        Dim KNum As Integer
        Dim KNum2 As Integer
        Dim KNum3 As Integer
        Dim BkeisuA, BkeisuB, BkeisuC, BkeisuD As Double

        Dim X1, Y1, Z1 As Double
        Dim X2, Y2, Z2 As Double
        Dim X3, Y3, Z3 As Double
        Dim Kx, Ky, Kz As Double
        Dim X6, Y6, Z6 As Double
        Dim X7, Y7, Z7 As Double
        Dim MoveX, MoveY, MoveZ As Double
        Dim KD As Double

        If PolygonArray(TargetPoly).Solids(1).PointNum <> 8 Then
            Return Exact
        End If

        '全6断面分を一度に求める
        For Bk As Integer = 0 To 5

            '断面に組む3点の座標番号を取得

            Select Case Bk
                ' Each face uses three of its corners with the first as base: 0 is 1-2-4, 1 is
                ' 1-5-2, 2 is 2-6-3, 3 is 3-7-4, 4 is 4-8-1 and 5 is 5-8-6. This order fixes the
                ' direction of the cross-product normal.
                Case 0
                    BArrayNum = 1
                    Bx = 2
                    By = 4
                Case 1
                    BArrayNum = 1
                    Bx = 5
                    By = 2
                Case 2
                    BArrayNum = 2
                    Bx = 6
                    By = 3
                Case 3
                    BArrayNum = 3
                    Bx = 7
                    By = 4
                Case 4
                    BArrayNum = 4
                    Bx = 8
                    By = 1
                Case 5
                    BArrayNum = 5
                    Bx = 8
                    By = 6
            End Select


            '断面を構成する座標
            X1 = PolygonArray(TargetPoly).Solids(1).Points((BArrayNum)).x
            Y1 = PolygonArray(TargetPoly).Solids(1).Points((BArrayNum)).y
            Z1 = PolygonArray(TargetPoly).Solids(1).Points((BArrayNum)).z
            X2 = PolygonArray(TargetPoly).Solids(1).Points((Bx)).x
            Y2 = PolygonArray(TargetPoly).Solids(1).Points((Bx)).y
            Z2 = PolygonArray(TargetPoly).Solids(1).Points((Bx)).z
            X3 = PolygonArray(TargetPoly).Solids(1).Points((By)).x
            Y3 = PolygonArray(TargetPoly).Solids(1).Points((By)).y
            Z3 = PolygonArray(TargetPoly).Solids(1).Points((By)).z

            '側面の4面については、部材を移動する
            If 1 <= Bk And Bk <= 4 Then

                '移動先の座標番号
                Select Case Bk
                    ' Each corner of a side face is paired with a corner of the opposite side face
                    ' (1-4, 5-8 and 2-3 for face 1). CalcMove3D moves it by KD along the line to
                    ' that partner, shifting the plane by that side's D, R, U or L plate value.
                    Case 1
                        KNum = 4
                        KNum2 = 8
                        KNum3 = 3
                        KD = _cornerPlate.D   'フレーム
                    Case 2
                        KNum = 1
                        KNum2 = 5
                        KNum3 = 4
                        KD = _cornerPlate.R   'フレーム
                    Case 3
                        KNum = 2
                        KNum2 = 6
                        KNum3 = 1
                        KD = _cornerPlate.U   'フレーム
                    Case 4
                        KNum = 3
                        KNum2 = 7
                        KNum3 = 2
                        KD = _cornerPlate.L   'フレーム
                End Select

                '外周ポリゴンの押し込み
                Kx = PolygonArray(TargetPoly).Solids(1).Points((KNum)).x
                Ky = PolygonArray(TargetPoly).Solids(1).Points((KNum)).y
                Kz = PolygonArray(TargetPoly).Solids(1).Points((KNum)).z

                X6 = PolygonArray(TargetPoly).Solids(1).Points((KNum2)).x
                Y6 = PolygonArray(TargetPoly).Solids(1).Points((KNum2)).y
                Z6 = PolygonArray(TargetPoly).Solids(1).Points((KNum2)).z

                X7 = PolygonArray(TargetPoly).Solids(1).Points((KNum3)).x
                Y7 = PolygonArray(TargetPoly).Solids(1).Points((KNum3)).y
                Z7 = PolygonArray(TargetPoly).Solids(1).Points((KNum3)).z

                CoordTool.CalcMove3D(X1, Y1, Z1, X1, Y1, Z1, Kx, Ky, Kz, KD, MoveX, MoveY, MoveZ)
                X1 = MoveX
                Y1 = MoveY
                Z1 = MoveZ
                CoordTool.CalcMove3D(X2, Y2, Z2, X2, Y2, Z2, X6, Y6, Z6, KD, MoveX, MoveY, MoveZ)
                X2 = MoveX
                Y2 = MoveY
                Z2 = MoveZ
                CoordTool.CalcMove3D(X3, Y3, Z3, X3, Y3, Z3, X7, Y7, Z7, KD, MoveX, MoveY, MoveZ)
                X3 = MoveX
                Y3 = MoveY
                Z3 = MoveZ

            End If

            '断面作成において共通な部分の計算
            Dim vx1, vy1, vz1, vx2, vy2, vz2 As Double
            Dim vx, vy, vz As Double

            ' The normal is (P2-P1) x (P3-P1). For P1 (0,0,0), P2 (1,0,0) and P3 (0,1,0) it is
            ' (0,0,1) with D 0, the plane z = 0; swapping P2 and P3 flips it to (0,0,-1).
            vx1 = X2 - X1
            vy1 = Y2 - Y1
            vz1 = Z2 - Z1
            vx2 = X3 - X1
            vy2 = Y3 - Y1
            vz2 = Z3 - Z1
            vx = vy1 * vz2 - vz1 * vy2
            vy = vz1 * vx2 - vx1 * vz2
            vz = vx1 * vy2 - vy1 * vx2

            Dim KeisuD As Double
            Dim R As Double

            KeisuD = -(vx * X1 + vy * Y1 + vz * Z1)

            R = Math.Sqrt(vx * vx + vy * vy + vz * vz)

            ' Coincident or collinear points give a near-zero normal. R becomes 1 so the division
            ' cannot fail, the unnormalized coefficients are still stored, the other faces are
            ' still computed, and the result is False.
            If Math.Abs(R) < 0.00001 Then
                Exact = False
                R = 1
            End If

            BkeisuA = vx / R
            BkeisuB = vy / R
            BkeisuC = vz / R
            BkeisuD = KeisuD / R

            RCCKAxH.PlaneA(Bk) = BkeisuA
            RCCKAxH.PlaneB(Bk) = BkeisuB
            RCCKAxH.PlaneC(Bk) = BkeisuC
            RCCKAxH.PlaneD(Bk) = BkeisuD
        Next Bk

        Return Exact

    End Function

    ''' <summary>
    ''' Values differing by more than 7 return True without calling GetDefaultSize. Otherwise the
    ''' result is True only if either value lies outside the inclusive StartPoint-EndPoint range.
    ''' For example, 13 and 25 differ by 12 and return True at once, while 19 and 25 differ by 6 and
    ''' go to the range check.
    ''' </summary>
    Private Shared Function IsOutsideJointRange(ByVal X As Double, ByVal Y As Double) As Boolean

        Dim StartPoint As Double
        Dim EndPoint As Double

        If Math.Abs(X - Y) > 7 Then
            IsOutsideJointRange = True
        Else
            GetDefaultSize(StartPoint, EndPoint)

            IsOutsideJointRange = False
            If (X < StartPoint) Or (X > EndPoint) Then
                IsOutsideJointRange = True
            End If
            If (Y < StartPoint) Or (Y > EndPoint) Then
                IsOutsideJointRange = True
            End If

        End If

    End Function

    ''' <summary>
    ''' Appends three two-point elements to Decomp that chain HeadFlag(Hx)'s position to
    ''' KoshiFlag(Cx)'s position through two offset points. It may also record crossing points in
    ''' HOOPPGSEARCH. When the two Tkei differ, it extends the second element and moves a main-bar
    ''' start in DetailArray. Decomp must already be allocated, because growth starts from
    ''' UBound(Decomp).
    ''' </summary>
    Private Shared Sub AddHoopElements(ByRef HeadFlag() As CTeityakuStructure, ByRef KoshiFlag() As CTeityakuStructure, ByRef Decomp() As ColumnElement, ByVal Cx As Integer, ByVal Hx As Integer, ByVal Tmax As Double, ByVal JusshouTypeW As Double, ByVal HOOPPGSEARCH(,) As HoopStructure, ByVal D16PG As Integer, ByVal Headline As String, ByVal KoshiOffset As Double, ByVal JusshouOffset As Double, ByVal CodeType As String)

        Dim SenkinCODE As String = ""
        Dim DanmenCODE As String = ""
        Dim SpiralRoop As Double = 0
        ' Cx 0 appends nothing. Flag index 0 is read only for its Qmat plane further down.
        If Cx = 0 Then Exit Sub


        Dim BHoopCode As String
        Dim BXD, BYD As Double
        Dim TXD, TYD As Double
        Dim M1, M2, M3 As Double

        Dim Ttx, Tty, Ttz As Double
        Dim Thx, Thy, Thz As Double
        Dim Shx, Shy, Shz As Double

        Dim JustshouC As Integer

        ' This fallback section code is zero-padded XNUM and YNUM followed by TYPS without spaces,
        ' so XNUM 3 and YNUM 12 give "0312" followed by TYPS.
        BHoopCode = Format(ColumnCoreSettings.BHOOP.XNUM, "00") & Format(ColumnCoreSettings.BHOOP.YNUM, "00") & RemoveSpaces(ColumnCoreSettings.BHOOP.TYPS)

        ' AndAlso binds tighter than OrElse, so the work runs when Tmax is 0, or when JusshouTypeW
        ' is at least 0.00001 and Tmax/JusshouTypeW is at most 1/6. Tmax 10 over 100 gives 0.1 and
        ' runs; Tmax 20 gives 0.2 and skips. Short-circuiting avoids the division for a tiny
        ' JusshouTypeW.
        If Tmax = 0 OrElse Not (JusshouTypeW < 0.00001) AndAlso Not (Tmax / JusshouTypeW > 1 / 6) Then
            '傾き材取り付け傾き角の決定--SLOPE=0のとき数度傾く
            CoordTool.CalcMove3D(HeadFlag(Hx).PosX, HeadFlag(Hx).PosY, HeadFlag(Hx).PosZ, 0, 0, 0, HeadFlag(Hx).VecX, HeadFlag(Hx).VecY, HeadFlag(Hx).VecZ, JusshouOffset, Ttx, Tty, Ttz)

            ' Th lies KoshiOffset from the KoshiFlag position against its vector, because of the
            ' minus sign. Tt went the other way, along HeadFlag's vector.
            CoordTool.CalcMove3D(KoshiFlag(Cx).PosX, KoshiFlag(Cx).PosY, KoshiFlag(Cx).PosZ, 0, 0, 0, KoshiFlag(Cx).VecX, KoshiFlag(Cx).VecY, KoshiFlag(Cx).VecZ, -KoshiOffset, Thx, Thy, Thz)

            '端点座標１
            JustshouC = UBound(Decomp) + 1 '追加
            ' The three elements share Kind 11, mark "D", the head Tkei and the head record links.
            ' Only their points differ: head to Tt, Th to the KoshiFlag position, then Tt to Th,
            ' forming one path.
            ReDim Preserve Decomp(JustshouC) '追加
            Decomp(JustshouC) = New ColumnElement '追加
            Decomp(JustshouC).CCDanmeFlag = 1 '追加
            Decomp(JustshouC).Kind = 11 '追加
            Decomp(JustshouC).Thickness = HeadFlag(Hx).Tkei '追加　外周径に関連した補強筋
            Decomp(JustshouC).TekMark = "D" '追加
            Decomp(JustshouC).PointNum = 2

            Decomp(JustshouC).Det3DRec = HeadFlag(Hx).Det3DRec '梁断面詳細レコード番号FileFormat.SCHレコード と同じ

            Decomp(JustshouC).ShukinRec = HeadFlag(Hx).Rec '跨ぐ主筋レコード
            Decomp(JustshouC).ShukinNo = HeadFlag(Hx).ShukinNo 'Decomp(CCODE1).DXの一部　裏に梁筋のない柱主筋のNO
            ReDim Decomp(JustshouC).Points(2)
            Decomp(JustshouC).Points(1) = New CoordTool.Point3D
            Decomp(JustshouC).Points(1).x = HeadFlag(Hx).PosX
            Decomp(JustshouC).Points(1).y = HeadFlag(Hx).PosY
            Decomp(JustshouC).Points(1).z = HeadFlag(Hx).PosZ
            Decomp(JustshouC).Points(2) = New CoordTool.Point3D
            Decomp(JustshouC).Points(2).x = Ttx
            Decomp(JustshouC).Points(2).y = Tty
            Decomp(JustshouC).Points(2).z = Ttz
            '端点座標２
            JustshouC = UBound(Decomp) + 1 '追加
            ReDim Preserve Decomp(JustshouC) '追加
            Decomp(JustshouC) = New ColumnElement '追加
            Decomp(JustshouC).CCDanmeFlag = 1 '追加
            Decomp(JustshouC).Kind = 11 '追加
            Decomp(JustshouC).Thickness = HeadFlag(Hx).Tkei '追加　外周径に関連した補強筋
            Decomp(JustshouC).TekMark = "D" '追加
            Decomp(JustshouC).PointNum = 2
            Decomp(JustshouC).Det3DRec = HeadFlag(Hx).Det3DRec '梁断面詳細レコード番号FileFormat.SCHレコード と同じ

            Decomp(JustshouC).ShukinRec = HeadFlag(Hx).Rec '跨ぐ主筋レコード
            Decomp(JustshouC).ShukinNo = HeadFlag(Hx).ShukinNo 'Decomp(CCODE1).DXの一部　裏に梁筋のない柱主筋のNO
            ReDim Decomp(JustshouC).Points(2)
            Decomp(JustshouC).Points(1) = New CoordTool.Point3D
            Decomp(JustshouC).Points(1).x = Thx
            Decomp(JustshouC).Points(1).y = Thy
            Decomp(JustshouC).Points(1).z = Thz
            Decomp(JustshouC).Points(2) = New CoordTool.Point3D
            Decomp(JustshouC).Points(2).x = KoshiFlag(Cx).PosX
            Decomp(JustshouC).Points(2).y = KoshiFlag(Cx).PosY
            Decomp(JustshouC).Points(2).z = KoshiFlag(Cx).PosZ

            '仕口端点座標の延長

            '端点座標１
            JustshouC = UBound(Decomp) + 1 '追加
            ' This bridging element's Points(1) and Points(2) are the Tt and Th used for the
            ' HOOPPGSEARCH offsets below.
            ReDim Preserve Decomp(JustshouC) '追加
            Decomp(JustshouC) = New ColumnElement '追加
            Decomp(JustshouC).CCDanmeFlag = 1 '追加
            Decomp(JustshouC).Kind = 11 '追加
            Decomp(JustshouC).Thickness = HeadFlag(Hx).Tkei '追加　外周径に関連した補強筋
            Decomp(JustshouC).TekMark = "D" '追加
            Decomp(JustshouC).PointNum = 2
            Decomp(JustshouC).Det3DRec = HeadFlag(Hx).Det3DRec '梁断面詳細レコード番号FileFormat.SCHレコード と同じ

            Decomp(JustshouC).ShukinRec = HeadFlag(Hx).Rec '跨ぐ主筋レコード
            Decomp(JustshouC).ShukinNo = HeadFlag(Hx).ShukinNo 'Decomp(CCODE1).DXの一部　裏に梁筋のない柱主筋のNO
            ReDim Decomp(JustshouC).Points(2)
            Decomp(JustshouC).Points(1) = New CoordTool.Point3D
            Decomp(JustshouC).Points(1).x = Ttx
            Decomp(JustshouC).Points(1).y = Tty
            Decomp(JustshouC).Points(1).z = Ttz
            Decomp(JustshouC).Points(2) = New CoordTool.Point3D
            Decomp(JustshouC).Points(2).x = Thx
            Decomp(JustshouC).Points(2).y = Thy
            Decomp(JustshouC).Points(2).z = Thz

            '段名コードの探し出し

            Dim KNM1 As String = ""
            Dim SelfD As Double

            ' When GetSiguHoopInfo has no entry for D16PG and CodeType, the bar code, section code
            ' and pitch fall back to settings. FillDetailFields receives them with the material
            ' under the "T" label.
            If SetDataClass.GetSiguHoopInfo(D16PG, CodeType, SenkinCODE, DanmenCODE, SpiralRoop, 0) = False Then
                Dim ST As String = ""
                SenkinCODE = RemoveSpaces(ColumnCoreSettings.THOOP.KEI)
                DanmenCODE = BHoopCode
                SpiralRoop = BuildSettings.Rebar.SiguHoop.Pitch
                ST = BuildSettings.Rebar.SiguHoop.Mate
                FillDetailFields("T", SenkinCODE, DanmenCODE, SpiralRoop, ST)
            End If

            Detail3D.SplitNumericSuffix(SenkinCODE, KNM1) '配筋径
            ' SelfD is half of ToLargerBarSize for the number split off SenkinCODE. Added to half
            ' the converted flag Tkei, it gives the sideways offset of the hoop line.
            SelfD = Detail3D.ToLargerBarSize(Val(KNM1)) / 2

            '傾き材の番号と位置
            If HeadFlag(Hx).Flag Mod 100 = 0 Then
                ' HOOPPGSEARCH(0, 0).x and (0, 1).x count the entries in columns 0 and 1, and each
                ' new entry is written at its new count. The array is passed ByVal, but element
                ' writes still reach the caller's array.
                HOOPPGSEARCH(0, 0).x = HOOPPGSEARCH(0, 0).x + 1
                HOOPPGSEARCH(HOOPPGSEARCH(0, 0).x, 0).k = HeadFlag(Hx).Tkei.ToString
                ' The counter selects the offset signs: 1-2 make X and Y negative, 3-4 make X
                ' positive and Y negative, 5-6 make both positive, and 7-8 make X negative and Y
                ' positive. A count above 8 matches no case and keeps the previous offsets.
                Select Case HOOPPGSEARCH(0, 0).x
                    Case 1, 2
                        BXD = Decomp(JustshouC).Points(1).x - (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        BYD = Decomp(JustshouC).Points(1).y - (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        TXD = Decomp(JustshouC).Points(2).x - (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                        TYD = Decomp(JustshouC).Points(2).y - (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                    Case 3, 4
                        BXD = Decomp(JustshouC).Points(1).x + (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        BYD = Decomp(JustshouC).Points(1).y - (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        TXD = Decomp(JustshouC).Points(2).x + (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                        TYD = Decomp(JustshouC).Points(2).y - (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                    Case 5, 6
                        BXD = Decomp(JustshouC).Points(1).x + (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        BYD = Decomp(JustshouC).Points(1).y + (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        TXD = Decomp(JustshouC).Points(2).x + (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                        TYD = Decomp(JustshouC).Points(2).y + (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                    Case 7, 8
                        BXD = Decomp(JustshouC).Points(1).x - (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        BYD = Decomp(JustshouC).Points(1).y + (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        TXD = Decomp(JustshouC).Points(2).x - (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                        TYD = Decomp(JustshouC).Points(2).y + (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                End Select
                ' The offset line from (BXD, BYD) at Tt's height to (TXD, TYD) at Th's height is
                ' cut with the plane in row 3 of HeadFlag(0).Qmat for column 0. The plane in
                ' KoshiFlag(0).Qmat row 3 gives column 1.
                CoordTool.CalcCrossLinePlane(BXD, BYD, Decomp(JustshouC).Points(1).z, TXD, TYD, Decomp(JustshouC).Points(2).z, HeadFlag(0).Qmat(3, 1), HeadFlag(0).Qmat(3, 2), HeadFlag(0).Qmat(3, 3), HeadFlag(0).Qmat(3, 4), HOOPPGSEARCH(HOOPPGSEARCH(0, 0).x, 0).x, HOOPPGSEARCH(HOOPPGSEARCH(0, 0).x, 0).y, HOOPPGSEARCH(HOOPPGSEARCH(0, 0).x, 0).z)

                HOOPPGSEARCH(0, 1).x = HOOPPGSEARCH(0, 1).x + 1
                HOOPPGSEARCH(HOOPPGSEARCH(0, 1).x, 1).k = HeadFlag(Hx).Tkei.ToString
                CoordTool.CalcCrossLinePlane(BXD, BYD, Decomp(JustshouC).Points(1).z, TXD, TYD, Decomp(JustshouC).Points(2).z, KoshiFlag(0).Qmat(3, 1), KoshiFlag(0).Qmat(3, 2), KoshiFlag(0).Qmat(3, 3), KoshiFlag(0).Qmat(3, 4), HOOPPGSEARCH(HOOPPGSEARCH(0, 1).x, 1).x, HOOPPGSEARCH(HOOPPGSEARCH(0, 1).x, 1).y, HOOPPGSEARCH(HOOPPGSEARCH(0, 1).x, 1).z)

            End If
            ' The same recording repeats when KoshiFlag(Cx).Flag is a multiple of 100. Two
            ' qualifying flags therefore add two entries per column and advance the sign choice
            ' twice.
            If KoshiFlag(Cx).Flag Mod 100 = 0 Then
                HOOPPGSEARCH(0, 0).x = HOOPPGSEARCH(0, 0).x + 1
                HOOPPGSEARCH(HOOPPGSEARCH(0, 0).x, 0).k = HeadFlag(Hx).Tkei.ToString
                Select Case HOOPPGSEARCH(0, 0).x
                    Case 1, 2
                        BXD = Decomp(JustshouC).Points(1).x - (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        BYD = Decomp(JustshouC).Points(1).y - (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        TXD = Decomp(JustshouC).Points(2).x - (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                        TYD = Decomp(JustshouC).Points(2).y - (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                    Case 3, 4
                        BXD = Decomp(JustshouC).Points(1).x + (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        BYD = Decomp(JustshouC).Points(1).y - (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        TXD = Decomp(JustshouC).Points(2).x + (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                        TYD = Decomp(JustshouC).Points(2).y - (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                    Case 5, 6
                        BXD = Decomp(JustshouC).Points(1).x + (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        BYD = Decomp(JustshouC).Points(1).y + (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        TXD = Decomp(JustshouC).Points(2).x + (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                        TYD = Decomp(JustshouC).Points(2).y + (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                    Case 7, 8
                        BXD = Decomp(JustshouC).Points(1).x - (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        BYD = Decomp(JustshouC).Points(1).y + (Detail3D.ToLargerBarSize(HeadFlag(Hx).Tkei) / 2 + SelfD)
                        TXD = Decomp(JustshouC).Points(2).x - (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                        TYD = Decomp(JustshouC).Points(2).y + (Detail3D.ToLargerBarSize(KoshiFlag(Cx).Tkei) / 2 + SelfD)
                End Select
                CoordTool.CalcCrossLinePlane(BXD, BYD, Decomp(JustshouC).Points(1).z, TXD, TYD, Decomp(JustshouC).Points(2).z, HeadFlag(0).Qmat(3, 1), HeadFlag(0).Qmat(3, 2), HeadFlag(0).Qmat(3, 3), HeadFlag(0).Qmat(3, 4), HOOPPGSEARCH(HOOPPGSEARCH(0, 0).x, 0).x, HOOPPGSEARCH(HOOPPGSEARCH(0, 0).x, 0).y, HOOPPGSEARCH(HOOPPGSEARCH(0, 0).x, 0).z)

                HOOPPGSEARCH(0, 1).x = HOOPPGSEARCH(0, 1).x + 1
                HOOPPGSEARCH(HOOPPGSEARCH(0, 1).x, 1).k = HeadFlag(Hx).Tkei.ToString
                CoordTool.CalcCrossLinePlane(BXD, BYD, Decomp(JustshouC).Points(1).z, TXD, TYD, Decomp(JustshouC).Points(2).z, KoshiFlag(0).Qmat(3, 1), KoshiFlag(0).Qmat(3, 2), KoshiFlag(0).Qmat(3, 3), KoshiFlag(0).Qmat(3, 4), HOOPPGSEARCH(HOOPPGSEARCH(0, 1).x, 1).x, HOOPPGSEARCH(HOOPPGSEARCH(0, 1).x, 1).y, HOOPPGSEARCH(HOOPPGSEARCH(0, 1).x, 1).z)

            End If

            '梁の径が違っている場合

            If HeadFlag(Hx).Tkei <> KoshiFlag(Cx).Tkei Then
                Dim K1, K2, K3 As Integer
                Dim Ken1 As Double
                Dim Kyori As Double

                ' K1 and K2 come from the joint table for D16PG. Any material lookup inside uses
                ' the smaller of the two Tkei.
                Call ComputeHoopLength(D16PG, Headline, 0, 0, 1, HeadFlag(Hx).Tkei, KoshiFlag(Cx).Tkei, Detail3D.AnchorTable3D, K1, K2)
                ' Inside the joint range, the distance is K3 from ResolveBarJointType times the
                ' smaller Tkei; outside it, K2 times the smaller Tkei. Tkei 22 and 25 with K3 40
                ' give 880.
                If IsOutsideJointRange(HeadFlag(Hx).Tkei, KoshiFlag(Cx).Tkei) = False Then

                    ResolveBarJointType(HeadFlag(Hx).Tkei, KoshiFlag(Cx).Tkei, K1, K2, K3)

                    If HeadFlag(Hx).Tkei < KoshiFlag(Cx).Tkei Then
                        Kyori = K3 * HeadFlag(Hx).Tkei
                    Else
                        Kyori = K3 * KoshiFlag(Cx).Tkei
                    End If
                Else
                    If HeadFlag(Hx).Tkei < KoshiFlag(Cx).Tkei Then
                        Kyori = K2 * HeadFlag(Hx).Tkei
                    Else
                        Kyori = K2 * KoshiFlag(Cx).Tkei
                    End If
                End If
                ' The Z component of KoshiFlag's vector is used as a length. A quarter of it plus
                ' Kyori moves the end point, and the same quarter shifts the main bar.
                Ken1 = KoshiFlag(Cx).VecZ

                CoordTool.CalcMove3D(KoshiFlag(Cx).PosX, KoshiFlag(Cx).PosY, KoshiFlag(Cx).PosZ, 0, 0, 0, KoshiFlag(Cx).VecX, KoshiFlag(Cx).VecY, KoshiFlag(Cx).VecZ, Ken1 / 4 + Kyori, Shx, Shy, Shz)
                ' JustshouC - 1 is the second element, the one ending at the KoshiFlag position,
                ' so its end is replaced by Sh.
                Decomp(JustshouC - 1).Points(2) = New CoordTool.Point3D
                With Decomp(JustshouC - 1).Points(2)
                    .x = Shx
                    .y = Shy
                    .z = Shz
                End With

                Dim Shukin As Integer
                Dim BarV3DIndex As Integer

                ' Rec and Det3DRec locate the main bar in DetailArray. Its first main point is
                ' moved by Ken1 * 0.25 using its second main point as direction, which changes
                ' data outside Decomp.
                Shukin = KoshiFlag(Cx).Rec
                BarV3DIndex = KoshiFlag(Cx).Det3DRec
                With DetailArray(BarV3DIndex).Shukins(Shukin)
                    CoordTool.CalcMove3D(.MainPoints(1).x, .MainPoints(1).y, .MainPoints(1).z, _
                               .MainPoints(1).x, .MainPoints(1).y, .MainPoints(1).z, _
                               .MainPoints(2).x, .MainPoints(2).y, .MainPoints(2).z, _
                               Ken1 * 0.25, M1, M2, M3)

                    .MainPoints(1).x = M1
                    .MainPoints(1).y = M2
                    .MainPoints(1).z = M3
                End With
            End If
            ' Zeroing both Tkei through the ByRef flag arrays marks the pair for the caller. This
            ' happens only when the Tmax test passed.
            HeadFlag(Hx).Tkei = 0
            KoshiFlag(Cx).Tkei = 0
        End If


    End Sub

    ''' <summary>
    ''' The code in JointExist(1, DATANum, 0) sets the results. Code 0 gives GJOINT 0 and SJOINT
    ''' from a material lookup. Code 1 takes GJOINT from JointExist(1, DATANum, 1), and code 2 looks
    ''' it up. Every nonzero code copies GJOINT to SJOINT, so another code copies the value passed
    ''' in.
    ''' </summary>
    Private Shared Sub ComputeHoopLength(ByVal DATANum As Integer, ByVal Headline As String, ByVal SetAREA As Integer, ByVal AREA As Integer, ByVal toshino As Integer, ByVal LCL As Double, ByVal RCL As Double, ByVal JointExist(,,) As Integer, ByRef GJOINT As Integer, ByRef SJOINT As Integer)

        Dim GLine As String = ""
        Dim wx1, wx2, wx3, wx4, wx5 As Double
        Dim diaL As Double
        Dim DiaName As String
        If JointExist(1, DATANum, 0) = 0 Then
            GJOINT = 0
        ElseIf JointExist(1, DATANum, 0) = 1 Then
            GJOINT = JointExist(1, DATANum, 1)
        ElseIf JointExist(1, DATANum, 0) = 2 Then

            ' The lookup names the smaller of LCL and RCL, so 22 and 25 request "D22", and the
            ' first returned value wx1 becomes the result.
            If Val(LCL) < Val(RCL) Then
                diaL = LCL
            Else
                diaL = RCL
            End If
            DiaName = "D" & RemoveSpaces(diaL.ToString)
            Detail3D.SetRebarMaterialData(DATANum, Headline, SetAREA, AREA, toshino, GLine, wx1, wx2, wx3, wx4, wx5, DiaName)

            GJOINT = wx1
        End If

        If JointExist(1, DATANum, 0) = 0 Then
            If Val(LCL) < Val(RCL) Then
                diaL = LCL
            Else
                diaL = RCL
            End If
            DiaName = "D" & RemoveSpaces(diaL.ToString)
            Detail3D.SetRebarMaterialData(DATANum, Headline, SetAREA, AREA, toshino, GLine, wx1, wx2, wx3, wx4, wx5, DiaName)

            SJOINT = wx1
        Else
            SJOINT = GJOINT
        End If


    End Sub

    ''' <summary>
    ''' GUCHECK is RSKKUTAI unless that is effectively 0. In that case it becomes LSKKUTAI if either
    ''' value lies outside the inclusive range Kei1 to Kei2, and stays 0 otherwise. With LSKKUTAI 35
    ''' and a range of 10 to 38, values 22 and 41 give 35, while 22 and 25 give 0.
    ''' </summary>
    Private Shared Sub ResolveBarJointType(ByVal JoinL As Double, ByVal 継手線分離データ As Double, ByVal RSKKUTAI As Integer, ByVal LSKKUTAI As Integer, ByRef GUCHECK As Integer)

        Dim JyousuuCKeisuu As Integer
        If Math.Abs(RSKKUTAI) < 0.00001 Then
            Dim L1 As Double
            Dim L4 As Double
            L1 = BuildSettings.BarJoint.Kei1
            L4 = BuildSettings.BarJoint.Kei2

            JyousuuCKeisuu = 0
            If (JoinL < L1) Or (JoinL > L4) Then JyousuuCKeisuu = 1
            If (継手線分離データ < L1) Or (継手線分離データ > L4) Then JyousuuCKeisuu = 1

            If JyousuuCKeisuu = 1 Then     '継手禁止の場合
                GUCHECK = LSKKUTAI
                Exit Sub
            Else
                GUCHECK = RSKKUTAI
            End If

        Else
            GUCHECK = RSKKUTAI
        End If

    End Sub

    ''' <summary>
    ''' Returns the smaller of the positive arguments, the only positive one, or 0 when neither is
    ''' positive. For example, 5 and 3 give 3, -2 and 4 give 4, and 0 and 0 give 0.
    ''' </summary>
    Private Shared Function MinPositive(ByVal NumA As Integer, ByVal NumB As Integer) As Integer
        Dim Result As Integer

        If NumA > 0 Then
            If NumB > 0 Then
                If NumA < NumB Then
                    Result = NumA
                Else
                    Result = NumB
                End If
            Else
                Result = NumA
            End If
        Else
            If NumB > 0 Then
                Result = NumB
            Else
                Result = 0
            End If
        End If

        Return Result
    End Function

End Class
End Namespace
