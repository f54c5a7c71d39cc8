' Lays out the reinforcement of one beam span from its section table and appends the result to
' SourceDetail as Shukins and SubHoopStp records. A first loop handles the two end faces in turn:
' it projects each face's four corners into section coordinates, places top and bottom bar rows
' inside a hoop inset, and stores main bars, level lines, sub bars and side lines per face. A
' second phase pairs face 0 entries with face 1 entries and projects them through globalMatrix
' into 3D bars. sectionCode's span count, span position and end code decide hooks, cut-backs,
' shape flags and laps, and SpareValueA to SpareValueD carry section sizes between calls.
Option Strict Off
Option Explicit On
Imports SCLib4

Namespace GarroLor
Partial Public Class DetailBeam
    ''' <summary>
    ''' corners must hold eight points: indices 0–3 for the first face and 4–7 for the second.
    ''' Within a face, corners 0 and 1 give the width, corners 0 and 3 the height, and 3 and 2 the
    ''' opposite edge. barCounts and barDivisions are read at indices 1 to 12 in pairs, odd for main
    ''' bars and even for corner bars. The pairs 1–2, 3–4 and 9–10 are the three top rows, and 5–6,
    ''' 7–8 and 11–12 the three bottom rows. shukinCount rises by one for every Shukins record
    ''' added, and that running value is written into MainPointFlag.
    ''' </summary>
    Private Shared Sub BuildRebarLayout(ByVal beamIndex As Integer, ByRef polygons As FileFormat.Polygon3DArrayxStructure, ByVal shukinType As Integer, ByVal subType As Integer, ByVal itemIndex As Integer, ByVal sectionMatrix As Double(,), ByVal globalMatrix As Double(,), ByVal corners As Detail3D.Polygon3DStructure_Dbl(), ByVal fixedSpacing As Boolean, ByVal sectionCode As Integer, ByVal mainBarSize As Double, ByVal cornerBarSize As Double, ByVal barCounts As Integer(), ByVal barDivisions As Integer(), ByVal hoopBarName As String, ByVal rebarType As Integer, ByVal extraName As String, ByVal extraValue As Double, ByVal sideBarRows As Integer, ByVal sideBarSize As Double, ByRef shukinCount As Integer)

        ' Only the member's start and end points are taken from polygons. They later give the
        ' depth range along the section axis and the beam axis used for hooks and laps.
        Dim startX As Double = polygons.SinSx
        Dim startY As Double = polygons.SinSy
        Dim startZ As Double = polygons.SinSz
        Dim endX As Double = polygons.SinEx
        Dim endY As Double = polygons.SinEy
        Dim endZ As Double = polygons.SinEz
        Dim hoopSizeText As String
        Dim hoopOffset As Double

        ' hoopBarName, with its spaces removed, goes through SplitNumericSuffix, which fills
        ' hoopSizeText. Val of that text, passed through ToLargerBarSize, becomes hoopOffset: the
        ' inset applied on every side of each face before any bar is placed. The same text is read
        ' again with Val when the single-bar side lines compute their end extension.
        hoopSizeText = ""
        Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(hoopBarName), hoopSizeText)
        hoopOffset = Detail3D.ToLargerBarSize(Val(hoopSizeText))

        Dim layoutType As Integer
        ' layoutType is rebarType unchanged. A value of 2 or less turns off the subcolumn and the
        ' sub bars, and a value of 1 together with single-bar rows switches to the centred
        ' single-bar form.
        layoutType = rebarType

        ' sectionCode packs three fields: the tens digit is spanCount, the hundreds digit is
        ' spanPosition, and the thousands and above are endCode. For 2231 this gives spanCount
        ' (31)\10 = 3, spanPosition (231)\100 = 2 and endCode 2231\1000 = 2.
        Dim spanCount As Integer
        spanCount = (sectionCode Mod 100) \ 10
        Dim spanPosition As Integer
        spanPosition = (sectionCode Mod 1000) \ 100
        Dim endCode As Integer
        endCode = sectionCode \ 1000
        Dim sourceFace As Integer
        Dim faceIndex As Integer


        ' The per-face lists declared here keep index 0 of their second dimension empty; real
        ' entries start at 1 and are appended one at a time with ReDim Preserve, so UBound equals
        ' the entry count. mainBars rows hold x, y, a signed half size and a packed code.
        ' levelBars, subBars and sideBars rows hold x1, y1, x2, y2 and a fifth value, which is a
        ' half size or a hook.
        Dim mainBars(,) As Double
        Dim levelBars(,) As Double
        Dim subBars(,) As Double
        Dim sideBars(,) As Double
        Dim cornerPoints(,) As Double
        Dim depth As Double
        Dim top1Count As Integer
        Dim bottom1Count As Integer
        Dim subcolumnRow As Integer
        Dim maxCount As Integer
        Dim minCount As Integer
        Dim maxSlots As Integer
        Dim top2Count As Integer
        Dim bottom2Count As Integer
        Dim top3Count As Integer
        Dim bottom3Count As Integer
        Dim slotPositions(,) As Double
        Dim subPositions(,) As Double
        Dim mainSize As Double
        Dim cornerSize As Double
        Dim innerLeft As Double
        Dim innerTop As Double
        Dim innerWidth As Double
        Dim innerHeight As Double
        Dim rowSlot As Integer
        Dim mainCount As Integer
        Dim mainDivs As Integer
        Dim cornerCount As Integer
        Dim cornerDivs As Integer
        Dim rowLevel As Double
        Dim rowCount As Integer
        Dim gridCount As Integer
        Dim topRowLevel As Double
        Dim bottomRowLevel As Double
        Dim rowSpan As Double
        Dim slotUsed() As Integer
        Dim placedCount As Integer
        Dim stepAdjust As Integer
        Dim slot As Integer
        Dim subSlot As Integer
        Dim halfMain As Integer
        Dim halfCorner As Integer
        Dim subTotal As Integer
        Dim subNumber As Integer
        Dim direction As Integer
        Dim newIndex As Integer
        Dim upperX As Double
        Dim upperY As Double
        Dim upperHook As Double
        Dim lowerX As Double
        Dim lowerY As Double
        Dim lowerHook As Double
        Dim hookLength As Double
        Dim sideSize As Double
        Dim lapLength As Double
        ' The per-face copies are dimensioned (face, value, entry). They start as single-element
        ' arrays and are resized from face 0's counts inside the face loop.
        Dim mainData(,,) As Double = New Double(0, 0, 0) {}
        Dim levelData(,,) As Double = New Double(0, 0, 0) {}
        Dim subData(,,) As Double = New Double(0, 0, 0) {}
        Dim sideData(,,) As Double = New Double(0, 0, 0) {}
        Dim startDepth As Double
        Dim endDepth As Double
        Dim scratchX As Double
        Dim scratchY As Double
        Dim startFaceDepth As Double
        Dim endFaceDepth As Double
        Dim cutoff As Double
        Dim dirX As Double
        Dim dirY As Double
        Dim dirZ As Double
        Dim planeA As Double
        Dim planeB As Double
        Dim planeC As Double
        Dim planeD As Double
        Dim baseX As Double
        Dim baseY As Double
        Dim baseZ As Double
        Dim point1X As Double
        Dim point1Y As Double
        Dim point1Z As Double
        Dim point2X As Double
        Dim point2Y As Double
        Dim point2Z As Double
        Dim bentX As Double
        Dim bentY As Double
        Dim bentZ As Double
        Dim crossX As Double
        Dim crossY As Double
        Dim crossZ As Double
        Dim start1X As Double
        Dim start1Y As Double
        Dim start1Z As Double
        Dim end1X As Double
        Dim end1Y As Double
        Dim end1Z As Double
        Dim start2X As Double
        Dim start2Y As Double
        Dim start2Z As Double
        Dim end2X As Double
        Dim end2Y As Double
        Dim end2Z As Double
        Dim hoopStartX As Double
        Dim hoopStartY As Double
        Dim hoopStartZ As Double
        Dim hoopEndX As Double
        Dim hoopEndY As Double
        Dim hoopEndZ As Double
        Dim rotStartX As Double
        Dim rotStartY As Double
        Dim rotStartZ As Double
        Dim rotEndX As Double
        Dim rotEndY As Double
        Dim rotEndZ As Double

        ' faceIndex 0 reads corners 0–3 and faceIndex 1 reads corners 4–7. The test sits at the
        ' bottom and stops after 1, so the body runs exactly twice.
        faceIndex = 0
        Do


            ReDim cornerPoints(3, 1)
            For cornerIndex As Integer = 0 To 3

                ' Each corner is projected through sectionMatrix. Its first two outputs are the
                ' section x and y, and the third overwrites depth on every call. After the loop,
                ' depth therefore holds corner 3's value, which is later stored as the face depth.
                CoordTool.Observation(corners(faceIndex * 4 + cornerIndex).X, corners(faceIndex * 4 + cornerIndex).Y, corners(faceIndex * 4 + cornerIndex).Z, sectionMatrix, cornerPoints(cornerIndex, 0), cornerPoints(cornerIndex, 1), depth)

            Next cornerIndex

            'Create Foot-Fix Points
            ReDim mainBars(3, 0)
            ' The lists are cut back to one empty column at the top of each face pass, so face 1
            ' starts without face 0's entries.
            ReDim levelBars(4, 0)
            ReDim subBars(4, 0)
            ReDim sideBars(4, 0)

            ' The totals of the first top row (indices 1 and 2) and the first bottom row (5 and 6)
            ' decide subcolumnRow: 2 when the top has more bars, 1 when the bottom has more, 0
            ' when they are equal. maxCount and minCount keep the larger and smaller totals. For a
            ' top of 5 and a bottom of 3, subcolumnRow is 2, maxCount 5 and minCount 3.
            top1Count = barCounts(1) + barCounts(2)
            bottom1Count = barCounts(5) + barCounts(6)
            If top1Count > bottom1Count Then
                subcolumnRow = 2
                maxCount = top1Count
                minCount = bottom1Count
            ElseIf top1Count < bottom1Count Then
                subcolumnRow = 1
                maxCount = bottom1Count
                minCount = top1Count
            Else
                subcolumnRow = 0
                maxCount = top1Count
                minCount = top1Count
            End If

            ' Fixed spacing, or a layoutType of 2 or less, resets the subcolumn choice to 0.
            ' maxCount and minCount are kept, because the later sub-bar gates still test them.
            If fixedSpacing = True Or layoutType <= 2 Then
                subcolumnRow = 0
            End If
            ' maxSlots is the largest bar total over all six rows and sizes both slot tables, so
            ' every row's slot indices 1..rowCount fit. For row totals of 5, 3, 2, 4, 0 and 0 it
            ' is 5.
            maxSlots = maxCount
            top2Count = barCounts(3) + barCounts(4)
            If maxSlots < top2Count Then
                maxSlots = top2Count
            End If
            bottom2Count = barCounts(7) + barCounts(8)
            If maxSlots < bottom2Count Then
                maxSlots = bottom2Count
            End If
            top3Count = barCounts(9) + barCounts(10)
            If maxSlots < top3Count Then
                maxSlots = top3Count
            End If
            bottom3Count = barCounts(11) + barCounts(12)
            If maxSlots < bottom3Count Then
                maxSlots = bottom3Count
            End If
            ' In slotPositions, rows 1 and 2 hold the first top and first bottom rows and stay
            ' filled for the whole face. Rows 0 and 3 are reused by the second and third rows of
            ' both edges. subPositions is filled by FillNextSlot and PlaceBeamPoints. Its row 0 is
            ' read later as x, rows 1 and 2 as signed hook values, and row 3 as a marker in which
            ' 1 means a sub bar.
            ReDim slotPositions(3, maxSlots)
            ReDim subPositions(3, maxSlots)
            mainSize = mainBarSize
            cornerSize = cornerBarSize
            ' edge 1 is the top of the section and edge 2 the bottom. For each edge, levels 1 to 3
            ' walk from the outer row inward.
            For edge As Integer = 1 To 2

                ' Set Location As Start of Row
                For level As Integer = 1 To 3

                    ' The inner rectangle is the face outline shrunk by hoopOffset on every side.
                    ' With corner 0 at (0, 600), corner 1 at x 400, corner 3 at y 0 and a
                    ' hoopOffset of 40, innerLeft is 40, innerWidth 320, innerTop 560 and
                    ' innerHeight 520. The values depend only on the face, but they are recomputed
                    ' on every pass.
                    innerLeft = cornerPoints(0, 0) + hoopOffset
                    innerWidth = cornerPoints(1, 0) - cornerPoints(0, 0) - hoopOffset * 2
                    innerTop = cornerPoints(0, 1) - hoopOffset
                    innerHeight = cornerPoints(0, 1) - cornerPoints(3, 1) - hoopOffset * 2

                    '  Sets Flat Rebar Locations
                    If level = 1 Then
                        ' Level 1 writes to its own row (1 for the top, 2 for the bottom), so both
                        ' first rows survive for the subcolumn step. Levels 2 and 3 share rows 0
                        ' and 3, which are zeroed up to maxCount before use.
                        rowSlot = edge
                    ElseIf level = 2 Then
                        rowSlot = 0
                        For clearIndex As Integer = 1 To maxCount
                            slotPositions(rowSlot, clearIndex) = 0
                        Next clearIndex
                    ElseIf level = 3 Then
                        rowSlot = 3
                        For clearIndex As Integer = 1 To maxCount
                            slotPositions(rowSlot, clearIndex) = 0
                        Next clearIndex
                    End If


                    '  Set Up Column Info
                    If edge = 1 Then
                        ' Top rows sit below innerTop by one half, two and three and a half times
                        ' the main bar's larger size. With innerTop 560 and a larger size of 25,
                        ' the three row centres are 547.5, 510 and 472.5. topRowLevel keeps the
                        ' first row's y for the sub bars.
                        Select Case level

                            Case 1
                                rowLevel = innerTop - Detail3D.ToLargerBarSize(mainSize) / 2

                                mainCount = barCounts(1)
                                mainDivs = barDivisions(1)
                                cornerCount = barCounts(2)
                                cornerDivs = barDivisions(2)
                                upperY = Detail3D.ToLargerBarSize(mainSize) / 2
                                topRowLevel = rowLevel

                            Case 2
                                rowLevel = innerTop - 2 * Detail3D.ToLargerBarSize(mainSize)

                                mainCount = barCounts(3)
                                mainDivs = barDivisions(3)
                                cornerCount = barCounts(4)
                                cornerDivs = barDivisions(4)
                                upperY = Detail3D.ToLargerBarSize(mainSize) / 2

                            Case 3
                                rowLevel = innerTop - 3.5 * Detail3D.ToLargerBarSize(mainSize)

                                mainCount = barCounts(9)
                                mainDivs = barDivisions(9)
                                cornerCount = barCounts(10)
                                cornerDivs = barDivisions(10)
                                upperY = Detail3D.ToLargerBarSize(mainSize) / 2

                        End Select
                    ElseIf edge = 2 Then
                        ' Bottom rows mirror the top ones: they sit above innerTop - innerHeight
                        ' by the same multiples, and bottomRowLevel keeps the first bottom row's
                        ' y. With innerTop 560, innerHeight 520 and size 25, they are at 52.5, 90
                        ' and 127.5.
                        Select Case level
                            Case 1
                                rowLevel = innerTop - innerHeight + Detail3D.ToLargerBarSize(mainSize) / 2
                                mainCount = barCounts(5)
                                mainDivs = barDivisions(5)
                                cornerCount = barCounts(6)
                                cornerDivs = barDivisions(6)
                                upperY = Detail3D.ToLargerBarSize(mainSize) / 2
                                bottomRowLevel = rowLevel
                            Case 2
                                rowLevel = innerTop - innerHeight + 2 * Detail3D.ToLargerBarSize(mainSize)
                                mainCount = barCounts(7)
                                mainDivs = barDivisions(7)
                                cornerCount = barCounts(8)
                                cornerDivs = barDivisions(8)
                                upperY = Detail3D.ToLargerBarSize(mainSize) / 2
                            Case 3
                                rowLevel = innerTop - innerHeight + 3.5 * Detail3D.ToLargerBarSize(mainSize)
                                mainCount = barCounts(11)
                                mainDivs = barDivisions(11)
                                cornerCount = barCounts(12)
                                cornerDivs = barDivisions(12)
                                upperY = Detail3D.ToLargerBarSize(mainSize) / 2
                        End Select
                    End If

                    ' rowCount is the number of bars in the row, and gridCount is the number of
                    ' equally spaced grid positions those bars may take. A row with no bars skips
                    ' placement entirely, so it adds no mainBars entry.
                    rowCount = mainCount + cornerCount
                    gridCount = mainDivs + cornerDivs
                    If rowCount > 0 Then


                        '  Start First Points and Equal Spacing
                        slotPositions(rowSlot, 1) = innerLeft + Detail3D.ToLargerBarSize(mainSize) / 2


                        ' The first slot always sits half a main size inside innerLeft. With two
                        ' or more bars, slot rowCount sits half a main size inside the right edge,
                        ' and rowSpan is the distance between the two. With innerLeft 40,
                        ' innerWidth 320 and size 25, the ends are 52.5 and 347.5, a span of 295.
                        If rowCount > 1 Then

                            slotPositions(rowSlot, rowCount) = innerLeft + innerWidth - Detail3D.ToLargerBarSize(mainSize) / 2
                            rowSpan = slotPositions(rowSlot, rowCount) - slotPositions(rowSlot, 1)

                            ' slotUsed marks the grid positions that already hold a bar. Both ends
                            ' are marked up front, so the interior loop only looks at positions 2
                            ' to gridCount - 1.
                            ReDim slotUsed(gridCount)
                            slotUsed(1) = 1
                            slotUsed(gridCount) = 1


                            placedCount = 1
                            ' placedCount starts at 1 for the left end. With rowCount 2, neither
                            ' branch below applies, so the loop places nothing.
                            For slot = 2 To gridCount - 1

                                'Special Case All Points
                                If (gridCount - rowCount) = 0 Then

                                    ' When gridCount equals rowCount, every grid position gets a
                                    ' bar at the slot with the same index, spaced
                                    ' rowSpan/(gridCount-1) apart. Four bars over a span of 295
                                    ' land at 52.5, 150.8, 249.2 and 347.5, and placedCount is
                                    ' left at 1.
                                    slotPositions(rowSlot, slot) = slotPositions(rowSlot, 1) + rowSpan * (slot - 1) / (gridCount - 1)
                                    slotUsed(slot) = 1
                                    'Special Case Only Two
                                ElseIf rowCount > 2 Then

                                    ' The step between used grid positions is
                                    ' (gridCount-2)\(rowCount-2), raised by one when that division
                                    ' is not exact. Interior grid indices divisible by the step
                                    ' get bars in the next free slot. For gridCount 7 and rowCount
                                    ' 4, 5\2 = 2 differs from 2.5, so the step is 3; grid
                                    ' positions 3 and 6 are taken and placedCount reaches 3.
                                    If (gridCount - 2) \ (rowCount - 2) = (gridCount - 2) / (rowCount - 2) Then
                                        stepAdjust = 0
                                    Else
                                        stepAdjust = 1
                                    End If
                                    If slot Mod ((gridCount - 2) \ (rowCount - 2) + stepAdjust) = 0 Then

                                        placedCount = placedCount + 1
                                        slotPositions(rowSlot, placedCount) = slotPositions(rowSlot, 1) + rowSpan * (slot - 1) / (gridCount - 1)
                                        slotUsed(slot) = 1

                                    End If
                                End If
                            Next slot


                            'Fix Set Points for eg 3/1
                            If gridCount - rowCount <> 0 Then
' Each pass claims the lowest grid position not yet marked, writes it to the next slot index, then
' jumps to NoChange1. The count test comes after the pass, so one position is claimed whenever the
' grid has more positions than bars. Passes then repeat while placedCount + 1 stays below
' rowCount.
Anchor1:
                                ' Find Next Equal Points
                                For slot = 1 To gridCount

                                    If slotUsed(slot) = 0 Then
                                        placedCount = placedCount + 1
                                        slotPositions(rowSlot, placedCount) = slotPositions(rowSlot, 1) + rowSpan * (slot - 1) / (gridCount - 1)
                                        slotUsed(slot) = 1
                                        GoTo NoChange1
                                    End If

                                Next slot
NoChange1:
                                If placedCount + 1 < rowCount Then
                                    GoTo Anchor1
                                End If
                            End If

                            'Special Case No Equal Spacing (eg 3/3)
                            If (gridCount = 3 Or gridCount = 4) And fixedSpacing = True Then

                                ' With fixedSpacing and a grid of 3 or 4, the computed interior
                                ' points are replaced. Slot 2 goes 2.5 larger sizes right of slot
                                ' 1, and for a grid of 4, slot 3 goes 2.5 sizes left of slot 4;
                                ' with size 25 that is 62.5 in from each end bar. The maxSlots
                                ' checks keep both writes inside the table.
                                If maxSlots >= 3 Then
                                    slotPositions(rowSlot, 2) = slotPositions(rowSlot, 1) + 2.5 * Detail3D.ToLargerBarSize(mainSize)
                                End If
                                If gridCount = 4 Then
                                    If maxSlots >= 4 Then
                                        slotPositions(rowSlot, 3) = slotPositions(rowSlot, 4) - 2.5 * Detail3D.ToLargerBarSize(mainSize)
                                    End If
                                End If

                            End If
                        End If

                        'Make Subcolumn
                        If level = 1 And layoutType > 2 And maxCount > 2 And (edge = subcolumnRow Or (edge = 2 And subcolumnRow = 0)) Then

                            ' Runs at most once per face: on the first row of the edge named by
                            ' subcolumnRow (edge 2 when the counts tie), only when layoutType is
                            ' above 2 and the fuller first row has more than two bars. The two end
                            ' x values of subPositions row 0 are set like the bar ends.
                            ' PlaceBeamPoints then receives both slot tables and both row counts.
                            subPositions(0, 1) = innerLeft + Detail3D.ToLargerBarSize(mainSize) / 2
                            subPositions(0, maxCount) = innerLeft + innerWidth - Detail3D.ToLargerBarSize(mainSize) / 2
                            PlaceBeamPoints(edge, subcolumnRow, layoutType, maxCount, minCount, slotPositions, subPositions)

                        End If


                        '  Make Group
                        slot = 1
                        ' Bars are written in mirror order across the row: half the main bars from
                        ' the left, half the corner bars, the odd corner bar, the odd main bar,
                        ' the other half of the corner bars, then the other half of the main bars.
                        ' With 2 main and 3 corner bars, slots 1 and 5 get main bars and slots 2
                        ' to 4 get corner bars.
                        subSlot = 1
                        halfMain = mainCount \ 2

                        ' The loop bounds are fixed from the current slot on entry, so the loop
                        ' runs halfMain times. On exit, slot is one past its last value, and the
                        ' next group continues from there; a zero count leaves slot unchanged.
                        For slot = slot To slot + halfMain - 1
                            ' Assign Values
                            newIndex = UBound(mainBars, 2) + 1
                            ReDim Preserve mainBars(3, newIndex)

                            ' Row 2 stores half the nominal size, while x and y come from
                            ' positions built on the larger size.
                            mainBars(0, newIndex) = slotPositions(rowSlot, slot)
                            mainBars(1, newIndex) = rowLevel
                            mainBars(2, newIndex) = mainSize / 2

                            ' Row 3 starts as the level number: positive for the top edge and
                            ' negative for the bottom.
                            Select Case edge
                                Case 1
                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = 1
                                        Case 2
                                            mainBars(3, newIndex) = 2
                                        Case 3
                                            mainBars(3, newIndex) = 3
                                    End Select
                                Case 2
                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = -1
                                        Case 2
                                            mainBars(3, newIndex) = -2
                                        Case 3
                                            mainBars(3, newIndex) = -3
                                    End Select
                            End Select

                            ' End slots (1 and rowCount) get a negative half size. In the emitted
                            ' Shukins record this adds 100 to the magnitude of the code.
                            If slot = 1 Or slot = rowCount Then
                                mainBars(2, newIndex) = -mainBars(2, newIndex)
                            End If

                            ' The code's magnitude gains 10 for the first slot, 20 for the last,
                            ' and 1000 for each bar in the row, keeping the edge sign. A top
                            ' first-row bar in slot 1 of a 5-bar row goes 1 → 11 → 5011, and a
                            ' bottom second-row bar in the last slot of 4 goes -2 → -22 → -4022.
                            ' Later tests read the level back with Mod 10.
                            If slot = 1 Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 10)
                            ElseIf slot = rowCount Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 20)
                            End If
                            mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 1000 * rowCount)

                            ' Only first-row bars feed FillNextSlot, with the bar's larger size
                            ' and the running subSlot. At level 1, rowSlot equals edge, so this
                            ' call passes the same first argument as the later groups, which pass
                            ' edge.
                            If level = 1 Then
                                FillNextSlot(rowSlot, slot, maxCount, Detail3D.ToLargerBarSize(mainSize), subSlot, subPositions)
                            End If
                        Next slot


                        ' Corner bars take their half size from cornerSize and otherwise follow
                        ' the same code rules as main bars.
                        halfCorner = cornerCount \ 2
                        For slot = slot To slot + halfCorner - 1
                            'Assign Values
                            newIndex = UBound(mainBars, 2) + 1
                            ReDim Preserve mainBars(3, newIndex)

                            mainBars(0, newIndex) = slotPositions(rowSlot, slot)
                            mainBars(1, newIndex) = rowLevel
                            mainBars(2, newIndex) = cornerSize / 2

                            ' In the first or last slot, the corner bar's x is shifted so that its
                            ' outer face lines up with where a main bar's would be. With larger
                            ' sizes of 25 and 29, a slot-1 corner bar moves 2 to the right.
                            If slot = 1 Then
                                mainBars(0, newIndex) = slotPositions(rowSlot, slot) - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(cornerSize) / 2
                            ElseIf slot = rowCount Then
                                mainBars(0, newIndex) = slotPositions(rowSlot, slot) + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(cornerSize) / 2
                            End If

                            Select Case edge
                                Case 1

                                    ' The y shift applies to every corner bar, not only the end
                                    ' ones. With larger sizes of 25 and 29, a top corner bar sits
                                    ' 2 below the row line and a bottom one 2 above it, so their
                                    ' outer faces match the main bars'.
                                    mainBars(1, newIndex) = rowLevel + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(cornerSize) / 2

                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = 1
                                        Case 2
                                            mainBars(3, newIndex) = 2
                                        Case 3
                                            mainBars(3, newIndex) = 3
                                    End Select
                                Case 2

                                    mainBars(1, newIndex) = rowLevel - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(cornerSize) / 2

                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = -1
                                        Case 2
                                            mainBars(3, newIndex) = -2
                                        Case 3
                                            mainBars(3, newIndex) = -3
                                    End Select

                            End Select

                            If slot = 1 Or slot = rowCount Then
                                mainBars(2, newIndex) = -mainBars(2, newIndex)
                            End If

                            If slot = 1 Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 10)
                            ElseIf slot = rowCount Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 20)
                            End If
                            mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 1000 * rowCount)

                            If level = 1 Then
                                FillNextSlot(edge, slot, maxCount, Detail3D.ToLargerBarSize(cornerSize), subSlot, subPositions)
                            End If
                        Next slot


                        ' cornerCount / 2 differs from cornerCount \ 2 only for odd counts, so
                        ' only an odd count places this extra middle bar. This block is not a
                        ' loop, so slot is advanced by hand.
                        If cornerCount / 2 <> cornerCount \ 2 Then
                            'Assign Values
                            newIndex = UBound(mainBars, 2) + 1
                            ReDim Preserve mainBars(3, newIndex)

                            mainBars(0, newIndex) = slotPositions(rowSlot, slot)
                            mainBars(1, newIndex) = rowLevel
                            mainBars(2, newIndex) = cornerSize / 2

                            If slot = 1 Then
                                mainBars(0, newIndex) = slotPositions(rowSlot, slot) - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(cornerSize) / 2
                            ElseIf slot = rowCount Then
                                mainBars(0, newIndex) = slotPositions(rowSlot, slot) + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(cornerSize) / 2
                            End If

                            Select Case edge
                                Case 1

                                    mainBars(1, newIndex) = rowLevel + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(cornerSize) / 2

                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = 1
                                        Case 2
                                            mainBars(3, newIndex) = 2
                                        Case 3
                                            mainBars(3, newIndex) = 3
                                    End Select
                                Case 2

                                    mainBars(1, newIndex) = rowLevel - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(cornerSize) / 2

                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = -1
                                        Case 2
                                            mainBars(3, newIndex) = -2
                                        Case 3
                                            mainBars(3, newIndex) = -3
                                    End Select

                            End Select

                            If slot = 1 Or slot = rowCount Then
                                mainBars(2, newIndex) = -mainBars(2, newIndex)
                            End If

                            If slot = 1 Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 10)
                            ElseIf slot = rowCount Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 20)
                            End If
                            mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 1000 * rowCount)

                            If level = 1 Then
                                FillNextSlot(edge, slot, maxCount, Detail3D.ToLargerBarSize(cornerSize), subSlot, subPositions)
                            End If
                            slot = slot + 1
                        End If

                        '  Make Last Half
                        If mainCount / 2 <> mainCount \ 2 Then
                            'Assign Values
                            newIndex = UBound(mainBars, 2) + 1
                            ' The odd main bar follows the odd corner bar. With 3 main bars and 1
                            ' corner bar, the order is main, corner, main, main.
                            ReDim Preserve mainBars(3, newIndex)

                            mainBars(0, newIndex) = slotPositions(rowSlot, slot)
                            mainBars(1, newIndex) = rowLevel
                            mainBars(2, newIndex) = mainSize / 2

                            Select Case edge
                                Case 1
                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = 1
                                        Case 2
                                            mainBars(3, newIndex) = 2
                                        Case 3
                                            mainBars(3, newIndex) = 3
                                    End Select
                                Case 2
                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = -1
                                        Case 2
                                            mainBars(3, newIndex) = -2
                                        Case 3
                                            mainBars(3, newIndex) = -3
                                    End Select
                            End Select

                            If slot = 1 Or slot = rowCount Then
                                mainBars(2, newIndex) = -mainBars(2, newIndex)
                            End If

                            If slot = 1 Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 10)
                            ElseIf slot = rowCount Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 20)
                            End If
                            mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 1000 * rowCount)

                            If level = 1 Then
                                FillNextSlot(edge, slot, maxCount, Detail3D.ToLargerBarSize(mainSize), subSlot, subPositions)
                            End If
                            slot = slot + 1
                        End If


                        ' The second halves reuse the same \ 2 counts. Together with the odd bars,
                        ' the row gets exactly mainCount + cornerCount entries, ending at slot
                        ' rowCount.
                        halfCorner = cornerCount \ 2
                        For slot = slot To slot + halfCorner - 1
                            newIndex = UBound(mainBars, 2) + 1
                            ReDim Preserve mainBars(3, newIndex)

                            mainBars(0, newIndex) = slotPositions(rowSlot, slot)
                            mainBars(1, newIndex) = rowLevel
                            mainBars(2, newIndex) = cornerSize / 2

                            If slot = 1 Then
                                mainBars(0, newIndex) = slotPositions(rowSlot, slot) - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(cornerSize) / 2
                            ElseIf slot = rowCount Then
                                mainBars(0, newIndex) = slotPositions(rowSlot, slot) + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(cornerSize) / 2
                            End If

                            Select Case edge
                                Case 1

                                    mainBars(1, newIndex) = rowLevel + Detail3D.ToLargerBarSize(mainSize) / 2 - Detail3D.ToLargerBarSize(cornerSize) / 2

                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = 1
                                        Case 2
                                            mainBars(3, newIndex) = 2
                                        Case 3
                                            mainBars(3, newIndex) = 3
                                    End Select
                                Case 2

                                    mainBars(1, newIndex) = rowLevel - Detail3D.ToLargerBarSize(mainSize) / 2 + Detail3D.ToLargerBarSize(cornerSize) / 2

                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = -1
                                        Case 2
                                            mainBars(3, newIndex) = -2
                                        Case 3
                                            mainBars(3, newIndex) = -3
                                    End Select
                            End Select

                            If slot = 1 Or slot = rowCount Then
                                mainBars(2, newIndex) = -mainBars(2, newIndex)
                            End If

                            If slot = 1 Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 10)
                            ElseIf slot = rowCount Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 20)
                            End If
                            mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 1000 * rowCount)

                            If level = 1 Then
                                FillNextSlot(edge, slot, maxCount, Detail3D.ToLargerBarSize(cornerSize), subSlot, subPositions)
                            End If
                        Next slot

                        halfMain = mainCount \ 2
                        For slot = slot To slot + halfMain - 1
                            newIndex = UBound(mainBars, 2) + 1
                            ReDim Preserve mainBars(3, newIndex)

                            mainBars(0, newIndex) = slotPositions(rowSlot, slot)
                            mainBars(1, newIndex) = rowLevel
                            mainBars(2, newIndex) = mainSize / 2

                            Select Case edge
                                Case 1
                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = 1
                                        Case 2
                                            mainBars(3, newIndex) = 2
                                        Case 3
                                            mainBars(3, newIndex) = 3
                                    End Select
                                Case 2
                                    Select Case level
                                        Case 1
                                            mainBars(3, newIndex) = -1
                                        Case 2
                                            mainBars(3, newIndex) = -2
                                        Case 3
                                            mainBars(3, newIndex) = -3
                                    End Select
                            End Select
                            If slot = 1 Or slot = rowCount Then
                                mainBars(2, newIndex) = -mainBars(2, newIndex)
                            End If

                            If slot = 1 Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 10)
                            ElseIf slot = rowCount Then
                                mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 20)
                            End If
                            mainBars(3, newIndex) = Math.Sign(mainBars(3, newIndex)) * (Math.Abs(mainBars(3, newIndex)) + 1000 * rowCount)

                            If level = 1 Then
                                FillNextSlot(edge, slot, maxCount, Detail3D.ToLargerBarSize(mainSize), subSlot, subPositions)
                            End If

                        Next slot

                    End If


                    'Add Level Two Points
                    If level = 2 And rowCount > 2 Then
                        ' Second and third rows with more than two bars also add one straight line
                        ' across the inner width at the row's y, with half the larger main size as
                        ' the fifth value. The block for level 3 below writes the same values.
                        newIndex = UBound(levelBars, 2) + 1
                        ReDim Preserve levelBars(4, newIndex)
                        levelBars(0, newIndex) = innerLeft + Detail3D.ToLargerBarSize(mainSize) / 2
                        levelBars(1, newIndex) = rowLevel
                        levelBars(2, newIndex) = innerLeft + innerWidth - Detail3D.ToLargerBarSize(mainSize) / 2
                        levelBars(3, newIndex) = rowLevel
                        levelBars(4, newIndex) = Detail3D.ToLargerBarSize(mainSize) / 2
                    End If

                    'Add Level Three Points
                    If level = 3 And rowCount > 2 Then
                        newIndex = UBound(levelBars, 2) + 1
                        ReDim Preserve levelBars(4, newIndex)
                        levelBars(0, newIndex) = innerLeft + Detail3D.ToLargerBarSize(mainSize) / 2
                        levelBars(1, newIndex) = rowLevel

                        levelBars(2, newIndex) = innerLeft + innerWidth - Detail3D.ToLargerBarSize(mainSize) / 2
                        levelBars(3, newIndex) = rowLevel

                        levelBars(4, newIndex) = Detail3D.ToLargerBarSize(mainSize) / 2
                    End If

                    'Make Walled MainColumns Square
                    If rowCount = 1 And layoutType = 1 And top1Count <= 1 And top2Count <= 1 And top3Count <= 1 And bottom1Count <= 1 And bottom2Count <= 1 And bottom3Count <= 1 Then

                        ' When layoutType is 1 and no row holds more than one bar, the single bar
                        ' just written, which newIndex still points at, moves to the middle of the
                        ' face. For the top edge that is the midpoint of corners 0 and 1; for the
                        ' bottom, the midpoint of corners 3 and 2. The same count test later
                        ' switches side bars to the single-line form.
                        If edge = 1 Then
                            mainBars(0, newIndex) = (cornerPoints(0, 0) + cornerPoints(1, 0)) / 2
                        Else
                            mainBars(0, newIndex) = (cornerPoints(3, 0) + cornerPoints(2, 0)) / 2
                        End If

                    End If

                Next level

            Next edge


            ' Sub bars are built only with variable spacing, a layoutType above 2, more than two
            ' bars in the fuller first row and at least one in the other. Marked interior slots
            ' are counted first so the direction can be split. The first subTotal - subTotal\2
            ' marked slots get -1 and the rest get +1: 3 slots give -1, -1, +1, and 4 give -1, -1,
            ' +1, +1.
            If fixedSpacing = False And layoutType > 2 And maxCount > 2 And minCount > 0 Then
                subTotal = 0
                subNumber = 0
                For slot = 2 To maxCount - 1
                    If subPositions(3, slot) = 1 Then
                        subTotal = subTotal + 1
                    End If
                Next slot
                For slot = 2 To maxCount - 1

                    If subPositions(3, slot) = 1 Then
                        subNumber = subNumber + 1
                        If subNumber > subTotal - subTotal \ 2 Then
                            direction = 1
                        Else
                            direction = -1
                        End If
                        ' A negative subPositions(1, slot) lifts the upper end half a size above
                        ' topRowLevel and takes its hook from row 2; otherwise the end sits on
                        ' topRowLevel and takes its hook from row 1. The lower end tests row 2
                        ' instead, drops half a size below bottomRowLevel when that value is
                        ' negative, and then takes its hook from row 1.
                        If subPositions(1, slot) < 0 Then
                            upperX = subPositions(0, slot)
                            upperY = topRowLevel + Detail3D.ToLargerBarSize(mainSize) / 2
                            upperHook = direction * subPositions(2, slot)
                        Else
                            upperX = subPositions(0, slot)
                            upperY = topRowLevel
                            upperHook = direction * subPositions(1, slot)

                        End If

                        If subPositions(2, slot) < 0 Then
                            lowerX = subPositions(0, slot)
                            lowerY = bottomRowLevel - Detail3D.ToLargerBarSize(mainSize) / 2
                            lowerHook = direction * subPositions(1, slot)
                        Else
                            lowerX = subPositions(0, slot)
                            lowerY = bottomRowLevel
                            lowerHook = direction * subPositions(2, slot)
                        End If

                        ' The stored hook is whichever signed value has the larger magnitude. Ties
                        ' go to the lower end's value.
                        If Math.Abs(upperHook) > Math.Abs(lowerHook) Then
                            hookLength = upperHook
                        Else
                            hookLength = lowerHook
                        End If

                        ' Each sub bar is one entry in the shared five-value layout: the upper
                        ' point, the lower point and the hook.
                        newIndex = UBound(subBars, 2) + 1
                        ReDim Preserve subBars(4, newIndex)
                        subBars(0, newIndex) = upperX
                        subBars(1, newIndex) = upperY
                        subBars(2, newIndex) = lowerX
                        subBars(3, newIndex) = lowerY
                        subBars(4, newIndex) = hookLength

                    End If

                Next slot
            End If
            ' A single span, or the second of several spans, records its inner height and width in
            ' SpareValueB and SpareValueA. It also records each face's innerLeft in SpareValueC
            ' (face 0) or SpareValueD (face 1). Any other span replaces innerHeight with
            ' SpareValueB, so its side rows use the height last recorded by such a call instead of
            ' its own.
            If spanCount = 1 Or (spanCount > 1 And spanPosition = 2) Then
                SpareValueB = innerHeight
                SpareValueA = innerWidth
                If faceIndex = 0 Then
                    SpareValueC = innerLeft
                End If
                If faceIndex = 1 Then
                    SpareValueD = innerLeft
                End If
            Else
                innerHeight = SpareValueB
            End If

            ' Side lines run between points half a side size inside each inner edge. sideBarRows
            ' rows divide innerHeight evenly below innerTop: with innerTop 560, innerHeight 520
            ' and 3 rows, the y values are 430, 300 and 170. A row count of 0 adds no side line.
            sideSize = sideBarSize

            Dim sideLeft As Double
            sideLeft = innerLeft + sideSize / 2
            Dim sideRight As Double
            sideRight = innerLeft + innerWidth - sideSize / 2

            For sideRow As Integer = 1 To sideBarRows

                rowLevel = innerTop - innerHeight * sideRow / (sideBarRows + 1)

                newIndex = UBound(sideBars, 2) + 1
                ReDim Preserve sideBars(4, newIndex)
                sideBars(0, newIndex) = sideLeft
                sideBars(1, newIndex) = rowLevel
                sideBars(2, newIndex) = sideRight
                sideBars(3, newIndex) = rowLevel
                sideBars(4, newIndex) = sideSize / 2

            Next sideRow

            ' The per-face arrays are sized once, from face 0's counts, and face 1 is copied into
            ' the same shape. Both faces must therefore produce the same number of entries in each
            ' list.
            If faceIndex = 0 Then
                ReDim mainData(1, 3, UBound(mainBars, 2))
                ReDim levelData(1, 4, UBound(levelBars, 2))
                ReDim subData(1, 4, UBound(subBars, 2))
                ReDim sideData(1, 4, UBound(sideBars, 2))
            End If


            ' Entry 0 of mainData holds no bar, so it carries the face depth from the corner
            ' projection. Later steps read mainData(0,0,0) and mainData(1,0,0) as the near and far
            ' face depths.
            mainData(faceIndex, 0, 0) = depth

            For pointIndex As Integer = 1 To UBound(mainBars, 2)
                For valueIndex As Integer = 0 To 3
                    mainData(faceIndex, valueIndex, pointIndex) = mainBars(valueIndex, pointIndex)
                Next valueIndex

            Next pointIndex

            For pointIndex As Integer = 1 To UBound(levelBars, 2)
                For valueIndex As Integer = 0 To 4
                    levelData(faceIndex, valueIndex, pointIndex) = levelBars(valueIndex, pointIndex)
                Next valueIndex

            Next pointIndex

            For pointIndex As Integer = 1 To UBound(subBars, 2)
                For valueIndex As Integer = 0 To 4
                    subData(faceIndex, valueIndex, pointIndex) = subBars(valueIndex, pointIndex)
                Next valueIndex

            Next pointIndex

            For pointIndex As Integer = 1 To UBound(sideBars, 2)

                For valueIndex As Integer = 0 To 4
                    sideData(faceIndex, valueIndex, pointIndex) = sideBars(valueIndex, pointIndex)
                Next valueIndex

            Next pointIndex

            faceIndex = faceIndex + 1
        Loop While faceIndex <= 1

        ' From here on, face 0 drives the counting and the size lists; faceIndex stays 0 for the
        ' rest of the routine.
        faceIndex = 0
        spanCount = (sectionCode Mod 100) \ 10
        spanPosition = (sectionCode Mod 1000) \ 100
        endCode = sectionCode \ 1000

        ' Projecting the member's start and end with sectionMatrix gives their depths along the
        ' same axis as the face depths. The two planar outputs are discarded into scratchX and
        ' scratchY.
        CoordTool.Observation(startX, startY, startZ, sectionMatrix, scratchX, scratchY, startDepth)
        CoordTool.Observation(endX, endY, endZ, sectionMatrix, scratchX, scratchY, endDepth)



        ' sizes collects each distinct full diameter (twice the absolute half size) of face 0's
        ' main bars in first-seen order, with index 0 left unused. When the search finds no match,
        ' found ends at UBound + 1 and the array grows to that index. Half sizes of 12.5, -12.5
        ' and 11 give sizes 25 and 22.
        Dim sizes(0) As Double

        'Calculate Duplicate Steel
        For barIndex As Integer = 1 To UBound(mainData, 3)
            Dim found As Integer
            For found = 1 To UBound(sizes)
                If sizes(found) = Math.Abs(mainData(faceIndex, 2, barIndex)) * 2 Then Exit For
            Next found
            If found > UBound(sizes) Then
                ReDim Preserve sizes(found)
                sizes(found) = Math.Abs(mainData(faceIndex, 2, barIndex)) * 2
            End If
        Next barIndex

        ' Bars are emitted grouped by size, in the order the sizes were first seen, and within a
        ' size by their position in mainData.
        For sizeIndex As Integer = 1 To UBound(sizes)
            For barIndex As Integer = 1 To UBound(mainData, 3)
                If sizes(sizeIndex) = Math.Abs(mainData(faceIndex, 2, barIndex)) * 2 Then

                    ' Steel Locations From Rotation
                    startFaceDepth = mainData(0, 0, 0)
                    endFaceDepth = mainData(1, 0, 0)


                    ' A top first-row bar at the far end of the member gets an 8-point record with
                    ' a hook past the far face; the far end is end code 2 on a single span, or end
                    ' code 1 on the last of several spans. In Visual Basic, Mod keeps the sign of
                    ' its left operand, so a bottom code such as -5011 gives -1 and never matches
                    ' 1. Only edge 1, level 1 bars enter this branch and the next one.
                    If ((endCode = 2 And spanCount = 1) Or (endCode = 1 And spanCount <> 1 And spanPosition = spanCount)) _
                        And mainData(0, 3, barIndex) Mod 10 = 1 Then

                        ' The far point is pushed past the far face by half of GetBarSpacingFactor
                        ' times the size, while the near point stays on the near face.
                        CoordTool.Observation(mainData(0, 0, barIndex), mainData(0, 1, barIndex), startFaceDepth, globalMatrix, point1X, point1Y, point1Z)

                        CoordTool.Observation(mainData(1, 0, barIndex), mainData(1, 1, barIndex), endFaceDepth + Detail3D.GetBarSpacingFactor(sizes(sizeIndex), 1) * sizes(sizeIndex) / 2, globalMatrix _
                           , point2X, point2Y, point2Z)

                        ' Crossing the vertical (0,0,1) with the beam axis gives a horizontal
                        ' normal, kept in planeA to planeC. Crossing that normal with the axis
                        ' gives dir, which points straight down for a level beam. For an axis of
                        ' (6000, 0, 0), the normal is (0, 6000, 0) and dir is (0, 0, -36000000).
                        dirX = 0
                        dirY = 0
                        dirZ = 1

                        planeA = dirY * (endZ - startZ) - dirZ * (endY - startY)
                        planeB = dirZ * (endX - startX) - dirX * (endZ - startZ)
                        planeC = dirX * (endY - startY) - dirY * (endX - startX)

                        dirX = planeB * (endZ - startZ) - planeC * (endY - startY)
                        dirY = planeC * (endX - startX) - planeA * (endZ - startZ)
                        dirZ = planeA * (endY - startY) - planeB * (endX - startX)

                        baseX = point2X
                        baseY = point2Y
                        baseZ = point2Z
                        ' ShukinN is raised before the array is grown, so the new record sits at
                        ' index ShukinN. BzType comes from shukinType, Kei is the size as text,
                        ' MainPointFlag is the running shukinCount, and MainPointNot is the raw
                        ' sectionCode.
                        shukinCount += 1
                        SourceDetail.ShukinN += 1
                        ReDim Preserve SourceDetail.Shukins(SourceDetail.ShukinN)
                        SourceDetail.Shukins(SourceDetail.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = shukinType}
                        SourceDetail.Shukins(SourceDetail.ShukinN).Kei = sizes(sizeIndex).ToString

                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointFlag = shukinCount
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNot = sectionCode
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNum = 8

                        ' MainPointNum 8 sizes MainPoints to indices 0–8. Points 1 to 8 are
                        ' filled, and index 0 stays empty.
                        ReDim SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNum)

                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = point1X, .y = point1Y, .z = point1Z}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = point2X, .y = point2Y, .z = point2Z}
                        ' Point 3 carries the bar's packed code in x, with the fixed values 5 and
                        ' 90 in y and z. An end-slot bar, marked by its negative half size, has
                        ' 100 added to the code's magnitude, so 5011 becomes 5111.
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3) = New FileFormat.Detail3DPointxStructure With {.x = mainData(0, 3, barIndex), .y = 5, .z = 90}

                        If mainData(0, 2, barIndex) < 0 Then
                            SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x = Math.Sign(SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x) * (Math.Abs(SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x) + 100)
                        End If


                        ' Point 4 is base moved by CalcMove3D using dir and the half spacing
                        ' distance. Point 5 keeps the horizontal normal, and point 6 the unmoved
                        ' base. The next call moves from point 4 by the same distance along the
                        ' beam axis.
                        CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, dirX, dirY, dirZ _
                        , Detail3D.GetBarSpacingFactor(sizes(sizeIndex), 1) * sizes(sizeIndex) / 2 _
                        , bentX, bentY, bentZ)
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(4) = New FileFormat.Detail3DPointxStructure With {.x = bentX, .y = bentY, .z = bentZ}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(5) = New FileFormat.Detail3DPointxStructure With {.x = planeA, .y = planeB, .z = planeC}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(6) = New FileFormat.Detail3DPointxStructure With {.x = baseX, .y = baseY, .z = baseZ}

                        CoordTool.CalcMove3D(bentX, bentY, bentZ, 0, 0, 0, endX - startX, endY - startY, endZ - startZ _
                                         , Detail3D.GetBarSpacingFactor(sizes(sizeIndex), 1) * sizes(sizeIndex) / 2 _
                                         , baseX, baseY, baseZ)

                        '  Find Plane's a,b,c
                        planeA = (corners(7).Y - corners(3).Y) * (corners(2).Z - corners(3).Z) - (corners(7).Z - corners(3).Z) * (corners(2).Y - corners(3).Y)
                        ' This plane contains the edge from corner 3 to corner 2 of the first face
                        ' and corner 3 of the second face (index 7). Its normal is (c7 - c3) × (c2
                        ' - c3), and its offset is the negated dot product of that normal with c3.
                        planeB = (corners(7).Z - corners(3).Z) * (corners(2).X - corners(3).X) - (corners(7).X - corners(3).X) * (corners(2).Z - corners(3).Z)
                        planeC = (corners(7).X - corners(3).X) * (corners(2).Y - corners(3).Y) - (corners(7).Y - corners(3).Y) * (corners(2).X - corners(3).X)
                        '   find d
                        planeD = -(planeA * corners(3).X + planeB * corners(3).Y + planeC * corners(3).Z)

                        ' Find Location of Intersection on face
                        CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX _
                        , baseY + dirY, baseZ + dirZ, planeA, planeB, planeC _
                        , planeD, crossX, crossY, crossZ)

                        ' Point 7 is base after the axial move. Point 8 is the point
                        ' CalcCrossLinePlane returns for the line from base along dir and that
                        ' plane.
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(7) = New FileFormat.Detail3DPointxStructure With {.x = baseX, .y = baseY, .z = baseZ}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(8) = New FileFormat.Detail3DPointxStructure With {.x = crossX, .y = crossY, .z = crossZ}


                    ElseIf ((endCode = 1 And spanCount = 1) Or (endCode = 2 And spanCount <> 1 And spanPosition = 1)) _
                        And mainData(0, 3, barIndex) Mod 10 = 1 Then

                        ' The near-end case mirrors the far-end one: end code 1 on a single span,
                        ' or end code 2 on the first of several spans. The near point is pulled
                        ' back before the near face by the same half spacing distance and base
                        ' starts from it. Point 3 uses the fixed values 3 and -90, and the final
                        ' axial move uses the negated distance.
                        CoordTool.Observation(mainData(0, 0, barIndex), mainData(0, 1, barIndex), startFaceDepth - Detail3D.GetBarSpacingFactor(sizes(sizeIndex), 1) * sizes(sizeIndex) / 2, globalMatrix, point1X, point1Y, point1Z)

                        CoordTool.Observation(mainData(1, 0, barIndex), mainData(1, 1, barIndex), endFaceDepth, globalMatrix, point2X, point2Y, point2Z)

                        dirX = 0
                        dirY = 0
                        dirZ = 1

                        planeA = dirY * (endZ - startZ) - dirZ * (endY - startY)
                        planeB = dirZ * (endX - startX) - dirX * (endZ - startZ)
                        planeC = dirX * (endY - startY) - dirY * (endX - startX)

                        dirX = planeB * (endZ - startZ) - planeC * (endY - startY)
                        dirY = planeC * (endX - startX) - planeA * (endZ - startZ)
                        dirZ = planeA * (endY - startY) - planeB * (endX - startX)

                        baseX = point1X
                        baseY = point1Y
                        baseZ = point1Z
                        shukinCount += 1
                        SourceDetail.ShukinN += 1
                        ReDim Preserve SourceDetail.Shukins(SourceDetail.ShukinN)
                        SourceDetail.Shukins(SourceDetail.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = shukinType}
                        SourceDetail.Shukins(SourceDetail.ShukinN).Kei = sizes(sizeIndex).ToString

                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointFlag = shukinCount
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNot = sectionCode
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNum = 8

                        ReDim SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNum)

                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = point1X, .y = point1Y, .z = point1Z}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = point2X, .y = point2Y, .z = point2Z}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3) = New FileFormat.Detail3DPointxStructure With {.x = mainData(0, 3, barIndex), .y = 3, .z = -90}

                        If mainData(0, 2, barIndex) < 0 Then
                            SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x = Math.Sign(SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x) * (Math.Abs(SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x) + 100)
                        End If

                        CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, dirX, dirY, dirZ, Detail3D.GetBarSpacingFactor(sizes(sizeIndex), 1) * sizes(sizeIndex) / 2, bentX, bentY, bentZ)
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(4) = New FileFormat.Detail3DPointxStructure With {.x = bentX, .y = bentY, .z = bentZ}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(5) = New FileFormat.Detail3DPointxStructure With {.x = planeA, .y = planeB, .z = planeC}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(6) = New FileFormat.Detail3DPointxStructure With {.x = baseX, .y = baseY, .z = baseZ}

                        CoordTool.CalcMove3D(bentX, bentY, bentZ, 0, 0, 0, endX - startX, endY - startY, endZ - startZ _
                                                , -(Detail3D.GetBarSpacingFactor(sizes(sizeIndex), 1) * sizes(sizeIndex)) / 2 _
                                                , baseX, baseY, baseZ)


                        '  Find Plane's a,b,c
                        planeA = (corners(7).Y - corners(3).Y) * (corners(2).Z - corners(3).Z) - (corners(7).Z - corners(3).Z) * (corners(2).Y - corners(3).Y)
                        planeB = (corners(7).Z - corners(3).Z) * (corners(2).X - corners(3).X) - (corners(7).X - corners(3).X) * (corners(2).Z - corners(3).Z)
                        planeC = (corners(7).X - corners(3).X) * (corners(2).Y - corners(3).Y) - (corners(7).Y - corners(3).Y) * (corners(2).X - corners(3).X)
                        '   find d
                        planeD = -(planeA * corners(3).X + planeB * corners(3).Y + planeC * corners(3).Z)

                        ' Find Location of Intersection on face
                        CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX _
                        , baseY + dirY, baseZ + dirZ, planeA, planeB, planeC _
                        , planeD, crossX, crossY, crossZ)


                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(7) = New FileFormat.Detail3DPointxStructure With {.x = baseX, .y = baseY, .z = baseZ}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(8) = New FileFormat.Detail3DPointxStructure With {.x = crossX, .y = crossY, .z = crossZ}

                    Else

                        ' Second-row bars at the far end, whose code magnitude ends in 2 on either
                        ' edge, are cut back. The cutoff sits two thirds of the way from
                        ' startDepth to endDepth, plus 15 sizes further along. With depths 0 and
                        ' 6000 and size 25, it is 4000 + 375 = 4375. A bar whose near face depth
                        ' lies below that gets no record, and a far face depth below it is raised
                        ' to it.
                        If ((endCode = 2 And spanCount = 1) Or (endCode = 1 And spanCount <> 1 And spanPosition = spanCount)) _
                            And Math.Abs(mainData(0, 3, barIndex)) Mod 10 = 2 Then

                            cutoff = startDepth + (endDepth - startDepth) * 2 / 3 + Math.Sign(endDepth - startDepth) * 15 * sizes(sizeIndex)
                            If startFaceDepth < cutoff Then
                                ' The jump adds no record for this bar and skips the two
                                ' assignments to the latest record.
                                GoTo NextWork
                            End If
                            If endFaceDepth < cutoff Then
                                endFaceDepth = cutoff
                            End If

                        ElseIf ((endCode = 1 And spanCount = 1) Or (endCode = 2 And spanCount <> 1 And spanPosition = 1)) _
                            And Math.Abs(mainData(0, 3, barIndex)) Mod 10 = 2 Then

                            ' At the near end, the same rule is mirrored from endDepth. With
                            ' depths 0 and 6000 and size 25, the cutoff is 6000 - 4000 - 375 =
                            ' 1625. A far face depth above it skips the bar, and a near face depth
                            ' above it is lowered to it.
                            cutoff = endDepth + (startDepth - endDepth) * 2 / 3 + Math.Sign(startDepth - endDepth) * 15 * sizes(sizeIndex)
                            If endFaceDepth > cutoff Then
                                GoTo NextWork
                            End If
                            If startFaceDepth > cutoff Then
                                startFaceDepth = cutoff
                            End If

                        End If

                        ' Calc Shukin from Steel
                        CoordTool.Observation(mainData(0, 0, barIndex), mainData(0, 1, barIndex), startFaceDepth, globalMatrix, point1X, point1Y, point1Z)

                        ' Every other bar, including a clamped second-row bar, gets a 3-point
                        ' record. It holds both face points in global coordinates, and point 3
                        ' holds the packed code with y and z starting at 0.
                        CoordTool.Observation(mainData(1, 0, barIndex), mainData(1, 1, barIndex), endFaceDepth, globalMatrix, point2X, point2Y, point2Z)

                        shukinCount += 1
                        SourceDetail.ShukinN += 1
                        ReDim Preserve SourceDetail.Shukins(SourceDetail.ShukinN)
                        SourceDetail.Shukins(SourceDetail.ShukinN) = New FileFormat.Detail3DShukinxStructure With {.BzType = shukinType}
                        SourceDetail.Shukins(SourceDetail.ShukinN).Kei = sizes(sizeIndex).ToString
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointFlag = shukinCount
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNot = sectionCode
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNum = 3
                        ReDim SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(SourceDetail.Shukins(SourceDetail.ShukinN).MainPointNum)

                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure With {.x = point1X, .y = point1Y, .z = point1Z}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure With {.x = point2X, .y = point2Y, .z = point2Z}
                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3) = New FileFormat.Detail3DPointxStructure With {.x = mainData(0, 3, barIndex), .y = 0, .z = 0}

                        'Draw Steel Shape
                        Select Case endCode
                            ' Point 3's y collects shape flags. End code 1 sets 4 on multi-span
                            ' members, plus 2 past the first span, or only 2 on a single span. End
                            ' code 2 sets 2 on multi-span members, plus 4 before the last span, or
                            ' only 4 on a single span. Any other end code leaves y at 0, and end
                            ' code 1 in span 2 of 3 gives 6.
                            Case 1
                                If spanCount <> 1 Then
                                    SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y = SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y Or &H4&

                                    If spanPosition <> 1 Then
                                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y = SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y Or &H2&
                                    End If
                                Else
                                    SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y = SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y Or &H2&
                                End If
                            Case 2
                                If spanCount <> 1 Then
                                    SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y = SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y Or &H2&

                                    If spanPosition <> spanCount Then
                                        SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y = SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y Or &H4&
                                    End If
                                Else
                                    SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y = SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).y Or &H4&
                                End If
                        End Select

                        ' As in the hooked records, an end-slot bar adds 100 to the code's
                        ' magnitude.
                        If mainData(0, 2, barIndex) < 0 Then
                            SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x = Math.Sign(SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x) * (Math.Abs(SourceDetail.Shukins(SourceDetail.ShukinN).MainPoints(3).x) + 100)
                        End If
                    End If
                    ' These two fields are written to the record the branch above added.
                    SourceDetail.Shukins(SourceDetail.ShukinN).TeiIndex = 0
                    SourceDetail.Shukins(SourceDetail.ShukinN).TeiDanmenFlag = sectionCode
NextWork:

                End If
            Next barIndex
        Next sizeIndex

        ' A single SubHoopStp record holds all the sub bars, behind the same gate as the sub-bar
        ' layout. subCount is the upper bound of subData's entry dimension, so both point sets
        ' cover 0..subCount with entry 0 left empty. When no sub bar was produced, Num1 and Num2
        ' are 0 and each set keeps one empty element.
        If fixedSpacing = False And layoutType > 2 And maxCount > 2 And minCount > 0 Then

            Dim hoopIndex As Integer
            ' The record is appended after the current last SubHoopStp entry, so records added by
            ' earlier calls are kept.
            hoopIndex = UBound(SourceDetail.SubHoopStp) + 1
            ReDim Preserve SourceDetail.SubHoopStp(hoopIndex)
            SourceDetail.SubHoopStp(hoopIndex) = New FileFormat.Detail3DSubHoopStpxStructure With {.BzType = shukinType}

            Dim subCount As Integer
            subCount = UBound(subData, 3)
            SourceDetail.SubHoopStp(hoopIndex).Num1 = subCount
            ReDim SourceDetail.SubHoopStp(hoopIndex).StartPoints1(subCount)
            ReDim SourceDetail.SubHoopStp(hoopIndex).EndPoints1(subCount)
            ReDim SourceDetail.SubHoopStp(hoopIndex).Info_XYZ1(subCount)

            SourceDetail.SubHoopStp(hoopIndex).Num2 = subCount
            ReDim SourceDetail.SubHoopStp(hoopIndex).StartPoints2(subCount)
            ReDim SourceDetail.SubHoopStp(hoopIndex).EndPoints2(subCount)
            ReDim SourceDetail.SubHoopStp(hoopIndex).Info_XYZ2(subCount)

            For subIndex As Integer = 1 To UBound(subData, 3)

                ' Set 1 takes face 0's endpoints at the near face depth, and set 2 takes face 1's
                ' at the far face depth. Info x is face 0's signed hook in both sets. Info y is
                ' ToSmallerBarSize of twice the hook magnitude of that set's own face, and Info z
                ' is the span position.
                CoordTool.Observation(subData(0, 0, subIndex), subData(0, 1, subIndex), mainData(0, 0, 0), globalMatrix, start1X, start1Y, start1Z)
                CoordTool.Observation(subData(0, 2, subIndex), subData(0, 3, subIndex), mainData(0, 0, 0), globalMatrix, end1X, end1Y, end1Z)

                CoordTool.Observation(subData(1, 0, subIndex), subData(1, 1, subIndex), mainData(1, 0, 0), globalMatrix, start2X, start2Y, start2Z)
                CoordTool.Observation(subData(1, 2, subIndex), subData(1, 3, subIndex), mainData(1, 0, 0), globalMatrix, end2X, end2Y, end2Z)

                SourceDetail.SubHoopStp(hoopIndex).StartPoints1(subIndex) = New FileFormat.Detail3DPointxStructure With {.x = start1X, .y = start1Y, .z = start1Z}
                SourceDetail.SubHoopStp(hoopIndex).EndPoints1(subIndex) = New FileFormat.Detail3DPointxStructure With {.x = end1X, .y = end1Y, .z = end1Z}
                SourceDetail.SubHoopStp(hoopIndex).Info_XYZ1(subIndex) = New FileFormat.Detail3DPointxStructure With {.x = subData(0, 4, subIndex), .y = Detail3D.ToSmallerBarSize(Math.Abs(subData(0, 4, subIndex) * 2)), .z = spanPosition}


                SourceDetail.SubHoopStp(hoopIndex).StartPoints2(subIndex) = New FileFormat.Detail3DPointxStructure With {.x = start2X, .y = start2Y, .z = start2Z}
                SourceDetail.SubHoopStp(hoopIndex).EndPoints2(subIndex) = New FileFormat.Detail3DPointxStructure With {.x = end2X, .y = end2Y, .z = end2Z}
                SourceDetail.SubHoopStp(hoopIndex).Info_XYZ2(subIndex) = New FileFormat.Detail3DPointxStructure With {.x = subData(0, 4, subIndex), .y = Detail3D.ToSmallerBarSize(Math.Abs(subData(1, 4, subIndex) * 2)), .z = spanPosition}

            Next subIndex
        End If


        sideSize = sideBarSize

        lapLength = 0

        ' The side-bar lap length depends on the side size. Below the GirderGroupHatch MinKEI
        ' threshold it is the fixed KobanHatch Yocho value; otherwise it is KobanHatch Teichaku
        ' times the side size.
        If FileFormat.GirderGroupHatch.Rebar.Hara.MinKEI > sideSize Then
            lapLength = FileFormat.KobanHatch.Rebar.Hara.Yocho
        Else
            lapLength = FileFormat.KobanHatch.Rebar.Hara.Teichaku * sideSize
        End If

        'Calculate Duplicate Steel
        ReDim sizes(0)

        ' Distinct side sizes are gathered from face 0 the same way as main-bar sizes, but from
        ' the stored half size without Abs. Each size then gets its own SubHoopStp record.
        For barIndex As Integer = 1 To UBound(sideData, 3)
            Dim found As Integer
            For found = 1 To UBound(sizes)
                If sizes(found) = sideData(faceIndex, 4, barIndex) * 2 Then Exit For
            Next found
            If found > UBound(sizes) Then
                ReDim Preserve sizes(found)
                sizes(found) = sideData(faceIndex, 4, barIndex) * 2
            End If
        Next barIndex

        For sizeIndex As Integer = 1 To UBound(sizes)

            Dim sideHoopIndex As Integer
            ' BzType is shukinType + 10, which sets side-bar records apart from the sub-bar record
            ' that uses shukinType alone. Both point sets start with one empty element and a count
            ' of 0, then grow by one per side line.
            sideHoopIndex = UBound(SourceDetail.SubHoopStp) + 1
            ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex)
            SourceDetail.SubHoopStp(sideHoopIndex) = New FileFormat.Detail3DSubHoopStpxStructure With {.BzType = shukinType + 10}

            Dim count1 As Integer

            count1 = 0
            SourceDetail.SubHoopStp(sideHoopIndex).Num1 = count1
            ReDim SourceDetail.SubHoopStp(sideHoopIndex).StartPoints1(count1)
            ReDim SourceDetail.SubHoopStp(sideHoopIndex).EndPoints1(count1)
            ReDim SourceDetail.SubHoopStp(sideHoopIndex).Info_XYZ1(count1)
            Dim count2 As Integer
            count2 = 0
            SourceDetail.SubHoopStp(sideHoopIndex).Num2 = count2
            ReDim SourceDetail.SubHoopStp(sideHoopIndex).StartPoints2(count2)
            ReDim SourceDetail.SubHoopStp(sideHoopIndex).EndPoints2(count2)
            ReDim SourceDetail.SubHoopStp(sideHoopIndex).Info_XYZ2(count2)
            For sideIndex As Integer = 1 To UBound(sideData, 3)

                ' Only lines whose size matches this record's size are placed in it.
                If sizes(sizeIndex) = sideData(faceIndex, 4, sideIndex) * 2 Then

                    ' sourceFace picks the face whose heights both ends of the line will share.
                    ' With two spans, span 2 uses face 1 only for end code 1, and other spans use
                    ' face 1 for end codes 0 and 1. With three spans, spans 2 and 3 use face 0 and
                    ' the others face 1. Any other span count uses face 1 only for end code 1. An
                    ' end code outside 0–2 leaves sourceFace as the previous line set it, starting
                    ' from 0.
                    If spanCount = 2 Then
                        If spanPosition = 2 Then
                            Select Case endCode
                                Case 0
                                    sourceFace = 0
                                Case 1
                                    sourceFace = 1
                                Case 2
                                    sourceFace = 0
                            End Select
                        Else
                            Select Case endCode
                                Case 0
                                    sourceFace = 1
                                Case 1
                                    sourceFace = 1
                                Case 2
                                    sourceFace = 0
                            End Select

                        End If

                    ElseIf spanCount = 3 Then

                        If spanPosition = 2 Then
                            sourceFace = 0
                        ElseIf spanPosition = 3 Then
                            sourceFace = 0
                        Else
                            sourceFace = 1
                        End If
                    Else
                        Select Case endCode
                            Case 0
                                sourceFace = 0
                            Case 1
                                sourceFace = 1
                            Case 2
                                sourceFace = 0
                        End Select

                    End If

                    ' Rows 1 and 3 hold the line's two y values. Copying them from sourceFace onto
                    ' the other face, found as Abs(sourceFace - 1), which maps 0 to 1 and 1 to 0,
                    ' makes both ends of the side line share that face's heights.
                    sideData(Math.Abs(sourceFace - 1), 1, sideIndex) = sideData(sourceFace, 1, sideIndex)
                    sideData(Math.Abs(sourceFace - 1), 3, sideIndex) = sideData(sourceFace, 3, sideIndex)
                    ' With layoutType 1 and at most one bar in every row, each side row becomes a
                    ' single line in set 1. Otherwise it becomes two lines: the left ends go to
                    ' set 1 and the right ends to set 2.
                    If layoutType = 1 And top1Count <= 1 And top2Count <= 1 And top3Count <= 1 And bottom1Count <= 1 And bottom2Count <= 1 And bottom3Count <= 1 Then

                        Dim nearAX As Double
                        Dim nearAY As Double
                        Dim nearADepth As Double

                        Dim farAX As Double
                        Dim farAY As Double
                        Dim farADepth As Double

                        Dim nearBX As Double
                        Dim nearBY As Double
                        Dim nearBDepth As Double

                        Dim farBX As Double
                        Dim farBY As Double
                        Dim farBDepth As Double

                        Dim nearMidX As Double
                        Dim nearMidY As Double
                        Dim nearMidDepth As Double
                        Dim farMidX As Double
                        Dim farMidY As Double
                        Dim farMidDepth As Double
                        Dim extension As Double
                        Dim movedX As Double
                        Dim movedY As Double
                        Dim movedDepth As Double


                        ' The near ends lie at face 0's depth and the far ends at face 1's. The
                        ' midpoint of each face's left and right ends is the anchor from which
                        ' that face's left end is moved.
                        nearAX = sideData(0, 0, sideIndex)
                        nearAY = sideData(0, 1, sideIndex)
                        nearADepth = mainData(0, 0, 0)

                        farAX = sideData(1, 0, sideIndex)
                        farAY = sideData(1, 1, sideIndex)
                        farADepth = mainData(1, 0, 0)

                        nearBX = sideData(0, 2, sideIndex)
                        nearBY = sideData(0, 3, sideIndex)
                        nearBDepth = mainData(0, 0, 0)

                        farBX = sideData(1, 2, sideIndex)
                        farBY = sideData(1, 3, sideIndex)
                        farBDepth = mainData(1, 0, 0)

                        'Find Cross Points
                        nearMidX = (nearAX + nearBX) / 2
                        farMidX = (farAX + farBX) / 2
                        nearMidY = (nearAY + nearBY) / 2
                        farMidY = (farAY + farBY) / 2
                        nearMidDepth = (nearADepth + nearBDepth) / 2
                        farMidDepth = (farADepth + farBDepth) / 2

                        'main column
                        If Val(hoopSizeText) <= 16 Then
                            ' The extension is 1.5 times the hoop size up to 16 and 2 times above
                            ' it, less half the larger side size. A hoop of 13 gives 19.5 and one
                            ' of 19 gives 38 before that subtraction.
                            extension = Val(hoopSizeText) * 3 / 2
                        Else
                            extension = Val(hoopSizeText) * 4 / 2
                        End If

                        extension = extension - Detail3D.ToLargerBarSize(sideSize) / 2

                        'Fix Points
                        CoordTool.CalcMove3D(nearMidX, nearMidY, nearMidDepth, nearAX, nearAY, nearADepth, nearBX, nearBY, nearBDepth, extension, movedX, movedY, movedDepth)

                        ' CalcMove3D receives the face midpoint, the line's two ends and the
                        ' extension. Its result replaces the left end point on each face before
                        ' projection.
                        nearAX = movedX
                        nearAY = movedY
                        nearADepth = movedDepth

                        CoordTool.CalcMove3D(farMidX, farMidY, farMidDepth, farAX, farAY, farADepth, farBX, farBY, farBDepth, extension, movedX, movedY, movedDepth)

                        farAX = movedX
                        farAY = movedY
                        farADepth = movedDepth

                        'Fix To Co-ords
                        CoordTool.Observation(nearAX, nearAY, nearADepth, globalMatrix, hoopStartX, hoopStartY, hoopStartZ)
                        CoordTool.Observation(farAX, farAY, farADepth, globalMatrix, hoopEndX, hoopEndY, hoopEndZ)

                        'Rotated
                        rotStartX = hoopStartX
                        ' The ends are copied before any lap is added, so both lap moves read the
                        ' original ends. Without the copy, the end-side move would work from a
                        ' start point that was already extended.
                        rotStartY = hoopStartY
                        rotStartZ = hoopStartZ

                        rotEndX = hoopEndX
                        rotEndY = hoopEndY
                        rotEndZ = hoopEndZ


                        'Add Hara Over
                        If spanPosition = 1 And (Not endCode = 2) Then

                            ' In the first span, unless the end code is 2, the start is extended
                            ' by lapLength using the original start and end. In the last span,
                            ' unless the end code is 1, the end is extended the same way. A single
                            ' span with end code 0 gets both extensions.
                            CoordTool.CalcMove3D(rotStartX, rotStartY, rotStartZ, rotEndX, rotEndY, rotEndZ,
                                       rotStartX, rotStartY, rotStartZ, lapLength, hoopStartX, hoopStartY, hoopStartZ)
                        End If

                        'Add Side Hara Overs
                        If spanPosition = spanCount And (Not endCode = 1) Then

                            CoordTool.CalcMove3D(rotEndX, rotEndY, rotEndZ, rotStartX, rotStartY, rotStartZ,
                                       rotEndX, rotEndY, rotEndZ, lapLength, hoopEndX, hoopEndY, hoopEndZ)

                        End If

                        'Give Dimensions
                        count1 = count1 + 1
                        ' Each line grows set 1 by one element with ReDim Preserve and keeps Num1
                        ' equal to the last index. Info x is the fixed value 2, y is the side size
                        ' and z is the span position.
                        SourceDetail.SubHoopStp(sideHoopIndex).Num1 = count1
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).StartPoints1(count1)
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).EndPoints1(count1)
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).Info_XYZ1(count1)

                        SourceDetail.SubHoopStp(sideHoopIndex).StartPoints1(count1) = New FileFormat.Detail3DPointxStructure With {.x = hoopStartX, .y = hoopStartY, .z = hoopStartZ}
                        SourceDetail.SubHoopStp(sideHoopIndex).EndPoints1(count1) = New FileFormat.Detail3DPointxStructure With {.x = hoopEndX, .y = hoopEndY, .z = hoopEndZ}
                        SourceDetail.SubHoopStp(sideHoopIndex).Info_XYZ1(count1) = New FileFormat.Detail3DPointxStructure With {.x = 2, .y = sideSize, .z = spanPosition}


                    Else

                        'Fix To Co-ords
                        CoordTool.Observation(sideData(0, 0, sideIndex), sideData(0, 1, sideIndex), mainData(0, 0, 0), globalMatrix, hoopStartX, hoopStartY, hoopStartZ)
                        ' Rows other than the single-bar form first project the left ends (rows 0
                        ' and 1) of both faces for set 1, each at its own face depth and under the
                        ' same lap rules.
                        CoordTool.Observation(sideData(1, 0, sideIndex), sideData(1, 1, sideIndex), mainData(1, 0, 0), globalMatrix, hoopEndX, hoopEndY, hoopEndZ)

                        'Rotated
                        rotStartX = hoopStartX
                        rotStartY = hoopStartY
                        rotStartZ = hoopStartZ

                        rotEndX = hoopEndX
                        rotEndY = hoopEndY
                        rotEndZ = hoopEndZ


                        'Add Hara Over
                        If spanPosition = 1 And (Not endCode = 2) Then

                            CoordTool.CalcMove3D(rotStartX, rotStartY, rotStartZ, rotEndX, rotEndY, rotEndZ,
                                       rotStartX, rotStartY, rotStartZ, lapLength, hoopStartX, hoopStartY, hoopStartZ)
                        End If

                        'Add Side Hara Overs
                        If spanPosition = spanCount And (Not endCode = 1) Then

                            CoordTool.CalcMove3D(rotEndX, rotEndY, rotEndZ, rotStartX, rotStartY, rotStartZ,
                                       rotEndX, rotEndY, rotEndZ, lapLength, hoopEndX, hoopEndY, hoopEndZ)

                        End If
                        'Give Dimensions

                        count1 = count1 + 1
                        SourceDetail.SubHoopStp(sideHoopIndex).Num1 = count1
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).StartPoints1(count1)
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).EndPoints1(count1)
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).Info_XYZ1(count1)

                        SourceDetail.SubHoopStp(sideHoopIndex).StartPoints1(count1) = New FileFormat.Detail3DPointxStructure With {.x = hoopStartX, .y = hoopStartY, .z = hoopStartZ}
                        SourceDetail.SubHoopStp(sideHoopIndex).EndPoints1(count1) = New FileFormat.Detail3DPointxStructure With {.x = hoopEndX, .y = hoopEndY, .z = hoopEndZ}
                        SourceDetail.SubHoopStp(sideHoopIndex).Info_XYZ1(count1) = New FileFormat.Detail3DPointxStructure With {.x = 2, .y = sideSize, .z = spanPosition}

                        'Fix To Co-ords
                        CoordTool.Observation(sideData(0, 2, sideIndex), sideData(0, 3, sideIndex), mainData(0, 0, 0), globalMatrix, hoopStartX, hoopStartY, hoopStartZ)
                        ' The right ends (rows 2 and 3) form the row's second line, which goes to
                        ' set 2 through count2 with the same lap rules.
                        CoordTool.Observation(sideData(1, 2, sideIndex), sideData(1, 3, sideIndex), mainData(1, 0, 0), globalMatrix, hoopEndX, hoopEndY, hoopEndZ)

                        'Rotated
                        rotStartX = hoopStartX
                        rotStartY = hoopStartY
                        rotStartZ = hoopStartZ

                        rotEndX = hoopEndX
                        rotEndY = hoopEndY
                        rotEndZ = hoopEndZ


                        'Add Hara Over
                        If spanPosition = 1 And (Not endCode = 2) Then

                            CoordTool.CalcMove3D(rotStartX, rotStartY, rotStartZ, rotEndX, rotEndY, rotEndZ,
                                       rotStartX, rotStartY, rotStartZ, lapLength, hoopStartX, hoopStartY, hoopStartZ)
                        End If

                        'Add Side Hara Overs
                        If spanPosition = spanCount And (Not endCode = 1) Then

                            CoordTool.CalcMove3D(rotEndX, rotEndY, rotEndZ, rotStartX, rotStartY, rotStartZ,
                                       rotEndX, rotEndY, rotEndZ, lapLength, hoopEndX, hoopEndY, hoopEndZ)

                        End If

                        'Give Dimensions
                        count2 = count2 + 1
                        ' Num2 tracks the last filled index of set 2 the same way Num1 does for
                        ' set 1, so the two counts can differ only in the single-bar form, where
                        ' set 2 stays empty.
                        SourceDetail.SubHoopStp(sideHoopIndex).Num2 = count2
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).StartPoints2(count2)
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).EndPoints2(count2)
                        ReDim Preserve SourceDetail.SubHoopStp(sideHoopIndex).Info_XYZ2(count2)

                        SourceDetail.SubHoopStp(sideHoopIndex).StartPoints2(count2) = New FileFormat.Detail3DPointxStructure With {.x = hoopStartX, .y = hoopStartY, .z = hoopStartZ}
                        SourceDetail.SubHoopStp(sideHoopIndex).EndPoints2(count2) = New FileFormat.Detail3DPointxStructure With {.x = hoopEndX, .y = hoopEndY, .z = hoopEndZ}
                        SourceDetail.SubHoopStp(sideHoopIndex).Info_XYZ2(count2) = New FileFormat.Detail3DPointxStructure With {.x = 2, .y = sideSize, .z = spanPosition}


                    End If
                End If
            Next sideIndex

        Next sizeIndex
    End Sub
End Class
End Namespace
