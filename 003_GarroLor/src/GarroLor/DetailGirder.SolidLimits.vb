' Derives four height limits, Hu, Hd, Hiu and Hil, for a girder detail from 3D solids and bar-size
' settings, then spreads and pairs node positions between rows of two node arrays.
' ComputeSolidLimits copies the skeleton solids into flat coordinate arrays. It finds where they
' touch an edge of an optional stiffener box (Kcn) or the bottom or top of optional beam solids
' (Knh), then raises the ByRef limits and sets their flags. The limits only grow, so repeated
' calls keep the largest value seen. DistributeSegmentNodes fills NB row 0 with positions, marks
' nodes in NB row 3 by hoopKind, moves the nearest nodes of NA row GH onto those marks and records
' the links in NB row HEAD. MarkNodeMidpoint walks NA row GH with the cursor SFC and writes MOJI /
' 2 into the first usable entry; all three methods are Shared and work only through their
' arguments and the FileFormat settings.
Namespace GarroLor
Partial Public Class DetailGirder

    '寸法設定

    '維高を求める
    Private Shared Sub ComputeSolidLimits(ByVal Skel As FileFormat.Polygon3DArrayxStructure, ByVal a As Integer, _
                          ByVal Kcp As Boolean, ByVal Kcn As FileFormat.Polygon3DArrayxStructure, _
                          ByVal Knc As Boolean, ByVal Knh As FileFormat.Polygon3DArrayxStructure, _
                          ByRef Hu As Double, ByRef Hd As Double, _
                          ByRef Hiu As Double, ByRef Hil As Double, _
                          ByRef huSet As Boolean, ByRef hdSet As Boolean, _
                          ByRef hiuSet As Boolean, ByRef hilSet As Boolean)

        '維高の正負チェック
        Dim habu As Double      '幅
        Dim habd As Double      '幅
        Dim dis As Double       '距離
        ' posirval collects the base value for a stiffener edge hit on the positive side of
        ' skeleton solid 1's axis line, and posirval2 for the other side. Both stay 0 until a hit
        ' is found.
        Dim posirval As Double
        Dim kbrVal As Double

        ' hu2 and hd2 record which sides have had a hit. They decide whether Hu and Hd are
        ' touched, and they also end the search early once both are True.
        Dim hu2, hd2 As Boolean
        hu2 = False
        hd2 = False
        posirval = 0.0
        Dim posirval2 As Double
        posirval2 = 0.0

        Dim dxi As Double
        Dim dyi As Double
        Dim dzi As Double

        Dim x, y, z As Double

        Dim startX, startY, startZ, endX, endY, endZ As Double
        Dim mvX, mvY, mvZ As Double
        Dim rotX, rotY, rotZ As Double
        Dim p1a, p1b, p1c, p1d As Double
        Dim p2a, p2b, p2c, p2d As Double
        Dim zMin, zMax As Double
        Dim cenX, cenY, cenZ As Double

        ' numk serves three purposes: the counter for the end-centre sums, the MNA row used for
        ' the planes (always 1 there), and the number of a skeleton point's partner in the side
        ' test.
        Dim plane1Pt2, plane1Pt1, plane2Pt1, plane2Pt2, halfPoints, numk, plane1Pt3, plane2Pt3 As Integer

        '補剛材幅最大
        habu = FileFormat.GirderGroupHatch.Kbr.U
        ' habu feeds the upper limit Hil and habd feeds the lower limit Hiu in the beam checks
        ' near the end of this method.
        habd = FileFormat.GirderGroupHatch.Kbr.D

        '座標データをコピー
        Dim skelX(Skel.SolidNum, 8) As Double
        ' Column 0 holds the point count. skelX holds x, skelY holds y and skelZ
        ' holds z. The width of 8 means every skeleton solid must have at most 8 points.
        Dim skelY(Skel.SolidNum, 8) As Double
        Dim skelZ(Skel.SolidNum, 8) As Double
        ' Points keep their 1-based numbering. Unused columns of a solid with fewer than 8 points
        ' stay 0, and the midpoint code further down still reads columns 1 to 8 for every solid.
        For i1 = 1 To Skel.SolidNum
            skelX(i1, 0) = Skel.Solids(i1).PointNum
            For i2 = 1 To Skel.Solids(i1).PointNum
                skelX(i1, i2) = Skel.Solids(i1).Points(i2).x
                skelY(i1, i2) = Skel.Solids(i1).Points(i2).y
                skelZ(i1, i2) = Skel.Solids(i1).Points(i2).z
            Next
        Next

        '1点目
        startX = 0.0
        startY = 0.0
        startZ = 0.0
        endX = 0.0
        endY = 0.0
        endZ = 0.0
        ' Averages the first half and the second half of solid 1's points to get its two end
        ' centres, startX..startZ and endX..endZ. With 8 points, points 1–4 make the first centre and points
        ' 5–8 the second.
        halfPoints = CInt(skelX(1, 0) / 2.0)
        For numk = 1 To halfPoints
            startX = startX + skelX(1, numk)
            endX = endX + skelX(1, numk + halfPoints)
            startY = startY + skelY(1, numk)
            endY = endY + skelY(1, numk + halfPoints)
            startZ = startZ + skelZ(1, numk)
            endZ = endZ + skelZ(1, numk + halfPoints)
        Next
        startX = startX / halfPoints
        endX = endX / halfPoints
        startY = startY / halfPoints
        endY = endY / halfPoints
        startZ = startZ / halfPoints
        endZ = endZ / halfPoints
        '2点目
        x = endX - startX
        y = endY - startY
        z = endZ - startZ
        dis = Math.Sqrt(x * x + y * y + z * z)
        If dis = 0 Then
        Else
            x = x / dis
            y = y / dis
            z = z / dis
        End If
        ' The unit axis is passed to CoordTool.AxisRotate with an axis from the origin to (0, 0,
        ' 1000) and an angle of 90. dxi, dyi and dzi receive the result, which serves below as the
        ' second offset direction for the generated box corners.
        CoordTool.AxisRotate(x, y, z, 0, 0, 0, 0, 0, 1000, 90, dxi, dyi, dzi)
        Dim MNA(,) As Double
        Dim MNB(,) As Double
        Dim MNC(,) As Double
        ' The stiffener arrays start as 1-by-1 so they exist when Kcp is False. They are read
        ' again only inside blocks guarded by Kcp.
        ReDim MNA(0, 0)
        ReDim MNB(0, 0)
        ReDim MNC(0, 0)
        ' Each Kcn solid fills one row. Column 0 holds the point count in MNA. For generated
        ' boxes, MNB column 0 holds the half width; for copied solids it stays 0. The side test
        ' later reads this as MNB(1, 0) > 0.
        If Kcp = True Then
            ReDim MNA(Kcn.SolidNum, 8)
            ReDim MNB(Kcn.SolidNum, 8)
            ReDim MNC(Kcn.SolidNum, 8)
            For nh = 1 To Kcn.SolidNum
                ' A PointNum of -1 marks a solid given by two end points plus a half width in
                ' PointFlag, and it is expanded into an 8-corner box. If PointFlag is not positive
                ' or PointNot is True, its row stays all zero.
                If Kcn.Solids(nh).PointNum = -1 Then
                    If Kcn.Solids(nh).PointFlag > 0 And Kcn.Solids(nh).PointNot = False Then
                        Dim halfWidth As Double
                        halfWidth = Kcn.Solids(nh).PointFlag
                        Dim end1X As Double
                        end1X = Kcn.Solids(nh).Points(1).x
                        Dim end1Y As Double
                        end1Y = Kcn.Solids(nh).Points(1).y
                        Dim end1Z As Double
                        end1Z = Kcn.Solids(nh).Points(1).z
                        Dim end2X As Double
                        end2X = Kcn.Solids(nh).Points(2).x
                        Dim end2Y As Double
                        end2Y = Kcn.Solids(nh).Points(2).y
                        Dim end2Z As Double
                        end2Z = Kcn.Solids(nh).Points(2).z
                        Dim pointY As Double
                        Dim pointZ As Double
                        Dim pointNo As Integer
                        pointNo = 0
                        MNA(nh, pointNo) = 8
                        MNB(nh, pointNo) = halfWidth
                        MNC(nh, pointNo) = 0
                        pointY = end1Y
                        pointZ = end1Z
                        pointNo = 1
                        ' Each corner is an end point moved twice by CoordTool.CalcMove3D, first
                        ' along (x, y, 0) and then along (dxi, dyi, 0), by signed half widths.
                        ' Corners 1 to 4 use the sign pairs (-,-), (+,-), (+,+), (-,+) at end 1,
                        ' so corner n+4 is corner n repeated at end 2.
                        CoordTool.CalcMove3D(end1X, pointY, pointZ, _
                                             0, 0, 0, x, y, 0, _
                                             -halfWidth, mvX, mvY, mvZ)
                        CoordTool.CalcMove3D(mvX, mvY, mvZ, _
                                             0, 0, 0, dxi, dyi, 0, _
                                             -halfWidth, rotX, rotY, rotZ)
                        MNA(nh, pointNo) = rotX
                        MNB(nh, pointNo) = rotY
                        MNC(nh, pointNo) = rotZ
                        pointNo = 2
                        CoordTool.CalcMove3D(end1X, pointY, pointZ, _
                                             0, 0, 0, x, y, 0, _
                                             halfWidth, mvX, mvY, mvZ)
                        CoordTool.CalcMove3D(mvX, mvY, mvZ, _
                                             0, 0, 0, dxi, dyi, 0, _
                                             -halfWidth, rotX, rotY, rotZ)
                        MNA(nh, pointNo) = rotX
                        MNB(nh, pointNo) = rotY
                        MNC(nh, pointNo) = rotZ
                        pointNo = 3
                        CoordTool.CalcMove3D(end1X, pointY, pointZ, _
                                             0, 0, 0, x, y, 0, _
                                             halfWidth, mvX, mvY, mvZ)
                        CoordTool.CalcMove3D(mvX, mvY, mvZ, _
                                             0, 0, 0, dxi, dyi, 0, _
                                             halfWidth, rotX, rotY, rotZ)
                        MNA(nh, pointNo) = rotX
                        MNB(nh, pointNo) = rotY
                        MNC(nh, pointNo) = rotZ
                        pointNo = 4
                        CoordTool.CalcMove3D(end1X, pointY, pointZ, _
                                             0, 0, 0, x, y, 0, _
                                             -halfWidth, mvX, mvY, mvZ)
                        CoordTool.CalcMove3D(mvX, mvY, mvZ, _
                                             0, 0, 0, dxi, dyi, 0, _
                                             halfWidth, rotX, rotY, rotZ)
                        MNA(nh, pointNo) = rotX
                        MNB(nh, pointNo) = rotY
                        MNC(nh, pointNo) = rotZ
                        ' From here on, the second end point's y and z are used, and corners 5 to
                        ' 8 repeat the sign pattern of corners 1 to 4.
                        pointY = end2Y
                        pointZ = end2Z
                        pointNo = 5
                        CoordTool.CalcMove3D(end2X, pointY, pointZ, _
                                             0, 0, 0, x, y, _
                                             0, -halfWidth, mvX, _
                                             mvY, mvZ)
                        CoordTool.CalcMove3D(mvX, mvY, _
                                             mvZ, 0, 0, 0, _
                                             dxi, dyi, 0, -halfWidth, _
                                             rotX, rotY, _
                                             rotZ)
                        MNA(nh, pointNo) = rotX
                        MNB(nh, pointNo) = rotY
                        MNC(nh, pointNo) = rotZ
                        pointNo = 6
                        CoordTool.CalcMove3D(end2X, pointY, pointZ, _
                                             0, 0, 0, x, y, _
                                             0, halfWidth, mvX, _
                                             mvY, mvZ)
                        CoordTool.CalcMove3D(mvX, mvY, _
                                             mvZ, 0, 0, 0, _
                                             dxi, dyi, 0, -halfWidth, _
                                             rotX, rotY, _
                                             rotZ)
                        MNA(nh, pointNo) = rotX
                        MNB(nh, pointNo) = rotY
                        MNC(nh, pointNo) = rotZ
                        pointNo = 7
                        CoordTool.CalcMove3D(end2X, pointY, pointZ, _
                                             0, 0, 0, x, y, _
                                             0, halfWidth, mvX, _
                                             mvY, mvZ)
                        CoordTool.CalcMove3D(mvX, mvY, _
                                             mvZ, 0, 0, 0, _
                                             dxi, dyi, 0, halfWidth, _
                                             rotX, rotY, _
                                             rotZ)
                        MNA(nh, pointNo) = rotX
                        MNB(nh, pointNo) = rotY
                        MNC(nh, pointNo) = rotZ
                        pointNo = 8
                        CoordTool.CalcMove3D(end2X, pointY, pointZ, _
                                             0, 0, 0, x, y, _
                                             0, -halfWidth, mvX, _
                                             mvY, mvZ)
                        CoordTool.CalcMove3D(mvX, mvY, _
                                             mvZ, 0, 0, 0, _
                                             dxi, dyi, 0, halfWidth, _
                                             rotX, rotY, _
                                             rotZ)
                        MNA(nh, pointNo) = rotX
                        MNB(nh, pointNo) = rotY
                        MNC(nh, pointNo) = rotZ
                    End If
                Else
                    ' A copied solid keeps its own point order. The row width of 8 limits it to at
                    ' most 8 points, the same as the skeleton arrays.
                    MNA(nh, 0) = Kcn.Solids(nh).PointNum
                    For j = 1 To Kcn.Solids(nh).PointNum
                        MNA(nh, j) = Kcn.Solids(nh).Points(j).x
                        MNB(nh, j) = Kcn.Solids(nh).Points(j).y
                        MNC(nh, j) = Kcn.Solids(nh).Points(j).z
                    Next
                End If
            Next
        End If
        Dim KNA(,) As Double
        Dim KNB(,) As Double
        Dim KNC2(,) As Double
        ' With Knc False, the beam arrays keep a single row 0 of width 8. With Knc True, they are
        ' resized to the largest Knh point count, so no beam solid is cut short.
        ReDim KNA(0, 8)
        ReDim KNB(0, 8)
        ReDim KNC2(0, 8)
        '縦桁の座標をセット
        If Knc = True Then
            Dim maxPt As Integer
            maxPt = 0
            For j = 1 To Knh.SolidNum
                If maxPt < Knh.Solids(j).PointNum Then
                    maxPt = Knh.Solids(j).PointNum
                End If
            Next
            ReDim KNA(Knh.SolidNum, maxPt)
            ReDim KNB(Knh.SolidNum, maxPt)
            ReDim KNC2(Knh.SolidNum, maxPt)
            For nh = 1 To Knh.SolidNum
                KNA(nh, 0) = Knh.Solids(nh).PointNum
                For j = 1 To Knh.Solids(nh).PointNum
                    KNA(nh, j) = Knh.Solids(nh).Points(j).x
                    KNB(nh, j) = Knh.Solids(nh).Points(j).y
                    KNC2(nh, j) = Knh.Solids(nh).Points(j).z
                    ' zMin and zMax start from the first point of solid 1 and end as the lowest
                    ' and highest z over every Knh point.
                    If (nh = 1 And j = 1) OrElse zMin > KNC2(nh, j) Then
                        zMin = KNC2(nh, j)
                    End If
                    If (nh = 1 And j = 1) OrElse zMax < KNC2(nh, j) Then
                        zMax = KNC2(nh, j)
                    End If
                    ' cenX, cenY and cenZ sum the first half of solid 1's points, the same
                    ' end-centre averaging used for the skeleton. With 8 points, points 1 to 4 are
                    ' averaged into the beam centre.
                    If nh = 1 And j <= Knh.Solids(nh).PointNum / 2 Then
                        cenX = cenX + KNA(nh, j)
                        cenY = cenY + KNB(nh, j)
                        cenZ = cenZ + KNC2(nh, j)
                    End If
                Next
            Next
            halfPoints = CInt(KNA(1, 0) / 2.0)
            cenX = cenX / halfPoints
            cenY = cenY / halfPoints
            cenZ = cenZ / halfPoints
        End If

        '補剛材の座標値を取得し幅Habuの最大値、最小値を求める
        If Kcp = True Then
            ' Only stiffener row 1 is used. Each pass takes two adjacent side faces of that
            ' 8-corner box: plane 1 through corners nh, nh+1 and nh+5, and plane 2 through nh+1,
            ' nh+2 and nh+6, wrapping after 4. Example: nh = 1 uses 1-2-6 and 2-3-7, which share
            ' the edge from corner 2 to corner 6.
            For nh = 1 To 4
                '下フランジの節点数
                numk = 1

                '下のフランジ
                Select Case nh
                    Case 1
                        plane1Pt1 = 1        '補剛材ＵＰ座標値格納先頭節点　1
                        plane1Pt2 = 2        '最寄の腹板座標値格納先頭節点　2面節点
                        plane1Pt3 = 6        '腹板側節点
                        plane2Pt1 = 2        '舌板座標格納先頭節点1
                        plane2Pt2 = 3        '下面座標格納先頭節点
                        plane2Pt3 = 7        '下の節点
                    Case 2
                        plane1Pt1 = 2        '補剛材ＵＰ座標値格納先頭節点
                        plane1Pt2 = 3        '最寄の腹板座標値格納先頭節点
                        plane1Pt3 = 7        '腹板側節点
                        plane2Pt1 = 3        '舌板座標格納先頭節点
                        plane2Pt2 = 4        '下面座標格納先頭節点
                        plane2Pt3 = 8        '下の節点
                    Case 3
                        plane1Pt1 = 3        '補剛材ＵＰ座標値格納先頭節点
                        plane1Pt2 = 4        '最寄の腹板座標値格納先頭節点
                        plane1Pt3 = 8        '腹板側節点
                        plane2Pt1 = 4        '舌板座標格納先頭節点
                        plane2Pt2 = 1        '下面座標格納先頭節点
                        plane2Pt3 = 5        '下の節点
                    Case 4
                        plane1Pt1 = 4        '補剛材ＵＰ座標値格納先頭節点
                        plane1Pt2 = 1        '最寄の腹板座標値格納先頭節点
                        plane1Pt3 = 5        '腹板側節点
                        plane2Pt1 = 1        '舌板座標格納先頭節点
                        plane2Pt2 = 2        '下面座標格納先頭節点
                        plane2Pt3 = 6        '下の節点
                End Select
                ' CoordTool.CalcMartinNewell gives each plane as coefficients from three corners.
                ' PlanePointDist then measures the skeleton points against these coefficients.
                CoordTool.CalcMartinNewell(MNA(numk, plane1Pt1), MNB(numk, plane1Pt1), MNC(numk, plane1Pt1), MNA(numk, plane1Pt2), MNB(numk, plane1Pt2), MNC(numk, plane1Pt2), MNA(numk, plane1Pt3), MNB(numk, plane1Pt3), MNC(numk, plane1Pt3), p1a, p1b, p1c, p1d)
                CoordTool.CalcMartinNewell(MNA(numk, plane2Pt1), MNB(numk, plane2Pt1), MNC(numk, plane2Pt1), MNA(numk, plane2Pt2), MNB(numk, plane2Pt2), MNC(numk, plane2Pt2), MNA(numk, plane2Pt3), MNB(numk, plane2Pt3), MNC(numk, plane2Pt3), p2a, p2b, p2c, p2d)
                ' A skeleton point within 0.000001 of both planes lies on the shared box edge.
                ' Every point of every skeleton solid is tested until both sides have been found.
                For ni = 1 To Skel.SolidNum
                    For k = 1 To CInt(skelX(ni, 0))
                        Dim ptX As Double = skelX(ni, k)
                        Dim ptY As Double = skelY(ni, k)
                        Dim ptZ As Double = skelZ(ni, k)
                        '座標が面上にあるときIf文に入る
                        If System.Math.Abs(CoordTool.PlanePointDist(p1a, p1b, p1c, p1d, _
                                                                 ptX, ptY, ptZ)) <= 0.000001 AndAlso _
                           System.Math.Abs(CoordTool.PlanePointDist(p2a, p2b, p2c, p2d, _
                                                                 ptX, ptY, ptZ)) <= 0.000001 Then
                            ' dis is measured in x and y only, from the line through skeleton
                            ' solid 1's two end centres. A positive value counts as the upper side
                            ' (hu2, posirval); zero or a negative value counts as the lower side
                            ' (hd2, posirval2).
                            dis = CoordTool.LinePointDist(startX, startY, endX, _
                                                            endY, ptX, ptY)
                            ' For a box generated from end points, any edge hit takes Kbr.M. For a
                            ' copied stiffener solid, the value depends on which face the hit
                            ' point's partner lies on.
                            If MNB(1, 0) > 0 Then
                                If dis > 0 Then
                                    hu2 = True
                                    posirval = FileFormat.ColumnCoreHatch.Kbr.M
                                Else
                                    hd2 = True
                                    posirval2 = FileFormat.ColumnCoreHatch.Kbr.M
                                End If
                            Else
                                '1側
                                Select Case k
                                    Case 1
                                        numk = 2
                                    Case 2
                                        numk = 1
                                    Case 3
                                        numk = 4
                                    Case 4
                                        numk = 3
                                    Case 5
                                        numk = 6
                                    Case 6
                                        numk = 5
                                    Case 7
                                        numk = 8
                                    Case 8
                                        numk = 7
                                End Select
                                ptX = skelX(ni, numk)
                                ptY = skelY(ni, numk)
                                ptZ = skelZ(ni, numk)
                                ' If the partner also lies on plane 1, nh picks the value from R,
                                ' U, L and D in that order. If it lies on plane 2, the order
                                ' shifts to D, R, U and L. If it lies on neither, nothing is
                                ' recorded. The side still comes from dis of the original point.
                                If System.Math.Abs(CoordTool.PlanePointDist(p1a, p1b, p1c, p1d, _
                                                                         ptX, ptY, ptZ)) <= 0.000001 Then
                                    Select Case nh
                                        Case 1
                                            kbrVal = FileFormat.ColumnCoreHatch.Kbr.R
                                        Case 2
                                            kbrVal = FileFormat.ColumnCoreHatch.Kbr.U
                                        Case 3
                                            kbrVal = FileFormat.ColumnCoreHatch.Kbr.L
                                        Case 4
                                            kbrVal = FileFormat.ColumnCoreHatch.Kbr.D
                                    End Select

                                    If dis > 0 Then
                                        hu2 = True
                                        posirval = kbrVal
                                    Else
                                        hd2 = True
                                        posirval2 = kbrVal
                                    End If
                                ElseIf System.Math.Abs(CoordTool.PlanePointDist(p2a, p2b, p2c, p2d, _
                                                                         ptX, ptY, ptZ)) <= 0.000001 Then
                                    Select Case nh
                                        Case 1
                                            kbrVal = FileFormat.ColumnCoreHatch.Kbr.D
                                        Case 2
                                            kbrVal = FileFormat.ColumnCoreHatch.Kbr.R
                                        Case 3
                                            kbrVal = FileFormat.ColumnCoreHatch.Kbr.U
                                        Case 4
                                            kbrVal = FileFormat.ColumnCoreHatch.Kbr.L
                                    End Select

                                    If dis > 0 Then
                                        hu2 = True
                                        posirval = kbrVal
                                    Else
                                        hd2 = True
                                        posirval2 = kbrVal
                                    End If
                                End If

                            End If
                        End If
                        ' Once both sides are set, the three loops exit in turn. Until then, later
                        ' hits on a side already found overwrite posirval or posirval2, so the
                        ' last hit on each side wins.
                        If hu2 = True And hd2 = True Then
                            Exit For
                        End If
                    Next
                    If hu2 = True And hd2 = True Then
                        Exit For
                    End If
                Next
                If hu2 = True And hd2 = True Then
                    Exit For
                End If
            Next
        End If
        ' Bar sizes come from text settings. SplitNumericSuffix writes a size string from the
        ' space-stripped spec, Val converts it (empty or non-numeric text gives 0), and
        ' ToLargerBarSize maps it. An a of 0 selects the B settings; any other a selects the T
        ' settings.
        If hu2 = True Or hd2 = True Then
            Dim strSize As String = ""
            Dim strSize2 As String = ""
            If a = 0 Then
                Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI), strSize)
                Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI), strSize2)
            Else
                Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI), strSize)
                Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI), strSize2)
            End If
            Dim Kin_H1 As Double
            Dim Kin_H2 As Double
            Kin_H1 = Detail3D.ToLargerBarSize(Val(strSize))
            Kin_H2 = Detail3D.ToLargerBarSize(Val(strSize2))
            ' YS comes from the girder group's CSTP spec and is subtracted from both upper and
            ' lower candidates.
            Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.GirderGroupSettings.CSTP.KEI), strSize)
            Dim YS As Double
            YS = Detail3D.ToLargerBarSize(Val(strSize))
            ' Hu and Hd are only ever raised, so the caller's starting values act as floors and
            ' repeated calls keep the largest candidate.
            Dim bufK As Double
            '座標値の幅が最大のとき
            If hu2 = True Then
                ' huSet and hdSet are raised whenever a hit exists on that side, even when bufK
                ' does not exceed the current limit.
                huSet = True
                ' Example: posirval 100, Kin_H1 22, Kin_H2 13 and YS 10 give bufK = 125.
                bufK = posirval + Kin_H1 + Kin_H2 - YS
                '現在の最大値を更新する場合は値をセット
                If Hu < bufK Then
                    Hu = bufK
                End If
            End If
            If hd2 = True Then
                hdSet = True
                bufK = posirval2 + Kin_H1 + Kin_H2 - YS
                '現在の最大値を更新する場合は値をセット
                If Hd < bufK Then
                    Hd = bufK
                End If
            End If
        End If
        Dim mid1X, mid2X As Double
        Dim mid1Y, mid2Y As Double
        Dim mid1Z, mid2Z As Double
        If Knc = True Then

            '縦桁の中心点を求める
            If FileFormat.FrameFormSettings.Type > 1 Then
                ' For a frame type above 1, the bottom level is raised by KUIDep before the
                ' comparison, so a match needs the skeleton edge to sit that much higher than the
                ' lowest beam point.
                zMin = zMin + FileFormat.FrameFormSettings.KUIDep
            End If
            Dim EInNn As Double
            Dim minDis As Double
            ' EInNn starts at Double.MaxValue, so with no skeleton solids the zMin test fails and
            ' Hiu is untouched. The strict comparison keeps the earlier midpoint on a tie.
            EInNn = Double.MaxValue
            minDis = Double.MaxValue
            ' Finds the end edge midpoint (points 1–2 or 5–6) nearest the beam centre. mid1X,
            ' mid1Y and mid1Z hold x, y and z, and only the z of the nearest midpoint is kept.
            For nh = 1 To Skel.SolidNum
                mid1X = (skelX(nh, 1) + skelX(nh, 2)) / 2
                mid1Y = (skelY(nh, 1) + skelY(nh, 2)) / 2
                mid1Z = (skelZ(nh, 1) + skelZ(nh, 2)) / 2
                mid2X = (skelX(nh, 5) + skelX(nh, 6)) / 2
                mid2Y = (skelY(nh, 5) + skelY(nh, 6)) / 2
                mid2Z = (skelZ(nh, 5) + skelZ(nh, 6)) / 2

                dis = CoordTool.PointPointDist3D(cenX, cenY, cenZ, mid1X, mid1Y, mid1Z)
                If minDis > dis Then
                    minDis = dis
                    EInNn = mid1Z
                End If
                dis = CoordTool.PointPointDist3D(cenX, cenY, cenZ, mid2X, mid2Y, mid2Z)
                If minDis > dis Then
                    minDis = dis
                    EInNn = mid2Z
                End If
            Next

            ' Hiu is raised only when the lower edge nearest to the beam centre matches the
            ' adjusted beam bottom within 0.000001.
            If System.Math.Abs(zMin - EInNn) <= 0.000001 Then


                Dim yo1 As String
                Dim yo2 As String
                yo1 = ""
                yo2 = ""

                ' The lower beam check uses the DKIN settings; the upper check further down uses
                ' UKIN.
                Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.FrameFormSettings.DKIN.YKEI), yo1)
                Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.FrameFormSettings.DKIN.TKEI), yo2)
                Dim KIN_H1 As Double
                Dim KIN_H2 As Double
                KIN_H1 = Detail3D.ToLargerBarSize(Val(yo1))
                KIN_H2 = Detail3D.ToLargerBarSize(Val(yo2))

                ' A bar count of 0 drops that bar's size from the sum. Example: habd 150 with
                ' sizes 22 and 13 gives KS = 185, or 172 when TNUM is 0.
                If FileFormat.FrameFormSettings.DKIN.YNUM = 0 Then
                    KIN_H1 = 0
                End If
                If FileFormat.FrameFormSettings.DKIN.TNUM = 0 Then
                    KIN_H2 = 0
                End If
                ' hiuSet is raised on a match even when KS does not exceed Hiu.
                hiuSet = True

                Dim KS As Double
                KS = habd + KIN_H1 + KIN_H2

                '現在の値Hiuより大きければHiuに値をセット
                If Hiu < KS Then
                    Hiu = KS
                End If
            End If
        End If

        If Knc = True Then
            '上フランジの節点情報を取得
            Dim KEn As Double
            Dim minDis As Double
            ' This upper pass mirrors the lower one, but it uses edges 3-4 and 7-8, compares with
            ' zMax without any KUIDep shift, and adds habu to raise Hil.
            KEn = Double.MinValue
            minDis = Double.MaxValue
            For nh = 1 To Skel.SolidNum
                mid1X = (skelX(nh, 3) + skelX(nh, 4)) / 2
                mid1Y = (skelY(nh, 3) + skelY(nh, 4)) / 2
                mid1Z = (skelZ(nh, 3) + skelZ(nh, 4)) / 2
                mid2X = (skelX(nh, 7) + skelX(nh, 8)) / 2
                mid2Y = (skelY(nh, 7) + skelY(nh, 8)) / 2
                mid2Z = (skelZ(nh, 7) + skelZ(nh, 8)) / 2

                dis = CoordTool.PointPointDist3D(cenX, cenY, cenZ, mid1X, mid1Y, mid1Z)
                If minDis > dis Then
                    minDis = dis
                    KEn = mid1Z
                End If
                dis = CoordTool.PointPointDist3D(cenX, cenY, cenZ, mid2X, mid2Y, mid2Z)
                If minDis > dis Then
                    minDis = dis
                    KEn = mid2Z
                End If
            Next

            '縦桁の座標と一緒
            If System.Math.Abs(zMax - KEn) <= 0.000001 Then

                Dim KIN_H1 As Double
                Dim KIN_H2 As Double
                Dim yo1 As String
                Dim yo2 As String
                yo1 = ""
                yo2 = ""
                Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.FrameFormSettings.UKIN.YKEI), yo1)
                Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.FrameFormSettings.UKIN.TKEI), yo2)
                KIN_H1 = Detail3D.ToLargerBarSize(Val(yo1))
                KIN_H2 = Detail3D.ToLargerBarSize(Val(yo2))

                If FileFormat.FrameFormSettings.UKIN.YNUM = 0 Then
                    KIN_H1 = 0
                End If
                If FileFormat.FrameFormSettings.UKIN.TNUM = 0 Then
                    KIN_H2 = 0
                End If
                ' hilSet is raised on a match whether or not Hil grows.
                hilSet = True
                Dim KS As Double
                KS = habu + KIN_H1 + KIN_H2

                '現在の値Hilより大きければHilに値をセット
                If Hil < KS Then
                    Hil = KS
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' NB row 0 holds maxCount node positions, row 3 holds marks set to 1, and row HEAD links a
    ''' marked node to the NA node moved onto it. NA row GH holds minCount positions. Positions are
    ''' filled first, then marks are set by hoopKind, then interior NA nodes are moved onto the
    ''' marks.
    ''' </summary>
    Private Shared Sub DistributeSegmentNodes(ByVal GH As Integer, ByVal HEAD As Integer, _
                          ByVal hoopKind As Integer, ByVal maxCount As Integer, ByVal minCount As Integer, ByRef NA(,) As Double, ByRef NB(,) As Double)
        Dim n As Integer
        Dim dif As Double
        Dim bestDist As Double
        Dim thirdMark, secondMark, firstMark As Integer
        Dim thirdNode, secondNode, firstNode As Integer
        ' With HEAD = 0, positions are copied from NA row GH. Otherwise, only the two end
        ' positions already in row 0 are kept, the interior is spaced evenly, and each interior
        ' link in row HEAD is reset to -1.
        If HEAD = 0 Then
            For n = 1 To maxCount
                NB(0, n) = NA(GH, n)
            Next
        Else
            ' Example: ends at 0 and 4000 with maxCount = 5 give 1000, 2000 and 3000. With maxCount of 2
            ' or less, the loop does not run.
            dif = (NB(0, maxCount) - NB(0, 1))
            For n = 2 To maxCount - 1
                NB(0, n) = NB(0, 1) + (n - 1) * dif / (maxCount - 1)
                NB(HEAD, n) = -1
            Next
        End If
        ' A mark left at 0 means unused. The moving step checks secondMark > 0 and thirdMark > 0
        ' before using them.
        firstMark = 0
        secondMark = 0
        thirdMark = 0
        Dim i, i1, i4 As Integer
        ' hoopKind sets how many nodes are marked: 3 marks one, 4 marks two, 5 marks three. Any other
        ' value marks none and leaves firstMark at 0.
        Select Case hoopKind
            Case 3
                ' This tests whether maxCount is odd; the middle node is marked. For example, 7 gives
                ' node 4 and 6 gives node 3.
                If maxCount / 2 <> maxCount \ 2 Then
                    firstMark = maxCount \ 2 + 1
                Else
                    firstMark = maxCount \ 2
                End If
                NB(3, firstMark) = 1
            Case 4
                '節点数 4の時
                Select Case maxCount
                    Case 3
                        firstMark = 2
                        NB(3, firstMark) = 1
                    Case 4
                        firstMark = 2
                        secondMark = 3
                        NB(3, firstMark) = 1
                        NB(3, secondMark) = 1
                    Case 6
                        firstMark = 3
                        secondMark = 4
                        NB(3, firstMark) = 1
                        NB(3, secondMark) = 1
                    Case 9
                        firstMark = 4
                        secondMark = 6
                        NB(3, firstMark) = 1
                        NB(3, secondMark) = 1
                    Case Else
                        ' Marks nodes near the thirds. Example: maxCount = 10 gives i = 3, i1 = 0, and
                        ' marks 4 and 7. maxCount = 11 gives marks 4 and 8.
                        i = (maxCount - 1) \ 3
                        ' Example: maxCount = 12 gives i = 3 and i1 = 2, marking nodes 4 and 8.
                        ' Remainders 1 and 2 both place the second mark one node later than
                        ' remainder 0.
                        i1 = (maxCount - 1) - (i * 3)
                        Select Case i1
                            Case 0
                                firstMark = 1 + i
                                secondMark = 1 + i * 2
                            Case 1
                                firstMark = 1 + i
                                secondMark = 1 + i * 2 + 1
                            Case 2
                                firstMark = 1 + i
                                secondMark = 1 + i * 2 + 1
                        End Select
                        NB(3, firstMark) = 1
                        NB(3, secondMark) = 1
                End Select
            Case 5
                ' maxCount 3 and 4 have fewer than three interior nodes, so they get one and two
                ' marks; 5 and 7 use fixed marks.
                Select Case maxCount
                    Case 3
                        firstMark = 2
                        NB(3, firstMark) = 1
                    Case 4
                        firstMark = 2
                        secondMark = 3
                        NB(3, firstMark) = 1
                        NB(3, secondMark) = 1
                    Case 5
                        firstMark = 2
                        secondMark = 3
                        thirdMark = 4
                        NB(3, firstMark) = 1
                        NB(3, secondMark) = 1
                        NB(3, thirdMark) = 1
                    Case 7
                        firstMark = 2
                        secondMark = 4
                        thirdMark = 6
                        NB(3, firstMark) = 1
                        NB(3, secondMark) = 1
                        NB(3, thirdMark) = 1
                    Case Else
                        ' Marks nodes near the quarters. Example: maxCount = 9 gives firstMark = 5, secondMark =
                        ' 3 and thirdMark = 7. After the swap the marks are 3, 5 and 7.
                        If maxCount / 2 <> maxCount \ 2 Then
                            ' Example: maxCount = 8 gives firstMark = 4 and secondMark = 3, and i4
                            ' = 5 gives thirdMark = 6; after the swap the marks are 3, 4 and 6.
                            ' maxCount = 11 gives marks 4, 6 and 8.
                            firstMark = maxCount \ 2 + 1
                        Else
                            firstMark = maxCount \ 2
                        End If
                        If firstMark / 2 <> firstMark \ 2 Then
                            secondMark = firstMark \ 2 + 1
                        Else
                            secondMark = firstMark \ 2 + 1
                        End If
                        ' thirdMark is derived from firstMark before any swap, so it uses the
                        ' middle node as its base.
                        i4 = maxCount - firstMark + 1
                        If i4 / 2 <> i4 \ 2 Then
                            thirdMark = firstMark + i4 \ 2
                        Else
                            thirdMark = firstMark + i4 \ 2 - 1
                        End If
                        ' After this, firstMark is the lowest mark, secondMark the middle one and thirdMark the
                        ' highest.
                        If firstMark > secondMark Then
                            Call CoordTool.SwapValue(firstMark, secondMark)
                        End If
                        NB(3, firstMark) = 1
                        NB(3, secondMark) = 1
                        NB(3, thirdMark) = 1
                End Select
        End Select
        ' Runs only when the NA node count minCount differs from maxCount. Interior NA nodes 2..minCount-1 are
        ' moved onto the marked positions, and the link is recorded in row HEAD.
        If maxCount <> minCount Then
            ' NA needs at least one interior node, so minCount must be 3 or more for anything to
            ' move.
            If minCount > 2 Then
                ' When NA has more nodes than hoopKind, each mark takes the interior NA node
                ' nearest to it by position.
                If minCount > hoopKind Then
                    bestDist = 9999
                    For nodeNo = 2 To minCount - 1

                        ' A candidate replaces the current best only if its distance is smaller by
                        ' at least 0.1, so near-ties keep the lower-numbered node. Example: a mark
                        ' at 2000 with nodes 2 and 3 at 1500 and 2400 gives distances 500 and 400,
                        ' so node 3 is chosen, set to 2000 and linked from the mark.
                        If System.Math.Abs(bestDist - System.Math.Abs(NB(0, firstMark) - NA(GH, nodeNo))) >= 0.1 Then
                            If bestDist > System.Math.Abs(NB(0, firstMark) - NA(GH, nodeNo)) Then
                                bestDist = System.Math.Abs(NB(0, firstMark) - NA(GH, nodeNo))
                                firstNode = nodeNo
                            End If
                        End If
                    Next
                    NA(GH, firstNode) = NB(0, firstMark)
                    NB(HEAD, firstMark) = firstNode
                    ' The second and third searches see NA values already moved by the earlier
                    ' searches.
                    If secondMark > 0 Then
                        bestDist = 9999
                        For nodeNo = 2 To minCount - 1
                            If System.Math.Abs(bestDist - System.Math.Abs(NB(0, secondMark) - NA(GH, nodeNo))) >= 0.1 Then
                                If bestDist > System.Math.Abs(NB(0, secondMark) - NA(GH, nodeNo)) Then
                                    bestDist = System.Math.Abs(NB(0, secondMark) - NA(GH, nodeNo))
                                    secondNode = nodeNo
                                End If
                            End If
                        Next
                        NA(GH, secondNode) = NB(0, secondMark)
                        NB(HEAD, secondMark) = secondNode
                    End If
                    If thirdMark > 0 Then
                        bestDist = 9999
                        For nodeNo = 2 To minCount - 1
                            If System.Math.Abs(bestDist - System.Math.Abs(NB(0, thirdMark) - NA(GH, nodeNo))) >= 0.1 Then
                                If bestDist > System.Math.Abs(NB(0, thirdMark) - NA(GH, nodeNo)) Then
                                    bestDist = System.Math.Abs(NB(0, thirdMark) - NA(GH, nodeNo))
                                    thirdNode = nodeNo
                                End If
                            End If
                        Next
                        NA(GH, thirdNode) = NB(0, thirdMark)
                        NB(HEAD, thirdMark) = thirdNode
                    End If
                ElseIf minCount = hoopKind Then '上と下が同じ
                    ' With equal counts, NA nodes 2, 3 and 4 take the marks in the order firstMark,
                    ' secondMark, thirdMark.
                    NA(GH, 2) = NB(0, firstMark)
                    NB(HEAD, firstMark) = 2
                    If secondMark > 0 Then
                        NA(GH, 3) = NB(0, secondMark)
                        NB(HEAD, secondMark) = 3
                    End If
                    If thirdMark > 0 Then
                        NA(GH, 4) = NB(0, thirdMark)
                        NB(HEAD, thirdMark) = 4
                    End If
                ElseIf minCount < hoopKind Then
                    Select Case hoopKind
                        Case 4
                            NA(GH, 2) = NB(0, firstMark)
                            NB(HEAD, firstMark) = 2
                        Case 5
                            If minCount = 3 Then
                                If secondMark > 0 And thirdMark > 0 Then
                                    NA(GH, 2) = NB(0, secondMark)
                                    NB(HEAD, secondMark) = 2
                                Else
                                    NA(GH, 2) = NB(0, firstMark)
                                    NB(HEAD, firstMark) = 2
                                End If
                            End If
                            If minCount = 4 Then
                                NA(GH, 2) = NB(0, firstMark)
                                NB(HEAD, firstMark) = 2
                                NA(GH, 3) = NB(0, thirdMark)
                                NB(HEAD, thirdMark) = 3
                            End If
                    End Select
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Advances the cursor SFC through NA(GH, SFC..maxCount), skipping -1 entries. The first other
    ''' entry is replaced by MOJI/2 if it is 0 or equals HEAD, for example 300 gives 150, and SFC
    ''' then moves past it.
    ''' </summary>
    Private Shared Sub MarkNodeMidpoint(ByVal GH As Integer, ByVal HEAD As Integer, _
ByVal maxCount As Integer, ByVal MOJI As Double, ByRef SFC As Integer, ByRef NA(,) As Double)
        Dim n As Integer
        ' If every entry from SFC on is -1, or SFC exceeds maxCount, SFC is left as it was.
        For n = SFC To maxCount
            ' Entries equal to -1 are skipped. The first other entry is the only one examined.
            If NA(GH, n) <> -1 Then
                SFC = n
                If NA(GH, n) = 0 Then
                    NA(GH, n) = MOJI / 2.0
                    SFC = SFC + 1
                    Exit Sub
                Else
                    ' HEAD is compared with the stored value as a number, so an entry of 2.0
                    ' matches a HEAD of 2.
                    If NA(GH, n) = HEAD Then
                        NA(GH, n) = MOJI / 2.0
                        SFC = SFC + 1
                        Exit Sub
                    Else
                        ' An entry that is neither 0 nor HEAD stops the scan with SFC pointing at
                        ' it. The next call starts on that same entry and stops there again unless
                        ' NA has changed.
                        Exit For
                    End If
                End If
            End If
        Next
    End Sub

End Class
End Namespace
