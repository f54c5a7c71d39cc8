' Builds corner coordinates for member solids from 3D polygon records, and moves the corners of
' existing solids near their ends. BuildElementCoordinates copies the polygon x, y and z values
' into three work tables. It then picks how many consecutive polygons make up one element, using
' the member kind string or the polygon count. From there it either builds an eight-corner box
' around a two-point centre line or takes corners from neighbouring polygons, returning x, y and z
' in three separate ByRef tables. AdjustSolidPoints edits polygon records in place, shifting end
' points of two-point records and clipping the edges of eight-corner records against offset end
' planes, using the same offset, plane and line–plane helpers.
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat

Namespace App.Geometry
    Partial Friend Class SolidBuilder2
        ''' <summary>
        '''  3次元ポリゴンデータから要素ごとの座標データ(X,Y,Z)を設定します。
        ''' </summary>
        ''' <param name="S1"> 開始ポリゴン番号</param>
        ''' <param name="S2"> 終了ポリゴン番号</param>
        ''' <param name="S3"> 3次元ポリゴンデータ</param>
        ''' <param name="Tokuten"> X座標</param>
        ''' <param name="ReTokuX"> Y座標</param>
        ''' <param name="ReTokuY"> Z座標</param>
        ''' <param name="S4"> 部材種類</param>
        ''' <param name="S5"> 鉄骨筋違大梁貫通部の扱い</param>
        Friend Shared Sub BuildElementCoordinates(S1 As Integer, S2 As Integer, S3() As Polygon3DArrayxStructure.Polygon3DSolid, ByRef Tokuten(,) As Double, ByRef ReTokuX(,) As Double, ByRef ReTokuY(,) As Double, S4 As String, Optional S5 As String = "G")
            ' The three result tables are indexed (element row, corner column). Rows from 1 upward
            ' hold one element each. Columns 1–4 and 5–8 are the two groups of four corners, and
            ' column 0 of the last row KSS carries the corner count.
            Dim ITU As Integer
            Dim ITU1 As Integer
            Dim ITU2 As Integer, IYU As Integer, ITN As Integer, IYU2 As Integer     '計算用添え字処理用
            Dim K0 As Integer
            Dim K1 As Integer
            Dim K2 As Integer
            Dim WP(,) As Double        'ワーク領域
            Dim WPN(,) As Double          '   "
            Dim WPF(,) As Double          '   "
            Dim W As Integer
            Dim KSS As Integer
            Dim WXX As Double
            Dim WYY As Double
            Dim WZZ As Double
            Dim AX1 As Double        'X1
            Dim AY1 As Double
            Dim AZ1 As Double
            Dim AX2 As Double        'X2
            Dim AY2 As Double
            Dim AZ2 As Double
            Dim BX1 As Double
            Dim BY1 As Double
            Dim BZ1 As Double
            Dim BX2 As Double
            Dim BY2 As Double
            Dim BZ2 As Double
            Dim CX1 As Double
            Dim CY1 As Double
            Dim CZ1 As Double
            Dim DX1 As Double
            Dim DY1 As Double
            Dim DZ1 As Double
            Dim DX2 As Double
            Dim DY2 As Double
            Dim DZ2 As Double
            Dim EX1 As Double
            Dim EY1 As Double
            Dim EZ1 As Double
            Dim EX2 As Double
            Dim EY2 As Double
            Dim EZ2 As Double
            Dim FX1 As Double
            Dim FY1 As Double
            Dim FZ1 As Double
            Dim GX1 As Double
            Dim GY1 As Double
            Dim GZ1 As Double
            Dim GX2 As Double
            Dim GY2 As Double
            Dim GZ2 As Double
            Dim PA1 As Double
            Dim PB1 As Double
            Dim PC1 As Double
            Dim PD1 As Double
            Dim PA2 As Double
            Dim PB2 As Double
            Dim PC2 As Double
            Dim PD2 As Double
            Dim JJJ As Integer
            Dim W1 As Integer
            Dim BAIASITL As Double
            ' WP holds x, WPN holds y and WPF holds z, with rows numbered like the polygons in S3.
            ' Column 0 carries PointNum in WP and PointFlag in WPN. The copy loop starts at
            ' polygon 1 and needs each Points array to have an upper bound of 8 or less to fit the
            ' columns.
            ReDim WP(UBound(S3, 1), 8)     'ワーク領域(計算用)：左４節点，右４節点
            ReDim WPN(UBound(S3, 1), 8)    '   "           :左４節点，右４節点
            ReDim WPF(UBound(S3, 1), 8)    '   "           :左４節点，右４節点
            For ITU2 = 1 To UBound(S3, 1)                              'ワークに値設定
                WP(ITU2, 0) = S3(ITU2).PointNum     '節点数（X=-1の判定）
                WPN(ITU2, 0) = S3(ITU2).PointFlag
                For ITU1 = 1 To UBound(S3(ITU2).Points, 1)                '座標値領域
                    WP(ITU2, ITU1) = S3(ITU2).Points(ITU1).x
                    WPN(ITU2, ITU1) = S3(ITU2).Points(ITU1).y
                    WPF(ITU2, ITU1) = S3(ITU2).Points(ITU1).z
                Next
            Next                       'ワークに値設定

            ' IYU is the number of consecutive polygons per element, used as the loop stride. ITN
            ' is the upper index of the four-corner groups copied, where 1 means both groups. Any
            ' case that sets neither keeps these defaults of 3 and 1.
            IYU = 3     '繰り返し数
            ITN = 1
            Select Case S4
                ' These kinds always take three polygons per element.
                Case "H", "HY", "SH", "BH", "M"
                    IYU = 3
                    ITN = 1
                Case "C"
                    ' A C member takes five polygons only when S5 is not "G" and the
                    ' BeamBraceKozaiTypeAdded development flag is on. Every other C case takes
                    ' three.
                    If S5 = "G" Then
                        IYU = 3
                        ITN = 1
                    Else
                        If GarroLor.BasicTool.DevelopmentFlag.BeamBraceKozaiTypeAdded = False Then
                            IYU = 3
                            ITN = 1
                        Else
                            IYU = 5
                            ITN = 1
                        End If
                    End If
                ' For other kinds, a first polygon with PointNum -1 marks two-point records, which
                ' are taken two at a time with ITN 0. Otherwise the stride is the first of 10, 6,
                ' 5, 4, 3, 2 that divides the polygon count. For example, S1 = 1 and S2 = 12 give
                ' a count of 12, which fails mod 10 but passes mod 6, so IYU = 6. A count such as
                ' 7 matches none and keeps IYU = 3.
                Case Else
                    If WP(S1, 0) = -1 Then
                        IYU = 2
                        ITN = 0
                    Else
                        If (S2 - S1 + 1) Mod 10 = 0 Then
                            IYU = 10
                            ITN = 1
                        Else
                            If (S2 - S1 + 1) Mod 6 = 0 Then
                                IYU = 6
                                ITN = 1
                            Else
                                If (S2 - S1 + 1) Mod 5 = 0 Then
                                    IYU = 5
                                    ITN = 1
                                Else
                                    If (S2 - S1 + 1) Mod 4 = 0 Then
                                        IYU = 4
                                        ITN = 1
                                    Else
                                        If (S2 - S1 + 1) Mod 3 = 0 Then
                                            IYU = 3
                                            ITN = 1
                                        Else
                                            If (S2 - S1 + 1) Mod 2 = 0 Then
                                                IYU = 2
                                                ITN = 1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
            End Select
            ' KSS is the number of element rows. For example, 12 / 6 gives 2, and 7 / 3 gives
            ' 2.33, which CInt makes 2. With the two-point stride, a count of 3 gives 1.5, which
            ' CInt rounds to even, making 2. This matches the two loop steps at S1 and S1 + 2.
            KSS = CInt(((S2 - S1) + 1) / IYU)         'P1,P2のカウント
            ' The first polygon's PointNum picks the branch: -1 builds boxes from centre lines,
            ' and any other value sets the column count of the result tables.
            W1 = CInt(WP(S1, 0))                       'W1に一時値退避
            If W1 = -1 Then               '面配置なしの時
                ReDim Tokuten(KSS, 8)
                ReDim ReTokuX(KSS, 8)
                ReDim ReTokuY(KSS, 8)
                ' Column 0 of the last row stores 8 because each box has eight corners. The first
                ' polygon's PointFlag is stored beside it and reused as BAIASITL, the offset
                ' applied with both signs for every element in the range.
                Tokuten(KSS, 0) = 8            '節点数セット
                ReTokuX(KSS, 0) = WPN(S1, 0)
                BAIASITL = ReTokuX(KSS, 0)
                ' P1 and P2 are read from polygon JJJ at each loop step, so each row W gets the
                ' corners of its own element.
                W = 0
                For JJJ = S1 To S2 Step IYU
                    W = W + 1
                    AX1 = WP(JJJ, 1)                         'P1
                    AY1 = WPN(JJJ, 1)                         'P1
                    AZ1 = WPF(JJJ, 1)                         'P1
                    AX2 = WP(JJJ, 2)                         'P2
                    AY2 = WPN(JJJ, 2)                         'P2
                    AZ2 = WPF(JJJ, 2)                         'P2
                    ' B1 and B2 turn the point at P2's plan position and P1's height by -90 and
                    ' +90 degrees about the vertical line through P1. That line is given by two
                    ' points 1000 below and above P1, which places B1 and B2 level with P1 on
                    ' either side of the member in plan. C1 turns P2 about the B1–B2 line, so the
                    ' P1-to-C1 pair runs across the member in its vertical plane.
                    Call AxisRotate(AX2, AY2, AZ1, AX1, AY1, AZ1 - 1000.0#, AX1, AY1, AZ1 + 1000.0#, -90.0#, BX1, BY1, BZ1)
                    Call AxisRotate(AX2, AY2, AZ1, AX1, AY1, AZ1 - 1000.0#, AX1, AY1, AZ1 + 1000.0#, 90.0#, BX2, BY2, BZ2)
                    Call AxisRotate(AX2, AY2, AZ2, BX1, BY1, BZ1, BX2, BY2, BZ2, -90.0#, CX1, CY1, CZ1)
                    ' D1 and D2 are P1 offset by +BAIASITL and -BAIASITL, using the P1 and C1 pair
                    ' as the direction.
                    CalcMove3D(AX1, AY1, AZ1, AX1, AY1, AZ1, CX1, CY1, CZ1, BAIASITL, DX1, DY1, DZ1)
                    CalcMove3D(AX1, AY1, AZ1, AX1, AY1, AZ1, CX1, CY1, CZ1, -BAIASITL, DX2, DY2, DZ2)
                    ' The same construction is repeated at P2. E1 and E2 lie beside P2 at P2's
                    ' height. F1 turns P1 about the E1–E2 line with the opposite sign to C1,
                    ' because the view is from the other end. G1 and G2 then offset P2 by
                    ' ±BAIASITL.
                    Call AxisRotate(AX1, AY1, AZ2, AX2, AY2, AZ2 - 1000.0#, AX2, AY2, AZ2 + 1000.0#, 90.0#, EX1, EY1, EZ1)
                    Call AxisRotate(AX1, AY1, AZ2, AX2, AY2, AZ2 - 1000.0#, AX2, AY2, AZ2 + 1000.0#, -90.0#, EX2, EY2, EZ2)
                    Call AxisRotate(AX1, AY1, AZ1, EX1, EY1, EZ1, EX2, EY2, EZ2, 90.0#, FX1, FY1, FZ1)
                    CalcMove3D(AX2, AY2, AZ2, AX2, AY2, AZ2, FX1, FY1, FZ1, BAIASITL, GX1, GY1, GZ1)
                    CalcMove3D(AX2, AY2, AZ2, AX2, AY2, AZ2, FX1, FY1, FZ1, -BAIASITL, GX2, GY2, GZ2)
                    ' Corners 1 and 2 start from D2, and corners 3 and 4 from D1. Each is moved by
                    ' BAIASITL along the B pair, given in one order or the reverse, so the four
                    ' corners go round the start section. Corners 5 to 8 repeat this pattern with
                    ' G2, G1 and the E pair.
                    CalcMove3D(DX2, DY2, DZ2, BX2, BY2, BZ2, BX1, BY1, BZ1, BAIASITL, WXX, WYY, WZZ)
                    Tokuten(W, 1) = WXX
                    ReTokuX(W, 1) = WYY
                    ReTokuY(W, 1) = WZZ
                    CalcMove3D(DX2, DY2, DZ2, BX1, BY1, BZ1, BX2, BY2, BZ2, BAIASITL, WXX, WYY, WZZ)
                    Tokuten(W, 2) = WXX
                    ReTokuX(W, 2) = WYY
                    ReTokuY(W, 2) = WZZ
                    CalcMove3D(DX1, DY1, DZ1, BX1, BY1, BZ1, BX2, BY2, BZ2, BAIASITL, WXX, WYY, WZZ)
                    Tokuten(W, 3) = WXX
                    ReTokuX(W, 3) = WYY
                    ReTokuY(W, 3) = WZZ
                    CalcMove3D(DX1, DY1, DZ1, BX2, BY2, BZ2, BX1, BY1, BZ1, BAIASITL, WXX, WYY, WZZ)
                    Tokuten(W, 4) = WXX
                    ReTokuX(W, 4) = WYY
                    ReTokuY(W, 4) = WZZ
                    CalcMove3D(GX2, GY2, GZ2, EX2, EY2, EZ2, EX1, EY1, EZ1, BAIASITL, WXX, WYY, WZZ)
                    Tokuten(W, 5) = WXX
                    ReTokuX(W, 5) = WYY
                    ReTokuY(W, 5) = WZZ
                    CalcMove3D(GX2, GY2, GZ2, EX1, EY1, EZ1, EX2, EY2, EZ2, BAIASITL, WXX, WYY, WZZ)
                    Tokuten(W, 6) = WXX
                    ReTokuX(W, 6) = WYY
                    ReTokuY(W, 6) = WZZ
                    CalcMove3D(GX1, GY1, GZ1, EX1, EY1, EZ1, EX2, EY2, EZ2, BAIASITL, WXX, WYY, WZZ)
                    Tokuten(W, 7) = WXX
                    ReTokuX(W, 7) = WYY
                    ReTokuY(W, 7) = WZZ
                    CalcMove3D(GX1, GY1, GZ1, EX2, EY2, EZ2, EX1, EY1, EZ1, BAIASITL, WXX, WYY, WZZ)
                    Tokuten(W, 8) = WXX
                    ReTokuX(W, 8) = WYY
                    ReTokuY(W, 8) = WZZ
                    '始端面の平面式
                    If Math.Abs(AZ1 - BZ1) <= 0.00001 Or Math.Abs(AZ1 - BZ2) <= 0.00001 Then
                        ' B1 and B2 are built at P1's height, so when either matches AZ1 within
                        ' 0.00001, P1, B1 and B2 can fall on one line and define no plane. Lifting
                        ' P1 by 1000 gives the vertical plane through the B1–B2 line instead. The
                        ' coefficients come back in PA1 to PD1.
                        Call CalcMartinNewell(AX1, AY1, AZ1 + 1000.0#, BX1, BY1, BZ1, BX2, BY2, BZ2, PA1, PB1, PC1, PD1)
                    Else
                        Call CalcMartinNewell(AX1, AY1, AZ1, BX1, BY1, BZ1, BX2, BY2, BZ2, PA1, PB1, PC1, PD1)
                    End If
                    '終端面の平面式
                    If Math.Abs(AZ2 - EZ1) <= 0.00001 Or Math.Abs(AZ2 - EZ2) <= 0.00001 Then
                        ' The end plane uses the same test and the same 1000 lift on P2 with E1
                        ' and E2, giving PA2 to PD2.
                        Call CalcMartinNewell(AX2, AY2, AZ2 + 1000.0#, EX1, EY1, EZ1, EX2, EY2, EZ2, PA2, PB2, PC2, PD2)
                    Else
                        Call CalcMartinNewell(AX2, AY2, AZ2, EX1, EY1, EZ1, EX2, EY2, EZ2, PA2, PB2, PC2, PD2)
                    End If
                    ' Each box edge from corner i to corner i + 4 is extended or cut to meet the
                    ' start plane, and the meeting point replaces corner i. This runs before the
                    ' end-plane pass, so corners 5 to 8 are later intersected along a line through
                    ' the moved start corner, which still lies on the same edge.
                    Call CalcCrossLinePlane(Tokuten(W, 1), ReTokuX(W, 1), ReTokuY(W, 1), Tokuten(W, 5), ReTokuX(W, 5), ReTokuY(W, 5), PA1, PB1, PC1, PD1, WXX, WYY, WZZ)
                    Tokuten(W, 1) = WXX
                    ReTokuX(W, 1) = WYY
                    ReTokuY(W, 1) = WZZ
                    Call CalcCrossLinePlane(Tokuten(W, 2), ReTokuX(W, 2), ReTokuY(W, 2), Tokuten(W, 6), ReTokuX(W, 6), ReTokuY(W, 6), PA1, PB1, PC1, PD1, WXX, WYY, WZZ)
                    Tokuten(W, 2) = WXX
                    ReTokuX(W, 2) = WYY
                    ReTokuY(W, 2) = WZZ
                    Call CalcCrossLinePlane(Tokuten(W, 3), ReTokuX(W, 3), ReTokuY(W, 3), Tokuten(W, 7), ReTokuX(W, 7), ReTokuY(W, 7), PA1, PB1, PC1, PD1, WXX, WYY, WZZ)
                    Tokuten(W, 3) = WXX
                    ReTokuX(W, 3) = WYY
                    ReTokuY(W, 3) = WZZ
                    Call CalcCrossLinePlane(Tokuten(W, 4), ReTokuX(W, 4), ReTokuY(W, 4), Tokuten(W, 8), ReTokuX(W, 8), ReTokuY(W, 8), PA1, PB1, PC1, PD1, WXX, WYY, WZZ)
                    Tokuten(W, 4) = WXX
                    ReTokuX(W, 4) = WYY
                    ReTokuY(W, 4) = WZZ
                    ' Corners 5 to 8 are moved onto the end plane along the same four edges, which
                    ' fixes the element length at the end planes rather than at P1 and P2.
                    Call CalcCrossLinePlane(Tokuten(W, 5), ReTokuX(W, 5), ReTokuY(W, 5), Tokuten(W, 1), ReTokuX(W, 1), ReTokuY(W, 1), PA2, PB2, PC2, PD2, WXX, WYY, WZZ)
                    Tokuten(W, 5) = WXX
                    ReTokuX(W, 5) = WYY
                    ReTokuY(W, 5) = WZZ
                    Call CalcCrossLinePlane(Tokuten(W, 6), ReTokuX(W, 6), ReTokuY(W, 6), Tokuten(W, 2), ReTokuX(W, 2), ReTokuY(W, 2), PA2, PB2, PC2, PD2, WXX, WYY, WZZ)
                    Tokuten(W, 6) = WXX
                    ReTokuX(W, 6) = WYY
                    ReTokuY(W, 6) = WZZ
                    Call CalcCrossLinePlane(Tokuten(W, 7), ReTokuX(W, 7), ReTokuY(W, 7), Tokuten(W, 3), ReTokuX(W, 3), ReTokuY(W, 3), PA2, PB2, PC2, PD2, WXX, WYY, WZZ)
                    Tokuten(W, 7) = WXX
                    ReTokuX(W, 7) = WYY
                    ReTokuY(W, 7) = WZZ
                    Call CalcCrossLinePlane(Tokuten(W, 8), ReTokuX(W, 8), ReTokuY(W, 8), Tokuten(W, 4), ReTokuX(W, 4), ReTokuY(W, 4), PA2, PB2, PC2, PD2, WXX, WYY, WZZ)
                    Tokuten(W, 8) = WXX
                    ReTokuX(W, 8) = WYY
                    ReTokuY(W, 8) = WZZ
                Next
            Else
                ' The columns are sized by the first polygon's PointNum, but every case below
                ' writes columns up to 8, so this branch needs a PointNum of at least 8. ITN is
                ' always 1 here, because it is set to 0 only together with the -1 marker.
                ReDim Tokuten(KSS, W1)
                ReDim ReTokuX(KSS, W1)
                ReDim ReTokuY(KSS, W1)
                Tokuten(KSS, 0) = WP(S1, 0)
                W = 0
                Select Case S4
                    ' Each row W takes corners 1 and 2 (and 5 and 6) from polygon ITU, and corners
                    ' 3 and 4 (and 7 and 8) from polygon ITU + 1, keeping each corner's column.
                    ' For example, with IYU = 3 and S1 = 4, row 1 reads polygons 4 and 5 and row 2
                    ' starts at polygon 7, so the third polygon of each group is not read.
                    Case "H", "HY", "SH", "BH", "M", "B"
                        For ITU = S1 To S2 Step IYU
                            W = W + 1
                            ' IYU2 values of 0 and 1 map ITU1 from 1 to 4 onto columns 1–4 and 5–8
                            ' through ITU1 + 4 * IYU2.
                            For IYU2 = 0 To ITN
                                For ITU1 = 1 To 4
                                    If ITU1 < 3 Then
                                        K1 = ITU
                                    Else
                                        K1 = ITU + 1
                                    End If
                                    Tokuten(W, ITU1 + (4 * IYU2)) = WP(K1, ITU1 + (4 * IYU2))
                                    ReTokuX(W, ITU1 + (4 * IYU2)) = WPN(K1, ITU1 + (4 * IYU2))
                                    ReTokuY(W, ITU1 + (4 * IYU2)) = WPF(K1, ITU1 + (4 * IYU2))
                                Next
                            Next
                        Next
                    Case "C"
                        ' The upper bound S1 + 1 with a stride of 3 or 5 lets this loop run once,
                        ' so only row 1 is filled. It reads polygons S1 and S1 + 1, as in the H
                        ' case.
                        For ITU = S1 To S1 + 1 Step IYU
                            W = W + 1
                            For IYU2 = 0 To ITN
                                For ITU1 = 1 To 4
                                    If ITU1 < 3 Then
                                        K1 = ITU
                                    Else
                                        K1 = ITU + 1
                                    End If
                                    Tokuten(W, ITU1 + (4 * IYU2)) = WP(K1, ITU1 + (4 * IYU2))
                                    ReTokuX(W, ITU1 + (4 * IYU2)) = WPN(K1, ITU1 + (4 * IYU2))
                                    ReTokuY(W, ITU1 + (4 * IYU2)) = WPF(K1, ITU1 + (4 * IYU2))
                                Next
                            Next
                        Next


                    ' This loop also runs once. x and y always come from polygon ITU, but z comes
                    ' from ITU + 1 for corners 1, 2, 5 and 6, and from ITU for corners 3, 4, 7 and
                    ' 8. K2 only affects z.
                    Case "CT", "L"
                        For ITU = S1 To S1 + 1 Step IYU
                            W = W + 1
                            For IYU2 = 0 To ITN
                                For ITU1 = 1 To 4
                                    If ITU1 < 3 Then
                                        K2 = ITU + 1
                                    Else
                                        K2 = ITU
                                    End If
                                    Tokuten(W, ITU1 + (4 * IYU2)) = WP(ITU, ITU1 + (4 * IYU2))
                                    ReTokuX(W, ITU1 + (4 * IYU2)) = WPN(ITU, ITU1 + (4 * IYU2))
                                    ReTokuY(W, ITU1 + (4 * IYU2)) = WPF(K2, ITU1 + (4 * IYU2))
                                Next
                            Next
                        Next


                    ' x and y come from K0 and z from K1. Corner 1 takes S1 with the z of S1 + 1,
                    ' and corner 2 takes S1 + 2 with the z of S1 + 3. Corners 3 and 4 come wholly
                    ' from S1 + 2 and S1. Polygons through S1 + 3 must exist.
                    Case "2L"
                        For ITU = S1 To S1 + 1 Step IYU
                            W = W + 1
                            For IYU2 = 0 To ITN
                                For ITU1 = 1 To 4
                                    Select Case ITU1
                                        Case 1
                                            K0 = S1
                                            K1 = S1 + 1
                                        Case 2
                                            K0 = S1 + 2
                                            K1 = S1 + 3
                                        Case 3
                                            K0 = S1 + 2
                                            K1 = S1 + 2
                                        Case 4
                                            K0 = S1
                                            K1 = S1
                                    End Select
                                    Tokuten(W, ITU1 + (4 * IYU2)) = WP(K0, ITU1 + (4 * IYU2))
                                    ReTokuX(W, ITU1 + (4 * IYU2)) = WPN(K0, ITU1 + (4 * IYU2))
                                    ReTokuY(W, ITU1 + (4 * IYU2)) = WPF(K1, ITU1 + (4 * IYU2))
                                Next
                            Next
                        Next


                    ' Corners 1 to 4 come whole from polygons S1, S1 + 3, S1 + 4 and S1 + 1 in
                    ' that order, repeated for 5 to 8. Polygons through S1 + 4 must exist.
                    Case "2M"
                        For ITU = S1 To S1 + 1 Step IYU
                            W = W + 1
                            For IYU2 = 0 To ITN
                                For ITU1 = 1 To 4
                                    Select Case ITU1
                                        Case 1
                                            K1 = S1
                                        Case 2
                                            K1 = S1 + 3
                                        Case 3
                                            K1 = S1 + 4
                                        Case 4
                                            K1 = S1 + 1
                                    End Select
                                    Tokuten(W, ITU1 + (4 * IYU2)) = WP(K1, ITU1 + (4 * IYU2))
                                    ReTokuX(W, ITU1 + (4 * IYU2)) = WPN(K1, ITU1 + (4 * IYU2))
                                    ReTokuY(W, ITU1 + (4 * IYU2)) = WPF(K1, ITU1 + (4 * IYU2))
                                Next
                            Next
                        Next


                    ' Corners 1 to 4 come whole from polygons S1, S1 + 5, S1 + 6 and S1 + 1 in
                    ' that order, repeated for 5 to 8. Polygons through S1 + 6 must exist.
                    Case "2C"
                        For ITU = S1 To S1 + 1 Step IYU
                            W = W + 1
                            For IYU2 = 0 To ITN
                                For ITU1 = 1 To 4
                                    Select Case ITU1
                                        Case 1
                                            K1 = S1
                                        Case 2
                                            K1 = S1 + 5
                                        Case 3
                                            K1 = S1 + 6
                                        Case 4
                                            K1 = S1 + 1
                                    End Select
                                    Tokuten(W, ITU1 + (4 * IYU2)) = WP(K1, ITU1 + (4 * IYU2))
                                    ReTokuX(W, ITU1 + (4 * IYU2)) = WPN(K1, ITU1 + (4 * IYU2))
                                    ReTokuY(W, ITU1 + (4 * IYU2)) = WPF(K1, ITU1 + (4 * IYU2))
                                Next
                            Next
                        Next


                End Select
            End If
        End Sub
        ''' <summary>
        ''' Moves the ends of each record from S1 to S2 in place by the PinAki distance, but only
        ''' when BLK.Sigu.S or BLK.Sigu.E equals 1. ITLFLG picks the ends: 0 means both, 1 means
        ''' start only, 2 means end only, and any other value means neither. Two-point records
        ''' (PointNum -1) slide their end points along their own line. Eight-corner records clip
        ''' their edges against planes made from the end faces offset along their normals.
        ''' </summary>
        Private Shared Sub AdjustSolidPoints(BLK As GGGHAIxStructure, ITLFLG As Integer, S1 As Integer, S2 As Integer, ByRef Tokuten() As Polygon3DArrayxStructure.Polygon3DSolid, KENNO As Integer)
            ' PIN is read from the job build settings on every call.
            Dim PIN As Double = GarroLor.JobData.BuildSettings.Kutai.PinAki
            Dim AX1 As Double        'X1
            Dim AY1 As Double
            Dim AZ1 As Double
            Dim AX2 As Double        'X2
            Dim AY2 As Double
            Dim AZ2 As Double
            Dim AX3 As Double        'X3
            Dim AY3 As Double
            Dim AZ3 As Double
            Dim ITL As Double
            Dim DAX1 As Double        'X1
            Dim DAY1 As Double
            Dim DAZ1 As Double
            Dim DAX2 As Double        'X2
            Dim DAY2 As Double
            Dim DAZ2 As Double
            Dim KRX5 As Double
            Dim KRY5 As Double
            Dim KRZ5 As Double
            Dim K5d As Integer
            Dim KRX6 As Double
            Dim KRY6 As Double
            Dim KRZ6 As Double
            Dim ITU1 As Integer
            Dim GPX As Double
            Dim GPY As Double
            Dim GPZ As Double
            Dim GPX1 As Double
            Dim GPY1 As Double
            Dim GPZ1 As Double
            Dim RPX1 As Double
            Dim RPY1 As Double
            Dim RPZ1 As Double
            Dim RPX2 As Double
            Dim RPY2 As Double
            Dim RPZ2 As Double
            Dim RPX3 As Double
            Dim RPY3 As Double
            Dim RPZ3 As Double
            Dim RPX4 As Double
            Dim RPY4 As Double
            Dim RPZ4 As Double
            Dim PBX1 As Double
            Dim PBY1 As Double
            Dim PBZ1 As Double
            Dim PBX2 As Double
            Dim PBX3 As Double
            Dim PBY3 As Double
            Dim PBZ3 As Double
            Dim PBX4 As Double
            Dim KRX1 As Double
            Dim KRY1 As Double
            Dim KRZ1 As Double
            Dim KX As Integer
            If BLK.Sigu.S = 1 Or BLK.Sigu.E = 1 Then          '梁端部アリの時 
                ITL = PIN
                ' The sign flip for KENNO 3 or 4 matters only for two-point records, because the
                ' eight-corner branch always uses Math.Abs(ITL).
                If KENNO = 3 Or KENNO = 4 Then
                    ITL = -PIN                      '内部と外部の向きの調整
                End If
                For KX = S1 To S2
                    If Tokuten(KX).PointNum = -1 Then
                        ' Both end points are read before either is moved, so shifting point 2
                        ' uses the original point 1, not the shifted one.
                        AX1 = Tokuten(KX).Points(1).x
                        AY1 = Tokuten(KX).Points(1).y
                        AZ1 = Tokuten(KX).Points(1).z
                        AX2 = Tokuten(KX).Points(2).x
                        AY2 = Tokuten(KX).Points(2).y
                        AZ2 = Tokuten(KX).Points(2).z
                        If ITLFLG = 0 Or ITLFLG = 1 Then
                            If BLK.Sigu.S = 1 Then
                                ' Point 1 is offset by ITL, using the point 1 to point 2 pair as
                                ' the direction. The negated ITL for KENNO 3 or 4 turns the offset
                                ' the other way along the line.
                                Call CalcMove3D(AX1, AY1, AZ1, AX1, AY1, AZ1, AX2, AY2, AZ2, ITL, AX3, AY3, AZ3)
                                Tokuten(KX).Points(1).x = AX3
                                Tokuten(KX).Points(1).y = AY3
                                Tokuten(KX).Points(1).z = AZ3
                            End If

                        End If
                        If ITLFLG = 0 Or ITLFLG = 2 Then
                            If BLK.Sigu.E = 1 Then
                                Call CalcMove3D(AX2, AY2, AZ2, AX2, AY2, AZ2, AX1, AY1, AZ1, ITL, AX3, AY3, AZ3)
                                Tokuten(KX).Points(2).x = AX3
                                Tokuten(KX).Points(2).y = AY3
                                Tokuten(KX).Points(2).z = AZ3
                            End If

                        End If
                    Else
                        ' These local copies use indices 1 to 8, with index 0 unused, and the
                        ' record must carry at least eight points.
                        Dim AXX(8) As Double        'X1
                        Dim AYY(8) As Double
                        Dim AZZ(8) As Double
                        For ITU1 = 1 To 8
                            AXX(ITU1) = Tokuten(KX).Points(ITU1).x
                            AYY(ITU1) = Tokuten(KX).Points(ITU1).y
                            AZZ(ITU1) = Tokuten(KX).Points(ITU1).z
                        Next
                        ' GP is the centre of corners 1–4 and GP1 the centre of corners 5–8, each
                        ' an average of four points.
                        GPX = (AXX(1) + AXX(2) + AXX(3) + AXX(4)) / 4
                        GPY = (AYY(1) + AYY(2) + AYY(3) + AYY(4)) / 4
                        GPZ = (AZZ(1) + AZZ(2) + AZZ(3) + AZZ(4)) / 4
                        GPX1 = (AXX(5) + AXX(6) + AXX(7) + AXX(8)) / 4
                        GPY1 = (AYY(5) + AYY(6) + AYY(7) + AYY(8)) / 4
                        GPZ1 = (AZZ(5) + AZZ(6) + AZZ(7) + AZZ(8)) / 4

                        ' KR1 is the vector from the start-face centre to the end-face centre. It
                        ' serves only as the reference for orienting both face normals.
                        Call KeiVec(GPX, GPY, GPZ, GPX1, GPY1, GPZ1, KRX1, KRY1, KRZ1)
                        ' The start-face normal is the cross product of the edges from corner 4 to
                        ' corner 1 and from corner 4 to corner 3.
                        Call KeiVec(AXX(4), AYY(4), AZZ(4), AXX(1), AYY(1), AZZ(1), AX2, AY2, AZ2)
                        Call KeiVec(AXX(4), AYY(4), AZZ(4), AXX(3), AYY(3), AZZ(3), DAX2, DAY2, DAZ2)
                        Call KeiGaiseki(AX2, AY2, AZ2, DAX2, DAY2, DAZ2, DAX1, DAY1, DAZ1)
                        ' The normal is kept when both its x and y signs match KR1's, and is
                        ' negated otherwise; z is not compared. For example, KR1 = (5, 0, 0) and a
                        ' normal of (-1, 0, 0) give signs -1 and 1, so the normal becomes (1, 0,
                        ' 0).
                        If Math.Sign(DAX1) = Math.Sign(KRX1) And
                    Math.Sign(DAY1) = Math.Sign(KRY1) Then
                        Else
                            DAX1 = -DAX1
                            DAY1 = -DAY1
                            DAZ1 = -DAZ1
                        End If
                        ' Corners 1–4 are offset by |ITL| with the origin-to-normal pair as the
                        ' direction. The four results give the start plane coefficients PBX1,
                        ' PBY1, PBZ1 and PBX2.
                        Call CalcMove3D(AXX(1), AYY(1), AZZ(1), 0, 0, 0, DAX1, DAY1, DAZ1, Math.Abs(ITL), RPX1, RPY1, RPZ1)
                        Call CalcMove3D(AXX(2), AYY(2), AZZ(2), 0, 0, 0, DAX1, DAY1, DAZ1, Math.Abs(ITL), RPX2, RPY2, RPZ2)
                        Call CalcMove3D(AXX(3), AYY(3), AZZ(3), 0, 0, 0, DAX1, DAY1, DAZ1, Math.Abs(ITL), RPX3, RPY3, RPZ3)
                        Call CalcMove3D(AXX(4), AYY(4), AZZ(4), 0, 0, 0, DAX1, DAY1, DAZ1, Math.Abs(ITL), RPX4, RPY4, RPZ4)

                        '始端面の平面式の計算
                        Call CalcMartinNewell4(RPX1, RPY1, RPZ1,
                                               RPX2, RPY2, RPZ2,
                                               RPX3, RPY3, RPZ3,
                                               RPX4, RPY4, RPZ4,
                                               PBX1, PBY1, PBZ1,
                                               PBX2)

                        ' The end-face normal is built the same way from the edges from corner 8
                        ' to corner 5 and from corner 8 to corner 7, then oriented against KR1.
                        Call KeiVec(AXX(8), AYY(8), AZZ(8), AXX(5), AYY(5), AZZ(5), AX2, AY2, AZ2)
                        Call KeiVec(AXX(8), AYY(8), AZZ(8), AXX(7), AYY(7), AZZ(7), DAX2, DAY2, DAZ2)
                        Call KeiGaiseki(AX2, AY2, AZ2, DAX2, DAY2, DAZ2, DAX1, DAY1, DAZ1)
                        If Math.Sign(DAX1) = Math.Sign(KRX1) And
                    Math.Sign(DAY1) = Math.Sign(KRY1) Then
                        Else
                            DAX1 = -DAX1
                            DAY1 = -DAY1
                            DAZ1 = -DAZ1
                        End If
                        ' Here the direction pair runs from the normal to the origin, the reverse
                        ' of the start face. With both normals oriented to KR1, the end face is
                        ' therefore offset in the opposite sense to the start face.
                        Call CalcMove3D(AXX(5), AYY(5), AZZ(5), DAX1, DAY1, DAZ1, 0, 0, 0, Math.Abs(ITL), RPX1, RPY1, RPZ1)
                        Call CalcMove3D(AXX(6), AYY(6), AZZ(6), DAX1, DAY1, DAZ1, 0, 0, 0, Math.Abs(ITL), RPX2, RPY2, RPZ2)
                        Call CalcMove3D(AXX(7), AYY(7), AZZ(7), DAX1, DAY1, DAZ1, 0, 0, 0, Math.Abs(ITL), RPX3, RPY3, RPZ3)
                        Call CalcMove3D(AXX(8), AYY(8), AZZ(8), DAX1, DAY1, DAZ1, 0, 0, 0, Math.Abs(ITL), RPX4, RPY4, RPZ4)
                        '終端面の平面式の計算
                        Call CalcMartinNewell4(RPX1, RPY1, RPZ1,
                                               RPX2, RPY2, RPZ2,
                                               RPX3, RPY3, RPZ3,
                                               RPX4, RPY4, RPZ4,
                                               PBX3, PBY3, PBZ3,
                                               PBX4)
                        ' For each edge from corner i to corner i + 4, the start corner moves to
                        ' the start plane and the end corner to the end plane. A result of -1 from
                        ' CalcCrossLinePlane leaves that corner unchanged. The end pass uses the
                        ' start corner already replaced, which stays on the same edge line.
                        For ITU1 = 1 To 4
                            K5d = ITU1 + 4
                            If ITLFLG = 0 Or ITLFLG = 1 Then
                                If BLK.Sigu.S = 1 Then      '始端ｽｲﾝｸﾞ有りの時
                                    If CalcCrossLinePlane(AXX(ITU1), AYY(ITU1), AZZ(ITU1),
                                                          AXX(K5d), AYY(K5d), AZZ(K5d),
                                                          PBX1, PBY1, PBZ1,
                                                          PBX2,
                                                          KRX5, KRY5, KRZ5) <> -1 Then
                                        AXX(ITU1) = KRX5
                                        AYY(ITU1) = KRY5
                                        AZZ(ITU1) = KRZ5
                                    End If
                                End If
                            End If
                            If ITLFLG = 0 Or ITLFLG = 2 Then
                                If BLK.Sigu.E = 1 Then
                                    If CalcCrossLinePlane(AXX(ITU1), AYY(ITU1), AZZ(ITU1),
                                                          AXX(K5d), AYY(K5d), AZZ(K5d),
                                                          PBX3, PBY3, PBZ3,
                                                          PBX4,
                                                          KRX6, KRY6, KRZ6) <> -1 Then
                                        AXX(K5d) = KRX6
                                        AYY(K5d) = KRY6
                                        AZZ(K5d) = KRZ6
                                    End If
                                End If
                            End If
                        Next
                        ' All eight corners are written back, including any that the flags left
                        ' untouched.
                        For ITU1 = 1 To 8
                            Tokuten(KX).Points(ITU1).x = AXX(ITU1)
                            Tokuten(KX).Points(ITU1).y = AYY(ITU1)
                            Tokuten(KX).Points(ITU1).z = AZZ(ITU1)
                        Next
                    End If
                Next
            End If
        End Sub

    End Class

End Namespace
