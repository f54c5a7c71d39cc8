Namespace GarroLor
Partial Public Class DetailColumn

    ''' <summary>
    ''' bzType, orgRot and teiDanmenFlag are copied unchanged into every emitted bar, and obsMatrix
    ''' maps section coordinates to output coordinates through CoordTool.Observation. colPoints(0)
    ''' and colPoints(2) supply the two centres, with their Z values, and colPoints(1) and
    ''' colPoints(3) supply the matching section sizes. pointFlag is a running counter shared across
    ''' calls: each emitted bar increments it and stores the new value.
    ''' </summary>
    Private Shared Sub BuildSubHoopShapes(ByVal bzType As Integer, ByVal orgRot As Double, ByVal baseMatrix(,) As Double, ByVal obsMatrix(,) As Double, ByVal teiDanmenFlag As Integer, ByVal colPoints() As Detail3D.Polygon3DStructure_Dbl, ByVal hoopPoints() As Detail3D.Polygon3DStructure_Dbl, ByRef detail As FileFormat.Detail3DArrayxStructure, ByRef pointFlag As Integer, Optional ByVal hoopMode As Integer = 3)

        ' pt1 holds the centre of the end being processed and pt2 its section size; pt2 is
        ' enlarged by the corner plate clearances before any layout uses it.
        Dim pt1X As Double, pt1Y As Double, pt1Z As Double
        Dim pt2X As Double, pt2Y As Double

        ' These bar counts are reloaded at the start of each pass and then decremented as the
        ' corner and middle blocks consume bars, so later steps only see what is left.
        Dim BK_X1F As Integer, BK_X1H As Integer
        Dim BK_X2F As Integer, BK_X2H As Integer
        Dim BK_Y1F As Integer, BK_Y1H As Integer
        Dim BK_Y2F As Integer, BK_Y2H As Integer
        Dim BK_KEI As Double, BK_HKEI As Double

        ' The BS_ counts and sizes drive the outer rectangle, the side layouts and the hoop leg
        ' slots. Like the BK_ counts, they shrink as bars are placed.
        Dim BS_XFUTO As Integer, BS_XHOSO As Integer
        Dim BS_YFUTO As Integer, BS_YHOSO As Integer
        Dim BS_KEI As Double, BS_HKEI As Double

        ' ST_PX and ST_PY always hold the size of the opposite end and are passed with each node,
        ' so a node placed at one end carries the other end's size.
        Dim ST_Kei As String
        Dim ST_PX As Double, ST_PY As Double
        Dim cShoki As Double

        Dim x2hoso As Double
        Dim dirX As Double, dirY As Double, dirZ As Double

        ' kk and i2 size the slot tables, and kp and ki size the restraint coordinate tables; all
        ' four are fixed for the pass before any decrement happens.
        Dim kk As Integer, i2 As Integer, kp As Integer, ki As Integer

        Dim t1t2X As Double, t1t2Y As Double
        Dim plusX As Double, plusY As Double

        Dim xFlag As Integer, yFlag As Integer
        Dim NoKR As Integer, NoKR2 As Integer

        ' Row 1 of xhsX and xhsY holds a coordinate and row 2 the bar size at that coordinate.
        ' xhsY stores X values indexed by xhsN and i2, while xhsX stores Y values indexed by yhsN
        ' and kk. yhsX and yhsY record which slot each leg came from.
        Dim xhsX(,) As Double
        Dim xhsY(,) As Double
        Dim yhsX() As Integer
        Dim yhsY() As Integer
        Dim xhsN As Integer
        Dim yhsN As Integer

        ' pt1Lxf and pt1Lyf follow the same two-row layout. They are filled from index 1 upward
        ' and from ki or kp downward.
        Dim pt1Lxf(,) As Double
        Dim pt1Lyf(,) As Double

        Dim add2 As Integer, posCode As Integer
        Dim kx As Integer
        Dim rw As Double, plusWk As Double
        Dim Xc As Double, Yc As Double

        ' X34_Ya holds the Y position of each leg running from X1 to X2, and Y34_Xa holds the X
        ' position of each leg running from Y1 to Y2. BasuX and BasuY cap how many entries each
        ' can receive.
        Dim BasuX As Integer, BasuY As Integer
        Dim X34_Ya() As Double
        Dim Y34_Xa() As Double
        Dim X34_YaN As Integer
        Dim Y34_XaN As Integer

        Dim X1 As Double, X2 As Double
        Dim Y1 As Double, Y2 As Double

        Dim xiniX As Double, xiniY As Double, xiniZ As Double
        Dim Xprosecadd As Double, Xpronntocadd As Double
        Dim ChkAdd As Integer
        Dim SRF As Integer, SRH As Integer
        Dim yJo As Integer
        Dim lenY As Double, yAdd As Double
        Dim xF As Double, xAdd As Double
        Dim edgeX As Double, edgeY As Double
        Dim addNo As Integer
        Dim WxRot As Double, WyRot As Double
        Dim WxBui As Integer
        Dim coverAdd As Double
        Dim fccX As Double, fccY As Double
        Dim hccX As Double, hccY As Double
        Dim remainNum As Integer

        Dim dx1 As Double, dx2 As Double, dy1 As Double, dy2 As Double
        Dim leftF As Double, rightF As Double, leftH As Double, rightH As Double
        Dim topF As Double, botF As Double, topH As Double, botH As Double

        ' Each strip table uses rows 0 to 4 per node. Row 1 is a coordinate, row 2 a bar size used
        ' as a width, and row 3 a state that is 0 while the node is still free to host a leg.
        Dim plXN As Integer, pcXN As Integer
        Dim xC1N As Integer, xC2N As Integer
        Dim yC1N As Integer, yC2N As Integer
        Dim yD1N As Integer, yD2N As Integer
        Dim plX(,) As Double '一段目
        Dim pcX(,) As Double '二段目
        Dim xC1(,) As Double
        Dim xC2(,) As Double
        Dim yC1(,) As Double
        Dim yC2(,) As Double
        Dim yD1(,) As Double
        Dim yD2(,) As Double
        Dim idxX() As Integer
        Dim idxY() As Integer

        ' freeY and freeX list the indices of free strip nodes starting at index 1, and lackY and
        ' lackX count the legs still missing from BasuY and BasuX.
        Dim lackY As Integer, lackX As Integer
        Dim freeY() As Integer, freeX() As Integer
        Dim halfY As Integer, midY As Integer
        Dim halfX As Integer, midX As Integer
        Dim offDownY As Integer, offUpY As Integer
        Dim offDownX As Integer, offUpX As Integer
        Dim shiftA As Double, shiftB As Double
        Dim shiftC As Double, shiftD As Double

        Dim axisNo As Integer

        Dim CTN As Integer
        Dim NTN As Integer
        Dim ChkAdd2 As Integer, ChkAdd3 As Integer
        Dim obsX As Double, obsY As Double, obsX2 As Double, obsY2 As Double
        Dim obsX3 As Double, obsY3 As Double, obsX4 As Double, obsY4 As Double
        Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
        Dim sideCodeY As Double, sideCodeX As Double

        ' KeiDT collects each distinct bar size from both record lists in the order first seen,
        ' starting at index 1.
        Dim KeiDT() As Double
        Dim n1 As Integer, n2 As Integer, kd As Integer, kd2 As Integer
        Dim nk As Integer, mate As Integer

        Dim stX As Double, stY As Double, stZ As Double
        Dim edX As Double, edY As Double, edZ As Double
        Dim vecX As Double, vecY As Double, vecZ As Double
        Dim botStX As Double, botStY As Double, botStZ As Double
        Dim botEdX As Double, botEdY As Double, botEdZ As Double
        Dim botVecX As Double, botVecY As Double, botVecZ As Double
        Dim topStX As Double, topStY As Double, topStZ As Double
        Dim topEdX As Double, topEdY As Double, topEdZ As Double
        Dim topVecX As Double, topVecY As Double, topVecZ As Double

        Dim hoopNo As Integer, cnt1 As Integer, cnt2 As Integer, ptNo As Integer

        ' CTMODE1 and NTMODE1 collect node records; later code places CTMODE1 points at
        ' colPoints(0).Z and NTMODE1 points at colPoints(2).Z. Plus3Ds collects leg triples behind
        ' a header entry at index 0.
        Dim CTMODE1() As HaikinStructure
        Dim NTMODE1() As HaikinStructure
        Dim Plus3Ds() As Detail3D.Polygon3DStructure_Dbl

        ' J01 to J04 count nodes by size: J01 for BK_KEI, J02 for BK_HKEI, J03 for BS_KEI and J04
        ' for BS_HKEI. They accumulate over both passes.
        Dim J01 As Integer, J02 As Integer, J03 As Integer, J04 As Integer
        Dim ksn As Integer
        Dim jj As Integer

        ' One label string is kept per pass, so the two ends never overwrite each other.
        Dim sJsonB As String = ""
        Dim sJsonT As String = ""

        J01 = 0
        J02 = 0
        J03 = 0
        J04 = 0

        ' Each list starts with a placeholder at index 0, and every loop below reads entries 1 to
        ' UBound, so an empty list has UBound 0.
        ReDim CTMODE1(0)

        ReDim NTMODE1(0)

        ReDim Plus3Ds(0)
        ' Entry 0 of Plus3Ds is a header: Y receives the leg count of the first pass and Z that of
        ' the second. The copy at the end starts reading at index 1.
        Plus3Ds(0) = New Detail3D.Polygon3DStructure_Dbl With {.X = 2}

        ' Pass 0 handles the colPoints(0)/(1) end with the B-prefixed settings, and pass 1 handles
        ' the colPoints(2)/(3) end with the T-prefixed settings. Every working variable below is
        ' reset per pass.
        For ksn = 0 To 1

            Select Case ksn
                ' The first pass centres on colPoints(0) and takes its size from colPoints(1).
                Case 0
                    '柱中心に対する座標系で補強筋を計算
                    pt1X = colPoints(0).X
                    pt1Y = colPoints(0).Y
                    pt1Z = colPoints(0).Z

                    pt2X = colPoints(1).X
                    pt2Y = colPoints(1).Y

                    '補強筋の計算
                    '外周
                    BK_X1F = FileFormat.ColumnCoreSettings.BKIN.x1futo
                    BK_X1H = FileFormat.ColumnCoreSettings.BKIN.x1hoso
                    BK_X2F = FileFormat.ColumnCoreSettings.BKIN.x2futo
                    BK_X2H = FileFormat.ColumnCoreSettings.BKIN.x2hoso
                    BK_Y1F = FileFormat.ColumnCoreSettings.BKIN.y1futo
                    BK_Y1H = FileFormat.ColumnCoreSettings.BKIN.y1hoso
                    BK_Y2F = FileFormat.ColumnCoreSettings.BKIN.y2futo
                    BK_Y2H = FileFormat.ColumnCoreSettings.BKIN.y2hoso
                    ' Mid(..., 2) drops the first character after spaces are removed, and Val
                    ' parses the rest. For example, "A22" gives 22, while an empty or non-numeric
                    ' remainder gives 0.
                    BK_KEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI), 2))
                    BK_HKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI), 2))

                    'スパイラル筋比較用
                    BS_XFUTO = FileFormat.ColumnCoreSettings.BSIN.xfuto
                    BS_XHOSO = FileFormat.ColumnCoreSettings.BSIN.xhoso
                    BS_YFUTO = FileFormat.ColumnCoreSettings.BSIN.yfuto
                    BS_YHOSO = FileFormat.ColumnCoreSettings.BSIN.yhoso
                    BS_KEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BSIN.FKEI), 2))
                    BS_HKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BSIN.HKEI), 2))

                    ST_Kei = ""
                    ' SplitNumericSuffix fills ST_Kei from the hoop size string. Half of the value
                    ' ToLargerBarSize returns for it, cShoki, is later subtracted as the hoop's
                    ' inset.
                    Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI), ST_Kei)
                    cShoki = Detail3D.ToLargerBarSize(Val(ST_Kei))

                    ' The opposite end's size is taken from colPoints(3) so that nodes of this
                    ' pass know the other end's section.
                    ST_PX = colPoints(3).X
                    ST_PY = colPoints(3).Y

                Case 1
                    '上端
                    pt1X = colPoints(2).X
                    pt1Y = colPoints(2).Y
                    pt1Z = colPoints(2).Z

                    pt2X = colPoints(3).X
                    pt2Y = colPoints(3).Y

                    '補強筋の計算
                    '外周
                    BK_X1F = FileFormat.ColumnCoreSettings.TKIN.x1futo
                    BK_X1H = FileFormat.ColumnCoreSettings.TKIN.x1hoso
                    BK_X2F = FileFormat.ColumnCoreSettings.TKIN.x2futo
                    BK_X2H = FileFormat.ColumnCoreSettings.TKIN.x2hoso
                    BK_Y1F = FileFormat.ColumnCoreSettings.TKIN.y1futo
                    BK_Y1H = FileFormat.ColumnCoreSettings.TKIN.y1hoso
                    BK_Y2F = FileFormat.ColumnCoreSettings.TKIN.y2futo
                    BK_Y2H = FileFormat.ColumnCoreSettings.TKIN.y2hoso
                    BK_KEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI), 2))
                    BK_HKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI), 2))

                    'スパイラル筋比較用
                    BS_XFUTO = FileFormat.ColumnCoreSettings.TSIN.xfuto
                    BS_XHOSO = FileFormat.ColumnCoreSettings.TSIN.xhoso
                    BS_YFUTO = FileFormat.ColumnCoreSettings.TSIN.yfuto
                    BS_YHOSO = FileFormat.ColumnCoreSettings.TSIN.yhoso
                    BS_KEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TSIN.FKEI), 2))
                    BS_HKEI = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TSIN.HKEI), 2))

                    ST_Kei = ""
                    Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI), ST_Kei)
                    cShoki = Detail3D.ToLargerBarSize(Val(ST_Kei))

                    ' The second pass mirrors the first: its own size comes from colPoints(3), and
                    ' the opposite size from colPoints(1).
                    ST_PX = colPoints(1).X
                    ST_PY = colPoints(1).Y
            End Select

            ' For the circular shape the stored size is doubled and used for both axes. For
            ' example, with pt2X = 300, M = 50 and cShoki = 13, pt2X becomes 400 and t1t2X = (400
            ' - 50 - 13) * 2 = 674.
            If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                ST_PX *= 2
                ST_PY = ST_PX

                pt2X += 2 * _cornerPlate.M
                pt2Y += 2 * _cornerPlate.M
                t1t2X = (pt2X - _cornerPlate.M - cShoki) * 2
                t1t2Y = t1t2X
                plusX = pt2X - 2 * If(ksn = 0, FileFormat.ColumnCoreSettings.BSIN.Dsx, FileFormat.ColumnCoreSettings.TSIN.Dsx) + Detail3D.ToLargerBarSize(BS_KEI)
                plusY = plusX
            Else
                ' For the rectangle each axis grows by its two plate clearances, and t1t2 removes
                ' them again along with two hoop insets. For example, pt2X = 600 with L = R = 50
                ' and cShoki = 13 gives pt2X = 700 and t1t2X = 700 - 100 - 26 = 574.
                pt2X += _cornerPlate.L + _cornerPlate.R
                pt2Y += _cornerPlate.U + _cornerPlate.D
                t1t2X = pt2X - (_cornerPlate.L + _cornerPlate.R) - cShoki * 2
                t1t2Y = pt2Y - (_cornerPlate.U + _cornerPlate.D) - cShoki * 2

                plusX = pt2X - 2 * If(ksn = 0, FileFormat.ColumnCoreSettings.BSIN.Dsx, FileFormat.ColumnCoreSettings.TSIN.Dsx) + Detail3D.ToLargerBarSize(BS_KEI)
                plusY = pt2Y - 2 * If(ksn = 0, FileFormat.ColumnCoreSettings.BSIN.Dsy, FileFormat.ColumnCoreSettings.TSIN.Dsy) + Detail3D.ToLargerBarSize(BS_KEI)
            End If

            ' The slot tables get one column per BS bar plus one spare, so the high-end writes at
            ' kk and i2 stay in range.
            kk = BS_XFUTO + BS_XHOSO
            i2 = BS_YFUTO + BS_YHOSO
            xhsN = 0
            yhsN = 0

            '補強筋座標　検索用
            ReDim xhsY(2, i2 + 1)
            ' Both tables are rebuilt per pass, which clears any slots left by the first pass.
            ReDim xhsX(2, kk + 1)
            ReDim yhsY(i2)
            ReDim yhsX(kk)
            xFlag = 0
            yFlag = 0

            '補強筋数
            kp = BK_X1F + BK_X1H
            ' kp and ki use the BK_X1 and BK_Y1 counts before any are consumed, so the high-end
            ' indices kp, ki, kp - 1 and ki - 1 are fixed for the pass.
            ki = BK_Y1F + BK_Y1H
            NoKR = 0
            NoKR2 = 0

            '補強筋座標　検索用
            ReDim pt1Lxf(2, ki + 1)
            ReDim pt1Lyf(2, kp + 1)

            '-------------------------
            '拘束筋
            '-------------------------
            If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                '円形
                posCode = 0
                ' add2 = 1 tags nodes of the inner ring and add2 = 9 those of the outer ring;
                ' posCode stays 0 for every ring node.
                add2 = 1

                ' Only the BK_X1F count sets the number of ring nodes. When it is 0, rw is 0 and
                ' the loop below does not run.
                If BK_X1F > 0 Then
                    x2hoso = BK_KEI
                    kx = BK_X1F
                Else
                    kx = 0
                End If
                If kx > 0 Then
                    ' The angle step divides a full turn evenly. For example, kx = 8 gives rw =
                    ' π/4, and nodes fall at 45°, 90° and so on up to 360°, because jj starts at
                    ' 1.
                    rw = 2 * Math.PI / kx
                Else
                    rw = 0
                End If

                '半径計算
                plusWk = t1t2X / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2

                '角度により座標計算
                For jj = 1 To kx
                    ' The radius plusWk is half of t1t2X minus half the bar width, so each bar's
                    ' centre sits inside the t1t2X circle. dirX and dirY are the raw radial
                    ' offsets, not unit vectors.
                    J01 += 1
                    Xc = pt1X + plusWk * Math.Cos(jj * rw)
                    Yc = pt1Y + plusWk * Math.Sin(jj * rw)

                    dirX = Xc - pt1X
                    dirY = Yc - pt1Y

                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                Next

                ' The second ring uses the BS_XFUTO count and the larger plusX diameter.
                add2 = 9
                If BS_XFUTO > 0 Then
                    x2hoso = BS_KEI
                    kx = BS_XFUTO
                Else
                    kx = 0
                End If
                If kx > 0 Then
                    rw = 2 * Math.PI / kx
                Else
                    rw = 0
                End If

                '半径計算
                plusWk = plusX / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2

                '角度により座標計算
                For jj = 1 To kx
                    J03 += 1
                    ' The angles here repeat the first ring's pattern, but the radius now comes
                    ' from plusX.
                    Xc = pt1X + plusWk * Math.Cos(jj * rw)
                    Yc = pt1Y + plusWk * Math.Sin(jj * rw)

                    dirX = Xc - pt1X
                    dirY = Yc - pt1Y

                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                Next

            Else

                '角形

                '補強筋本数
                Select Case ksn
                    Case 0
                        ' The hoop settings give the number of leg slots per axis for this end.
                        BasuX = FileFormat.ColumnCoreSettings.BHOOP.XNUM
                        BasuY = FileFormat.ColumnCoreSettings.BHOOP.YNUM
                    Case 1
                        BasuX = FileFormat.ColumnCoreSettings.THOOP.XNUM
                        BasuY = FileFormat.ColumnCoreSettings.THOOP.YNUM
                End Select
                'フーチングの基本筋は除く
                BasuY -= 2
                ' Two slots per axis are taken off, so X34_Ya and Y34_Xa only hold legs beyond
                ' those two.
                BasuX -= 2
                ' Index 0 is unused, and entries 1 to BasuY and 1 to BasuX are filled by the steps
                ' below.
                ReDim Y34_Xa(BasuY)
                ReDim X34_Ya(BasuX)

                Y34_XaN = 0
                X34_YaN = 0

                ' An outer rectangle of four corner nodes is placed only when both axes still have
                ' at least two bars of one kind. The F kind is tried before the H kind.
                If BS_XFUTO >= 2 And BS_YFUTO >= 2 Then
                    '大きい方の矩形を取り出し
                    x2hoso = BS_KEI
                    add2 = 8

                    ' The corners sit half a bar width inside the plusX by plusY box around the
                    ' centre.
                    X1 = pt1X - plusX / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                    X2 = pt1X + plusX / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y1 = pt1Y - plusY / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y2 = pt1Y + plusY / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2

                    ' One corner node is counted per call below, four in all.
                    J03 += 4
                    '矩形集合
                    Xc = X1
                    Yc = Y1
                    ' Every corner block in this method pairs each direction with the same code:
                    ' (-1,-1) with 9, (1,-1) with 3, (-1,1) with 12, and (1,1) with 6.
                    dirX = -1
                    dirY = -1
                    posCode = 9
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X2
                    Yc = Y1
                    dirX = 1
                    dirY = -1
                    posCode = 3
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X1
                    Yc = Y2
                    dirX = -1
                    dirY = 1
                    posCode = 12
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X2
                    Yc = Y2
                    dirX = 1
                    dirY = 1
                    posCode = 6
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                    '筋数減算
                    BS_XFUTO = BS_XFUTO - 2
                    ' The two bars on each axis are used up by the rectangle, so the side layouts
                    ' below only distribute what remains.
                    BS_YFUTO = BS_YFUTO - 2

                    ' The rectangle's two X lines go into xhsY at the low index xhsN and at the
                    ' top index i2, and its two Y lines go into xhsX at yhsN and kk.
                    xhsN += 1
                    yhsN += 1
                    xhsY(1, xhsN) = X1
                    xhsY(2, xhsN) = x2hoso
                    xhsY(1, i2) = X2
                    xhsY(2, i2) = x2hoso
                    xhsX(1, yhsN) = Y1
                    xhsX(2, yhsN) = x2hoso
                    xhsX(1, kk) = Y2
                    xhsX(2, kk) = x2hoso

                    ' Up to two legs are taken along each rectangle edge, offset outward by half
                    ' the bar width. The sign stored in yhsX or yhsY follows that offset: it is
                    ' negative where the half width was subtracted and positive where it was
                    ' added.
                    If BasuX > X34_YaN Then
                        X34_YaN += 1
                        X34_Ya(X34_YaN) = xhsX(1, yhsN) - xhsX(2, yhsN) / 2
                        yhsX(X34_YaN) = -1
                    End If
                    If BasuX > X34_YaN Then
                        X34_YaN += 1
                        X34_Ya(X34_YaN) = xhsX(1, kk) + xhsX(2, kk) / 2
                        yhsX(X34_YaN) = kk
                    End If
                    ' The Y34_Xa entries follow the same pattern, using the X lines of the
                    ' rectangle.
                    If BasuY > Y34_XaN Then
                        Y34_XaN += 1
                        Y34_Xa(Y34_XaN) = xhsY(1, xhsN) - xhsY(2, xhsN) / 2
                        yhsY(Y34_XaN) = -1
                    End If
                    If BasuY > Y34_XaN Then
                        Y34_XaN += 1
                        Y34_Xa(Y34_XaN) = xhsY(1, i2) + xhsY(2, i2) / 2
                        yhsY(Y34_XaN) = i2
                    End If

                ElseIf BS_XHOSO >= 2 And BS_YHOSO >= 2 Then
                    '大きい方の矩形を取り出し
                    x2hoso = BS_HKEI
                    add2 = 8
                    x2hoso = BS_HKEI
                    add2 = 8

                    X1 = pt1X - plusX / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                    X2 = pt1X + plusX / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y1 = pt1Y - plusY / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y2 = pt1Y + plusY / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2

                    J04 += 4
                    '矩形集合
                    Xc = X1
                    Yc = Y1
                    dirX = -1
                    dirY = -1
                    posCode = 9
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X2
                    Yc = Y1
                    dirX = 1
                    dirY = -1
                    posCode = 3
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X1
                    Yc = Y2
                    dirX = -1
                    dirY = 1
                    posCode = 12
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X2
                    Yc = Y2
                    dirX = 1
                    dirY = 1
                    posCode = 6
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                    '筋数減算
                    BS_XHOSO = BS_XHOSO - 2
                    BS_YHOSO = BS_YHOSO - 2

                    ' The slots and the first legs are stored exactly as in the F branch above.
                    xhsN += 1
                    yhsN += 1
                    xhsY(1, xhsN) = X1
                    xhsY(2, xhsN) = x2hoso
                    xhsY(1, i2) = X2
                    xhsY(2, i2) = x2hoso
                    xhsX(1, yhsN) = Y1
                    xhsX(2, yhsN) = x2hoso
                    xhsX(1, kk) = Y2
                    xhsX(2, kk) = x2hoso

                    If BasuX > X34_YaN Then
                        X34_YaN += 1
                        X34_Ya(X34_YaN) = xhsX(1, yhsN) - xhsX(2, yhsN) / 2
                        yhsX(X34_YaN) = -1
                    End If
                    If BasuX > X34_YaN Then
                        X34_YaN += 1
                        X34_Ya(X34_YaN) = xhsX(1, kk) + xhsX(2, kk) / 2
                        yhsX(X34_YaN) = kk
                    End If
                    If BasuY > Y34_XaN Then
                        Y34_XaN += 1
                        Y34_Xa(Y34_XaN) = xhsY(1, xhsN) - xhsY(2, xhsN) / 2
                        yhsY(Y34_XaN) = -1
                    End If
                    If BasuY > Y34_XaN Then
                        Y34_XaN += 1
                        Y34_Xa(Y34_XaN) = xhsY(1, i2) + xhsY(2, i2) / 2
                        yhsY(Y34_XaN) = i2
                    End If

                End If

                ' The flags are cleared before the side layouts run; the middle blocks below set
                ' them again.
                xFlag = 0
                yFlag = 0

                ' xiniX and xiniY form the top-left corner of the enlarged section, and the code
                ' moves down from it by subtraction. For example, centre (0,0) with a 700 by 700
                ' size gives (-350, 350).
                xiniX = pt1X - pt2X / 2
                xiniY = pt1Y + pt2Y / 2

                If ksn = 0 Then
                    ' These insets take half a bar width off the configured Dsx and Dsy. The side
                    ' layouts add the half width back, so a bar's centre lands at Dsx or Dsy from
                    ' the edge.
                    Xprosecadd = FileFormat.ColumnCoreSettings.BSIN.Dsx - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Xpronntocadd = FileFormat.ColumnCoreSettings.BSIN.Dsy - Detail3D.ToLargerBarSize(x2hoso) / 2
                Else
                    Xprosecadd = FileFormat.ColumnCoreSettings.TSIN.Dsx - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Xpronntocadd = FileFormat.ColumnCoreSettings.TSIN.Dsy - Detail3D.ToLargerBarSize(x2hoso) / 2
                End If

                'X辺
                If BS_XFUTO + BS_XHOSO > 0 Then
                    ' Side bars along the X edges are laid out only when BS bars remain after the
                    ' rectangle step.
                    ChkAdd = 0
                    add2 = 29
                    If ksn = 0 Then
                        ' The size is chosen from the configured xfuto before any decrement:
                        ' BS_KEI when it exceeds 1, and BS_HKEI otherwise.
                        If FileFormat.ColumnCoreSettings.BSIN.xfuto > 1 Then
                            x2hoso = BS_KEI
                        Else
                            x2hoso = BS_HKEI
                        End If
                    ElseIf FileFormat.ColumnCoreSettings.TSIN.xfuto > 1 Then
                        x2hoso = BS_KEI
                    Else
                        x2hoso = BS_HKEI
                    End If

                    ' SRF and SRH hand the remaining counts of each kind to LayoutDetailPoints.
                    SRF = BS_XFUTO
                    SRH = BS_XHOSO
                    ' When the size is unchanged since Xprosecadd was computed, X1 = xiniX + Dsx.
                    ' For example, -350 + 80 gives -270.
                    X1 = xiniX + Xprosecadd + Detail3D.ToLargerBarSize(x2hoso) / 2
                    X2 = X1
                    yJo = 2

                    ' The spacing divides the free edge length into SRF + SRH - 1 gaps. For
                    ' example, pt2Y = 700 and Dsy = 80 give lenY = 540, and 4 bars give yAdd =
                    ' 180. With 2 or fewer bars, the full length is used.
                    lenY = pt2Y - 2 * Xpronntocadd - Detail3D.ToLargerBarSize(x2hoso)
                    If SRF + SRH > 2 Then
                        yAdd = lenY / (SRF + SRH - 1)
                    Else
                        yAdd = lenY
                    End If

                    ' Y1 is the top end and Y2 the bottom end of the left edge, each set Dsy in
                    ' from the section edge.
                    Y1 = xiniY - Xpronntocadd - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y2 = xiniY - pt2Y + Xpronntocadd + Detail3D.ToLargerBarSize(x2hoso) / 2

                    ' edgeX is the line of the bar face on this edge and is passed along with the
                    ' centre line X1.
                    edgeX = xiniX + Xprosecadd
                    addNo = 0
                    posCode = 8
                    WxRot = 0
                    ' The rotation offset is half the width difference between the two BS sizes,
                    ' so mixed sizes can be aligned on one face.
                    WyRot = -(Detail3D.ToLargerBarSize(BS_KEI) - Detail3D.ToLargerBarSize(BS_HKEI)) / 2
                    WxBui = 0
                    If ksn = 0 Then
                        coverAdd = FileFormat.ColumnCoreSettings.BSIN.Dsx - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Else
                        coverAdd = FileFormat.ColumnCoreSettings.TSIN.Dsx - Detail3D.ToLargerBarSize(x2hoso) / 2
                    End If

                    ' The left edge is laid out first with posCode 8 and WxBui 0.
                    LayoutDetailPoints(SRF, SRH, X1, X2, Y1, Y2, fccX, fccY, hccX, hccY, edgeX, edgeY, xAdd, yAdd, xF, lenY, J03, J04, BS_KEI, BS_HKEI, coverAdd, ChkAdd, yJo, addNo, xhsY, xhsX, xhsN, yhsN, WxBui, WxRot, WyRot, ksn, ST_PX, ST_PY, pt1X, pt1Y, add2, posCode, CTMODE1, NTMODE1)

                    ' Swapping Y1 and Y2 makes the right edge run bottom to top, the reverse of
                    ' the left edge.
                    CoordTool.SwapValue(Y1, Y2)
                    X1 = xiniX + pt2X - Xprosecadd - Detail3D.ToLargerBarSize(x2hoso) / 2
                    X2 = X1
                    edgeX = xiniX + pt2X - Xprosecadd
                    yJo = 2
                    posCode = 2
                    ' Both offsets are negated for the mirrored edge, and WxBui = 1 marks the
                    ' second edge.
                    WxRot = -WxRot
                    WyRot = -WyRot
                    WxBui = 1
                    If ksn = 0 Then
                        coverAdd = FileFormat.ColumnCoreSettings.BSIN.Dsx - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Else
                        coverAdd = FileFormat.ColumnCoreSettings.TSIN.Dsx - Detail3D.ToLargerBarSize(x2hoso) / 2
                    End If

                    ' The right edge is laid out with posCode 2.
                    LayoutDetailPoints(SRF, SRH, X1, X2, Y1, Y2, fccX, fccY, hccX, hccY, edgeX, edgeY, xAdd, yAdd, xF, lenY, J03, J04, BS_KEI, BS_HKEI, coverAdd, ChkAdd, yJo, addNo, xhsY, xhsX, xhsN, yhsN, WxBui, WxRot, WyRot, ksn, ST_PX, ST_PY, pt1X, pt1Y, add2, posCode, CTMODE1, NTMODE1)

                    'スパイラル筋にぶつかるまで補強筋を入れる
                    remainNum = SRF + SRH

                    ' An odd number of free X slots is first evened out by taking the middle slot,
                    ' (yhsN + 2) \ 2. For example, BasuX = 5 with 2 legs already placed leaves 3
                    ' slots, so the middle is taken and the pairs that follow fill the rest.
                    If (BasuX - X34_YaN) Mod 2 = 1 Then
                        X34_YaN += 1
                        X34_Ya(X34_YaN) = xhsX(1, (yhsN + 2) \ 2) + Detail3D.ToLargerBarSize(x2hoso) / 2
                        yhsX(X34_YaN) = (yhsN + 2) \ 2
                        remainNum -= 1
                    End If

                    ' Inner pairs are added only if, after the decrement, one kind still has two
                    ' or more bars on both axes.
                    If (BS_XFUTO >= 2 And BS_YFUTO >= 2) Or (BS_XHOSO >= 2 And BS_YHOSO >= 2) Then
                        ' The scan starts one slot inside each rectangle edge. For example,
                        ' yhsX(1) = -1 and yhsX(2) = kk give SRF = 2 and SRH = kk - 1.
                        SRF = Math.Abs(yhsX(1)) + 1
                        SRH = Math.Abs(yhsX(2)) - 1
                        If SRF > 0 And SRH > 0 Then
                            ' Each round takes one slot from each end and moves both inward. It
                            ' stops when fewer than two side bars remain or fewer than two leg
                            ' slots are free.
                            While remainNum > 1 And BasuX - X34_YaN > 1
                                ' The middle slot is never taken here, because the odd-count step
                                ' above claims it.
                                If SRF = (yhsN + 2) \ 2 OrElse SRH = (yhsN + 2) \ 2 Then Exit While

                                ' The low-side slot is offset upward with a positive index, and
                                ' the high-side slot downward with a negative one.
                                X34_YaN += 1
                                X34_Ya(X34_YaN) = xhsX(1, SRF) + xhsX(2, SRF) / 2
                                yhsX(X34_YaN) = SRF
                                X34_YaN += 1
                                X34_Ya(X34_YaN) = xhsX(1, SRH) - xhsX(2, SRH) / 2
                                yhsX(X34_YaN) = -SRH

                                remainNum = remainNum - 2
                                SRF = SRF + 1
                                SRH = SRH - 1
                            End While
                        End If
                    End If
                End If

                'Ｙ辺
                If BS_YFUTO + BS_YHOSO > 0 Then
                    ' The Y edges repeat the X edge procedure, using the yfuto and yhoso counts
                    ' with add2 = 19.
                    ChkAdd = 0
                    add2 = 19
                    If ksn = 0 Then
                        If FileFormat.ColumnCoreSettings.BSIN.yfuto > 1 Then
                            x2hoso = BS_KEI
                        Else
                            x2hoso = BS_HKEI
                        End If
                    ElseIf FileFormat.ColumnCoreSettings.TSIN.yfuto > 1 Then
                        x2hoso = BS_KEI
                    Else
                        x2hoso = BS_HKEI
                    End If

                    ' yJo is set to 1 here. The last value of yJo decides which side-code rule the
                    ' leg loops at the end use.
                    SRF = BS_YFUTO
                    SRH = BS_YHOSO
                    Y1 = xiniY - Xpronntocadd - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y2 = Y1
                    yJo = 1
                    addNo = 0

                    ' xF is the free width across the top edge, computed the same way as lenY but
                    ' from pt2X and Xprosecadd.
                    xF = pt2X - 2 * Xprosecadd - Detail3D.ToLargerBarSize(x2hoso)
                    If SRF + SRH > 2 Then
                        xAdd = xF / (SRF + SRH - 1)
                    Else
                        xAdd = xF
                    End If

                    ' X1 and X2 are the left and right ends of the top edge, each Dsx in from the
                    ' section edge.
                    X1 = xiniX + Xprosecadd + Detail3D.ToLargerBarSize(x2hoso) / 2
                    X2 = xiniX + pt2X - Xprosecadd - Detail3D.ToLargerBarSize(x2hoso) / 2
                    edgeY = xiniY - Xpronntocadd

                    ' The top edge uses posCode 1, and the bottom edge below uses posCode 4.
                    posCode = 1
                    WxRot = 0
                    WyRot = (Detail3D.ToLargerBarSize(BS_KEI) - Detail3D.ToLargerBarSize(BS_HKEI)) / 2
                    WxBui = 0
                    If ksn = 0 Then
                        coverAdd = FileFormat.ColumnCoreSettings.BSIN.Dsy - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Else
                        coverAdd = FileFormat.ColumnCoreSettings.TSIN.Dsy - Detail3D.ToLargerBarSize(x2hoso) / 2
                    End If

                    ' The top edge is laid out first, with WxBui 0.
                    LayoutDetailPoints(SRF, SRH, X1, X2, Y1, Y2, fccX, fccY, hccX, hccY, edgeX, edgeY, xAdd, yAdd, xF, lenY, J03, J04, BS_KEI, BS_HKEI, coverAdd, ChkAdd, yJo, addNo, xhsY, xhsX, xhsN, yhsN, WxBui, WxRot, WyRot, ksn, ST_PX, ST_PY, pt1X, pt1Y, add2, posCode, CTMODE1, NTMODE1)

                    ' Swapping X1 and X2 makes the bottom edge run right to left.
                    CoordTool.SwapValue(X1, X2)
                    Y1 = xiniY - pt2Y + Xpronntocadd + Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y2 = Y1
                    edgeY = xiniY - pt2Y + Xpronntocadd
                    posCode = 4
                    WxRot = -WxRot
                    WyRot = -WyRot
                    WxBui = 1

                    If ksn = 0 Then
                        coverAdd = FileFormat.ColumnCoreSettings.BSIN.Dsy - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Else
                        coverAdd = FileFormat.ColumnCoreSettings.TSIN.Dsy - Detail3D.ToLargerBarSize(x2hoso) / 2
                    End If

                    LayoutDetailPoints(SRF, SRH, X1, X2, Y1, Y2, fccX, fccY, hccX, hccY, edgeX, edgeY, xAdd, yAdd, xF, lenY, J03, J04, BS_KEI, BS_HKEI, coverAdd, ChkAdd, yJo, addNo, xhsY, xhsX, xhsN, yhsN, WxBui, WxRot, WyRot, ksn, ST_PX, ST_PY, pt1X, pt1Y, add2, posCode, CTMODE1, NTMODE1)

                    'スパイラル筋にぶつかるまで補強筋を入れる
                    remainNum = SRF + SRH
                    ' As on the X edges, an odd number of free Y slots takes the middle slot
                    ' first.
                    If (BasuY - Y34_XaN) Mod 2 = 1 Then
                        Y34_XaN += 1
                        Y34_Xa(Y34_XaN) = xhsY(1, (xhsN + 2) \ 2) - Detail3D.ToLargerBarSize(x2hoso) / 2
                        ' \ truncates toward zero, so xhsN = 4 gives -6 \ 2 = -3. This keeps the
                        ' negative sign for the subtracted half width.
                        yhsY(Y34_XaN) = (-(xhsN + 2)) \ 2
                        remainNum -= 1
                    End If

                    If (BS_XFUTO >= 2 And BS_YFUTO >= 2) Or (BS_XHOSO >= 2 And BS_YHOSO >= 2) Then
                        ' The inward scan of Y slots mirrors the X scan, with the signs of the
                        ' offsets swapped.
                        SRF = Math.Abs(yhsY(1)) + 1
                        SRH = Math.Abs(yhsY(2)) - 1
                        If SRF > 0 And SRH > 0 Then
                            While remainNum > 1 And BasuY - Y34_XaN > 1
                                If SRF = (xhsN + 2) \ 2 OrElse SRH = (xhsN + 2) \ 2 Then Exit While

                                Y34_XaN += 1
                                Y34_Xa(Y34_XaN) = xhsY(1, SRF) - xhsY(2, SRF) / 2
                                yhsY(Y34_XaN) = -SRF
                                Y34_XaN += 1
                                Y34_Xa(Y34_XaN) = xhsY(1, SRH) + xhsY(2, SRH) / 2
                                yhsY(Y34_XaN) = SRH

                                remainNum = remainNum - 2
                                SRF = SRF + 1
                                SRH = SRH - 1
                            End While
                        End If
                    End If

                End If

                '拘束筋の計算
                '主筋座標のセット
                If BK_X1F >= 2 And BK_Y1F >= 2 Then
                    ' The outer restraint rectangle is placed only when both the BK_X1 and BK_Y1
                    ' counts allow a pair. The F size is preferred, and H is used only when F
                    ' cannot form the rectangle.
                    x2hoso = BK_KEI
                    add2 = 0

                    ' The corners sit half a bar width inside the t1t2X by t1t2Y box, which is
                    ' already reduced by the plate clearances and hoop insets.
                    X1 = pt1X - t1t2X / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                    X2 = pt1X + t1t2X / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y1 = pt1Y - t1t2Y / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y2 = pt1Y + t1t2Y / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2

                    '座標セーブ
                    NoKR += 1
                    NoKR2 += 1

                    ' The rectangle's lines are saved at index NoKR and at the top indices ki and
                    ' kp, which leaves ki - 1 and kp - 1 for the middle blocks.
                    pt1Lxf(1, NoKR) = X1
                    pt1Lxf(2, NoKR) = x2hoso
                    pt1Lxf(1, ki) = X2
                    pt1Lxf(2, ki) = x2hoso
                    pt1Lyf(1, NoKR2) = Y1
                    pt1Lyf(2, NoKR2) = x2hoso
                    pt1Lyf(1, kp) = Y2
                    pt1Lyf(2, kp) = x2hoso

                    ' J01 counts the four BK_KEI corner nodes.
                    J01 += 4
                    Xc = X1
                    Yc = Y1
                    dirX = -1
                    dirY = -1
                    posCode = 9
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X2
                    Yc = Y1
                    dirX = 1
                    dirY = -1
                    posCode = 3
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X1
                    Yc = Y2
                    dirX = -1
                    dirY = 1
                    posCode = 12
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X2
                    Yc = Y2
                    dirX = 1
                    dirY = 1
                    posCode = 6
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                    ' Two bars per axis are consumed, so the strips below only distribute the
                    ' rest.
                    BK_X1F = BK_X1F - 2
                    BK_Y1F = BK_Y1F - 2
                ElseIf BK_X1H >= 2 And BK_Y1H >= 2 Then
                    ' The H-size rectangle repeats the F version, with J02 counting its nodes.
                    x2hoso = BK_HKEI
                    add2 = 0

                    X1 = pt1X - t1t2X / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                    X2 = pt1X + t1t2X / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y1 = pt1Y - t1t2Y / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                    Y2 = pt1Y + t1t2Y / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2

                    '座標セーブ
                    NoKR += 1
                    NoKR2 += 1

                    pt1Lxf(1, NoKR) = X1
                    pt1Lxf(2, NoKR) = x2hoso
                    pt1Lxf(1, ki) = X2
                    pt1Lxf(2, ki) = x2hoso
                    pt1Lyf(1, NoKR2) = Y1
                    pt1Lyf(2, NoKR2) = x2hoso
                    pt1Lyf(1, kp) = Y2
                    pt1Lyf(2, kp) = x2hoso

                    J02 += 4
                    Xc = X1
                    Yc = Y1
                    dirX = -1
                    dirY = -1
                    posCode = 9
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X2
                    Yc = Y1
                    dirX = 1
                    dirY = -1
                    posCode = 3
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X1
                    Yc = Y2
                    dirX = -1
                    dirY = 1
                    posCode = 12
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                    Xc = X2
                    Yc = Y2
                    dirX = 1
                    dirY = 1
                    posCode = 6
                    AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                    BK_X1H = BK_X1H - 2
                    BK_Y1H = BK_Y1H - 2
                End If

                '中段筋
                xFlag = 0
                yFlag = 0

                ' The clearances combine each plate side with the hoop inset cShoki. Only their
                ' averages, (dx1 + dx2) / 2 and (dy1 + dy2) / 2, are used below.
                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                    dx1 = _cornerPlate.M + cShoki
                    dx2 = _cornerPlate.M + cShoki
                    dy1 = _cornerPlate.M + cShoki
                    dy2 = _cornerPlate.M + cShoki
                Else
                    dx1 = _cornerPlate.L + cShoki
                    dx2 = _cornerPlate.R + cShoki
                    dy1 = _cornerPlate.U + cShoki
                    dy2 = _cornerPlate.D + cShoki
                End If

                ' The middle X restraint bars are placed only while BK_X2 bars remain and at least
                ' one BK_Y1 bar is left to pair with them.
                If BK_X2F + BK_X2H > 0 AndAlso BK_Y1F + BK_Y1H >= 1 Then
                    ' The cases are tried in order: two F bars, two H bars, one of each, one F,
                    ' then one H. Each case consumes matching counts from BK_X2 and BK_Y1.
                    If BK_X2F >= 2 And BK_Y1F >= 2 Then
                        'xへ拘束筋を入れたら上下にも拘束筋を入れるので補強筋数は２ずつ減らす
                        x2hoso = BK_KEI

                        ChkAdd = 1
                        '点の決定
                        add2 = 22
                        ' The middle bars sit two bar widths further in than the outer line, so
                        ' they clear the corner bars. Y1 and Y2 use the ordinary half-width inset.
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(x2hoso) * 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(x2hoso) * 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2

                        '座標セーブ
                        NoKR += 1

                        ' Middle positions go at NoKR and at ki - 1, just inside the outer
                        ' rectangle's slots.
                        pt1Lxf(1, NoKR) = X1
                        pt1Lxf(2, NoKR) = x2hoso
                        pt1Lxf(1, ki - 1) = X2
                        pt1Lxf(2, ki - 1) = x2hoso

                        J01 += 4
                        '上段部分の拘束筋
                        Xc = X1
                        ' The top pair uses corner codes 12 and 6, and the bottom pair 9 and 3,
                        ' consistent with the outer rectangle.
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y1
                        dirX = 1
                        dirY = 1
                        posCode = 6
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        '下段部分の拘束筋
                        Xc = X1
                        Yc = Y2
                        dirX = -1
                        dirY = -1
                        posCode = 9
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        ' yFlag = 1 tells the strip layouts below that a middle X row exists.
                        BK_X2F = BK_X2F - 2
                        BK_Y1F = BK_Y1F - 2
                        yFlag = 1
                    ElseIf BK_X2H >= 2 And BK_Y1H >= 2 Then
                        'xへ拘束筋を入れたら上下にも拘束筋を入れるので補強筋数は２ずつ減らす
                        x2hoso = BK_HKEI

                        ChkAdd = 1
                        '点の決定
                        add2 = 22
                        ' The X inset uses BK_KEI even for H bars, which keeps the H row on the
                        ' same lines as an F row.
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) * 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) * 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2

                        '座標セーブ
                        NoKR += 1

                        pt1Lxf(1, NoKR) = X1
                        pt1Lxf(2, NoKR) = x2hoso
                        pt1Lxf(1, ki - 1) = X2
                        pt1Lxf(2, ki - 1) = x2hoso

                        J02 += 4
                        '上段部分の拘束筋
                        Xc = X1
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y1
                        dirX = 1
                        dirY = 1
                        posCode = 6
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        '下段部分の拘束筋
                        Xc = X1
                        Yc = Y2
                        dirX = -1
                        dirY = -1
                        posCode = 9
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        BK_X2H = BK_X2H - 2
                        BK_Y1H = BK_Y1H - 2
                        yFlag = 1
                    ElseIf BK_X2F = 1 And BK_X2H = 1 And BK_Y1F >= 1 And BK_Y1H >= 1 Then
                        ' With one F and one H bar, the sizes are placed diagonally: F at
                        ' top-right and bottom-left, H at top-left and bottom-right.
                        ChkAdd = 1
                        '点の決定
                        add2 = 22
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) * 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) * 2
                        ' Each end of this mixed row gets its own Y line, inset by half its own
                        ' bar width.
                        topF = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) / 2
                        botH = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(BK_HKEI) / 2
                        topH = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(BK_HKEI) / 2
                        botF = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) / 2

                        '座標セーブ
                        NoKR += 1

                        ' The two saved positions carry different sizes, BK_KEI at the low index
                        ' and BK_HKEI at ki - 1.
                        pt1Lxf(1, NoKR) = X1
                        pt1Lxf(2, NoKR) = BK_KEI
                        pt1Lxf(1, ki - 1) = X2
                        pt1Lxf(2, ki - 1) = BK_HKEI

                        J01 += 2
                        x2hoso = BK_KEI
                        Xc = X2
                        Yc = topF
                        dirX = 1
                        dirY = 1
                        posCode = 6
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X1
                        Yc = botF
                        dirX = -1
                        dirY = -1
                        posCode = 9
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        J02 += 2
                        x2hoso = BK_HKEI
                        Xc = X1
                        Yc = topH
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = botH
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        ' Every count involved drops by one, since each kind supplies exactly one
                        ' bar.
                        BK_X2F = BK_X2F - 1
                        BK_X2H = BK_X2H - 1
                        BK_Y1F = BK_Y1F - 1
                        BK_Y1H = BK_Y1H - 1
                        yFlag = 1
                    ElseIf BK_X2F = 1 And BK_Y1F >= 1 Then
                        ' A single F bar yields only two diagonal nodes, top-left and
                        ' bottom-right, so J01 rises by 2.
                        x2hoso = BK_KEI

                        ChkAdd = 1
                        '点の決定
                        add2 = 22
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(x2hoso) * 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(x2hoso) * 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2

                        '座標セーブ
                        NoKR += 1

                        pt1Lxf(1, NoKR) = X1
                        pt1Lxf(2, NoKR) = x2hoso
                        pt1Lxf(1, ki - 1) = X2
                        pt1Lxf(2, ki - 1) = x2hoso

                        J01 += 2
                        Xc = X1
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        BK_X2F = BK_X2F - 1
                        BK_Y1F = BK_Y1F - 1
                        yFlag = 1
                    ElseIf BK_X2H = 1 And BK_Y1H >= 1 Then
                        ' A single H bar gives the same diagonal pair as the single F case,
                        ' counted in J02.
                        x2hoso = BK_HKEI

                        ChkAdd = 1
                        '点の決定
                        add2 = 22
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) * 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) * 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2

                        '座標セーブ
                        NoKR += 1

                        pt1Lxf(1, NoKR) = X1
                        pt1Lxf(2, NoKR) = x2hoso
                        pt1Lxf(1, ki - 1) = X2
                        pt1Lxf(2, ki - 1) = x2hoso

                        J02 += 2
                        Xc = X1
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        BK_X2H = BK_X2H - 1
                        BK_Y1H = BK_Y1H - 1
                        yFlag = 1
                    End If
                End If
                ' The middle Y restraint bars mirror the X block: they need BK_Y2 bars and at
                ' least one BK_X1 bar.
                If BK_Y2F + BK_Y2H > 0 AndAlso BK_X1F + BK_X1H >= 1 Then
                    ' This block is placed after the X middle block, so it sees the BK_X1 counts
                    ' as that block left them.
                    If BK_Y2F >= 2 And BK_X1F >= 2 Then
                        x2hoso = BK_KEI

                        ChkAdd = 1
                        '点の決定
                        add2 = 12
                        ' Here the Y inset is two bar widths and the X inset half a width, the
                        ' reverse of the X middle block.
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(x2hoso) * 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(x2hoso) * 2

                        '座標セーブ
                        NoKR2 += 1

                        ' The Y lines are saved at NoKR2 and at kp - 1 in pt1Lyf.
                        pt1Lyf(1, NoKR2) = Y1
                        pt1Lyf(2, NoKR2) = x2hoso
                        pt1Lyf(1, kp - 1) = Y2
                        pt1Lyf(2, kp - 1) = x2hoso

                        J01 += 4
                        Xc = X1
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y1
                        dirX = 1
                        dirY = 1
                        posCode = 6
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X1
                        Yc = Y2
                        dirX = -1
                        dirY = -1
                        posCode = 9
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        BK_Y2F = BK_Y2F - 2
                        BK_X1F = BK_X1F - 2
                        ' xFlag = 1 tells the strip layouts that a middle Y row exists.
                        xFlag = 1
                    ElseIf BK_Y2H >= 2 And BK_X1H >= 2 Then
                        x2hoso = BK_HKEI

                        ChkAdd = 1
                        '点の決定
                        add2 = 12
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) * 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) * 2

                        '座標セーブ
                        NoKR2 += 1

                        pt1Lyf(1, NoKR2) = Y1
                        pt1Lyf(2, NoKR2) = x2hoso
                        pt1Lyf(1, kp - 1) = Y2
                        pt1Lyf(2, kp - 1) = x2hoso

                        J02 += 4
                        Xc = X1
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y1
                        dirX = 1
                        dirY = 1
                        posCode = 6
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X1
                        Yc = Y2
                        dirX = -1
                        dirY = -1
                        posCode = 9
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        BK_Y2H = BK_Y2H - 2
                        BK_X1H = BK_X1H - 2
                        xFlag = 1
                    ElseIf BK_Y2F = 1 And BK_Y2H = 1 And BK_X1F >= 1 And BK_X1H >= 1 Then
                        ' In the mixed case the F bar sits at top-right and bottom-left, with its
                        ' X set by BK_KEI, and the H bar at top-left and bottom-right, with its X
                        ' set by BK_HKEI.
                        ChkAdd = 1
                        '点の決定
                        add2 = 12
                        ' Each size gets its own left and right lines, inset by half of its own
                        ' width.
                        leftF = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) / 2
                        rightF = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) / 2
                        leftH = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(BK_HKEI) / 2
                        rightH = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(BK_HKEI) / 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) * 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) * 2

                        '座標セーブ
                        NoKR2 += 1

                        pt1Lyf(1, NoKR2) = Y1
                        pt1Lyf(2, NoKR2) = BK_KEI
                        pt1Lyf(1, kp - 1) = Y2
                        pt1Lyf(2, kp - 1) = BK_HKEI

                        J01 += 2
                        x2hoso = BK_KEI
                        Xc = rightF
                        Yc = Y1
                        dirX = 1
                        dirY = 1
                        posCode = 6
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = leftF
                        Yc = Y2
                        dirX = -1
                        dirY = -1
                        posCode = 9
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        J02 += 2
                        x2hoso = BK_HKEI
                        Xc = leftH
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = rightH
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        ' Each involved count drops by one.
                        BK_Y2F = BK_Y2F - 1
                        BK_Y2H = BK_Y2H - 1
                        BK_X1F = BK_X1F - 1
                        BK_X1H = BK_X1H - 1
                        xFlag = 1
                    ElseIf BK_Y2F = 1 And BK_X1F >= 1 Then
                        ' A single F bar gives the top-left and bottom-right pair only.
                        x2hoso = BK_KEI

                        ChkAdd = 1
                        '点の決定
                        add2 = 12
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(x2hoso) * 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(x2hoso) * 2

                        '座標セーブ
                        NoKR2 += 1

                        pt1Lyf(1, NoKR2) = Y1
                        pt1Lyf(2, NoKR2) = x2hoso
                        pt1Lyf(1, kp - 1) = Y2
                        pt1Lyf(2, kp - 1) = x2hoso

                        J01 += 2
                        Xc = X1
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        BK_Y2F = BK_Y2F - 1
                        BK_X1F = BK_X1F - 1
                        xFlag = 1
                    ElseIf BK_Y2H = 1 And BK_X1H >= 1 Then
                        ' A single H bar keeps the Y inset of BK_KEI, so it lines up with an F
                        ' row.
                        x2hoso = BK_HKEI

                        ChkAdd = 1
                        '点の決定
                        add2 = 12
                        X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                        X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                        Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) * 2
                        Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) * 2

                        '座標セーブ
                        NoKR2 += 1

                        pt1Lyf(1, NoKR2) = Y1
                        pt1Lyf(2, NoKR2) = x2hoso
                        pt1Lyf(1, kp - 1) = Y2
                        pt1Lyf(2, kp - 1) = x2hoso

                        J02 += 2
                        Xc = X1
                        Yc = Y1
                        dirX = -1
                        dirY = 1
                        posCode = 12
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)
                        Xc = X2
                        Yc = Y2
                        dirX = 1
                        dirY = -1
                        posCode = 3
                        AppendContourNode(dirX, dirY, ksn, x2hoso, Xc, Yc, pt1X, pt1Y, ST_PX, ST_PY, add2, posCode, CTMODE1, NTMODE1)

                        BK_Y2H = BK_Y2H - 1
                        BK_X1H = BK_X1H - 1
                        xFlag = 1
                    End If
                End If

                ' The strip tables are sized from the counts left after the corner and middle
                ' blocks. plX and pcX take the left and right BK_X1 strips, xC1 and xC2 the BK_X2
                ' strips, yC1 and yC2 the top and bottom BK_Y1 strips, and yD1 and yD2 the BK_Y2
                ' strips.
                plXN = 0
                pcXN = 0
                ReDim plX(4, BK_X1F + BK_X1H)
                ReDim pcX(4, BK_X1F + BK_X1H)
                xC1N = 0
                xC2N = 0
                ReDim xC1(4, BK_X2F + BK_X2H)
                ReDim xC2(4, BK_X2F + BK_X2H)
                yC1N = 0
                yC2N = 0
                ReDim yC1(4, BK_Y1F + BK_Y1H)
                ReDim yC2(4, BK_Y1F + BK_Y1H)
                yD1N = 0
                yD2N = 0
                ReDim yD1(4, BK_Y2F + BK_Y2H)
                ReDim yD2(4, BK_Y2F + BK_Y2H)

                ' The section's top-left corner is recomputed from the same pt1 and pt2 values as
                ' before.
                xiniX = pt1X - pt2X / 2
                xiniY = pt1Y + pt2Y / 2

                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                    dx1 = _cornerPlate.M + cShoki
                    dx2 = _cornerPlate.M + cShoki
                    dy1 = _cornerPlate.M + cShoki
                    dy2 = _cornerPlate.M + cShoki
                Else
                    dx1 = _cornerPlate.L + cShoki
                    dx2 = _cornerPlate.R + cShoki
                    dy1 = _cornerPlate.U + cShoki
                    dy2 = _cornerPlate.D + cShoki
                End If

                ' The outer strips (X1/Y1) and the inner strips (X2/Y2) are laid out by separate
                ' calls, each with its own counters and tables.
                LayoutDimensionLines(xiniX, xiniY, pt2X, pt2Y, dx1, dx2, dy1, dy2, BK_X1F, BK_X1H, BK_Y1F, BK_Y1H, BK_KEI, BK_HKEI, xFlag, yFlag, plXN, pcXN, yC1N, yC2N, plX, pcX, yC1, yC2, ksn)
                LayoutDimensionLines(xiniX, xiniY, pt2X, pt2Y, dx1, dx2, dy1, dy2, BK_X2F, BK_X2H, BK_Y2F, BK_Y2H, BK_KEI, BK_HKEI, xFlag, yFlag, xC1N, xC2N, yD1N, yD2N, xC1, xC2, yD1, yD2, ksn)

                ' Each strip table is compared with the leg slots through yhsX or yhsY. The last
                ' argument, 1 or 0, selects the first or the second table of a side.
                SnapPointsToSlots(BK_X1F, BK_X1H, X34_YaN, xhsX, yhsX, X34_Ya, plXN, plX, 1)
                SnapPointsToSlots(BK_X1F, BK_X1H, X34_YaN, xhsX, yhsX, X34_Ya, pcXN, pcX, 0)
                SnapPointsToSlots(BK_X2F, BK_X2H, X34_YaN, xhsX, yhsX, X34_Ya, xC1N, xC1, 1)
                SnapPointsToSlots(BK_X2F, BK_X2H, X34_YaN, xhsX, yhsX, X34_Ya, xC2N, xC2, 0)
                SnapPointsToSlots(BK_Y1F, BK_Y1H, Y34_XaN, xhsY, yhsY, Y34_Xa, yC1N, yC1, 1)
                SnapPointsToSlots(BK_Y1F, BK_Y1H, Y34_XaN, xhsY, yhsY, Y34_Xa, yC2N, yC2, 0)
                SnapPointsToSlots(BK_Y2F, BK_Y2H, Y34_XaN, xhsY, yhsY, Y34_Xa, yD1N, yD1, 1)
                SnapPointsToSlots(BK_Y2F, BK_Y2H, Y34_XaN, xhsY, yhsY, Y34_Xa, yD2N, yD2, 0)

                ' The outer strips are spread before ArrangeHoopIndices reads them. The inner
                ' strips are spread only after they are matched.
                SpreadStripPositions(BK_X1F, BK_X1H, 2, yFlag, xiniY, pt2Y, dy1, dy2, BK_KEI, plXN, plX, 0)
                SpreadStripPositions(BK_X1F, BK_X1H, 2, yFlag, xiniY, pt2Y, dy1, dy2, BK_KEI, pcXN, pcX, 1)
                SpreadStripPositions(BK_Y1F, BK_Y1H, 1, xFlag, xiniX, pt2X, dx1, dx2, BK_KEI, yC1N, yC1, 0)
                SpreadStripPositions(BK_Y1F, BK_Y1H, 1, xFlag, xiniX, pt2X, dx1, dx2, BK_KEI, yC2N, yC2, 1)

                ' idxX and idxY are sized by the first outer strip of each axis and filled from
                ' both outer strips and the leg positions.
                ReDim idxX(plXN)
                ReDim idxY(yC1N)
                ArrangeHoopIndices(2, BasuX, X34_YaN, plXN, plX, pcXN, pcX, X34_Ya, idxX)
                ArrangeHoopIndices(1, BasuY, Y34_XaN, yC1N, yC1, yC2N, yC2, Y34_Xa, idxY)

                ' Inner strip nodes are matched to outer ones through idxX and idxY, so this must
                ' follow ArrangeHoopIndices.
                MatchOppositeSideNodes(2, plXN, plX, xC1N, xC1, idxX)
                MatchOppositeSideNodes(2, pcXN, pcX, xC2N, xC2, idxX)
                MatchOppositeSideNodes(1, yC1N, yC1, yD1N, yD1, idxY)
                MatchOppositeSideNodes(1, yC2N, yC2, yD2N, yD2, idxY)

                SpreadStripPositions(BK_X2F, BK_X2H, 2, yFlag, xiniY, pt2Y, dy1, dy2, BK_KEI, xC1N, xC1, 0)
                SpreadStripPositions(BK_X2F, BK_X2H, 2, yFlag, xiniY, pt2Y, dy1, dy2, BK_KEI, xC2N, xC2, 1)
                SpreadStripPositions(BK_Y2F, BK_Y2H, 1, xFlag, xiniX, pt2X, dx1, dx2, BK_KEI, yD1N, yD1, 0)
                SpreadStripPositions(BK_Y2F, BK_Y2H, 1, xFlag, xiniX, pt2X, dx1, dx2, BK_KEI, yD2N, yD2, 1)

                ' When Y legs are still missing, free nodes of the top outer strip are turned into
                ' legs, starting from the middle.
                If BasuY > Y34_XaN Then
                    lackY = BasuY - Y34_XaN
                    ReDim freeY(0)
                    ' A node is free while its row 3 is 0. freeY starts with a dummy at index 0,
                    ' so its UBound equals the number of free nodes.
                    For n1 = 1 To yC1N
                        If Val(yC1(3, n1)) = 0 Then
                            ReDim Preserve freeY(UBound(freeY) + 1)
                            freeY(UBound(freeY)) = n1
                        End If
                    Next
                    If UBound(freeY) > 0 Then
                        ' halfY is the rounded-up half of the strip. It decides which way each new
                        ' leg is offset.
                        halfY = yC1N \ 2
                        If yC1N Mod 2 > 0 Then
                            halfY += 1
                        End If
                        ' midY is the rounded-up middle of the free list. For example, 5 free
                        ' nodes give midY = 3.
                        midY = UBound(freeY) \ 2
                        If UBound(freeY) Mod 2 > 0 Then
                            midY += 1
                        End If
                        offDownY = 0
                        offUpY = 0
                        ' Each round takes one node below the middle and one above it. For
                        ' example, free nodes {1,2,4,5,6} are taken in the order 4, then 2 and 5,
                        ' then 1 and 6, until lackY reaches 0.
                        While lackY > 0
                            If lackY <= 0 Then Exit While
                            ' When the downward index reaches 0, no node is taken on that side,
                            ' but the loop continues upward.
                            If midY + offDownY > 0 And lackY > 0 Then
                                shiftA = yC1(2, freeY(midY + offDownY)) / 2
                                ' Nodes in the first half are offset by minus half their width and
                                ' the rest by plus half. With halfY = 3, node 2 is shifted down
                                ' and node 4 up.
                                If freeY(midY + offDownY) <= halfY Then
                                    shiftA = -shiftA
                                End If
                                Y34_XaN += 1
                                Y34_Xa(Y34_XaN) = yC1(1, freeY(midY + offDownY)) + shiftA
                                ' Setting row 3 to 3 marks the node as used, so later readers of
                                ' the strip see it hosting a leg.
                                yC1(3, freeY(midY + offDownY)) = 3
                                lackY -= 1
                            End If
                            ' The loop ends once the upward index runs past the free list, even if
                            ' legs are still missing.
                            If midY + offUpY > UBound(freeY) Then Exit While
                            ' offUpY > 0 stops the middle node from being taken twice in the first
                            ' round.
                            If midY + offUpY > 0 And offUpY > 0 And lackY > 0 Then
                                shiftB = yC1(2, freeY(midY + offUpY)) / 2
                                If freeY(midY + offUpY) <= halfY Then
                                    shiftB = -shiftB
                                End If
                                Y34_XaN += 1
                                Y34_Xa(Y34_XaN) = yC1(1, freeY(midY + offUpY)) + shiftB
                                yC1(3, freeY(midY + offUpY)) = 3
                                lackY -= 1
                            End If
                            offDownY -= 1
                            offUpY += 1
                        End While
                    End If
                End If

                ' X legs are filled the same way from the left outer strip plX.
                If BasuX > X34_YaN Then
                    lackX = BasuX - X34_YaN
                    ReDim freeX(0)
                    For n2 = 1 To plXN
                        If CInt(Val(plX(3, n2))) = 0 Then
                            ReDim Preserve freeX(UBound(freeX) + 1)
                            freeX(UBound(freeX)) = n2
                        End If
                    Next
                    If UBound(freeX) > 0 Then
                        halfX = plXN \ 2
                        If plXN Mod 2 > 0 Then
                            halfX += 1
                        End If
                        midX = UBound(freeX) \ 2
                        If UBound(freeX) Mod 2 > 0 Then
                            midX += 1
                        End If
                        offDownX = 0
                        offUpX = 0
                        While lackX > 0
                            If lackX <= 0 Then Exit While
                            If midX + offDownX > 0 And lackX > 0 Then
                                shiftC = plX(2, freeX(midX + offDownX)) / 2
                                ' The offset sign is reversed compared with the Y side: nodes past
                                ' halfX are shifted by minus half their width.
                                If freeX(midX + offDownX) > halfX Then
                                    shiftC = -shiftC
                                End If
                                X34_YaN += 1
                                X34_Ya(X34_YaN) = plX(1, freeX(midX + offDownX)) + shiftC
                                plX(3, freeX(midX + offDownX)) = 3
                                lackX -= 1
                            End If
                            If midX + offUpX > UBound(freeX) Then Exit While
                            If midX + offUpX > 0 And offUpX > 0 And lackX > 0 Then
                                shiftD = plX(2, freeX(midX + offUpX)) / 2
                                If freeX(midX + offUpX) > halfX Then
                                    shiftD = -shiftD
                                End If
                                X34_YaN += 1
                                X34_Ya(X34_YaN) = plX(1, freeX(midX + offUpX)) + shiftD
                                plX(3, freeX(midX + offUpX)) = 3
                                lackX -= 1
                            End If
                            offDownX -= 1
                            offUpX += 1
                        End While
                    End If
                End If

                ' axisNo 2 marks the X strips and axisNo 1 the Y strips for ProcessHaikinSegments.
                ' The 1 or -1 argument gives the direction inward from each edge.
                axisNo = 2
                If BK_X1F + BK_X1H > 0 Then
                    add2 = 21
                    posCode = 8
                    ' The left outer strip line is the averaged clearance in from xiniX, and the
                    ' right one is the same distance in from the right edge.
                    X1 = xiniX + (dx1 + dx2) / 2
                    ProcessHaikinSegments(X1, 1, axisNo, BK_KEI, BK_HKEI, plX, plXN, J01, J02, ST_PX, ST_PY, CTMODE1, NTMODE1, ksn, add2, posCode, pt1X, pt1Y, "L1")
                    add2 = 21
                    posCode = 2
                    X1 = xiniX + pt2X - (dx1 + dx2) / 2
                    ProcessHaikinSegments(X1, -1, axisNo, BK_KEI, BK_HKEI, pcX, pcXN, J01, J02, ST_PX, ST_PY, CTMODE1, NTMODE1, ksn, add2, posCode, pt1X, pt1Y, "R1")
                End If

                If BK_X2F + BK_X2H > 0 Then
                    add2 = 22
                    posCode = 8
                    ' The inner strip line is 1.5 bar widths further in than the outer line,
                    ' matching the middle blocks' 2-width inset minus half a width.
                    X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) * 2 - Detail3D.ToLargerBarSize(BK_KEI) / 2
                    ProcessHaikinSegments(X1, 1, axisNo, BK_KEI, BK_HKEI, xC1, xC1N, J01, J02, ST_PX, ST_PY, CTMODE1, NTMODE1, ksn, add2, posCode, pt1X, pt1Y, "L2")
                    add2 = 22
                    posCode = 2
                    X1 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) * 2 + Detail3D.ToLargerBarSize(BK_KEI) / 2
                    ProcessHaikinSegments(X1, -1, axisNo, BK_KEI, BK_HKEI, xC2, xC2N, J01, J02, ST_PX, ST_PY, CTMODE1, NTMODE1, ksn, add2, posCode, pt1X, pt1Y, "R2")
                End If

                axisNo = 1
                ' The top strip steps inward with -1 and the bottom strip with 1, because Y
                ' decreases downward from xiniY.
                If BK_Y1F + BK_Y1H > 0 Then
                    add2 = 11
                    posCode = 4
                    Y1 = xiniY - (dy1 + dy2) / 2
                    ProcessHaikinSegments(Y1, -1, axisNo, BK_KEI, BK_HKEI, yC1, yC1N, J01, J02, ST_PX, ST_PY, CTMODE1, NTMODE1, ksn, add2, posCode, pt1X, pt1Y, "U1")
                    add2 = 11
                    posCode = 1
                    Y1 = xiniY - pt2Y + (dy1 + dy2) / 2
                    ProcessHaikinSegments(Y1, 1, axisNo, BK_KEI, BK_HKEI, yC2, yC2N, J01, J02, ST_PX, ST_PY, CTMODE1, NTMODE1, ksn, add2, posCode, pt1X, pt1Y, "D1")
                End If

                If BK_Y2F + BK_Y2H > 0 Then
                    add2 = 12
                    posCode = 4
                    ' The inner Y strips use the same 1.5-width extra inset.
                    Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(BK_KEI) * 2 + Detail3D.ToLargerBarSize(BK_KEI) / 2
                    ProcessHaikinSegments(Y1, -1, axisNo, BK_KEI, BK_HKEI, yD1, yD1N, J01, J02, ST_PX, ST_PY, CTMODE1, NTMODE1, ksn, add2, posCode, pt1X, pt1Y, "U2")
                    add2 = 12
                    posCode = 1
                    Y1 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(BK_KEI) * 2 - Detail3D.ToLargerBarSize(BK_KEI) / 2
                    ProcessHaikinSegments(Y1, 1, axisNo, BK_KEI, BK_HKEI, yD2, yD2N, J01, J02, ST_PX, ST_PY, CTMODE1, NTMODE1, ksn, add2, posCode, pt1X, pt1Y, "D2")
                End If

                ' The legs span the section inside the plate clearances alone, without cShoki, and
                ' are inset by half of BK_KEI.
                x2hoso = BK_KEI
                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                    dx1 = _cornerPlate.M
                    dx2 = _cornerPlate.M
                    dy1 = _cornerPlate.M
                    dy2 = _cornerPlate.M
                Else
                    dx1 = _cornerPlate.L
                    dx2 = _cornerPlate.R
                    dy1 = _cornerPlate.U
                    dy2 = _cornerPlate.D
                End If

                '座標セット
                X1 = xiniX + (dx1 + dx2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2
                ' X1 to X2 is the span of every X34_Ya leg, and Y1 to Y2 the span of every Y34_Xa
                ' leg.
                X2 = xiniX + pt2X - (dx1 + dx2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                Y1 = xiniY - (dy1 + dy2) / 2 - Detail3D.ToLargerBarSize(x2hoso) / 2
                Y2 = xiniY - pt2Y + (dy1 + dy2) / 2 + Detail3D.ToLargerBarSize(x2hoso) / 2

                ' Each leg adds three entries to Plus3Ds: the observed start, the observed end,
                ' and an info entry holding the side code and the size twice.
                For CTN = 1 To Y34_XaN
                    ChkAdd2 = UBound(Plus3Ds)
                    ReDim Preserve Plus3Ds(ChkAdd2 + 3)
                    obsX = Y34_Xa(CTN)
                    obsY = Y1
                    ' CoordTool.Observation maps the section point at height pt1Z through
                    ' obsMatrix into the output entry.
                    CoordTool.Observation(obsX, obsY, pt1Z, obsMatrix, Plus3Ds(ChkAdd2 + 1).X, Plus3Ds(ChkAdd2 + 1).Y, Plus3Ds(ChkAdd2 + 1).Z)
                    obsX2 = Y34_Xa(CTN)
                    obsY2 = Y2
                    CoordTool.Observation(obsX2, obsY2, pt1Z, obsMatrix, Plus3Ds(ChkAdd2 + 2).X, Plus3Ds(ChkAdd2 + 2).Y, Plus3Ds(ChkAdd2 + 2).Z)
                    ' The side code comes from the sign of CoordTool.PlanePointDist at the leg's
                    ' start point, using the last value of yJo.
                    Select Case yJo
                        Case 0
                            planeA = 0
                            planeB = 1000
                            planeC = 0
                            planeD = 0
                            If Math.Sign(CoordTool.PlanePointDist(planeA, planeB, planeC, planeD, obsX, obsY, pt1Z)) >= 0 Then
                                sideCodeY = 2
                            Else
                                sideCodeY = 8
                            End If
                        Case 1
                            planeD = 1000
                            planeC = 0
                            planeB = 0
                            planeA = 0
                            If Math.Sign(CoordTool.PlanePointDist(planeD, planeC, planeB, planeA, obsX, obsY, pt1Z)) <= 0 Then
                                sideCodeY = 4
                            Else
                                sideCodeY = 1
                            End If
                    End Select
                    Plus3Ds(ChkAdd2 + 3).X = sideCodeY
                    Plus3Ds(ChkAdd2 + 3).Y = x2hoso
                    Plus3Ds(ChkAdd2 + 3).Z = x2hoso
                Next

                ' The X legs run across from X1 to X2 at each stored Y and are appended after the
                ' Y legs of the same pass.
                For NTN = 1 To X34_YaN
                    ChkAdd3 = UBound(Plus3Ds)
                    ReDim Preserve Plus3Ds(ChkAdd3 + 3)
                    obsX3 = X1
                    obsY3 = X34_Ya(NTN)
                    CoordTool.Observation(obsX3, obsY3, pt1Z, obsMatrix, Plus3Ds(ChkAdd3 + 1).X, Plus3Ds(ChkAdd3 + 1).Y, Plus3Ds(ChkAdd3 + 1).Z)
                    obsX4 = X2
                    obsY4 = X34_Ya(NTN)
                    CoordTool.Observation(obsX4, obsY4, pt1Z, obsMatrix, Plus3Ds(ChkAdd3 + 2).X, Plus3Ds(ChkAdd3 + 2).Y, Plus3Ds(ChkAdd3 + 2).Z)
                    Select Case yJo
                        Case 0
                            planeA = 0
                            planeB = 1000
                            planeC = 0
                            planeD = 0
                            If Math.Sign(CoordTool.PlanePointDist(planeA, planeB, planeC, planeD, obsX3, obsY3, pt1Z)) >= 0 Then
                                sideCodeX = 2
                            Else
                                sideCodeX = 8
                            End If
                        Case 1
                            planeD = 1000
                            planeC = 0
                            planeB = 0
                            planeA = 0
                            If Math.Sign(CoordTool.PlanePointDist(planeD, planeC, planeB, planeA, obsX3, obsY3, pt1Z)) <= 0 Then
                                sideCodeX = 4
                            Else
                                sideCodeX = 1
                            End If
                    End Select
                    Plus3Ds(ChkAdd3 + 3).X = sideCodeX
                    Plus3Ds(ChkAdd3 + 3).Y = x2hoso
                    Plus3Ds(ChkAdd3 + 3).Z = x2hoso
                Next

                ' Each leg takes three entries after the header, so UBound \ 3 counts the legs so
                ' far. For example, 4 legs in pass 0 give UBound 12 and Y = 4; 3 more in pass 1
                ' give 21 \ 3 - 4 = 3 for Z.
                Select Case ksn
                    Case 0
                        Plus3Ds(0).Y = UBound(Plus3Ds) \ 3
                    Case 1
                        Plus3Ds(0).Z = UBound(Plus3Ds) \ 3 - Plus3Ds(0).Y
                End Select

            End If

            ' The label is built from the record list that matches the pass and stored in that
            ' pass's string.
            Select Case ksn
                Case 0
                    BuildDetailLabel(BK_KEI, BK_HKEI, CTMODE1, sJsonB)
                Case 1
                    BuildDetailLabel(BK_KEI, BK_HKEI, NTMODE1, sJsonT)
            End Select

        Next

        ' For-loop lookup: when no match exits early, kd ends at UBound + 1 and the size is
        ' appended. For example, KeiDT = {0, 22} searched for 25 leaves kd = 2, so 25 is added.
        ReDim KeiDT(0)
        For n1 = 1 To UBound(CTMODE1)
            For kd = 1 To UBound(KeiDT)
                If KeiDT(kd) = CTMODE1(n1).KEI Then Exit For
            Next
            If kd > UBound(KeiDT) Then
                ReDim Preserve KeiDT(UBound(KeiDT) + 1)
                KeiDT(UBound(KeiDT)) = CTMODE1(n1).KEI
            End If
            ' An unpaired bottom record is linked to an unpaired top record with the same
            ' CInt(KEI) and with KX and KY within 0.00001. Each record's Flag then holds the
            ' other's index.
            If CTMODE1(n1).Flag = 0 Then
                For n2 = 1 To UBound(NTMODE1)
                    If NTMODE1(n2).Flag = 0 AndAlso CInt(CTMODE1(n1).KEI) = CInt(NTMODE1(n2).KEI) And (Math.Abs(CTMODE1(n1).KX - NTMODE1(n2).KX) < 0.00001 And Math.Abs(CTMODE1(n1).KY - NTMODE1(n2).KY) < 0.00001) Then
                        CTMODE1(n1).Flag = n2
                        NTMODE1(n2).Flag = n1
                    End If
                Next
            End If
        Next

        ' The second pass collects the top-only sizes into KeiDT and attempts the same pairing
        ' from the NTMODE1 side.
        For n1 = 1 To UBound(NTMODE1)
            For kd2 = 1 To UBound(KeiDT)
                If KeiDT(kd2) = NTMODE1(n1).KEI Then Exit For
            Next
            If kd2 > UBound(KeiDT) Then
                ReDim Preserve KeiDT(UBound(KeiDT) + 1)
                KeiDT(UBound(KeiDT)) = NTMODE1(n1).KEI
            End If
            If NTMODE1(n1).Flag = 0 Then
                For n2 = 1 To UBound(CTMODE1)
                    If CTMODE1(n2).Flag = 0 AndAlso CInt(CTMODE1(n2).KEI) = CInt(NTMODE1(n1).KEI) And (Math.Abs(CTMODE1(n2).KX - NTMODE1(n1).KX) < 0.00001 And Math.Abs(CTMODE1(n2).KY - NTMODE1(n1).KY) < 0.00001) Then
                        CTMODE1(n2).Flag = n1
                        NTMODE1(n1).Flag = n2
                    End If
                Next
            End If
        Next

        ' Subtracting the observed origin from each observed vector cancels any offset that
        ' Observation adds to every point, so the vectors keep only their direction part.
        CoordTool.Observation(0, 0, 0, obsMatrix, dirX, dirY, dirZ)

        ' Bars are emitted grouped by size, in KeiDT order: paired bars first, then bottom-only
        ' bars, then top-only bars.
        For nk = 1 To UBound(KeiDT)
            For n1 = 1 To UBound(CTMODE1)
                ' A pair runs from the bottom record's point at colPoints(0).Z to its mate's point
                ' at colPoints(2).Z.
                If KeiDT(nk) = CTMODE1(n1).KEI And CTMODE1(n1).Flag > 0 Then
                    mate = CTMODE1(n1).Flag
                    CoordTool.Observation(CTMODE1(n1).Px, CTMODE1(n1).Py, colPoints(0).Z, obsMatrix, stX, stY, stZ)
                    CoordTool.Observation(NTMODE1(mate).Px, NTMODE1(mate).Py, colPoints(2).Z, obsMatrix, edX, edY, edZ)
                    ' The direction comes from the bottom record's vector only.
                    CoordTool.Observation(CTMODE1(n1).VecX, CTMODE1(n1).VecY, 0, obsMatrix, vecX, vecY, vecZ)
                    vecX -= dirX
                    vecY -= dirY
                    vecZ -= dirZ
                    pointFlag += 1
                    ' Negating both flags keeps the link while taking the pair out of the Flag > 0
                    ' test, so it is not emitted again.
                    CTMODE1(n1).Flag = -CTMODE1(n1).Flag
                    NTMODE1(mate).Flag = -NTMODE1(mate).Flag
                    detail.ShukinN += 1
                    ReDim Preserve detail.Shukins(detail.ShukinN)
                    ' Shukins grows by one per bar. MainPoints is allocated with indices 0 to 2,
                    ' and only 1 and 2 are filled.
                    detail.Shukins(detail.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = bzType}
                    detail.Shukins(detail.ShukinN).Kei = KeiDT(nk).ToString()
                    detail.Shukins(detail.ShukinN).MainPointNum = 2
                    detail.Shukins(detail.ShukinN).MainPoints = New FileFormat.Detail3DPointxStructure(2) {}
                    detail.Shukins(detail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = stX, .y = stY, .z = stZ}
                    detail.Shukins(detail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = edX, .y = edY, .z = edZ}
                    detail.Shukins(detail.ShukinN).MainVecX = vecX
                    detail.Shukins(detail.ShukinN).MainVecY = vecY
                    detail.Shukins(detail.ShukinN).MainVecZ = vecZ
                    ' MainOrgDataBui is 0 for pairs, 1 for bottom-only bars, and -1 for top-only
                    ' bars.
                    detail.Shukins(detail.ShukinN).MainOrgDataBui = 0
                    detail.Shukins(detail.ShukinN).MainOrgDataRot = orgRot
                    detail.Shukins(detail.ShukinN).MainPointFlag = pointFlag
                    detail.Shukins(detail.ShukinN).MainPointNot = CTMODE1(n1).Dankin
                    detail.Shukins(detail.ShukinN).TeiIndex = 0
                    detail.Shukins(detail.ShukinN).TeiDanmenFlag = teiDanmenFlag
                End If
            Next

            ' A bottom-only bar aims at the point at the other end that its KX and KY give when
            ' scaled by that end's size, using the same doubling as for circular sections.
            pt1X = colPoints(2).X
            pt1Y = colPoints(2).Y
            pt1Z = colPoints(2).Z
            t1t2X = colPoints(3).X
            t1t2Y = colPoints(3).Y
            If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                t1t2X *= 2
                t1t2Y = t1t2X
            End If

            For n1 = 1 To UBound(CTMODE1)
                If KeiDT(nk) = CTMODE1(n1).KEI And CTMODE1(n1).Flag = 0 Then
                    CoordTool.Observation(CTMODE1(n1).Px, CTMODE1(n1).Py, colPoints(0).Z, obsMatrix, botStX, botStY, botStZ)
                    ' xiniX, xiniY and xiniZ are reused here only as the observed target point.
                    CoordTool.Observation(pt1X + CTMODE1(n1).KX * t1t2X, pt1Y + CTMODE1(n1).KY * t1t2Y, pt1Z, obsMatrix, xiniX, xiniY, xiniZ)
                    ' The end point is found by moving from the start toward the target by
                    ' colPoints(1).Z / 2 + KEI * 15. For example, KEI = 22 contributes 330.
                    CoordTool.CalcMove3D(botStX, botStY, botStZ, botStX, botStY, botStZ, xiniX, xiniY, xiniZ, colPoints(1).Z / 2 + KeiDT(nk) * 15, botEdX, botEdY, botEdZ)
                    CoordTool.Observation(CTMODE1(n1).VecX, CTMODE1(n1).VecY, 0, obsMatrix, botVecX, botVecY, botVecZ)
                    botVecX -= dirX
                    botVecY -= dirY
                    botVecZ -= dirZ
                    pointFlag += 1
                    ' -9999 marks the record as emitted, so later size groups skip it.
                    CTMODE1(n1).Flag = -9999
                    detail.ShukinN += 1
                    ReDim Preserve detail.Shukins(detail.ShukinN)
                    detail.Shukins(detail.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = bzType}
                    detail.Shukins(detail.ShukinN).Kei = KeiDT(nk).ToString()
                    detail.Shukins(detail.ShukinN).MainPointNum = 2
                    detail.Shukins(detail.ShukinN).MainPoints = New FileFormat.Detail3DPointxStructure(2) {}
                    detail.Shukins(detail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = botStX, .y = botStY, .z = botStZ}
                    detail.Shukins(detail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = botEdX, .y = botEdY, .z = botEdZ}
                    detail.Shukins(detail.ShukinN).MainVecX = botVecX
                    detail.Shukins(detail.ShukinN).MainVecY = botVecY
                    detail.Shukins(detail.ShukinN).MainVecZ = botVecZ
                    detail.Shukins(detail.ShukinN).MainOrgDataBui = 1
                    detail.Shukins(detail.ShukinN).MainOrgDataRot = orgRot
                    detail.Shukins(detail.ShukinN).MainPointFlag = pointFlag
                    detail.Shukins(detail.ShukinN).MainPointNot = CTMODE1(n1).Dankin
                    detail.Shukins(detail.ShukinN).TeiIndex = 0
                    detail.Shukins(detail.ShukinN).TeiDanmenFlag = teiDanmenFlag
                End If
            Next

            ' Top-only bars aim back at the colPoints(0) end, scaled by the colPoints(1) size.
            pt1X = colPoints(0).X
            pt1Y = colPoints(0).Y
            pt1Z = colPoints(0).Z
            t1t2X = colPoints(1).X
            t1t2Y = colPoints(1).Y
            If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                t1t2X *= 2
                t1t2Y = t1t2X
            End If

            For n2 = 1 To UBound(NTMODE1)
                If KeiDT(nk) = NTMODE1(n2).KEI And NTMODE1(n2).Flag = 0 Then
                    CoordTool.Observation(NTMODE1(n2).Px, NTMODE1(n2).Py, colPoints(2).Z, obsMatrix, topStX, topStY, topStZ)
                    CoordTool.Observation(pt1X + NTMODE1(n2).KX * t1t2X, pt1Y + NTMODE1(n2).KY * t1t2Y, pt1Z, obsMatrix, xiniX, xiniY, xiniZ)
                    ' The length uses the same expression, colPoints(1).Z / 2 + KEI * 15, as the
                    ' bottom-only bars.
                    CoordTool.CalcMove3D(topStX, topStY, topStZ, topStX, topStY, topStZ, xiniX, xiniY, xiniZ, colPoints(1).Z / 2 + KeiDT(nk) * 15, topEdX, topEdY, topEdZ)
                    CoordTool.Observation(NTMODE1(n2).VecX, NTMODE1(n2).VecY, 0, obsMatrix, topVecX, topVecY, topVecZ)
                    topVecX -= dirX
                    topVecY -= dirY
                    topVecZ -= dirZ
                    pointFlag += 1
                    NTMODE1(n2).Flag = -9999
                    detail.ShukinN += 1
                    ReDim Preserve detail.Shukins(detail.ShukinN)
                    detail.Shukins(detail.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = bzType}
                    detail.Shukins(detail.ShukinN).Kei = KeiDT(nk).ToString()
                    detail.Shukins(detail.ShukinN).MainPointNum = 2
                    detail.Shukins(detail.ShukinN).MainPoints = New FileFormat.Detail3DPointxStructure(2) {}
                    detail.Shukins(detail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = topStX, .y = topStY, .z = topStZ}
                    detail.Shukins(detail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = topEdX, .y = topEdY, .z = topEdZ}
                    detail.Shukins(detail.ShukinN).MainVecX = topVecX
                    detail.Shukins(detail.ShukinN).MainVecY = topVecY
                    detail.Shukins(detail.ShukinN).MainVecZ = topVecZ
                    detail.Shukins(detail.ShukinN).MainOrgDataBui = -1
                    detail.Shukins(detail.ShukinN).MainOrgDataRot = orgRot
                    detail.Shukins(detail.ShukinN).MainPointFlag = pointFlag
                    detail.Shukins(detail.ShukinN).MainPointNot = NTMODE1(n2).Dankin
                    detail.Shukins(detail.ShukinN).TeiIndex = 0
                    detail.Shukins(detail.ShukinN).TeiDanmenFlag = teiDanmenFlag
                End If
            Next
        Next

        ' A sub-hoop record is added only when a leg was stored; the circular path adds none.
        If UBound(Plus3Ds) > 0 Then
            ' The record is appended after the existing entries in the shared
            ' _detailResult.SubHoopStp.
            hoopNo = UBound(_detailResult.SubHoopStp) + 1
            ReDim Preserve _detailResult.SubHoopStp(hoopNo)
            _detailResult.SubHoopStp(hoopNo) = New FileFormat.Detail3DSubHoopStpxStructure With {.BzType = bzType}
            ' Num1 and Num2 come from the header counts written at the end of each pass.
            cnt1 = CInt(Plus3Ds(0).Y)
            cnt2 = CInt(Plus3Ds(0).Z)
            _detailResult.SubHoopStp(hoopNo).Num1 = cnt1
            ' Arrays are allocated with indices 0 to cnt, and only 1 to cnt are filled.
            _detailResult.SubHoopStp(hoopNo).StartPoints1 = New FileFormat.Detail3DPointxStructure(cnt1) {}
            _detailResult.SubHoopStp(hoopNo).EndPoints1 = New FileFormat.Detail3DPointxStructure(cnt1) {}
            _detailResult.SubHoopStp(hoopNo).Info_XYZ1 = New FileFormat.Detail3DPointxStructure(cnt1) {}
            _detailResult.SubHoopStp(hoopNo).Num2 = cnt2
            _detailResult.SubHoopStp(hoopNo).StartPoints2 = New FileFormat.Detail3DPointxStructure(cnt2) {}
            _detailResult.SubHoopStp(hoopNo).EndPoints2 = New FileFormat.Detail3DPointxStructure(cnt2) {}
            _detailResult.SubHoopStp(hoopNo).Info_XYZ2 = New FileFormat.Detail3DPointxStructure(cnt2) {}
            ' ptNo walks Plus3Ds in triples from index 1. The first cnt1 triples go to the
            ' 1-arrays and the next cnt2 triples to the 2-arrays, in the order the legs were
            ' stored.
            ptNo = 0
            For n1 = 1 To cnt1
                ptNo += 1
                _detailResult.SubHoopStp(hoopNo).StartPoints1(n1) = New FileFormat.Detail3DPointxStructure With {.x = Plus3Ds(ptNo).X, .y = Plus3Ds(ptNo).Y, .z = Plus3Ds(ptNo).Z}
                ptNo += 1
                _detailResult.SubHoopStp(hoopNo).EndPoints1(n1) = New FileFormat.Detail3DPointxStructure With {.x = Plus3Ds(ptNo).X, .y = Plus3Ds(ptNo).Y, .z = Plus3Ds(ptNo).Z}
                ptNo += 1
                _detailResult.SubHoopStp(hoopNo).Info_XYZ1(n1) = New FileFormat.Detail3DPointxStructure With {.x = Plus3Ds(ptNo).X, .y = Plus3Ds(ptNo).Y, .z = Plus3Ds(ptNo).Z}
            Next
            For n2 = 1 To cnt2
                ptNo += 1
                _detailResult.SubHoopStp(hoopNo).StartPoints2(n2) = New FileFormat.Detail3DPointxStructure With {.x = Plus3Ds(ptNo).X, .y = Plus3Ds(ptNo).Y, .z = Plus3Ds(ptNo).Z}
                ptNo += 1
                _detailResult.SubHoopStp(hoopNo).EndPoints2(n2) = New FileFormat.Detail3DPointxStructure With {.x = Plus3Ds(ptNo).X, .y = Plus3Ds(ptNo).Y, .z = Plus3Ds(ptNo).Z}
                ptNo += 1
                _detailResult.SubHoopStp(hoopNo).Info_XYZ2(n2) = New FileFormat.Detail3DPointxStructure With {.x = Plus3Ds(ptNo).X, .y = Plus3Ds(ptNo).Y, .z = Plus3Ds(ptNo).Z}
            Next
        End If

    End Sub

End Class
End Namespace
