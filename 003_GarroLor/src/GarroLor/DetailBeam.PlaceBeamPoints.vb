' Helpers for the partial class DetailBeam that lay out points along a beam row, group shukin
' records, test a segment against solids, decode integer codes and measure sweep angles.
' PlaceBeamPoints and FillNextSlot edit caller-owned arrays in place through ByRef parameters.
' BuildShukinGroups and AppendShukinSolids read from and write into detail records, the second
' writing straight into the shared JobData.DetailArray. CheckSolidCrossing reads
' JobData.PolygonArray, and GetMinKobahCoords reads FileFormat.KobanHatch. Most arrays here are
' 1-based, with index 0 left unused or used as a header.
Namespace GarroLor
Partial Public Class DetailBeam

    ''' <summary>
    ''' Builds the coordinates of a row of pointCount points in layout row 0, marks up to three
    ''' chosen indices in layout row 3 according to pattern, then ties each mark to a slot of
    ''' positions(rowIndex, ...). It writes the mark's coordinate into that slot and records the
    ''' slot number in layout(flagRow, mark). Both arrays are changed in place, so layout needs rows
    ''' 0 to 3 plus flagRow, and both arrays need columns up to pointCount and slotCount.
    ''' </summary>
    Private Shared Sub PlaceBeamPoints(ByVal rowIndex As Integer, ByVal flagRow As Integer, ByVal pattern As Integer, ByVal pointCount As Integer,
                          ByVal slotCount As Integer, ByRef positions As Double(,), ByRef layout As Double(,))

        ' With flagRow 0 the whole row is copied from positions; otherwise only the two end
        ' coordinates already in layout are kept, and the interior is re-spaced evenly.
        If flagRow = 0 Then
            For idx As Integer = 1 To pointCount
                layout(0, idx) = positions(rowIndex, idx)
            Next
        Else
            ' Example: ends 0 and 900 with pointCount 4 give span 900, so idx 2 gets 300 and idx 3
            ' gets 600.
            Dim span As Double = layout(0, pointCount) - layout(0, 1)

            For idx As Integer = 2 To pointCount - 1
                layout(0, idx) = layout(0, 1) + ((idx - 1) * span / (pointCount - 1))
                ' Each interior entry of flagRow is set to -1 here, before the slot mapping below
                ' overwrites only the marked ones.
                layout(flagRow, idx) = -1
            Next
        End If

        ' These hold 1-based layout indices of the marked points; 0 means no mark, which the later
        ' "> 0" tests rely on.
        Dim first As Integer = 0
        Dim second As Integer = 0
        Dim third As Integer = 0

        Select Case pattern
            Case 3
                ' Compares floating and integer division to test for odd counts: pointCount 5
                ' gives 2.5 against 2, so first is 3; pointCount 4 gives first 2.
                If pointCount / 2 <> pointCount \ 2 Then
                    first = (pointCount \ 2) + 1
                Else
                    first = pointCount \ 2
                End If

                layout(3, first) = 1
            ' Pattern 4 marks two points, from a fixed table for 3, 4, 6 and 9 points and from
            ' thirds of the row otherwise.
            Case 4
                Select Case pointCount
                    Case 3
                        first = 2
                        layout(3, first) = 1
                    Case 4
                        first = 2
                        second = 3
                        layout(3, first) = 1
                        layout(3, second) = 1
                    Case 6
                        first = 3
                        second = 4
                        layout(3, first) = 1
                        layout(3, second) = 1
                    Case 9
                        first = 4
                        second = 6
                        layout(3, first) = 1
                        layout(3, second) = 1
                    Case Else
                        ' Example: pointCount 8 gives stepCount 2 and remainder 1, so first is 3
                        ' and second is 6; pointCount 7 gives remainder 0 and marks 3 and 5.
                        Dim stepCount As Integer = (pointCount - 1) \ 3
                        Dim remainder As Integer = pointCount - 1 - (stepCount * 3)

                        Select Case remainder
                            Case 0
                                first = 1 + stepCount
                                second = 1 + (stepCount * 2)
                            Case 1
                                first = 1 + stepCount
                                second = 1 + (stepCount * 2) + 1
                            Case 2
                                first = 1 + stepCount
                                second = 1 + (stepCount * 2) + 1
                        End Select

                        layout(3, first) = 1
                        layout(3, second) = 1
                End Select
            ' Pattern 5 marks up to three points, from a fixed table for 3, 4, 5 and 7 points and
            ' from halves and quarters of the row otherwise; 3 points get one mark and 4 points
            ' get two.
            Case 5
                Select Case pointCount
                    Case 3
                        first = 2
                        layout(3, first) = 1
                    Case 4
                        first = 2
                        second = 3
                        layout(3, first) = 1
                        layout(3, second) = 1
                    Case 5
                        first = 2
                        second = 3
                        third = 4
                        layout(3, first) = 1
                        layout(3, second) = 1
                        layout(3, third) = 1
                    Case 7
                        first = 2
                        second = 4
                        third = 6
                        layout(3, first) = 1
                        layout(3, second) = 1
                        layout(3, third) = 1
                    Case Else
                        ' Example pointCount 9: first is 5, second is 3, rest is 5 (odd) so third
                        ' is 7, and the swap below leaves marks at 3, 5 and 7.
                        If pointCount / 2 <> pointCount \ 2 Then
                            first = (pointCount \ 2) + 1
                        Else
                            first = pointCount \ 2
                        End If

                        If first / 2 <> first \ 2 Then
                            second = (first \ 2) + 1
                        Else
                            second = (first \ 2) + 1
                        End If

                        ' rest counts the indices from first to the last point inclusive, so third
                        ' lands near the middle of the upper half.
                        Dim rest As Integer = pointCount - first + 1

                        If rest / 2 <> rest \ 2 Then
                            third = first + (rest \ 2)
                        Else
                            third = first + (rest \ 2) - 1
                        End If

                        ' After this swap first is the lower index, so the marks are ordered
                        ' before they are mapped to slots.
                        If first > second Then CoordTool.SwapValue(first, second)

                        layout(3, first) = 1
                        layout(3, second) = 1
                        layout(3, third) = 1
                End Select
        End Select

        '割付に合わせて数量の調整
        If pointCount <> slotCount AndAlso slotCount > 2 Then
            ' The mapping runs only when the slot count differs from the point count and slotCount
            ' exceeds 2, so interior slots 2 to slotCount-1 exist to receive marks.
            If slotCount > pattern Then
                Dim nearest1 As Integer
                ' Starting at 9999, the first interior slot is normally taken as the initial
                ' nearest candidate.
                Dim minDiff As Double = 9999

                For idx As Integer = 2 To slotCount - 1
                    ' A later slot replaces the current best only if it is closer by at least 0.1,
                    ' so near-ties keep the earliest slot.
                    If Not (Math.Abs(minDiff - Math.Abs(layout(0, first) - positions(rowIndex, idx))) < 0.1) Then
                        If minDiff > Math.Abs(layout(0, first) - positions(rowIndex, idx)) Then
                            minDiff = Math.Abs(layout(0, first) - positions(rowIndex, idx))
                            nearest1 = idx
                        End If
                    End If
                Next

                ' The chosen slot is overwritten before the next search, so the searches for
                ' second and third measure against the already-moved values.
                positions(rowIndex, nearest1) = layout(0, first)
                layout(flagRow, first) = nearest1

                ' second and third are searched in turn only when set, using the same nearest-slot
                ' rule.
                If second > 0 Then
                    Dim nearest2 As Integer = 0
                    minDiff = 9999

                    For idx As Integer = 2 To slotCount - 1
                        If Not (Math.Abs(minDiff - Math.Abs(layout(0, second) - positions(rowIndex, idx))) < 0.1) Then
                            If minDiff > Math.Abs(layout(0, second) - positions(rowIndex, idx)) Then
                                minDiff = Math.Abs(layout(0, second) - positions(rowIndex, idx))
                                nearest2 = idx
                            End If
                        End If
                    Next

                    positions(rowIndex, nearest2) = layout(0, second)
                    layout(flagRow, second) = nearest2
                End If

                If third > 0 Then
                    Dim nearest3 As Integer = 0
                    minDiff = 9999

                    For idx As Integer = 2 To slotCount - 1
                        If Not (Math.Abs(minDiff - Math.Abs(layout(0, third) - positions(rowIndex, idx))) < 0.1) Then
                            If minDiff > Math.Abs(layout(0, third) - positions(rowIndex, idx)) Then
                                minDiff = Math.Abs(layout(0, third) - positions(rowIndex, idx))
                                nearest3 = idx
                            End If
                        End If
                    Next

                    positions(rowIndex, nearest3) = layout(0, third)
                    layout(flagRow, third) = nearest3
                End If

            ElseIf slotCount = pattern Then
                ' When there are exactly as many slots as the pattern number, the marks take slots
                ' 2, 3 and 4 in order without any distance search.
                positions(rowIndex, 2) = layout(0, first)
                layout(flagRow, first) = 2

                If second > 0 Then
                    positions(rowIndex, 3) = layout(0, second)
                    layout(flagRow, second) = 3
                End If

                If third > 0 Then
                    positions(rowIndex, 4) = layout(0, third)
                    layout(flagRow, third) = 4
                End If
            ElseIf slotCount < pattern Then
                Select Case pattern
                    Case 4
                        positions(rowIndex, 2) = layout(0, first)
                        layout(flagRow, first) = 2
                    Case 5
                        If slotCount = 3 Then
                            ' With three slots and three marks, the middle mark is kept: for
                            ' pointCount 5 that is layout index 3, placed in slot 2.
                            If second > 0 And third > 0 Then
                                positions(rowIndex, 2) = layout(0, second)
                                layout(flagRow, second) = 2
                            Else
                                positions(rowIndex, 2) = layout(0, first)
                                layout(flagRow, first) = 2
                            End If
                        End If

                        ' With four slots under pattern 5, the lowest and highest marks go to
                        ' slots 2 and 3, and the middle mark is left unmapped.
                        If slotCount = 4 Then
                            positions(rowIndex, 2) = layout(0, first)
                            layout(flagRow, first) = 2
                            If third > 0 Then
                                positions(rowIndex, 3) = layout(0, third)
                                layout(flagRow, third) = 3
                            End If
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Advances nextIndex to the first entry from nextIndex through lastIndex that is not -1 and,
    ''' if that entry holds 0 or centerValue, replaces it with width/2.
    ''' </summary>
    Private Shared Sub FillNextSlot(ByVal rowIndex As Integer, ByVal centerValue As Integer, ByVal lastIndex As Integer, ByVal width As Double, ByRef nextIndex As Integer, ByRef positions As Double(,))

        For idx As Integer = nextIndex To lastIndex
            ' Entries set to -1 are passed over, and if every entry in the range is -1, nextIndex
            ' is left unchanged.
            If positions(rowIndex, idx) <> -1 Then

                nextIndex = idx
                ' Only a replaced entry moves nextIndex one step beyond it; any other value leaves
                ' nextIndex on that entry, so the next call stops there again.
                If positions(rowIndex, idx) = 0 Then
                    '中心のない場合
                    positions(rowIndex, idx) = width / 2
                    nextIndex = nextIndex + 1
                ElseIf positions(rowIndex, idx) = centerValue Then
                    '中心のある場合
                    positions(rowIndex, idx) = width / 2
                    nextIndex = nextIndex + 1
                End If

                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Splits detail.Shukins into runs that share a MainPointNot code and fills groups with one row
    ''' per decoded flag digit. Each row holds one column per shukin in the run, with a UVN matrix
    ''' built along each shukin's segment. Column 0 of each row, and cell (0, 0), carry header data
    ''' instead of a shukin.
    ''' </summary>
    Private Shared Sub BuildShukinGroups(ByRef detail As FileFormat.Detail3DArrayxStructure,
                          ByVal startX As Double,
                          ByVal startY As Double,
                          ByVal startZ As Double,
                          ByVal endX As Double,
                          ByVal endY As Double,
                          ByVal endZ As Double,
                          ByRef groups As GTeityakuStructure(,))

        ' nodes is 1-based; index 0 stays 0 and is skipped by the later loop.
        Dim nodes(0) As Integer
        Dim node As Integer = 0
        Dim kei As Integer
        Dim flg As Integer
        Dim shu As Integer
        ' ary ends up as the longest run of equal codes, which sets the second dimension of
        ' groups.
        Dim ary As Integer = 0 'アレイ0の格納数
        Dim cnt As Integer = 0 'アレイの格納数

        '節点を列挙
        For j1 As Integer = 1 To UBound(detail.Shukins)
            ' A new run starts whenever the code changes, so equal codes must already be adjacent
            ' in Shukins for each node to be listed once with its full count.
            If node <> detail.Shukins(j1).MainPointNot Then
                If node <> 0 Then

                    ReDim Preserve nodes(UBound(nodes) + 1)
                    nodes(UBound(nodes)) = node

                    ' The code is split by decimal digits: 3250 gives kei 5 (tens), flg 2
                    ' (hundreds) and shu 3 (thousands and above).
                    kei = (node Mod 100) \ 10
                    flg = (node Mod 1000) \ 100
                    shu = node \ 1000

                    If ary < cnt Then
                        ary = cnt
                    End If
                End If

                node = detail.Shukins(j1).MainPointNot
                cnt = 1
            ElseIf node = detail.Shukins(j1).MainPointNot Then
                cnt += 1
            End If
        Next

        ' The loop only stores a run when the next one begins, so the final run is stored here.
        If cnt > 0 And node <> 0 Then
            ReDim Preserve nodes(UBound(nodes) + 1)
            nodes(UBound(nodes)) = node

            kei = (node Mod 100) \ 10
            flg = (node Mod 1000) \ 100
            shu = node \ 1000

            If ary < cnt Then
                ary = cnt
            End If
        End If

        ' The first dimension comes from the kei digit of the last node read, and column 0 is
        ' reserved for headers.
        ReDim groups(kei, ary)

        ' Cell (0, 0) records the last node's kei and shu digits together with the beam end
        ' coordinates passed in.
        groups(0, 0).Category = kei
        groups(0, 0).Flag = shu
        groups(0, 0).StartX = startX
        groups(0, 0).StartY = startY
        groups(0, 0).StartZ = startZ
        groups(0, 0).EndX = endX
        groups(0, 0).EndY = endY
        groups(0, 0).EndZ = endZ

        ' points collects three entries per matching shukin: start, end, then a third point that
        ' carries the label and shukin number.
        Dim points(0) As TposStructure
        Dim c As Integer

        '要素を修正
        For j1 As Integer = 1 To UBound(nodes)
            For j2 As Integer = 1 To UBound(detail.Shukins)
                If nodes(j1) = detail.Shukins(j2).MainPointNot Then
                    ' Each match grows the array by three: from UBound 0, c becomes 3 and fills 1
                    ' to 3; the next match fills 4 to 6.
                    c = UBound(points) + 3
                    ReDim Preserve points(c)
                    points(c - 2) = New TposStructure With {.X = detail.Shukins(j2).MainPoints(1).x, .Y = detail.Shukins(j2).MainPoints(1).y, .Z = detail.Shukins(j2).MainPoints(1).z}
                    points(c - 1) = New TposStructure With {.X = detail.Shukins(j2).MainPoints(2).x, .Y = detail.Shukins(j2).MainPoints(2).y, .Z = detail.Shukins(j2).MainPoints(2).z}
                    points(c - 0) = New TposStructure With {.X = detail.Shukins(j2).MainPoints(3).x, .Y = detail.Shukins(j2).MainPoints(3).y, .Z = detail.Shukins(j2).MainPoints(3).z}
                    ' Only the third point of each triple carries Kei and MainPointFlag; the group
                    ' fields read them from there.
                    points(c).Label = detail.Shukins(j2).Kei
                    points(c).ShukinNo = CInt(detail.Shukins(j2).MainPointFlag)
                End If
            Next

            node = nodes(j1)
            ' flg, the hundreds digit of this node, selects the groups row that this node's
            ' shukins are written into.
            kei = (node Mod 100) \ 10
            flg = (node Mod 1000) \ 100
            shu = node \ 1000

            c = 0 'インデックス
            For j4 As Integer = 1 To UBound(points) Step 3
                ' Triples begin at 1, 4, 7 and so on, so j4 maps to columns 1, 2, 3 in the order
                ' the shukins appear.
                c = (j4 \ 3) + 1
                groups(flg, c).ShukinNo = points(j4 + 2).ShukinNo
                groups(flg, c).Category = CInt(points(j4 + 2).Label)
                ' The third point's Y becomes Flag and its X becomes both SectionType and Pos,
                ' with CInt rounding halves to even.
                groups(flg, c).Flag = CInt(points(j4 + 2).Y)
                groups(flg, c).SectionType = CInt(points(j4 + 2).X)
                groups(flg, c).Pos = CInt(points(j4 + 2).X)
                groups(flg, c).StartX = points(j4 + 0).X
                groups(flg, c).StartY = points(j4 + 0).Y
                groups(flg, c).StartZ = points(j4 + 0).Z
                groups(flg, c).EndX = points(j4 + 1).X
                groups(flg, c).EndY = points(j4 + 1).Y
                groups(flg, c).EndZ = points(j4 + 1).Z

                '取付begin
                Dim xx1 As Double = groups(flg, c).EndX - groups(flg, c).StartX
                Dim yy1 As Double = groups(flg, c).EndY - groups(flg, c).StartY
                Dim zz1 As Double = groups(flg, c).EndZ - groups(flg, c).StartZ

                ' A segment shorter than 0.00001 on all three axes gets no matrix, and its Qmat
                ' stays unallocated.
                If Not (Math.Abs(xx1) < 0.00001 And Math.Abs(yy1) < 0.00001 And Math.Abs(zz1) < 0.00001) Then
                    Dim bx1 As Double = 0
                    Dim by1 As Double = 0
                    Dim bz1 As Double = 1000
                    ' t is the vertical vector (0, 0, 1000) crossed with the segment direction,
                    ' and b is then the direction crossed with t; for direction (1, 0, 0) this
                    ' gives t (0, 1000, 0) and b (0, 0, 1000).
                    Dim xt1 As Double = by1 * zz1 - bz1 * yy1
                    Dim yt1 As Double = bz1 * xx1 - bx1 * zz1
                    Dim zt1 As Double = bx1 * yy1 - by1 * xx1
                    bx1 = yy1 * zt1 - zz1 * yt1
                    by1 = zz1 * xt1 - xx1 * zt1
                    bz1 = xx1 * yt1 - yy1 * xt1

                    ' Each group gets its own 5-by-5 Qmat, indexed 0 to 4, filled from t, b and
                    ' the segment start.
                    ReDim groups(flg, c).Qmat(4, 4)
                    CoordTool.CalcUVNMatrix(xt1, yt1, zt1, bx1, by1, bz1, groups(flg, c).StartX, groups(flg, c).StartY, groups(flg, c).StartZ, groups(flg, c).Qmat)
                End If
                '取付end

            Next

            ' Column 0 of the row stores the shukin count, the node's position in nodes and the
            ' node code, all as doubles.
            groups(flg, 0).StartX = c
            groups(flg, 0).StartY = j1
            groups(flg, 0).StartZ = node
            ' points is reset so the next node's triples start again from index 1.
            ReDim points(0)
        Next

    End Sub

    ''' <summary>
    ''' Tests the segment from (x1, y1, z1) to (x2, y2, z2) against one solid of
    ''' JobData.PolygonArray and returns the plane coefficients of a near and a far face through
    ''' ByRef. Only solids with PointNum -1 or 8 are handled; any other PointNum returns False and
    ''' leaves the outputs untouched.
    ''' </summary>
    Private Shared Function CheckSolidCrossing(ByVal x1 As Double,
                               ByVal y1 As Double,
                               ByVal z1 As Double,
                               ByVal x2 As Double,
                               ByVal y2 As Double,
                               ByVal z2 As Double,
                               ByVal polyIndex As Integer,
                               ByVal solidIndex As Integer,
                               ByVal hitData As BeamHitData,
                               ByRef nearA As Double,
                               ByRef nearB As Double,
                               ByRef nearC As Double,
                               ByRef nearD As Double,
                               ByRef farA As Double,
                               ByRef farB As Double,
                               ByRef farC As Double,
                               ByRef farD As Double) As Boolean
        Dim result As Boolean = False

        ' limit is the largest distance from either segment end at which a box-face intersection
        ' is still considered.
        Dim limit As Double = 300
        Dim cnt1 As Integer = 0
        Dim cnt2 As Integer = 0

        Select Case JobData.PolygonArray(polyIndex).Solids(solidIndex).PointNum
            Case -1
                ' a1, read from PointFlag, is both the offset of the two planes from the solid's
                ' first point and the bound on the final distance test.
                Dim a1 As Double = JobData.PolygonArray(polyIndex).Solids(solidIndex).PointFlag
                Dim nx1 As Double = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(1).x
                Dim ny1 As Double = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(1).y
                Dim nz1 As Double = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(1).z
                Dim nx2 As Double = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(2).x
                Dim ny2 As Double = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(2).y
                Dim nz2 As Double = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(2).z

                '面の法線
                Dim lx1 As Double = (ny2 - ny1) * (z2 - z1) - (nz2 - nz1) * (y2 - y1)
                Dim ly1 As Double = (nz2 - nz1) * (x2 - x1) - (nx2 - nx1) * (z2 - z1)
                Dim lz1 As Double = (nx2 - nx1) * (y2 - y1) - (ny2 - ny1) * (x2 - x1)

                ' The normal is the axis n = N2 - N1 crossed with the segment direction, then
                ' crossed back with n; it is perpendicular to n and lies in the plane spanned by n
                ' and the segment, and both faces share it.
                nearA = ly1 * (nz2 - nz1) - lz1 * (ny2 - ny1)
                farA = nearA
                nearB = lz1 * (nx2 - nx1) - lx1 * (nz2 - nz1)
                farB = nearB
                nearC = lx1 * (ny2 - ny1) - ly1 * (nx2 - nx1)
                farC = nearC

                '点の移動に伴う移動量を求める
                Dim dx1a As Double
                Dim dy1a As Double
                Dim dz1a As Double
                Dim dx2a As Double
                Dim dy2a As Double
                Dim dz2a As Double

                ' CalcMove3D is called with +a1 and -a1 from the first point, and each result is
                ' used as a point on its face when computing the plane constants.
                CoordTool.CalcMove3D(nx1, ny1, nz1, 0, 0, 0, nearA, nearB, nearC, a1, dx1a, dy1a, dz1a)
                CoordTool.CalcMove3D(nx1, ny1, nz1, 0, 0, 0, farA, farB, farC, -a1, dx2a, dy2a, dz2a)

                '平面定数
                nearD = -(dx1a * nearA + dy1a * nearB + dz1a * nearC)
                ' The near coefficients are used here, which hold the same values as the far ones
                ' set above.
                farD = -(dx2a * nearA + dy2a * nearB + dz2a * nearC)

                Dim qmat(4, 4) As Double
                Dim bx1 As Double
                Dim by1 As Double
                Dim bz1 As Double
                Dim bx2 As Double
                Dim by2 As Double
                Dim bz2 As Double

                ' The frame is built from the normal, l and the first point, and both offset
                ' points are then expressed in it.
                CoordTool.CalcUVNMatrix(nearA, nearB, nearC, lx1, ly1, lz1, nx1, ny1, nz1, qmat)
                CoordTool.Observation(dx1a, dy1a, dz1a, qmat, bx1, by1, bz1)
                CoordTool.Observation(dx2a, dy2a, dz2a, qmat, bx2, by2, bz2)
                '出力 a1=距離,bx1,by1,bz1= 面上での最小距離点の位置

                If Math.Sqrt(bx1 * bx1 + by1 * by1) <= a1 And
                Math.Sqrt(bx2 * bx2 + by2 * by2) <= a1 Then
                    ' The result is True only when both offset points lie within a1 of the frame
                    ' origin in their first two coordinates.
                    result = True
                End If
            Case 8
                ' These extreme starting values mean that the first accepted face sets both the
                ' nearest and the farthest at once.
                Dim nearDist As Double = Double.MaxValue
                Dim farDist As Double = Double.MinValue
                Dim it1 As Integer
                Dim pnx As Double
                Dim pny As Double
                Dim pnz As Double
                Dim d1 As Double
                Dim d2 As Double

                ' hitData holds six planes, indices 0 to 5, each given as A, B, C, D coefficients.
                For idx As Integer = 0 To 5
                    it1 = CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2,
                                        hitData.PlaneA(idx),
                                        hitData.PlaneB(idx),
                                        hitData.PlaneC(idx),
                                        hitData.PlaneD(idx),
                                        pnx, pny, pnz)

                    ' d1 and d2 are the distances from each segment end to the intersection and
                    ' are checked against limit in the acceptance test.
                    d1 = Math.Sqrt((x1 - pnx) ^ 2 + (y1 - pny) ^ 2 + (z1 - pnz) ^ 2)
                    d2 = Math.Sqrt((x2 - pnx) ^ 2 + (y2 - pny) ^ 2 + (z2 - pnz) ^ 2)

                    If it1 = 0 Or it1 = 1 And
                    (d1 < limit Or d2 < limit) Then
                        ' Faces are ranked by distance from the second end point (x2, y2, z2).
                        Dim dist As Double = Math.Sqrt((x2 - pnx) * (x2 - pnx) + (y2 - pny) * (y2 - pny) + (z2 - pnz) * (z2 - pnz))

                        If nearDist > dist Then
                            nearDist = dist

                            nearA = hitData.PlaneA(idx)
                            nearB = hitData.PlaneB(idx)
                            nearC = hitData.PlaneC(idx)
                            nearD = hitData.PlaneD(idx)

                            cnt1 = idx
                        End If

                        If farDist < dist Then
                            farDist = dist

                            farA = hitData.PlaneA(idx)
                            farB = hitData.PlaneB(idx)
                            farC = hitData.PlaneC(idx)
                            farD = hitData.PlaneD(idx)

                            cnt2 = idx
                        End If
                    End If
                Next

                If nearDist <> Double.MaxValue And farDist <> Double.MinValue Then
                    ' Faces 0 and 5 are treated as a pair, and faces 1 to 4 pair by adding 2 with
                    ' wraparound, so 1 pairs with 3 and 2 with 4. If the far face is not the
                    ' partner of the near face, the far face is replaced by that partner.
                    If cnt1 = 0 Or cnt1 = 5 Then
                        If Math.Abs(cnt2 - cnt1) <> 5 Then
                            ' Example: near face 0 with far face 2 forces the far face to 5.
                            If cnt1 = 0 Then cnt2 = 5
                            If cnt1 = 5 Then cnt2 = 0

                            Dim it2 As Integer = CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2,
                                                                    hitData.PlaneA(cnt2),
                                                                    hitData.PlaneB(cnt2),
                                                                    hitData.PlaneC(cnt2),
                                                                    hitData.PlaneD(cnt2),
                                                                    pnx, pny, pnz)

                            ' If the partner face gives -1, the far face found by the loop is
                            ' kept.
                            If it2 <> -1 Then
                                Dim dist As Double = Math.Sqrt((x2 - pnx) * (x2 - pnx) + (y2 - pny) * (y2 - pny) + (z2 - pnz) * (z2 - pnz))

                                farA = hitData.PlaneA(cnt2)
                                farB = hitData.PlaneB(cnt2)
                                farC = hitData.PlaneC(cnt2)
                                farD = hitData.PlaneD(cnt2)

                                farDist = dist
                            End If
                        End If
                    Else
                        If Math.Abs(cnt2 - cnt1) <> 2 Then
                            ' Example: near face 3 gives 5, which wraps to 1; near face 4 wraps to
                            ' 2.
                            cnt2 = cnt1 + 2

                            If cnt2 > 4 Then cnt2 -= 4

                            Dim it2 As Integer = CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2,
                                                                    hitData.PlaneA(cnt2),
                                                                    hitData.PlaneB(cnt2),
                                                                    hitData.PlaneC(cnt2),
                                                                    hitData.PlaneD(cnt2),
                                                                    pnx, pny, pnz)

                            If it2 <> -1 Then
                                Dim dist As Double = Math.Sqrt((x2 - pnx) * (x2 - pnx) + (y2 - pny) * (y2 - pny) + (z2 - pnz) * (z2 - pnz))

                                farA = hitData.PlaneA(cnt2)
                                farB = hitData.PlaneB(cnt2)
                                farC = hitData.PlaneC(cnt2)
                                farD = hitData.PlaneD(cnt2)

                                farDist = dist
                            End If
                        End If
                    End If
                End If

                ' Both values are always set together in the loop, so this is True exactly when at
                ' least one face was accepted.
                If nearDist <> Double.MaxValue And farDist <> Double.MinValue Then
                    result = True
                End If
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Maps the last digit of code to 1, 2, 8 or 4 and adds the tens digit of its absolute value
    ''' times 100. For example, 12 gives 102, -21 gives 208 and 35 gives 300.
    ''' </summary>
    Private Shared Function GetKeiCode(ByVal code As Integer) As Integer
        Dim result As Integer = 0

        ' VB Mod keeps the sign of the dividend, so negative codes reach the -1 and -2 cases, and
        ' any other last digit adds 0.
        Select Case code Mod 10
            Case 1
                result = 1
            Case 2
                result = 2
            Case -1
                result = 8
            Case -2
                result = 4
        End Select

        Return result + ((Math.Abs(code) Mod 100) \ 10) * 100
    End Function

    ''' <summary>
    ''' Returns the signed sweep from vector (x1, y1) to vector (x2, y2). Each vector's angle is
    ''' taken counterclockwise from +x, and the result lies between -2π and 0.
    ''' </summary>
    Private Shared Sub CalcArcAngle(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef angle As Double) '真北を0として時計回りの角度を返す
        Dim angle1 As Double
        Dim angle2 As Double

        ' The branch divides by the larger component so the atan argument stays within ±1; a zero
        ' vector falls through to π/2.
        If Math.Abs(x1) > Math.Abs(y1) Then
            angle1 = Math.Atan(y1 / x1)
            If x1 < 0 Then angle1 = angle1 + Math.PI
        Else
            If y1 = 0 Then
                angle1 = Math.PI / 2
            Else
                angle1 = Math.PI / 2 - Math.Atan(x1 / y1)
                If y1 < 0 Then angle1 = angle1 + Math.PI
            End If
        End If

        If Math.Abs(x2) > Math.Abs(y2) Then
            angle2 = Math.Atan(y2 / x2)
            If x2 < 0 Then angle2 = angle2 + Math.PI
        Else
            If y2 = 0 Then
                angle2 = Math.PI / 2
            Else
                angle2 = Math.PI / 2 - Math.Atan(x2 / y2)
                If y2 < 0 Then angle2 = angle2 + Math.PI
            End If
        End If

        ' angle2 is lowered by whole turns until it is no greater than angle1, which makes the
        ' difference zero or negative.
        Do Until angle1 >= angle2
            angle2 = angle2 - 2 * Math.PI
        Loop

        ' Example: (1, 0) to (0, 1) gives angle1 0 and angle2 π/2, lowered to -3π/2, so the result
        ' is -3π/2; equal directions give 0.
        angle = angle2 - angle1

        Do Until angle >= -2 * Math.PI
            angle = angle + 2 * Math.PI
        Loop
    End Sub

    ''' <summary>
    ''' Mirror of CalcArcAngle that raises angle2 instead, returning a sweep between 0 and 2π.
    ''' </summary>
    Private Shared Sub CalcArcAngleReverse(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef angle As Double) '真北を0として時計回りの角度を返す
        Dim angle1 As Double
        Dim angle2 As Double

        If Math.Abs(x1) > Math.Abs(y1) Then
            angle1 = Math.Atan(y1 / x1)
            If x1 < 0 Then angle1 = angle1 + Math.PI
        Else
            If y1 = 0 Then
                angle1 = Math.PI / 2
            Else
                angle1 = Math.PI / 2 - Math.Atan(x1 / y1)
                If y1 < 0 Then angle1 = angle1 + Math.PI
            End If
        End If

        If Math.Abs(x2) > Math.Abs(y2) Then
            angle2 = Math.Atan(y2 / x2)
            If x2 < 0 Then angle2 = angle2 + Math.PI
        Else
            If y2 = 0 Then
                angle2 = Math.PI / 2
            Else
                angle2 = Math.PI / 2 - Math.Atan(x2 / y2)
                If y2 < 0 Then angle2 = angle2 + Math.PI
            End If
        End If

        ' Example: (1, 0) to (0, 1) gives π/2 directly, and (0, 1) to (1, 0) gives 3π/2.
        Do Until angle1 <= angle2
            angle2 = angle2 + 2 * Math.PI
        Loop

        angle = angle2 - angle1

        Do Until angle <= 2 * Math.PI
            angle = angle - 2 * Math.PI
        Loop
    End Sub

    ''' <summary>
    ''' Copies kind 11 and kind 12 elements into the TeiSolid1 or TeiSolid2 list of their shukin in
    ''' JobData.DetailArray. It chooses the list by ShukinPos and grows it one entry at a time.
    ''' </summary>
    Private Shared Sub AppendShukinSolids(elements() As DetailElement)
        For j1 As Integer = 1 To UBound(elements) Step 1
            Dim detRec As Integer = elements(j1).Det3DRec
            Dim shukinIdx As Integer = elements(j1).ShukinRec

            ' Elements with a ShukinRec of 0 or less, and kinds other than 11 and 12, add nothing.
            If shukinIdx > 0 Then
                Select Case elements(j1).Kind
                    Case 11
                        If elements(j1).ShukinPos = 1 Then
                            ' The count is raised before ReDim Preserve so the new solid sits at
                            ' index count, keeping index 0 unused.
                            JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N += 1
                            ReDim Preserve JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid1(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N)

                            ' A kind 11 element becomes a two-point solid whose PointFlag holds
                            ' the element's TekFlag.
                            JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid1(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N) = New FileFormat.Detail3DSolidxStructure With {.PointNum = 2, .PointFlag = elements(j1).TekFlag, .PointNot = 0}
                            ' Points is allocated after the structure is replaced, because the
                            ' newly built structure has no Points array of its own.
                            ReDim JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid1(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N).Points(2)

                            For j2 As Integer = 1 To 2
                                JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid1(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N).Points(j2) = New FileFormat.Detail3DPointxStructure With {.x = elements(j1).Points(j2).x, .y = elements(j1).Points(j2).y, .z = elements(j1).Points(j2).z}
                            Next
                        Else
                            ' Any ShukinPos other than 1 goes to the second list.
                            JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N += 1
                            ReDim Preserve JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid2(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N)

                            JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid2(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N) = New FileFormat.Detail3DSolidxStructure With {.PointNum = 2, .PointFlag = elements(j1).TekFlag, .PointNot = 0}
                            ReDim JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid2(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N).Points(2)
                            For j2 As Integer = 1 To 2
                                JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid2(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N).Points(j2) = New FileFormat.Detail3DPointxStructure With {.x = elements(j1).Points(j2).x, .y = elements(j1).Points(j2).y, .z = elements(j1).Points(j2).z}
                            Next
                        End If
                    Case 12
                        If elements(j1).ShukinPos = 1 Then
                            JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N += 1
                            ReDim Preserve JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid1(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N)

                            ' A kind 12 element becomes a PointNum -1 solid of three points, with
                            ' the element's Angle stored in PointFlag.
                            JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid1(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N) = New FileFormat.Detail3DSolidxStructure With {.PointNum = -1, .PointFlag = elements(j1).Angle, .PointNot = 0}
                            ReDim JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid1(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N).Points(3)

                            For j2 As Integer = 1 To 3
                                JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid1(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock1N).Points(j2) = New FileFormat.Detail3DPointxStructure With {.x = elements(j1).Points(j2).x, .y = elements(j1).Points(j2).y, .z = elements(j1).Points(j2).z}
                            Next
                        Else
                            JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N += 1
                            ReDim Preserve JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid2(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N)

                            JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid2(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N) = New FileFormat.Detail3DSolidxStructure With {.PointNum = -1, .PointFlag = elements(j1).Angle, .PointNot = 0}
                            ReDim JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid2(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N).Points(3)

                            For j2 As Integer = 1 To 3
                                JobData.DetailArray(detRec).Shukins(shukinIdx).TeiSolid2(JobData.DetailArray(detRec).Shukins(shukinIdx).TeiBlock2N).Points(j2) = New FileFormat.Detail3DPointxStructure With {.x = elements(j1).Points(j2).x, .y = elements(j1).Points(j2).y, .z = elements(j1).Points(j2).z}
                            Next
                        End If
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns 999 if the text contains "999", otherwise 888 if it contains "888", otherwise 0.
    ''' </summary>
    Private Shared Function GetSpecialCode(ByVal text As String) As Integer '999と888の判定
        Dim code As Integer

        ' "999" is tested first, so text containing both substrings yields 999.
        If InStr(text, "999") > 0 Then
            code = 999
        ElseIf InStr(text, "888") > 0 Then
            code = 888
        Else
            code = 0
        End If

        Return code
    End Function

    ''' <summary>
    ''' Returns True only when the plan-view direction from (x1, y1) to (x2, y2) makes an angle
    ''' under 90 degrees with the plan-view direction of every solid in polygon. The z arguments are
    ''' not used.
    ''' </summary>
    Private Shared Function IsPointInsideSolids(ByVal polygon As FileFormat.Polygon3DArrayxStructure,
                               ByVal x1 As Double,
                               ByVal y1 As Double,
                               ByVal z1 As Double,
                               ByVal x2 As Double,
                               ByVal y2 As Double,
                               ByVal z2 As Double) As Boolean

        Dim result As Boolean = False

        ' Only X and Y count, so a segment that is vertical or very short in plan returns False at
        ' once.
        Dim distance As Double = Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)

        If distance < 0.00001 Then Return result

        Dim sx As Double
        Dim sy As Double
        Dim sz As Double
        Dim ex As Double
        Dim ey As Double
        Dim ez As Double
        Dim ux1 As Double
        Dim uy1 As Double
        Dim uz1 As Double
        Dim ux2 As Double
        Dim uy2 As Double
        Dim uz2 As Double
        Dim cosAngle As Double

        For m1 As Integer = 1 To polygon.SolidNum
            ' A PointNum -1 solid takes its direction from point 1 to point 2, and any other solid
            ' from the midpoint of points 3 and 4 to the midpoint of points 7 and 8.
            If polygon.Solids(m1).PointNum = -1 Then
                sx = polygon.Solids(m1).Points(1).x
                sy = polygon.Solids(m1).Points(1).y
                sz = 0
                ex = polygon.Solids(m1).Points(2).x
                ey = polygon.Solids(m1).Points(2).y
                ez = 0
            Else
                sx = (polygon.Solids(m1).Points(3).x + polygon.Solids(m1).Points(4).x) / 2
                sy = (polygon.Solids(m1).Points(3).y + polygon.Solids(m1).Points(4).y) / 2
                sz = 0

                ex = (polygon.Solids(m1).Points(7).x + polygon.Solids(m1).Points(8).x) / 2
                ey = (polygon.Solids(m1).Points(7).y + polygon.Solids(m1).Points(8).y) / 2
                ez = 0
            End If

            CalcUnitVector(sx, sy, sz, ex, ey, ez, ux1, uy1, uz1)

            ' sz and ez are both 0 at this point, so the segment's direction is also computed in
            ' plan only.
            CalcUnitVector(x1, y1, sz, x2, y2, ez, ux2, uy2, uz2)

            ' A solid whose plan direction has zero length gets a cosine of 0 and therefore makes
            ' the result False.
            If Math.Sqrt(ux1 ^ 2 + uy1 ^ 2) <= 0.00001 Then
                cosAngle = 0
            Else
                cosAngle = (ux1 * ux2 + uy1 * uy2) / (Math.Sqrt(ux1 ^ 2 + uy1 ^ 2) * Math.Sqrt(ux2 ^ 2 + uy2 ^ 2))
            End If

            ' One perpendicular or opposing solid is enough to return False.
            If cosAngle <= 0 Then Return result
        Next

        ' A polygon with SolidNum 0 skips the loop and returns True.
        result = True

        Return result
    End Function

    ''' <summary>
    ''' Returns the direction cosines from the first point to the second.
    ''' </summary>
    Private Shared Sub CalcUnitVector(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double, ByRef ux As Double, ByRef uy As Double, ByRef uz As Double)
        Dim length As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
        '方向余弦
        If length = 0 Then
            ' Coincident points give the zero vector instead of dividing by zero.
            ux = 0
            uy = 0
            uz = 0
            Return
        End If

        ux = (x2 - x1) / length
        uy = (y2 - y1) / length
        uz = (z2 - z1) / length
    End Sub

    ''' <summary>
    ''' Returns the smaller X and smaller Y of the KobanHatch start and end cells. Each coordinate
    ''' is first reduced by one when its paired P value is negative and the coordinate is above 1.
    ''' </summary>
    Private Shared Sub GetMinKobahCoords(ByRef minX As Integer, ByRef minY As Integer)
        Dim stx As Integer
        ' Example: STX 5 with STXP -3 gives 4, while STX 1 stays 1 even when STXP is negative.
        If FileFormat.KobanHatch.STXP < 0 And FileFormat.KobanHatch.STX > 1 Then
            stx = FileFormat.KobanHatch.STX - 1
        Else
            stx = FileFormat.KobanHatch.STX
        End If

        Dim enx As Integer
        If FileFormat.KobanHatch.ENXP < 0 And FileFormat.KobanHatch.ENX > 1 Then
            enx = FileFormat.KobanHatch.ENX - 1
        Else
            enx = FileFormat.KobanHatch.ENX
        End If

        Dim sty As Integer
        If FileFormat.KobanHatch.STYP < 0 And FileFormat.KobanHatch.STY > 1 Then
            sty = FileFormat.KobanHatch.STY - 1
        Else
            sty = FileFormat.KobanHatch.STY
        End If

        Dim eny As Integer
        If FileFormat.KobanHatch.ENYP < 0 And FileFormat.KobanHatch.ENY > 1 Then
            eny = FileFormat.KobanHatch.ENY - 1
        Else
            eny = FileFormat.KobanHatch.ENY
        End If

        ' With stx 4 and enx 3, minX is 3; minY comes from the adjusted Y values in the same way.
        minX = Math.Min(stx, enx)
        minY = Math.Min(sty, eny)
    End Sub

End Class
End Namespace
