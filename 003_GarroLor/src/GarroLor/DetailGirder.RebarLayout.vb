' Lays out the longitudinal reinforcement of one girder and appends it to the shared
' DetailTemplate lists. A first pass runs once for each of the two end sections. It turns four
' hoop corners into local 2D points and fills work tables with main-bar centres, layer lines,
' cross-tie lines and evenly spaced side lines. A second pass pairs entry n of section 0 with
' entry n of section 1, maps each pair to global points with toGlobal, and trims, bends or anchors
' it by the decimal digits of sectionFlag. Shared fields (ArchHeightScale, ArchWidthScale, anchor
' offsets) persist between calls.
Option Strict Off
Option Explicit On

Imports SCLib4

Namespace GarroLor
Partial Public Class DetailGirder

    ''' <summary>
    ''' 梁ディテール処理（主筋中心座標線の展開）
    ''' </summary>
    Private Shared Sub BuildRebarLayout(ByVal levelNo As Integer, ByRef girderPoly As FileFormat.Polygon3DArrayxStructure, ByVal memberType As Integer, ByVal polyKey1 As Integer, ByVal polyKey2 As Integer, ByVal toLocal As Double(,), ByVal toGlobal As Double(,),
                   ByVal hoopPoints As Detail3D.Polygon3DStructure_Dbl(), ByVal isThrough As Boolean, ByVal sectionFlag As Integer, ByVal mainDia As Double, ByVal subDia As Double, ByVal barCounts As Integer(), ByVal slotCounts As Integer(),
                   ByVal hoopBarName As String, ByVal kindCode As Integer, ByVal remarkText As String, ByVal designPitch As Double, ByVal tieRows As Integer, ByVal tieDia As Double, ByRef pointFlag As Integer)
        ' barCounts and slotCounts are read at indices 1 to 12 in pairs of main and secondary
        ' bars: 1-2 top layer 1, 3-4 top layer 2, 9-10 top layer 3, 5-6 bottom layer 1, 7-8 bottom
        ' layer 2, 11-12 bottom layer 3. Index 0 is not read. A pair's bar sum is the bar count of
        ' that row, and its slot sum is the number of grid positions those bars are spread over.
        Dim ep As Integer
        Dim depth As Double
        Dim baseX, barY As Double
        Dim rowNo, mainNum, mainSlots, subNum, subSlots As Integer
        Dim crossX, crossY, crossZ As Double
        Dim lastNo As Integer
        Dim startLocalZ, endLocalZ, tmpX, tmpY As Double
        Dim coefA, coefB, coefC, coefD, coefE, coefF, coefG, coefH As Double
        Dim vecAX, vecAY, vecAZ, vecBX, vecBY, vecBZ As Double
        Dim topLineY, bottomLineY As Double
        Dim firstX, firstY, firstZ, secondX, secondY, secondZ As Double
        Dim bentX, bentY, bentZ, hitX, hitY, hitZ As Double
        Dim st1X, st1Y, st1Z, ed1X, ed1Y, ed1Z As Double
        Dim st2X, st2Y, st2Z, ed2X, ed2Y, ed2Z As Double
        Dim resSX, resSY, resSZ, resEX, resEY, resEZ As Double
        Dim movedX, movedY, movedZ As Double

        ' The girder line's start and end points supply three things: the axis direction for the
        ' bent-bar vectors, the local z range for the layer-2 cut-off, and the search direction
        ' for the end-plane hits.
        Dim startX As Double = girderPoly.SinSx
        Dim startY As Double = girderPoly.SinSy
        Dim startZ As Double = girderPoly.SinSz
        Dim endX As Double = girderPoly.SinEx
        Dim endY As Double = girderPoly.SinEy
        Dim endZ As Double = girderPoly.SinEz
        Dim barText As String = hoopBarName
        Dim barDiaText As String = ""
        ' The numeric part is left in barDiaText and is read twice: here to set the hoop size that
        ' insets every row from the section corners, and near the end to size the offset of the
        ' single side line.
        Call Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(barText), barDiaText)
        ' hoopSize is removed on every side. The inner width is the corner width minus twice this
        ' value, and the inner top line is this far below corner 0.
        Dim hoopSize As Double = Detail3D.ToLargerBarSize(Val(barDiaText))
        Dim hoopKind As Integer = kindCode
        ' sectionFlag carries three control digits. Example 1213: tens = 13 \ 10 = 1, hundreds =
        ' 213 \ 100 = 2, thousands = 1213 \ 1000 = 1. Digits beyond the thousands place stay in
        ' flagThousands, so 12000 gives 12, which matches none of the Case branches below.
        Dim flagTens As Integer = (sectionFlag Mod 100) \ 10
        Dim flagHundreds As Integer = (sectionFlag Mod 1000) \ 100
        Dim flagThousands As Integer = sectionFlag \ 1000
        ' Output tables indexed (section, field, entry). Entry 0 is a dummy column, except that
        ' mainBars(section, 0, 0) holds that section's local depth, which every later Observation
        ' call uses as the z coordinate.
        Dim mainBars(0, 0, 0) As Double
        Dim subTies(0, 0, 0) As Double
        Dim throughTies(0, 0, 0) As Double
        Dim hoopLines(0, 0, 0) As Double
        ' Per-section work tables indexed (field, entry), grown one column at a time with ReDim
        ' Preserve. Only the last dimension may change under Preserve, which is why fields come
        ' first. Column 0 stays empty, so entries run from 1.
        Dim mainWork(,) As Double
        Dim subWork(,) As Double
        Dim throughWork(,) As Double
        Dim hoopWork(,) As Double
        Dim corners(,) As Double
        Dim top1Count, bottom1Count, anchorSide, maxCount, minCount As Integer
        Dim nodeMax, top2Count, bottom2Count, top3Count, bottom3Count As Integer
        Dim rowPos(,) As Double
        Dim markers(,) As Double
        Dim mainSize, subSize, spanX, topY, spanY As Double
        Dim posCount, slotCount As Integer
        Dim span As Double
        Dim used() As Integer
        Dim placed, extra, barIndex, markNo, halfMain, halfSub As Integer
        Dim onCount, onNo, dirSign As Integer
        Dim lineX1, lineY1, reach1, lineX2, lineY2, reach2, reach As Double
        Dim tieSize, anchorLen As Double
        Dim side As Integer
        Dim sizes() As Double
        Dim sideZ0, sideZ1, dirX, dirY, dirZ, nrmX, nrmY, nrmZ, ptX, ptY, ptZ, planeD As Double
        Dim polyNo1, polyNo2 As Integer
        Dim hit As Boolean
        Dim bracket1, bracket2 As GirderBracket
        Dim aStartX, aStartY, aStartZ, aEndX, aEndY, aEndZ As Double
        Dim bStartX, bStartY, bStartZ, bEndX, bEndY, bEndZ As Double
        Dim midStartX, midStartY, midStartZ, midEndX, midEndY, midEndZ As Double
        Dim shiftLen As Double
        Dim locSX, locSY, locSZ, locEX, locEY, locEZ As Double
        Dim hoopStartX, hoopEndX As Double
        Dim foundA, foundB As Integer
        Dim stpNo, pointCount, count1, count2 As Integer
        Dim sizeIdx As Integer

        ' Side 0 reads hoopPoints 0 to 3 and side 1 reads 4 to 7. The work tables are reset on
        ' each pass, so only the class-level scale fields carry values from one section to the
        ' next.
        For side = 0 To 1
            ReDim mainWork(3, 0)
            ReDim subWork(4, 0)
            ReDim throughWork(4, 0)
            ReDim hoopWork(4, 0)
            ' corners(n, 0) is x and corners(n, 1) is y. By the way the code uses them, corners 0
            ' and 1 lie on the top edge with x growing from 0 to 1, and corners 3 and 2 lie on the
            ' bottom edge.
            ReDim corners(3, 1)
            For cornerNo As Integer = 0 To 3
                Dim pointNo As Integer = side * 4 + cornerNo
                ' depth is overwritten for each corner, so the value kept is corner 3's local z.
                ' The code treats the whole section as sitting at that single local z.
                Call CoordTool.Observation(hoopPoints(pointNo).X, hoopPoints(pointNo).Y, hoopPoints(pointNo).Z, toLocal, corners(cornerNo, 0), corners(cornerNo, 1), depth)
            Next
            ' Picks the face whose layer 1 seeds the markers. Example: top 3 + 1 = 4 bars, bottom
            ' 2 + 1 = 3 bars, so anchorSide = 2, maxCount = 4 and minCount = 3. Equal counts give
            ' 0, which the marker test treats as the bottom face.
            top1Count = barCounts(1) + barCounts(2)
            bottom1Count = barCounts(5) + barCounts(6)
            If top1Count > bottom1Count Then
                anchorSide = 2
                maxCount = top1Count
                minCount = bottom1Count
            ElseIf top1Count < bottom1Count Then
                anchorSide = 1
                maxCount = bottom1Count
                minCount = top1Count
            Else
                anchorSide = 0
                maxCount = top1Count
                minCount = top1Count
            End If
            ' Through girders, and hoop kinds up to 2, get anchorSide 0. The marker step itself
            ' also requires hoopKind > 2.
            If isThrough Or hoopKind <= 2 Then
                anchorSide = 0
            End If
            ' nodeMax is the largest bar count in any of the six rows and sets the column count of
            ' rowPos and markers. Example: row counts 4, 3, 5, 2, 0, 0 give nodeMax = 5.
            nodeMax = maxCount
            top2Count = barCounts(3) + barCounts(4)
            If nodeMax < top2Count Then
                nodeMax = top2Count
            End If
            bottom2Count = barCounts(7) + barCounts(8)
            If nodeMax < bottom2Count Then
                nodeMax = bottom2Count
            End If
            top3Count = barCounts(9) + barCounts(10)
            If nodeMax < top3Count Then
                nodeMax = top3Count
            End If
            bottom3Count = barCounts(11) + barCounts(12)
            If nodeMax < bottom3Count Then
                nodeMax = bottom3Count
            End If
            ' rowPos holds x positions per row. Row 1 is top layer 1 and row 2 is bottom layer 1;
            ' rows 0 and 3 are shared by layers 2 and 3 of both faces. markers is filled through
            ' DistributeSegmentNodes and MarkNodeMidpoint and read later for the cross ties. In
            ' markers, field 0 is an x, fields 1 and 2 are signed values, and field 3 equals 1
            ' where a tie is drawn.
            ReDim rowPos(3, nodeMax)
            ReDim markers(3, nodeMax)
            mainSize = mainDia
            subSize = subDia
            For face As Integer = 1 To 2 '上、下
                For layer As Integer = 1 To 3
                    If face = 1 Then
                        ' Bottom-face rows start from corner 3's x. The span values below are
                        ' taken from the top corners for both faces.
                        baseX = corners(0, 0) + hoopSize
                    ElseIf face = 2 Then
                        baseX = corners(3, 0) + hoopSize
                    End If
                    ' The same for every face and layer: inner width, inner top line and inner
                    ' height, each after removing hoopSize from both sides.
                    spanX = corners(1, 0) - corners(0, 0) - hoopSize * 2
                    topY = corners(0, 1) - hoopSize
                    spanY = corners(0, 1) - corners(3, 1) - hoopSize * 2
                    ' Layer 1 keeps its own row (1 top, 2 bottom) because the marker code needs
                    ' those positions. Layers 2 and 3 reuse rows 0 and 3 for both faces, so those
                    ' rows are zeroed through maxCount before reuse.
                    If layer = 1 Then
                        rowNo = face
                    ElseIf layer = 2 Then
                        rowNo = 0
                        For clearNo As Integer = 1 To maxCount
                            rowPos(rowNo, clearNo) = 0
                        Next
                    ElseIf layer = 3 Then
                        rowNo = 3
                        For clearNo As Integer = 1 To maxCount
                            rowPos(rowNo, clearNo) = 0
                        Next
                    End If
                    If face = 1 Then
                        If layer = 1 Then
                            ' Layer-1 centres sit half a larger bar below the inner top line.
                            ' topLineY keeps this height for the cross ties.
                            barY = topY - Detail3D.ToLargerBarSize(mainSize) / 2
                            mainNum = barCounts(1)
                            mainSlots = slotCounts(1)
                            subNum = barCounts(2)
                            subSlots = slotCounts(2)
                            topLineY = barY
                        ElseIf layer = 2 Then
                            If Not Detail3D.IsAborted Then
                                ' With L = ToLargerBarSize(mainSize) and d = mainSize, layer 2
                                ' lies 1.5L + 1.5d below topY, one L + 1.5d below layer 1. Example
                                ' L = 30, d = 25: layer 1 is at topY - 15 and layer 2 at topY -
                                ' 82.5. When Detail3D.IsAborted is set, MapDimension of the
                                ' integer size takes the place of 1.5d.
                                barY = topY - 1.5 * Detail3D.ToLargerBarSize(mainSize) - 1.5 * mainSize
                            Else
                                barY = topY - (Detail3D.ToLargerBarSize(mainSize) + Detail3D.ToLargerBarSize(mainSize) / 2 + MapDimension(CInt(mainSize)))
                            End If
                            mainNum = barCounts(3)
                            mainSlots = slotCounts(3)
                            subNum = barCounts(4)
                            subSlots = slotCounts(4)
                        ElseIf layer = 3 Then
                            If Not Detail3D.IsAborted Then
                                ' Layer 3 lies 2.5L + 3d below topY, again L + 1.5d below layer 2.
                                ' With L = 30 and d = 25 it sits at topY - 150.
                                barY = topY - 2.5 * Detail3D.ToLargerBarSize(mainSize) - 3 * mainSize
                            Else
                                barY = topY - (Detail3D.ToLargerBarSize(mainSize) + MapDimension(CInt(mainSize)) + Detail3D.ToLargerBarSize(mainSize) + Detail3D.ToLargerBarSize(mainSize) / 2)
                            End If
                            mainNum = barCounts(9)
                            mainSlots = slotCounts(9)
                            subNum = barCounts(10)
                            subSlots = slotCounts(10)
                        End If
                    ElseIf face = 2 Then
                        If layer = 1 Then
                            ' Bottom rows mirror the top ones, measured upward from the inner
                            ' bottom line topY - spanY. bottomLineY keeps the layer-1 height for
                            ' the cross ties.
                            barY = topY - spanY + Detail3D.ToLargerBarSize(mainSize) / 2
                            mainNum = barCounts(5)
                            mainSlots = slotCounts(5)
                            subNum = barCounts(6)
                            subSlots = slotCounts(6)
                            bottomLineY = barY
                        ElseIf layer = 2 Then
                            If Not Detail3D.IsAborted Then
                                barY = topY - spanY + 1.5 * Detail3D.ToLargerBarSize(mainSize) + 1.5 * mainSize
                            Else
                                barY = topY - spanY + (Detail3D.ToLargerBarSize(mainSize) + Detail3D.ToLargerBarSize(mainSize) / 2 + MapDimension(CInt(mainSize)))
                            End If
                            mainNum = barCounts(7)
                            mainSlots = slotCounts(7)
                            subNum = barCounts(8)
                            subSlots = slotCounts(8)
                        ElseIf layer = 3 Then
                            If Not Detail3D.IsAborted Then
                                barY = topY - spanY + 2.5 * Detail3D.ToLargerBarSize(mainSize) + 3 * mainSize
                            Else
                                barY = topY - spanY + (Detail3D.ToLargerBarSize(mainSize) + MapDimension(CInt(mainSize)) + Detail3D.ToLargerBarSize(mainSize) + Detail3D.ToLargerBarSize(mainSize) / 2)
                            End If
                            mainNum = barCounts(11)
                            mainSlots = slotCounts(11)
                            subNum = barCounts(12)
                            subSlots = slotCounts(12)
                        End If
                    End If
                    ' posCount bars are spread over slotCount grid positions. The first and last
                    ' bars sit half a larger bar inside the inner width. Slot k lies at (k - 1) /
                    ' (slotCount - 1) of the distance between them.
                    posCount = mainNum + subNum
                    slotCount = mainSlots + subSlots
                    ' A row with no bars adds nothing to mainWork and skips the marker step.
                    If posCount > 0 Then
                        rowPos(rowNo, 1) = baseX + Detail3D.ToLargerBarSize(mainSize) / 2
                        If posCount > 1 Then
                            rowPos(rowNo, posCount) = baseX + spanX - Detail3D.ToLargerBarSize(mainSize) / 2
                            span = rowPos(rowNo, posCount) - rowPos(rowNo, 1) '全体の距離
                            ' used marks taken slots (1-based), with both end slots taken up
                            ' front. placed counts bars positioned from the left. The last bar
                            ' already sits at rowPos(posCount), so placing stops at posCount - 1.
                            ReDim used(slotCount)
                            used(1) = 1
                            used(slotCount) = 1
                            placed = 1
                            For slotNo As Integer = 2 To slotCount - 1
                                ' When bars equal slots, every slot gets a bar. Otherwise every
                                ' step-th slot is taken, where step is (slotCount - 2) / (posCount
                                ' - 2) rounded up. Example posCount 4, slotCount 6: step 2 takes
                                ' slots 2 and 4, putting bars at 0, 0.2, 0.6 and 1.0 of the span.
                                ' With slotCount 7, step = 5 \ 2 + 1 = 3 takes slots 3 and 6.
                                If slotCount - posCount = 0 Then
                                    rowPos(rowNo, slotNo) = rowPos(rowNo, 1) + span * (slotNo - 1) / (slotCount - 1)
                                    used(slotNo) = 1
                                ElseIf posCount > 2 Then
                                    If (slotCount - 2) \ (posCount - 2) = (slotCount - 2) / (posCount - 2) Then
                                        extra = 0
                                    Else
                                        extra = 1
                                    End If
                                    If slotNo Mod ((slotCount - 2) \ (posCount - 2) + extra) = 0 Then
                                        placed = placed + 1
                                        rowPos(rowNo, placed) = rowPos(rowNo, 1) + span * (slotNo - 1) / (slotCount - 1)
                                        used(slotNo) = 1
                                    End If
                                End If
                            Next
                            ' Bars still unplaced go into the leftmost free slots, one per pass.
                            ' Example posCount 6, slotCount 8: step = 6 \ 4 + 1 = 2 takes slots 2,
                            ' 4 and 6, so placed = 4. One more bar is needed, and it goes to slot
                            ' 3 at 2/7 of the span, stored after the slot-6 bar.
                            If slotCount - posCount <> 0 Then
                                Do While placed + 1 < posCount
                                    For freeNo As Integer = 1 To slotCount
                                        If used(freeNo) = 0 Then
                                            placed = placed + 1
                                            rowPos(rowNo, placed) = rowPos(rowNo, 1) + span * (freeNo - 1) / (slotCount - 1)
                                            used(freeNo) = 1
                                            Exit For
                                        End If
                                    Next
                                Loop
                            End If
                            ' For through girders with three or four slots, the inner bars are
                            ' pulled to 2.5L from the outer bars instead of the even split. The
                            ' nodeMax tests keep those indices inside rowPos.
                            If (slotCount = 3 Or slotCount = 4) And isThrough Then
                                If nodeMax >= 3 Then
                                    rowPos(rowNo, 2) = rowPos(rowNo, 1) + 2.5 * Detail3D.ToLargerBarSize(mainSize)
                                End If
                                If slotCount = 4 AndAlso nodeMax >= 4 Then
                                    rowPos(rowNo, 3) = rowPos(rowNo, 4) - 2.5 * Detail3D.ToLargerBarSize(mainSize)
                                End If
                            End If
                        End If
                        ' Only layer 1 of the anchor face seeds markers, and only when hoopKind >
                        ' 2 and the wider face has more than two bars. And binds tighter than Or,
                        ' so anchorSide 0 selects face 2. The two row ends go into markers(0, 1)
                        ' and markers(0, maxCount) before DistributeSegmentNodes receives rowPos
                        ' and markers.
                        If layer = 1 And hoopKind > 2 And maxCount > 2 And (face = anchorSide Or face = 2 And anchorSide = 0) Then
                            markers(0, 1) = baseX + Detail3D.ToLargerBarSize(mainSize) / 2
                            markers(0, maxCount) = baseX + spanX - Detail3D.ToLargerBarSize(mainSize) / 2
                            Call DistributeSegmentNodes(face, anchorSide, hoopKind, maxCount, minCount, rowPos, markers)
                        End If
                        ' Bars are appended left to right in a symmetric order: half the main
                        ' bars, half the secondary bars, the odd secondary bar, the odd main bar,
                        ' the other secondary half, then the other main half. Example mainNum 3,
                        ' subNum 2 gives main, sub, main, sub, main at positions 1 to 5. The For
                        ' bounds are fixed on entry, so each loop runs exactly its half count
                        ' while barIndex advances.
                        barIndex = 1
                        markNo = 1
                        halfMain = mainNum \ 2
                        For barLoop As Integer = barIndex To barIndex + halfMain - 1
                            lastNo = UBound(mainWork, 2) + 1
                            ReDim Preserve mainWork(3, lastNo)
                            ' mainWork fields are 0 x, 1 y, 2 signed radius and 3 signed code. The
                            ' code's sign gives the face (+ top, - bottom), and its units digit
                            ' gives the layer.
                            mainWork(0, lastNo) = rowPos(rowNo, barIndex)
                            mainWork(1, lastNo) = barY
                            mainWork(2, lastNo) = mainSize / 2
                            If face = 1 Then
                                If layer = 1 Then
                                    mainWork(3, lastNo) = 1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = 2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = 3
                                End If
                            ElseIf face = 2 Then
                                If layer = 1 Then
                                    mainWork(3, lastNo) = -1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = -2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = -3
                                End If
                            End If
                            ' The first and last bar of a row carry a negative radius. Output adds
                            ' 100 to the code magnitude for these bars.
                            If barIndex = 1 Or barIndex = posCount Then mainWork(2, lastNo) = -mainWork(2, lastNo)
                            If barIndex = 1 Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 10)
                            ElseIf barIndex = posCount Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 20)
                            End If
                            ' The code gains 10 for the first bar, 20 for the last, and 1000 for
                            ' each bar in the row. Example, bottom layer 2, last of 5 bars: -2
                            ' becomes -22, then -5022. Output reads the layer back with Mod 10.
                            mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 1000 * posCount)
                            ' Layer-1 bars pass their index, the wider face's count and their
                            ' larger bar size to MarkNodeMidpoint, together with markNo and
                            ' markers.
                            If layer = 1 Then Call MarkNodeMidpoint(rowNo, barIndex, maxCount, Detail3D.ToLargerBarSize(mainSize), markNo, markers)
                            barIndex = barIndex + 1
                        Next
                        halfSub = subNum \ 2
                        For barLoop As Integer = barIndex To barIndex + halfSub - 1
                            lastNo = UBound(mainWork, 2) + 1
                            ReDim Preserve mainWork(3, lastNo)
                            mainWork(0, lastNo) = rowPos(rowNo, barIndex)
                            mainWork(1, lastNo) = barY
                            mainWork(2, lastNo) = subSize / 2
                            ' A secondary bar at a row end moves outward by (L - Ls)/2, where Ls =
                            ' ToLargerBarSize(subSize), so its outer edge lines up with a main
                            ' bar's. Example L 30, Ls 22: the left-end x drops by 4, and its left
                            ' edge stays at rowPos - 15.
                            If barIndex = 1 Then
                                mainWork(0, lastNo) = rowPos(rowNo, barIndex) - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(subSize) / 2
                            ElseIf barIndex = posCount Then
                                mainWork(0, lastNo) = rowPos(rowNo, barIndex) + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(subSize) / 2
                            End If
                            If face = 1 Then
                                ' Secondary bars also move toward the outer face by (L - Ls)/2 so
                                ' their outer surface matches the main bars': upward on the top
                                ' face, downward on the bottom face.
                                mainWork(1, lastNo) = barY + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(subSize) / 2
                                If layer = 1 Then
                                    mainWork(3, lastNo) = 1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = 2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = 3
                                End If
                            ElseIf face = 2 Then
                                mainWork(1, lastNo) = barY - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(subSize) / 2
                                If layer = 1 Then
                                    mainWork(3, lastNo) = -1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = -2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = -3
                                End If
                            End If
                            If barIndex = 1 Or barIndex = posCount Then mainWork(2, lastNo) = -mainWork(2, lastNo)
                            If barIndex = 1 Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 10)
                            ElseIf barIndex = posCount Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 20)
                            End If
                            mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 1000 * posCount)
                            If layer = 1 Then Call MarkNodeMidpoint(face, barIndex, maxCount, Detail3D.ToLargerBarSize(subSize), markNo, markers)
                            barIndex = barIndex + 1
                        Next
                        ' Odd test: 3 / 2 = 1.5 differs from 3 \ 2 = 1. An odd secondary count
                        ' therefore places one extra bar here, between the two main-bar halves.
                        If subNum / 2 <> subNum \ 2 Then
                            lastNo = UBound(mainWork, 2) + 1
                            ReDim Preserve mainWork(3, lastNo)
                            mainWork(0, lastNo) = rowPos(rowNo, barIndex)
                            mainWork(1, lastNo) = barY
                            mainWork(2, lastNo) = subSize / 2
                            If barIndex = 1 Then
                                mainWork(0, lastNo) = rowPos(rowNo, barIndex) - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(subSize) / 2
                            ElseIf barIndex = posCount Then
                                mainWork(0, lastNo) = rowPos(rowNo, barIndex) + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(subSize) / 2
                            End If
                            If face = 1 Then
                                mainWork(1, lastNo) = barY + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(subSize) / 2
                                If layer = 1 Then
                                    mainWork(3, lastNo) = 1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = 2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = 3
                                End If
                            ElseIf face = 2 Then
                                mainWork(1, lastNo) = barY - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(subSize) / 2
                                If layer = 1 Then
                                    mainWork(3, lastNo) = -1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = -2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = -3
                                End If
                            End If
                            If barIndex = 1 Or barIndex = posCount Then mainWork(2, lastNo) = -mainWork(2, lastNo)
                            If barIndex = 1 Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 10)
                            ElseIf barIndex = posCount Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 20)
                            End If
                            mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 1000 * posCount)
                            If layer = 1 Then Call MarkNodeMidpoint(face, barIndex, maxCount, Detail3D.ToLargerBarSize(subSize), markNo, markers)
                            barIndex = barIndex + 1
                        End If
                        ' An odd main count places its extra bar next, so it sits between the
                        ' secondary halves.
                        If mainNum / 2 <> mainNum \ 2 Then
                            lastNo = UBound(mainWork, 2) + 1
                            ReDim Preserve mainWork(3, lastNo)
                            mainWork(0, lastNo) = rowPos(rowNo, barIndex)
                            mainWork(1, lastNo) = barY
                            mainWork(2, lastNo) = mainSize / 2
                            If face = 1 Then
                                If layer = 1 Then
                                    mainWork(3, lastNo) = 1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = 2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = 3
                                End If
                            ElseIf face = 2 Then
                                If layer = 1 Then
                                    mainWork(3, lastNo) = -1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = -2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = -3
                                End If
                            End If
                            If barIndex = 1 Or barIndex = posCount Then mainWork(2, lastNo) = -mainWork(2, lastNo)
                            If barIndex = 1 Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 10)
                            ElseIf barIndex = posCount Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 20)
                            End If
                            mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 1000 * posCount)
                            If layer = 1 Then Call MarkNodeMidpoint(face, barIndex, maxCount, Detail3D.ToLargerBarSize(mainSize), markNo, markers)
                            barIndex = barIndex + 1
                        End If
                        halfSub = subNum \ 2
                        For barLoop As Integer = barIndex To barIndex + halfSub - 1
                            lastNo = UBound(mainWork, 2) + 1
                            ReDim Preserve mainWork(3, lastNo)
                            mainWork(0, lastNo) = rowPos(rowNo, barIndex)
                            mainWork(1, lastNo) = barY
                            mainWork(2, lastNo) = subSize / 2
                            If barIndex = 1 Then
                                mainWork(0, lastNo) = rowPos(rowNo, barIndex) - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(subSize) / 2
                            ElseIf barIndex = posCount Then
                                mainWork(0, lastNo) = rowPos(rowNo, barIndex) + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(subSize) / 2
                            End If
                            If face = 1 Then
                                mainWork(1, lastNo) = barY + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(subSize) / 2
                                If layer = 1 Then
                                    mainWork(3, lastNo) = 1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = 2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = 3
                                End If
                            ElseIf face = 2 Then
                                mainWork(1, lastNo) = barY - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(subSize) / 2
                                If layer = 1 Then
                                    mainWork(3, lastNo) = -1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = -2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = -3
                                End If
                            End If
                            If barIndex = 1 Or barIndex = posCount Then mainWork(2, lastNo) = -mainWork(2, lastNo)
                            If barIndex = 1 Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 10)
                            ElseIf barIndex = posCount Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 20)
                            End If
                            mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 1000 * posCount)
                            If layer = 1 Then Call MarkNodeMidpoint(face, barIndex, maxCount, Detail3D.ToLargerBarSize(subSize), markNo, markers)
                            barIndex = barIndex + 1
                        Next
                        halfMain = mainNum \ 2
                        For barLoop As Integer = barIndex To barIndex + halfMain - 1
                            lastNo = UBound(mainWork, 2) + 1
                            ReDim Preserve mainWork(3, lastNo)
                            mainWork(0, lastNo) = rowPos(rowNo, barIndex)
                            mainWork(1, lastNo) = barY
                            mainWork(2, lastNo) = mainSize / 2
                            If face = 1 Then
                                If layer = 1 Then
                                    mainWork(3, lastNo) = 1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = 2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = 3
                                End If
                            ElseIf face = 2 Then
                                If layer = 1 Then
                                    mainWork(3, lastNo) = -1
                                ElseIf layer = 2 Then
                                    mainWork(3, lastNo) = -2
                                ElseIf layer = 3 Then
                                    mainWork(3, lastNo) = -3
                                End If
                            End If
                            If barIndex = 1 Or barIndex = posCount Then mainWork(2, lastNo) = -mainWork(2, lastNo)
                            If barIndex = 1 Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 10)
                            ElseIf barIndex = posCount Then
                                mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 20)
                            End If
                            mainWork(3, lastNo) = Math.Sign(mainWork(3, lastNo)) * (Math.Abs(mainWork(3, lastNo)) + 1000 * posCount)
                            If layer = 1 Then Call MarkNodeMidpoint(face, barIndex, maxCount, Detail3D.ToLargerBarSize(mainSize), markNo, markers)
                            barIndex = barIndex + 1
                        Next
                    End If
                    ' Layers 2 and 3 with more than two bars each get one straight line at the
                    ' layer's height, from the first to the last bar position, with radius L/2. It
                    ' is stored per face, so a section can hold up to four such lines.
                    If layer = 2 And posCount > 2 Then
                        lastNo = UBound(subWork, 2) + 1
                        ReDim Preserve subWork(4, lastNo)
                        subWork(0, lastNo) = baseX + Detail3D.ToLargerBarSize(mainSize) / 2
                        subWork(1, lastNo) = barY
                        subWork(2, lastNo) = baseX + spanX - Detail3D.ToLargerBarSize(mainSize) / 2
                        subWork(3, lastNo) = barY
                        subWork(4, lastNo) = Detail3D.ToLargerBarSize(mainSize) / 2
                    End If
                    If layer = 3 And posCount > 2 Then
                        lastNo = UBound(subWork, 2) + 1
                        ReDim Preserve subWork(4, lastNo)
                        subWork(0, lastNo) = baseX + Detail3D.ToLargerBarSize(mainSize) / 2
                        subWork(1, lastNo) = barY
                        subWork(2, lastNo) = baseX + spanX - Detail3D.ToLargerBarSize(mainSize) / 2
                        subWork(3, lastNo) = barY
                        subWork(4, lastNo) = Detail3D.ToLargerBarSize(mainSize) / 2
                    End If
                    ' With hoopKind 1 and no row holding more than one bar, the bar just appended
                    ' is moved to the midpoint of its face's two corners instead of the row's left
                    ' position.
                    If posCount = 1 And hoopKind = 1 And (top1Count <= 1 And top2Count <= 1 And top3Count <= 1) And (bottom1Count <= 1 And bottom2Count <= 1 And bottom3Count <= 1) Then
                        If face = 1 Then
                            mainWork(0, lastNo) = (corners(0, 0) + corners(1, 0)) / 2
                        Else
                            mainWork(0, lastNo) = (corners(3, 0) + corners(2, 0)) / 2
                        End If
                    End If
                Next layer
            Next face
            ' Cross ties are built only for non-through girders with hoopKind > 2, more than two
            ' bars on the wider face and at least one on the narrower face. Each inner node 2 to
            ' maxCount - 1 whose markers flag is 1 yields one line between the two layer-1
            ' heights.
            If Not isThrough And hoopKind > 2 And maxCount > 2 And minCount > 0 Then
                onCount = 0
                onNo = 0
                For nodeNo As Integer = 2 To maxCount - 1
                    If markers(3, nodeNo) = 1 Then onCount = onCount + 1
                Next
                ' The left share of flagged nodes gets dirSign -1 and the rest get +1, with an odd
                ' middle node joining the left group. Example, 3 flagged: onCount - 1 = 2, so the
                ' first two get -1 and the third gets +1. With 4 flagged the split is 2 and 2.
                For nodeNo As Integer = 2 To maxCount - 1
                    If markers(3, nodeNo) = 1 Then
                        onNo = onNo + 1
                        If onNo > onCount - onCount \ 2 Then
                            dirSign = 1
                        Else
                            dirSign = -1
                        End If
                        ' A negative markers(1) raises the top end by L/2 and takes the reach from
                        ' markers(2). Otherwise the end stays on the layer-1 line and uses
                        ' markers(1). The bottom end mirrors this with markers(2), moving down by
                        ' L/2.
                        If markers(1, nodeNo) < 0 Then
                            lineX1 = markers(0, nodeNo)
                            lineY1 = topLineY + Detail3D.ToLargerBarSize(mainSize) / 2
                            reach1 = dirSign * markers(2, nodeNo)
                        Else
                            lineX1 = markers(0, nodeNo)
                            lineY1 = topLineY
                            reach1 = dirSign * markers(1, nodeNo)
                        End If
                        If markers(2, nodeNo) < 0 Then
                            lineX2 = markers(0, nodeNo)
                            lineY2 = bottomLineY - Detail3D.ToLargerBarSize(mainSize) / 2
                            reach2 = dirSign * markers(1, nodeNo)
                        Else
                            lineX2 = markers(0, nodeNo)
                            lineY2 = bottomLineY
                            reach2 = dirSign * markers(2, nodeNo)
                        End If
                        ' The reach with the larger magnitude is kept, signed by dirSign. It
                        ' becomes the Info x value in the cross-tie output.
                        If Math.Abs(reach1) > Math.Abs(reach2) Then
                            reach = reach1
                        Else
                            reach = reach2
                        End If
                        lastNo = UBound(throughWork, 2) + 1
                        ReDim Preserve throughWork(4, lastNo)
                        throughWork(0, lastNo) = lineX1
                        throughWork(1, lastNo) = lineY1
                        throughWork(2, lastNo) = lineX2
                        throughWork(3, lastNo) = lineY2
                        throughWork(4, lastNo) = reach
                    End If
                Next
            End If
            ' A section with tens digit 1, or tens above 1 with hundreds 2, stores its inner
            ' height and width and its left x in class-level fields: side 0 sets AnchorOffsetX,
            ' side 1 sets AnchorOffsetY. Any other section replaces spanY with the stored height,
            ' so its side lines depend on an earlier call having stored one.
            If flagTens = 1 Or flagTens > 1 And flagHundreds = 2 Then
                ArchHeightScale = spanY
                ArchWidthScale = spanX
                If side = 0 Then
                    AnchorOffsetX = baseX
                End If
                If side = 1 Then
                    AnchorOffsetY = baseX
                End If
            Else
                spanY = ArchHeightScale
            End If
            tieSize = tieDia
            ' Side lines span the inner width, inset by half the tie size at each end.
            hoopStartX = baseX + tieSize / 2
            hoopEndX = baseX + spanX - tieSize / 2
            ' Side lines are spread evenly over the inner height, with row k at topY - spanY * k /
            ' (tieRows + 1). Example tieRows 2, spanY 600: rows at 200 and 400 below topY. tieRows
            ' of 0 or less adds none.
            For tieNo As Integer = 1 To tieRows
                barY = topY - spanY * tieNo / (tieRows + 1)
                lastNo = UBound(hoopWork, 2) + 1
                ReDim Preserve hoopWork(4, lastNo)
                hoopWork(0, lastNo) = hoopStartX
                hoopWork(1, lastNo) = barY
                hoopWork(2, lastNo) = hoopEndX
                hoopWork(3, lastNo) = barY
                hoopWork(4, lastNo) = tieSize / 2
            Next
            ' The output tables are sized from section 0's counts. Main-bar, layer-line and
            ' side-line counts depend only on barCounts and tieRows, which both sections share,
            ' and the pairing by entry number below relies on that.
            If side = 0 Then
                ReDim mainBars(1, 3, UBound(mainWork, 2))
                ReDim subTies(1, 4, UBound(subWork, 2))
                ReDim throughTies(1, 4, UBound(throughWork, 2))
                ReDim hoopLines(1, 4, UBound(hoopWork, 2))
            End If
            mainBars(side, 0, 0) = depth
            ' Copies start at entry 1, so mainBars(side, 0, 0) keeps the depth written just above.
            For colNo As Integer = 1 To UBound(mainWork, 2)
                For itemNo As Integer = 0 To 3
                    mainBars(side, itemNo, colNo) = mainWork(itemNo, colNo)
                Next
            Next
            For colNo As Integer = 1 To UBound(subWork, 2)
                For itemNo As Integer = 0 To 4
                    subTies(side, itemNo, colNo) = subWork(itemNo, colNo)
                Next
            Next
            For colNo As Integer = 1 To UBound(throughWork, 2)
                For itemNo As Integer = 0 To 4
                    throughTies(side, itemNo, colNo) = throughWork(itemNo, colNo)
                Next
            Next
            For colNo As Integer = 1 To UBound(hoopWork, 2)
                For itemNo As Integer = 0 To 4
                    hoopLines(side, itemNo, colNo) = hoopWork(itemNo, colNo)
                Next
            Next
        Next side
        ' From here side stays 0, so sizes, codes and radii come from section 0. Section 1
        ' contributes only its x, y and depth. The flag digits are recomputed with the same values
        ' as at the top.
        side = 0
        flagTens = (sectionFlag Mod 100) \ 10
        flagHundreds = (sectionFlag Mod 1000) \ 100
        flagThousands = sectionFlag \ 1000
        ' Only the local z of the girder's start and end is kept; the x and y results go to
        ' scratch variables.
        Call CoordTool.Observation(startX, startY, startZ, toLocal, tmpX, tmpY, startLocalZ)
        Call CoordTool.Observation(endX, endY, endZ, toLocal, tmpX, tmpY, endLocalZ)
        ' Builds the distinct bar diameters, 1-based, in order of first appearance. Each diameter
        ' is twice the absolute radius, so end bars match the others. When no match is found, the
        ' For leaves sizeIdx at sizeCount + 1, which is the slot appended. Example: radii 12.5,
        ' -12.5 and 11 give sizes 25 and 22.
        ReDim sizes(0)
        For barNo As Integer = 1 To UBound(mainBars, 3)
            Dim sizeCount As Integer = UBound(sizes)
            For sizeIdx = 1 To sizeCount
                If sizes(sizeIdx) = Math.Abs(mainBars(side, 2, barNo)) * 2 Then
                    Exit For
                End If
            Next
            If sizeIdx > UBound(sizes) Then
                ReDim Preserve sizes(sizeIdx)
                sizes(sizeIdx) = Math.Abs(mainBars(side, 2, barNo)) * 2
            End If
        Next
        ' Bars are emitted grouped by diameter, so the Shukins order follows the size list rather
        ' than the layout order.
        For sizeNo As Integer = 1 To UBound(sizes)
            For barNo As Integer = 1 To UBound(mainBars, 3)
                If sizes(sizeNo) = Math.Abs(mainBars(side, 2, barNo)) * 2 Then
                    ' sideZ0 and sideZ1 are reloaded for each bar because the layer-2 branch below
                    ' may clamp them.
                    sideZ0 = mainBars(0, 0, 0)
                    sideZ1 = mainBars(1, 0, 0)
                    ' Bent bar at the start: thousands digit 1, hundreds equal to tens, and code
                    ' Mod 10 equal to 1. VB's Mod keeps the sign, so 4011 Mod 10 = 1 while -4011
                    ' Mod 10 = -1. Only top-face layer-1 bars qualify.
                    If flagThousands = 1 And flagHundreds = flagTens And mainBars(0, 3, barNo) Mod 10 = 1 Then
                        Call CoordTool.Observation(mainBars(0, 0, barNo), mainBars(0, 1, barNo), sideZ0, toGlobal, firstX, firstY, firstZ)
                        ' The second point is pushed past section 1 by k * size / 2 in local z,
                        ' with k taken from GetBarSpacingFactor(size, 1).
                        Call CoordTool.Observation(mainBars(1, 0, barNo), mainBars(1, 1, barNo), sideZ1 + Detail3D.GetBarSpacingFactor(sizes(sizeNo), 1) * sizes(sizeNo) / 2, toGlobal, secondX, secondY, secondZ)
                        dirX = 0
                        dirY = 0
                        dirZ = 1
                        ' nrm = (0, 0, 1) x axis and dir = nrm x axis, where axis = end - start.
                        ' For a level girder with axis (ax, ay, 0), this gives nrm = (-ay, ax, 0),
                        ' horizontal and square to the girder, and dir = (0, 0, -(ax*ax + ay*ay)),
                        ' straight down. Neither vector is normalised here.
                        nrmX = dirY * (endZ - startZ) - dirZ * (endY - startY)
                        nrmY = dirZ * (endX - startX) - dirX * (endZ - startZ)
                        nrmZ = dirX * (endY - startY) - dirY * (endX - startX)
                        dirX = nrmY * (endZ - startZ) - nrmZ * (endY - startY)
                        dirY = nrmZ * (endX - startX) - nrmX * (endZ - startZ)
                        dirZ = nrmX * (endY - startY) - nrmY * (endX - startX)
                        ptX = secondX
                        ptY = secondY
                        ptZ = secondZ
                        ' pointFlag and ShukinN each grow by one per emitted bar. Shukins is
                        ' 1-based and grown with ReDim Preserve to ShukinN.
                        pointFlag = pointFlag + 1
                        DetailTemplate.ShukinN = DetailTemplate.ShukinN + 1
                        ReDim Preserve DetailTemplate.Shukins(DetailTemplate.ShukinN)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = memberType}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).Kei = sizes(sizeNo).ToString()
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointFlag = pointFlag
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNot = sectionFlag
                        ' A bent bar stores eight points: 1 and 2 the straight run, 3 the code
                        ' triple (code, 5, 90), 4 point 2 shifted along dir, and 5 the normal.
                        ' Points 6 to 8 are point 2 itself, point 4 shifted along the girder axis,
                        ' and the spot where a line from point 7 along dir meets the bottom plane.
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNum = 8
                        ReDim DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNum)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = firstX, .y = firstY, .z = firstZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = secondX, .y = secondY, .z = secondZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3) = New FileFormat.Detail3DPointxStructure With {.x = mainBars(0, 3, barNo), .y = 5, .z = 90}
                        If mainBars(0, 2, barNo) < 0 Then
                            ' End bars get 100 added to the code magnitude, keeping its sign.
                            ' Example: 4011 becomes 4111.
                            DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x = Math.Sign(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x) * (Math.Abs(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x) + 100)
                        End If
                        ' CalcMove3D is given the origin and dir as its direction pair, so point 4
                        ' is point 2 moved k * size / 2 along dir, which is downward for a level
                        ' girder.
                        Call CoordTool.CalcMove3D(ptX, ptY, ptZ, 0, 0, 0, dirX, dirY, dirZ, Detail3D.GetBarSpacingFactor(sizes(sizeNo), 1) * sizes(sizeNo) / 2, bentX, bentY, bentZ)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(4) = New FileFormat.Detail3DPointxStructure With {.x = bentX, .y = bentY, .z = bentZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(5) = New FileFormat.Detail3DPointxStructure With {.x = nrmX, .y = nrmY, .z = nrmZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(6) = New FileFormat.Detail3DPointxStructure With {.x = ptX, .y = ptY, .z = ptZ}
                        ' Point 7 moves point 4 by the same distance along the girder axis, toward
                        ' the end point.
                        Call CoordTool.CalcMove3D(bentX, bentY, bentZ, 0, 0, 0, endX - startX, endY - startY, endZ - startZ, Detail3D.GetBarSpacingFactor(sizes(sizeNo), 1) * sizes(sizeNo) / 2, ptX, ptY, ptZ)
                        ' The plane through hoopPoints 3 and 2 (section 0's bottom corners) and 7
                        ' (section 1's corner 3) has normal n = (p7 - p3) x (p2 - p3). Its offset
                        ' is D = -n · p3, so n · p + D = 0 for points on it.
                        nrmX = (hoopPoints(7).Y - hoopPoints(3).Y) * (hoopPoints(2).Z - hoopPoints(3).Z) - (hoopPoints(7).Z - hoopPoints(3).Z) * (hoopPoints(2).Y - hoopPoints(3).Y)
                        nrmY = (hoopPoints(7).Z - hoopPoints(3).Z) * (hoopPoints(2).X - hoopPoints(3).X) - (hoopPoints(7).X - hoopPoints(3).X) * (hoopPoints(2).Z - hoopPoints(3).Z)
                        nrmZ = (hoopPoints(7).X - hoopPoints(3).X) * (hoopPoints(2).Y - hoopPoints(3).Y) - (hoopPoints(7).Y - hoopPoints(3).Y) * (hoopPoints(2).X - hoopPoints(3).X)
                        planeD = -(nrmX * hoopPoints(3).X + nrmY * hoopPoints(3).Y + nrmZ * hoopPoints(3).Z)
                        Call CoordTool.CalcCrossLinePlane(ptX, ptY, ptZ, ptX + dirX, ptY + dirY, ptZ + dirZ, nrmX, nrmY, nrmZ, planeD, hitX, hitY, hitZ)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(7) = New FileFormat.Detail3DPointxStructure With {.x = ptX, .y = ptY, .z = ptZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(8) = New FileFormat.Detail3DPointxStructure With {.x = hitX, .y = hitY, .z = hitZ}
                    ElseIf flagThousands = 2 And flagHundreds = 1 And mainBars(0, 3, barNo) Mod 10 = 1 Then
                        Call CoordTool.Observation(mainBars(0, 0, barNo), mainBars(0, 1, barNo), sideZ0 - Detail3D.GetBarSpacingFactor(sizes(sizeNo), 1) * sizes(sizeNo) / 2, toGlobal, firstX, firstY, firstZ)
                        Call CoordTool.Observation(mainBars(1, 0, barNo), mainBars(1, 1, barNo), sideZ1, toGlobal, secondX, secondY, secondZ)
                        dirX = 0
                        dirY = 0
                        dirZ = 1
                        nrmX = dirY * (endZ - startZ) - dirZ * (endY - startY)
                        nrmY = dirZ * (endX - startX) - dirX * (endZ - startZ)
                        nrmZ = dirX * (endY - startY) - dirY * (endX - startX)
                        dirX = nrmY * (endZ - startZ) - nrmZ * (endY - startY)
                        dirY = nrmZ * (endX - startX) - nrmX * (endZ - startZ)
                        dirZ = nrmX * (endY - startY) - nrmY * (endX - startX)
                        ptX = firstX
                        ptY = firstY
                        ptZ = firstZ
                        pointFlag = pointFlag + 1
                        DetailTemplate.ShukinN = DetailTemplate.ShukinN + 1
                        ReDim Preserve DetailTemplate.Shukins(DetailTemplate.ShukinN)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = memberType}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).Kei = sizes(sizeNo).ToString()
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointFlag = pointFlag
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNot = sectionFlag
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNum = 8
                        ReDim DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNum)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = firstX, .y = firstY, .z = firstZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = secondX, .y = secondY, .z = secondZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3) = New FileFormat.Detail3DPointxStructure With {.x = mainBars(0, 3, barNo), .y = 3, .z = -90}
                        If mainBars(0, 2, barNo) < 0 Then
                            DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x = Math.Sign(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x) * (Math.Abs(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x) + 100)
                        End If
                        Call CoordTool.CalcMove3D(ptX, ptY, ptZ, 0, 0, 0, dirX, dirY, dirZ, Detail3D.GetBarSpacingFactor(sizes(sizeNo), 1) * sizes(sizeNo) / 2, bentX, bentY, bentZ)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(4) = New FileFormat.Detail3DPointxStructure With {.x = bentX, .y = bentY, .z = bentZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(5) = New FileFormat.Detail3DPointxStructure With {.x = nrmX, .y = nrmY, .z = nrmZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(6) = New FileFormat.Detail3DPointxStructure With {.x = ptX, .y = ptY, .z = ptZ}
                        Call CoordTool.CalcMove3D(bentX, bentY, bentZ, 0, 0, 0, endX - startX, endY - startY, endZ - startZ, -(Detail3D.GetBarSpacingFactor(sizes(sizeNo), 1) * sizes(sizeNo)) / 2, ptX, ptY, ptZ)
                        nrmX = (hoopPoints(7).Y - hoopPoints(3).Y) * (hoopPoints(2).Z - hoopPoints(3).Z) - (hoopPoints(7).Z - hoopPoints(3).Z) * (hoopPoints(2).Y - hoopPoints(3).Y)
                        nrmY = (hoopPoints(7).Z - hoopPoints(3).Z) * (hoopPoints(2).X - hoopPoints(3).X) - (hoopPoints(7).X - hoopPoints(3).X) * (hoopPoints(2).Z - hoopPoints(3).Z)
                        nrmZ = (hoopPoints(7).X - hoopPoints(3).X) * (hoopPoints(2).Y - hoopPoints(3).Y) - (hoopPoints(7).Y - hoopPoints(3).Y) * (hoopPoints(2).X - hoopPoints(3).X)
                        planeD = -(nrmX * hoopPoints(3).X + nrmY * hoopPoints(3).Y + nrmZ * hoopPoints(3).Z)
                        Call CoordTool.CalcCrossLinePlane(ptX, ptY, ptZ, ptX + dirX, ptY + dirY, ptZ + dirZ, nrmX, nrmY, nrmZ, planeD, hitX, hitY, hitZ)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(7) = New FileFormat.Detail3DPointxStructure With {.x = ptX, .y = ptY, .z = ptZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(8) = New FileFormat.Detail3DPointxStructure With {.x = hitX, .y = hitY, .z = hitZ}
                    Else
                        ' Layer-2 bars of either face (Abs before Mod, so -2022 gives 2) are cut
                        ' near the far end. Example: start 0, end 6000, size 25 gives depth = 4000
                        ' + 375 = 4375. The bar is skipped when sideZ0 is below depth, and sideZ1
                        ' is raised to depth when below it.
                        If flagThousands = 1 And Math.Abs(mainBars(0, 3, barNo)) Mod 10 = 2 Then
                            depth = startLocalZ + (endLocalZ - startLocalZ) * 2 / 3 + Math.Sign(endLocalZ - startLocalZ) * 15 * sizes(sizeNo)
                            If sideZ0 < depth Then
                                ' The jump adds no entry for this bar and skips the two
                                ' assignments to the last entry in Shukins.
                                GoTo 3190
                            End If
                            If sideZ1 < depth Then
                                sideZ1 = depth
                            End If
                        ElseIf flagThousands = 2 And Math.Abs(mainBars(0, 3, barNo)) Mod 10 = 2 Then
                            ' The same cut mirrored toward the start. Example: start 0, end 6000,
                            ' size 25 gives depth = 6000 - 4000 - 375 = 1625. The bar is skipped
                            ' when sideZ1 exceeds it, and sideZ0 is lowered to it when above.
                            depth = endLocalZ + (startLocalZ - endLocalZ) * 2 / 3 + Math.Sign(startLocalZ - endLocalZ) * 15 * sizes(sizeNo)
                            If sideZ1 > depth Then
                                GoTo 3190
                            End If
                            If sideZ0 > depth Then
                                sideZ0 = depth
                            End If
                        End If
                        ' Straight bars store three points: the two section points and (code, 0,
                        ' 0). The y of the third point collects end flags below.
                        Call CoordTool.Observation(mainBars(0, 0, barNo), mainBars(0, 1, barNo), sideZ0, toGlobal, firstX, firstY, firstZ)
                        Call CoordTool.Observation(mainBars(1, 0, barNo), mainBars(1, 1, barNo), sideZ1, toGlobal, secondX, secondY, secondZ)
                        pointFlag = pointFlag + 1
                        DetailTemplate.ShukinN = DetailTemplate.ShukinN + 1
                        ReDim Preserve DetailTemplate.Shukins(DetailTemplate.ShukinN)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = memberType}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).Kei = sizes(sizeNo).ToString()
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointFlag = pointFlag
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNot = sectionFlag
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNum = 3
                        ReDim DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPointNum)
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = firstX, .y = firstY, .z = firstZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = secondX, .y = secondY, .z = secondZ}
                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3) = New FileFormat.Detail3DPointxStructure With {.x = mainBars(0, 3, barNo), .y = 0, .z = 0}
                        ' Start trim: with hundreds 1 and thousands not 2, a polygon found at end
                        ' 1 supplies a plane (coefA to coefD). Point 1 is replaced by the point
                        ' where the bar's line crosses that plane.
                        If flagHundreds = 1 And flagThousands <> 2 Then
                            bracket1 = New GirderBracket()
                            foundA = 0
                            foundB = 0
                            polyNo1 = FindPolygonIndex(1, levelNo, girderPoly, polyKey1, polyKey2, bracket1, foundA, foundB)
                            If polyNo1 > 0 Then
                                hit = False
                                ' RharID polygons are searched on their surfaces, others by
                                ' nearest plane. Both return hit and eight coefficients, of which
                                ' only the first four are used here.
                                If JobData.PolygonArray(polyNo1).LineID = CadLineID.RharID Then
                                    hit = FindPolygonSurfaceHits(levelNo, girderPoly, 0, startX, startY, startZ, endX, endY, endZ, polyNo1, coefA, coefB, coefC, coefD, coefE, coefF, coefG, coefH)
                                Else
                                    hit = FindNearestPlaneHits(startX, startY, startZ, endX, endY, endZ, polyNo1, bracket1, coefA, coefB, coefC, coefD, coefE, coefF, coefG, coefH)
                                End If
                                If hit Then
                                    Call CoordTool.CalcCrossLinePlane(firstX, firstY, firstZ, secondX, secondY, secondZ, coefA, coefB, coefC, coefD, crossX, crossY, crossZ)
                                    ' The crossing is accepted only if the unit vector from point
                                    ' 2 to it equals the unit vector from point 2 to point 1, or
                                    ' its reverse, within 1e-5 per component.
                                    Call ComputeUnitVector(secondX, secondY, secondZ, firstX, firstY, firstZ, vecAX, vecAY, vecAZ)
                                    Call ComputeUnitVector(secondX, secondY, secondZ, crossX, crossY, crossZ, vecBX, vecBY, vecBZ)
                                    hit = False
                                    If Math.Abs(vecBX - vecAX) < 0.00001 And Math.Abs(vecBY - vecAY) < 0.00001 And Math.Abs(vecBZ - vecAZ) < 0.00001 Then
                                        hit = True
                                    End If
                                    If Math.Abs(vecBX + vecAX) < 0.00001 And Math.Abs(vecBY + vecAY) < 0.00001 And Math.Abs(vecBZ + vecAZ) < 0.00001 Then
                                        hit = True
                                    End If
                                    If hit Then
                                        firstX = crossX
                                        firstY = crossY
                                        firstZ = crossZ
                                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(1).x = firstX
                                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(1).y = firstY
                                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(1).z = firstZ
                                    End If
                                End If
                            End If
                        End If
                        ' End trim mirrors the start: hundreds 3 or tens 1, with thousands not 1.
                        ' The end-2 polygon is searched from the end toward the start, and point 2
                        ' is replaced.
                        If (flagHundreds = 3 Or flagTens = 1) And flagThousands <> 1 Then
                            bracket2 = New GirderBracket()
                            foundB = 0
                            foundA = 0
                            polyNo2 = FindPolygonIndex(2, levelNo, girderPoly, polyKey1, polyKey2, bracket2, foundB, foundA)
                            If polyNo2 > 0 Then
                                hit = False
                                If JobData.PolygonArray(polyNo2).LineID = CadLineID.RharID Then
                                    hit = FindPolygonSurfaceHits(levelNo, girderPoly, 1, endX, endY, endZ, startX, startY, startZ, polyNo2, coefA, coefB, coefC, coefD, coefE, coefF, coefG, coefH)
                                Else
                                    hit = FindNearestPlaneHits(endX, endY, endZ, startX, startY, startZ, polyNo2, bracket2, coefA, coefB, coefC, coefD, coefE, coefF, coefG, coefH)
                                End If
                                If hit Then
                                    Call CoordTool.CalcCrossLinePlane(firstX, firstY, firstZ, secondX, secondY, secondZ, coefA, coefB, coefC, coefD, crossX, crossY, crossZ)
                                    Call ComputeUnitVector(firstX, firstY, firstZ, secondX, secondY, secondZ, vecAX, vecAY, vecAZ)
                                    Call ComputeUnitVector(firstX, firstY, firstZ, crossX, crossY, crossZ, vecBX, vecBY, vecBZ)
                                    hit = False
                                    If Math.Abs(vecBX - vecAX) < 0.00001 And Math.Abs(vecBY - vecAY) < 0.00001 And Math.Abs(vecBZ - vecAZ) < 0.00001 Then
                                        hit = True
                                    End If
                                    If Math.Abs(vecBX + vecAX) < 0.00001 And Math.Abs(vecBY + vecAY) < 0.00001 And Math.Abs(vecBZ + vecAZ) < 0.00001 Then
                                        hit = True
                                    End If
                                    If hit Then
                                        secondX = crossX
                                        secondY = crossY
                                        secondZ = crossZ
                                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(2).x = secondX
                                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(2).y = secondY
                                        DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(2).z = secondZ
                                    End If
                                End If
                            End If
                        End If
                        ' The y of the code triple becomes a bit set, built with Or on values
                        ' converted to whole numbers. Thousands 1 sets 4, plus 2 unless hundreds
                        ' is 1; for example, hundreds 2 gives 4 Or 2 = 6. Thousands 2 sets 2, plus
                        ' 4 when hundreds differs from tens.
                        Select Case flagThousands
                            Case 1
                                DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).y = DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).y Or 4
                                If flagHundreds <> 1 Then
                                    DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).y = DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).y Or 2
                                End If
                            Case 2
                                DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).y = DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).y Or 2
                                If flagHundreds <> flagTens Then
                                    DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).y = DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).y Or 4
                                End If
                        End Select
                        If mainBars(0, 2, barNo) < 0 Then
                            DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x = Math.Sign(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x) * (Math.Abs(DetailTemplate.Shukins(DetailTemplate.ShukinN).MainPoints(3).x) + 100)
                        End If
                    End If
                    ' TeiIndex and TeiDanmenFlag are set on the newest entry for bent and straight
                    ' bars alike.
                    DetailTemplate.Shukins(DetailTemplate.ShukinN).TeiIndex = 0
                    DetailTemplate.Shukins(DetailTemplate.ShukinN).TeiDanmenFlag = sectionFlag
3190:
                End If
            Next barNo
        Next sizeNo
        ' One SubHoopStp entry with BzType memberType holds all cross ties. List 1 comes from
        ' section 0 and list 2 from section 1, each point placed at its own section's depth. Both
        ' lists take their length from throughTies, which is sized from section 0.
        If Not isThrough And hoopKind > 2 And maxCount > 2 And minCount > 0 Then
            stpNo = UBound(DetailTemplate.SubHoopStp) + 1
            ReDim Preserve DetailTemplate.SubHoopStp(stpNo)
            DetailTemplate.SubHoopStp(stpNo) = New FileFormat.Detail3DSubHoopStpxStructure With {.BzType = memberType}
            pointCount = UBound(throughTies, 3)
            DetailTemplate.SubHoopStp(stpNo).Num1 = pointCount
            ReDim DetailTemplate.SubHoopStp(stpNo).StartPoints1(pointCount)
            ReDim DetailTemplate.SubHoopStp(stpNo).EndPoints1(pointCount)
            ReDim DetailTemplate.SubHoopStp(stpNo).Info_XYZ1(pointCount)
            DetailTemplate.SubHoopStp(stpNo).Num2 = pointCount
            ReDim DetailTemplate.SubHoopStp(stpNo).StartPoints2(pointCount)
            ReDim DetailTemplate.SubHoopStp(stpNo).EndPoints2(pointCount)
            ReDim DetailTemplate.SubHoopStp(stpNo).Info_XYZ2(pointCount)
            For tieNo As Integer = 1 To UBound(throughTies, 3)
                Call CoordTool.Observation(throughTies(0, 0, tieNo), throughTies(0, 1, tieNo), mainBars(0, 0, 0), toGlobal, st1X, st1Y, st1Z)
                Call CoordTool.Observation(throughTies(0, 2, tieNo), throughTies(0, 3, tieNo), mainBars(0, 0, 0), toGlobal, ed1X, ed1Y, ed1Z)
                Call CoordTool.Observation(throughTies(1, 0, tieNo), throughTies(1, 1, tieNo), mainBars(1, 0, 0), toGlobal, st2X, st2Y, st2Z)
                Call CoordTool.Observation(throughTies(1, 2, tieNo), throughTies(1, 3, tieNo), mainBars(1, 0, 0), toGlobal, ed2X, ed2Y, ed2Z)
                DetailTemplate.SubHoopStp(stpNo).StartPoints1(tieNo) = New FileFormat.Detail3DPointxStructure With {.x = st1X, .y = st1Y, .z = st1Z}
                DetailTemplate.SubHoopStp(stpNo).EndPoints1(tieNo) = New FileFormat.Detail3DPointxStructure With {.x = ed1X, .y = ed1Y, .z = ed1Z}
                ' Info holds the signed reach, the ToSmallerBarSize result for twice its
                ' magnitude, and the hundreds digit.
                DetailTemplate.SubHoopStp(stpNo).Info_XYZ1(tieNo) = New FileFormat.Detail3DPointxStructure With {.x = throughTies(0, 4, tieNo), .y = Detail3D.ToSmallerBarSize(Math.Abs(throughTies(0, 4, tieNo) * 2)), .z = flagHundreds}
                DetailTemplate.SubHoopStp(stpNo).StartPoints2(tieNo) = New FileFormat.Detail3DPointxStructure With {.x = st2X, .y = st2Y, .z = st2Z}
                DetailTemplate.SubHoopStp(stpNo).EndPoints2(tieNo) = New FileFormat.Detail3DPointxStructure With {.x = ed2X, .y = ed2Y, .z = ed2Z}
                DetailTemplate.SubHoopStp(stpNo).Info_XYZ2(tieNo) = New FileFormat.Detail3DPointxStructure With {.x = throughTies(0, 4, tieNo), .y = Detail3D.ToSmallerBarSize(Math.Abs(throughTies(1, 4, tieNo) * 2)), .z = flagHundreds}
            Next
        End If
        ' Side-line anchorage is the fixed Yocho length when the tie is thinner than MinKEI,
        ' otherwise Teichaku times the tie size. Example: a multiplier of 40 with tie size 10
        ' gives 400.
        tieSize = tieDia
        anchorLen = 0
        If FileFormat.GirderGroupHatch.Rebar.Hara.MinKEI > tieSize Then
            anchorLen = FileFormat.GirderGroupHatch.Rebar.Hara.Yocho
        Else
            anchorLen = FileFormat.GirderGroupHatch.Rebar.Hara.Teichaku * tieSize
        End If
        ' Distinct side-line diameters are taken from section 0 in order of first appearance,
        ' built the same way as for the main bars.
        ReDim sizes(0)
        For lineNo As Integer = 1 To UBound(hoopLines, 3)
            Dim sizeCount As Integer = UBound(sizes)
            For sizeIdx = 1 To sizeCount
                If sizes(sizeIdx) = hoopLines(side, 4, lineNo) * 2 Then
                    Exit For
                End If
            Next
            If sizeIdx > UBound(sizes) Then
                ReDim Preserve sizes(sizeIdx)
                sizes(sizeIdx) = hoopLines(side, 4, lineNo) * 2
            End If
        Next
        ' One SubHoopStp per diameter, with BzType memberType + 10. Its lists start as a single
        ' empty slot 0 and grow to 1-based entries as lines are added. A size with no matching
        ' line keeps Num1 and Num2 at 0.
        For sizeNo As Integer = 1 To UBound(sizes)
            stpNo = UBound(DetailTemplate.SubHoopStp) + 1
            ReDim Preserve DetailTemplate.SubHoopStp(stpNo)
            DetailTemplate.SubHoopStp(stpNo) = New FileFormat.Detail3DSubHoopStpxStructure With {.BzType = memberType + 10}
            count1 = 0
            DetailTemplate.SubHoopStp(stpNo).Num1 = count1
            ReDim DetailTemplate.SubHoopStp(stpNo).StartPoints1(count1)
            ReDim DetailTemplate.SubHoopStp(stpNo).EndPoints1(count1)
            ReDim DetailTemplate.SubHoopStp(stpNo).Info_XYZ1(count1)
            count2 = 0
            DetailTemplate.SubHoopStp(stpNo).Num2 = count2
            ReDim DetailTemplate.SubHoopStp(stpNo).StartPoints2(count2)
            ReDim DetailTemplate.SubHoopStp(stpNo).EndPoints2(count2)
            ReDim DetailTemplate.SubHoopStp(stpNo).Info_XYZ2(count2)
            For lineNo As Integer = 1 To UBound(hoopLines, 3)
                If sizes(sizeNo) = hoopLines(side, 4, lineNo) * 2 Then
                    ' ep picks the section whose y values both ends take, so each side line keeps
                    ' one height across the sections. Tens 2 with hundreds 2, and tens outside 2
                    ' and 3, take section 1 only for thousands 1. Tens 2 otherwise takes section 1
                    ' for thousands 0 or 1. Tens 3 takes section 0 for hundreds 2 or 3. A
                    ' thousands digit outside 0 to 2 leaves ep unchanged, 0 initially.
                    If flagTens = 2 Then
                        If flagHundreds = 2 Then
                            Select Case flagThousands
                                Case 0
                                    ep = 0
                                Case 1
                                    ep = 1
                                Case 2
                                    ep = 0
                            End Select
                        Else
                            Select Case flagThousands
                                Case 0
                                    ep = 1
                                Case 1
                                    ep = 1
                                Case 2
                                    ep = 0
                            End Select
                        End If
                    ElseIf flagTens = 3 Then
                        If flagHundreds = 2 Or flagHundreds = 3 Then
                            ep = 0
                        Else
                            ep = 1
                        End If
                    Else
                        Select Case flagThousands
                            Case 0
                                ep = 0
                            Case 1
                                ep = 1
                            Case 2
                                ep = 0
                        End Select
                    End If
                    ' Fields 1 and 3 are the y of the left and right ends. The x values stay per
                    ' section, and Abs(ep - 1) turns 0 into 1 and 1 into 0.
                    hoopLines(Math.Abs(ep - 1), 1, lineNo) = hoopLines(ep, 1, lineNo)
                    hoopLines(Math.Abs(ep - 1), 3, lineNo) = hoopLines(ep, 3, lineNo)
                    ' This is the same single-bar condition as in the layout. One line is made
                    ' from the row instead of two, placed between the left and right ends.
                    If hoopKind = 1 And (top1Count <= 1 And top2Count <= 1 And top3Count <= 1) And (bottom1Count <= 1 And bottom2Count <= 1 And bottom3Count <= 1) Then
                        aStartX = hoopLines(0, 0, lineNo)
                        aStartY = hoopLines(0, 1, lineNo)
                        aStartZ = mainBars(0, 0, 0)
                        aEndX = hoopLines(1, 0, lineNo)
                        aEndY = hoopLines(1, 1, lineNo)
                        aEndZ = mainBars(1, 0, 0)
                        bStartX = hoopLines(0, 2, lineNo)
                        bStartY = hoopLines(0, 3, lineNo)
                        bStartZ = mainBars(0, 0, 0)
                        bEndX = hoopLines(1, 2, lineNo)
                        bEndY = hoopLines(1, 3, lineNo)
                        bEndZ = mainBars(1, 0, 0)
                        ' The midpoint of the left and right ends is moved from the left end
                        ' toward the right by shiftLen. shiftLen is 1.5 times the number in
                        ' barDiaText up to 16 and 2 times above that, less half the larger tie
                        ' size. Example: 13 gives 19.5 and 22 gives 44 before that subtraction.
                        midStartX = (aStartX + bStartX) / 2
                        midEndX = (aEndX + bEndX) / 2
                        midStartY = (aStartY + bStartY) / 2
                        midEndY = (aEndY + bEndY) / 2
                        midStartZ = (aStartZ + bStartZ) / 2
                        midEndZ = (aEndZ + bEndZ) / 2
                        If Val(barDiaText) <= 16 Then
                            shiftLen = Val(barDiaText) * 3 / 2
                        Else
                            shiftLen = Val(barDiaText) * 4 / 2
                        End If
                        shiftLen = shiftLen - Detail3D.ToLargerBarSize(tieSize) / 2
                        Call CoordTool.CalcMove3D(midStartX, midStartY, midStartZ, aStartX, aStartY, aStartZ, bStartX, bStartY, bStartZ, shiftLen, movedX, movedY, movedZ)
                        aStartX = movedX
                        aStartY = movedY
                        aStartZ = movedZ
                        Call CoordTool.CalcMove3D(midEndX, midEndY, midEndZ, aEndX, aEndY, aEndZ, bEndX, bEndY, bEndZ, shiftLen, movedX, movedY, movedZ)
                        aEndX = movedX
                        aEndY = movedY
                        aEndZ = movedZ
                        ' The points are mapped to global coordinates before anchorage, so
                        ' anchorLen is measured along the actual line.
                        Call CoordTool.Observation(aStartX, aStartY, aStartZ, toGlobal, resSX, resSY, resSZ)
                        Call CoordTool.Observation(aEndX, aEndY, aEndZ, toGlobal, resEX, resEY, resEZ)
                        locSX = resSX
                        locSY = resSY
                        locSZ = resSZ
                        locEX = resEX
                        locEY = resEY
                        locEZ = resEZ
                        ' With hundreds 1 and thousands not 2, the start is extended outward by
                        ' anchorLen along the end-to-start direction. With hundreds equal to tens
                        ' and thousands not 1, the end is extended the same way. Both may apply to
                        ' one line.
                        If flagHundreds = 1 And flagThousands <> 2 Then
                            Call CoordTool.CalcMove3D(locSX, locSY, locSZ, locEX, locEY, locEZ, locSX, locSY, locSZ, anchorLen, resSX, resSY, resSZ)
                        End If
                        If flagHundreds = flagTens And flagThousands <> 1 Then
                            Call CoordTool.CalcMove3D(locEX, locEY, locEZ, locSX, locSY, locSZ, locEX, locEY, locEZ, anchorLen, resEX, resEY, resEZ)
                        End If
                        ' The line is appended to list 1 with Info (2, tie size, hundreds digit).
                        count1 = count1 + 1
                        DetailTemplate.SubHoopStp(stpNo).Num1 = count1
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).StartPoints1(count1)
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).EndPoints1(count1)
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).Info_XYZ1(count1)
                        DetailTemplate.SubHoopStp(stpNo).StartPoints1(count1) = New FileFormat.Detail3DPointxStructure With {.x = resSX, .y = resSY, .z = resSZ}
                        DetailTemplate.SubHoopStp(stpNo).EndPoints1(count1) = New FileFormat.Detail3DPointxStructure With {.x = resEX, .y = resEY, .z = resEZ}
                        DetailTemplate.SubHoopStp(stpNo).Info_XYZ1(count1) = New FileFormat.Detail3DPointxStructure With {.x = 2, .y = tieSize, .z = flagHundreds}
                    Else
                        ' Otherwise each row yields two lines along the girder. The left ends
                        ' (fields 0 and 1) go to list 1 and the right ends (fields 2 and 3) to
                        ' list 2, each under the same anchorage rules.
                        Call CoordTool.Observation(hoopLines(0, 0, lineNo), hoopLines(0, 1, lineNo), mainBars(0, 0, 0), toGlobal, resSX, resSY, resSZ)
                        Call CoordTool.Observation(hoopLines(1, 0, lineNo), hoopLines(1, 1, lineNo), mainBars(1, 0, 0), toGlobal, resEX, resEY, resEZ)
                        locSX = resSX
                        locSY = resSY
                        locSZ = resSZ
                        locEX = resEX
                        locEY = resEY
                        locEZ = resEZ
                        If flagHundreds = 1 And flagThousands <> 2 Then
                            Call CoordTool.CalcMove3D(locSX, locSY, locSZ, locEX, locEY, locEZ, locSX, locSY, locSZ, anchorLen, resSX, resSY, resSZ)
                        End If
                        If flagHundreds = flagTens And flagThousands <> 1 Then
                            Call CoordTool.CalcMove3D(locEX, locEY, locEZ, locSX, locSY, locSZ, locEX, locEY, locEZ, anchorLen, resEX, resEY, resEZ)
                        End If
                        count1 = count1 + 1
                        DetailTemplate.SubHoopStp(stpNo).Num1 = count1
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).StartPoints1(count1)
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).EndPoints1(count1)
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).Info_XYZ1(count1)
                        DetailTemplate.SubHoopStp(stpNo).StartPoints1(count1) = New FileFormat.Detail3DPointxStructure With {.x = resSX, .y = resSY, .z = resSZ}
                        DetailTemplate.SubHoopStp(stpNo).EndPoints1(count1) = New FileFormat.Detail3DPointxStructure With {.x = resEX, .y = resEY, .z = resEZ}
                        DetailTemplate.SubHoopStp(stpNo).Info_XYZ1(count1) = New FileFormat.Detail3DPointxStructure With {.x = 2, .y = tieSize, .z = flagHundreds}
                        Call CoordTool.Observation(hoopLines(0, 2, lineNo), hoopLines(0, 3, lineNo), mainBars(0, 0, 0), toGlobal, resSX, resSY, resSZ)
                        Call CoordTool.Observation(hoopLines(1, 2, lineNo), hoopLines(1, 3, lineNo), mainBars(1, 0, 0), toGlobal, resEX, resEY, resEZ)
                        locSX = resSX
                        locSY = resSY
                        locSZ = resSZ
                        locEX = resEX
                        locEY = resEY
                        locEZ = resEZ
                        If flagHundreds = 1 And flagThousands <> 2 Then
                            Call CoordTool.CalcMove3D(locSX, locSY, locSZ, locEX, locEY, locEZ, locSX, locSY, locSZ, anchorLen, resSX, resSY, resSZ)
                        End If
                        If flagHundreds = flagTens And flagThousands <> 1 Then
                            Call CoordTool.CalcMove3D(locEX, locEY, locEZ, locSX, locSY, locSZ, locEX, locEY, locEZ, anchorLen, resEX, resEY, resEZ)
                        End If
                        count2 = count2 + 1
                        DetailTemplate.SubHoopStp(stpNo).Num2 = count2
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).StartPoints2(count2)
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).EndPoints2(count2)
                        ReDim Preserve DetailTemplate.SubHoopStp(stpNo).Info_XYZ2(count2)
                        DetailTemplate.SubHoopStp(stpNo).StartPoints2(count2) = New FileFormat.Detail3DPointxStructure With {.x = resSX, .y = resSY, .z = resSZ}
                        DetailTemplate.SubHoopStp(stpNo).EndPoints2(count2) = New FileFormat.Detail3DPointxStructure With {.x = resEX, .y = resEY, .z = resEZ}
                        DetailTemplate.SubHoopStp(stpNo).Info_XYZ2(count2) = New FileFormat.Detail3DPointxStructure With {.x = 2, .y = tieSize, .z = flagHundreds}
                    End If
                End If
            Next lineNo
        Next sizeNo
    End Sub

End Class
End Namespace
