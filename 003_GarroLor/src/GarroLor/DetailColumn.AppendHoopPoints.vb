' Builds bar and tie-line data for the bottom (side 0) and top (side 1) cross sections of a
' member. The results go into the caller's detail record and into _detailResult.SubHoopStp. For
' each side it reads bar counts, diameters and hoop size from FileFormat.ColumnCoreSettings, and
' measures an optional opening from the marks. It then places bars either round a circle or along
' the faces and inner layers of a rectangle. Bars are gathered as nodes through AppendContourNode
' and BuildContourNodes, and tie lines through AppendObservedPolygons. Once both sides are done,
' bottom and top nodes of the same size and relative position are linked and written as straight
' bars between the sections, and unlinked nodes become short bars ending near mid-height.
Namespace GarroLor
    Partial Public Class DetailColumn

        ''' <summary>
        ''' sections(0) and sections(2) are the bottom and top centre points, and sections(1) and
        ''' sections(3) are their sizes (a radius in X when circular); their Z values also serve as
        ''' heights near the end. marks(0) is the origin of the opening measurement and marks(1) and
        ''' marks(2) supply plane normals. marks(3)/(4) and marks(5)/(6) bound the opening in the
        ''' two directions, and Double.MinValue in marks(3).X or marks(5).X means that direction has
        ''' none. sideMode 1 handles only side 1, sideMode 2 only side 0, and any other value both.
        ''' detail and pointFlag accumulate across calls.
        ''' </summary>
        Private Shared Sub AppendHoopPoints(ByVal bzType As Integer, _
                                            ByVal orgRotation As Double, _
                                            ByVal markAxes(,) As Double, _
                                            ByVal outputAxes(,) As Double, _
                                            ByVal danmenFlag As Integer, _
                                            ByVal sections() As Detail3D.Polygon3DStructure_Dbl, _
                                            ByVal marks() As Detail3D.Polygon3DStructure_Dbl, _
                                            ByRef detail As FileFormat.Detail3DArrayxStructure, _
                                            ByRef pointFlag As Integer, _
                                            Optional ByVal sideMode As Integer = 3)

            Dim centerX As Double
            Dim centerY As Double
            Dim centerZ As Double
            Dim sizeX As Double
            Dim sizeY As Double
            Dim x1Main As Integer
            Dim y1Main As Integer
            Dim x2Main As Integer
            Dim y2Main As Integer
            Dim x1Sub As Integer
            Dim y1Sub As Integer
            Dim x2Sub As Integer
            Dim y2Sub As Integer
            Dim mainDia As Double
            Dim subDia As Double
            Dim hoopSize As Double
            Dim refX As Double
            Dim refY As Double
            Dim spanX As Double
            Dim spanY As Double
            Dim markX1 As Double
            Dim markX2 As Double
            Dim markY1 As Double
            Dim markY2 As Double
            Dim crossX As Double
            Dim crossY As Double
            Dim crossZ As Double
            Dim obsX As Double
            Dim obsY As Double
            Dim obsZ As Double
            Dim barDia As Double
            Dim offX As Double
            Dim offY As Double
            Dim offZ As Double
            Dim topStart As Double
            Dim topEnd As Double
            Dim bottomStart As Double
            Dim bottomEnd As Double
            Dim leftStart As Double
            Dim leftEnd As Double
            Dim rightStart As Double
            Dim rightEnd As Double
            Dim hasTop As Integer
            Dim hasBottom As Integer
            Dim hasRight As Integer
            Dim hasLeft As Integer
            Dim arcCount As Integer
            Dim leftX As Double
            Dim lowY As Double
            Dim resultZ As Double
            Dim spanNetX As Double
            Dim spanNetY As Double
            Dim pitchX As Double
            Dim pitchY As Double
            Dim partX As Double
            Dim partY As Double
            Dim yHoopNum As Integer
            Dim xHoopNum As Integer
            Dim hoopX As Double
            Dim hoopY As Double
            Dim bestArc As Integer
            Dim startX As Double
            Dim startY As Double
            Dim startZ As Double
            Dim endX As Double
            Dim endY As Double
            Dim endZ As Double
            Dim vecX As Double
            Dim vecY As Double
            Dim vecZ As Double
            Dim bottomBaseX As Double
            Dim bottomBaseY As Double
            Dim bottomBaseZ As Double
            Dim bottomVecX As Double
            Dim bottomVecY As Double
            Dim bottomVecZ As Double
            Dim bottomPlaneA As Double
            Dim bottomPlaneB As Double
            Dim bottomPlaneC As Double
            Dim bottomPlaneD As Double
            Dim topBaseX As Double
            Dim topBaseY As Double
            Dim topBaseZ As Double
            Dim topVecX As Double
            Dim topVecY As Double
            Dim topVecZ As Double
            Dim topPlaneA As Double
            Dim topPlaneB As Double
            Dim topPlaneC As Double
            Dim topPlaneD As Double
            ' Both node lists are filled per side by AppendContourNode and BuildContourNodes, then
            ' matched to each other after the side loop; bottomNodes belong to side 0 and topNodes
            ' to side 1.
            Dim bottomNodes() As HaikinStructure
            Dim topNodes() As HaikinStructure
            Dim jointPoints() As Detail3D.Polygon3DStructure_Dbl
            Dim hoopName As String
            ' Coordinates of bar rows used later to place tie lines: xPositions holds X values
            ' picked from the rows counted by y1, yPositions holds Y values picked from the rows
            ' counted by x1.
            Dim xPositions() As Double
            Dim yPositions() As Double
            Dim xTotal As Integer
            Dim yTotal As Integer
            Dim xPosCount As Integer
            Dim yPosCount As Integer
            ' Set only when neither direction has an opening; it then reverses the run direction
            ' of the second face in each opposite pair of faces.
            Dim swapEnds As Boolean
            Dim nodeDir As Integer
            Dim nodeType As Integer
            Dim barCount As Integer
            Dim angleStep As Double
            Dim radius As Double
            Dim mainCount As Integer = 0
            Dim subCount As Integer = 0
            Dim barX As Double
            Dim barY As Double
            Dim halfSpan As Double
            Dim markMidY As Double
            Dim markMidX As Double
            Dim circleX As Double
            Dim circleY As Double
            Dim circleR As Double
            Dim assigned As Integer
            Dim rightX As Double
            Dim highY As Double
            Dim hasSideEnds As Integer
            Dim hasTopEnds As Integer
            Dim sideNo As Integer
            Dim sideJoint As Integer
            Dim topJoint As Integer
            Dim endFlag As Integer
            Dim mainNum As Integer
            Dim subNum As Integer
            Dim pathType As Integer
            Dim extraFlag As Integer
            Dim lineStart As Double
            Dim lineEnd As Double
            Dim colStart As Double
            Dim colEnd As Double
            Dim index1 As Integer
            Dim index2 As Integer
            Dim index3 As Integer
            Dim stepNo As Integer
            Dim lineX1 As Double
            Dim lineY1 As Double
            Dim lineX2 As Double
            Dim lineY2 As Double
            Dim groupNo As Integer
            Dim remainder As Integer
            Dim restNum As Integer
            ' One label per side, each built from that side's node list at the end of the side's
            ' pass.
            Dim bottomLabel As String = ""
            Dim topLabel As String = ""

            ' Element 0 of every node array is a placeholder, because every later loop runs from 1
            ' to UBound. An array that still holds only element 0 therefore counts as empty.
            ReDim bottomNodes(0)
            ReDim topNodes(0)
            ' jointPoints(0) is a header rather than a point. X is fixed at 2 here, and Y and Z
            ' later receive the tie-line counts of side 0 and side 1, so real points start at
            ' index 1.
            ReDim jointPoints(0)
            jointPoints(0) = New Detail3D.Polygon3DStructure_Dbl
            jointPoints(0).X = 2

            ' Distinct bar sizes met in either node list, collected after the side loop; index 0
            ' is unused, so the output groups bars by size in first-seen order.
            Dim barSizes() As Integer

            ' Both sides share the same local variables, so each pass reloads every per-side value
            ' in the Select Case below before using it.
            For side As Integer = 0 To 1
                ' Skipping by GoTo also skips BuildDetailLabel for that side, so its label stays
                ' empty.
                If sideMode = 1 And side = 0 Then
                    GoTo NextSide
                End If
                If sideMode = 2 And side = 1 Then
                    GoTo NextSide
                End If
                Select Case side

                    ' Side 0 takes its centre from sections(0), its size from sections(1) and its
                    ' counts from the BKIN/BHOOP settings; side 1 mirrors this with sections(2),
                    ' sections(3) and TKIN/THOOP.
                    Case 0
                        centerX = sections(0).X
                        centerY = sections(0).Y
                        centerZ = sections(0).Z
                        sizeX = sections(1).X
                        sizeY = sections(1).Y
                        x1Main = FileFormat.ColumnCoreSettings.BKIN.x1futo
                        x1Sub = FileFormat.ColumnCoreSettings.BKIN.x1hoso
                        x2Main = FileFormat.ColumnCoreSettings.BKIN.x2futo
                        x2Sub = FileFormat.ColumnCoreSettings.BKIN.x2hoso
                        y1Main = FileFormat.ColumnCoreSettings.BKIN.y1futo
                        y1Sub = FileFormat.ColumnCoreSettings.BKIN.y1hoso
                        y2Main = FileFormat.ColumnCoreSettings.BKIN.y2futo
                        y2Sub = FileFormat.ColumnCoreSettings.BKIN.y2hoso
                        ' Mid(..., 2) drops the first character and Val reads the leading number
                        ' of the rest. For example, text whose remainder is "25" gives 25, and a
                        ' non-numeric remainder gives 0.
                        mainDia = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.FKEI), 2))
                        subDia = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BKIN.HKEI), 2))
                        hoopName = ""
                        Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI), hoopName)
                        ' hoopSize is the thickness taken off each face of the section below,
                        ' after ToLargerBarSize converts the parsed hoop size.
                        hoopSize = Detail3D.ToLargerBarSize(Val(hoopName))
                        ' The reference size is taken from the opposite section, sections(3) for
                        ' side 0 and sections(1) for side 1, and is passed to every node-building
                        ' call of this side.
                        refX = sections(3).X
                        refY = sections(3).Y

                    Case 1
                        centerX = sections(2).X
                        centerY = sections(2).Y
                        centerZ = sections(2).Z
                        sizeX = sections(3).X
                        sizeY = sections(3).Y
                        x1Main = FileFormat.ColumnCoreSettings.TKIN.x1futo
                        x1Sub = FileFormat.ColumnCoreSettings.TKIN.x1hoso
                        x2Main = FileFormat.ColumnCoreSettings.TKIN.x2futo
                        x2Sub = FileFormat.ColumnCoreSettings.TKIN.x2hoso
                        y1Main = FileFormat.ColumnCoreSettings.TKIN.y1futo
                        y1Sub = FileFormat.ColumnCoreSettings.TKIN.y1hoso
                        y2Main = FileFormat.ColumnCoreSettings.TKIN.y2futo
                        y2Sub = FileFormat.ColumnCoreSettings.TKIN.y2hoso
                        mainDia = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.FKEI), 2))
                        subDia = Val(Mid(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TKIN.HKEI), 2))
                        hoopName = ""
                        Detail3D.SplitNumericSuffix(SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI), hoopName)
                        hoopSize = Detail3D.ToLargerBarSize(Val(hoopName))
                        refX = sections(1).X
                        refY = sections(1).Y

                End Select

                ' KEIJYO "0" selects the circular path. Here the stored X size is a radius, so it
                ' is doubled after the hoop is deducted once. Radius 300 with hoopSize 13 gives
                ' (300 - 13) * 2 = 574 as the working diameter in both directions.
                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then

                    refX = refX * 2
                    refY = refX

                    sizeX = (sizeX - hoopSize) * 2
                    sizeY = sizeX

                Else

                    ' Rectangular sections lose one hoop thickness on each face: width 600 with
                    ' hoopSize 13 becomes 574.
                    sizeX = sizeX - hoopSize * 2
                    sizeY = sizeY - hoopSize * 2

                End If

                ' Totals of the outer-layer counts are taken before the counts are consumed by the
                ' corner and joint steps below, so they fix the array sizes and the reserved end
                ' slots.
                xTotal = x1Main + x1Sub
                yTotal = y1Main + y1Sub
                xPosCount = 0
                yPosCount = 0
                ' The sizes are crossed on purpose: xPositions receives X values of bars counted
                ' by y1 and reserves slot yTotal for the right end, and yPositions reserves slot
                ' xTotal for the top end. Slot 0 is unused.
                ReDim xPositions(yTotal + 1)
                ReDim yPositions(xTotal + 1)
                swapEnds = False

                ' Double.MinValue is the sentinel for an absent bounding mark; only when both
                ' directions lack one is the opening ignored and swapEnds set.
                If marks(3).X = Double.MinValue And marks(5).X = Double.MinValue Then
                    swapEnds = True
                Else
                    ' Spans and mark positions are reset here, so a direction without marks
                    ' reports span 0 and leaves the later span tests inactive for it.
                    spanY = 0
                    markY1 = 0
                    markY2 = 0
                    Dim planeConst As Double
                    Dim coefA As Double
                    Dim coefB As Double
                    Dim coefC As Double
                    Dim coefD As Double
                    Dim coefE As Double
                    If marks(3).X <> Double.MinValue Then
                        'marks(1)と下印marks(3)による面と、marks(0)を通る方向markAxes(2)の直線との交点（高さ方向）を求める
                        planeConst = -(marks(1).X * marks(3).X + marks(1).Y * marks(3).Y + marks(1).Z * marks(3).Z)
                        CoordTool.CalcCrossLinePlane(marks(0).X, marks(0).Y, marks(0).Z, marks(0).X + markAxes(2, 1), marks(0).Y + markAxes(2, 2), marks(0).Z + markAxes(2, 3), marks(1).X, marks(1).Y, marks(1).Z, planeConst, crossX, crossY, crossZ)
                        ' The crossing is re-expressed in markAxes coordinates so its position can
                        ' be compared with centerX and centerY further down.
                        CoordTool.Observation(crossX, crossY, crossZ, markAxes, obsX, obsY, obsZ)
                        coefA = 0.0
                        coefB = 1.0
                        coefC = 0.0
                        coefD = 0.0
                        coefE = 0.0
                        ' markY1 is read with the coefficient set 0, 1, 0, 0 and the observed
                        ' point, so it measures along the second mark axis.
                        markY1 = CoordTool.PlanePointDist(coefA, coefB, coefC, coefD, obsX, obsY, coefE)

                        ' The second plane has the same normal marks(1) but passes through
                        ' marks(4), so the two crossings bound the opening along the same line.
                        planeConst = -(marks(1).X * marks(4).X + marks(1).Y * marks(4).Y + marks(1).Z * marks(4).Z)
                        CoordTool.CalcCrossLinePlane(marks(0).X, marks(0).Y, marks(0).Z, marks(0).X + markAxes(2, 1), marks(0).Y + markAxes(2, 2), marks(0).Z + markAxes(2, 3), marks(1).X, marks(1).Y, marks(1).Z, planeConst, crossX, crossY, crossZ)
                        CoordTool.Observation(crossX, crossY, crossZ, markAxes, obsX, obsY, obsZ)
                        coefE = 0.0
                        coefD = 1.0
                        coefC = 0.0
                        coefB = 0.0
                        coefA = 0.0
                        ' The coefficient variables are reloaded and passed in reverse order, so
                        ' this call receives exactly the same values (0, 1, 0, 0 and 0) as the
                        ' call for markY1.
                        markY2 = CoordTool.PlanePointDist(coefE, coefD, coefC, coefB, obsX, obsY, coefA)

                        ' The span is direction-free: crossings at 1200 and 900 give 300 whichever
                        ' mark is higher.
                        spanY = Math.Abs(markY1 - markY2)
                    End If

                    spanX = 0
                    markX1 = 0
                    markX2 = 0
                    ' The X direction mirrors the Y one: the normal is marks(2), the bounding
                    ' points are marks(5) and marks(6), the line runs along markAxes row 1, and
                    ' the coefficient set is 1, 0, 0, 0.
                    If marks(5).X <> Double.MinValue Then
                        'marks(2)と右印marks(5)による面と、marks(0)を通る方向markAxes(1)の直線との交点（幅方向）を求める
                        Dim planeConst2 As Double = -(marks(2).X * marks(5).X + marks(2).Y * marks(5).Y + marks(2).Z * marks(5).Z)
                        CoordTool.CalcCrossLinePlane(marks(0).X, marks(0).Y, marks(0).Z, marks(0).X + markAxes(1, 1), marks(0).Y + markAxes(1, 2), marks(0).Z + markAxes(1, 3), marks(2).X, marks(2).Y, marks(2).Z, planeConst2, crossX, crossY, crossZ)
                        CoordTool.Observation(crossX, crossY, crossZ, markAxes, obsX, obsY, obsZ)
                        coefA = 1.0
                        coefB = 0.0
                        coefC = 0.0
                        coefD = 0.0
                        coefE = 0.0
                        markX1 = CoordTool.PlanePointDist(coefA, coefB, coefC, coefD, obsX, obsY, coefE)

                        planeConst2 = -(marks(2).X * marks(6).X + marks(2).Y * marks(6).Y + marks(2).Z * marks(6).Z)
                        CoordTool.CalcCrossLinePlane(marks(0).X, marks(0).Y, marks(0).Z, marks(0).X + markAxes(1, 1), marks(0).Y + markAxes(1, 2), marks(0).Z + markAxes(1, 3), marks(2).X, marks(2).Y, marks(2).Z, planeConst2, crossX, crossY, crossZ)
                        CoordTool.Observation(crossX, crossY, crossZ, markAxes, obsX, obsY, obsZ)
                        coefE = 1.0
                        coefD = 0.0
                        coefC = 0.0
                        coefB = 0.0
                        coefA = 0.0
                        ' As with markY2, the reversed variable order still passes 1, 0, 0, 0 and
                        ' 0, the same values as for markX1.
                        markX2 = CoordTool.PlanePointDist(coefE, coefD, coefC, coefB, obsX, obsY, coefA)

                        spanX = Math.Abs(markX1 - markX2)
                    End If
                End If

                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then '円形の場合
                    ' An opening whose first crossing lies at or past the lower edge, or whose
                    ' second lies at or past the upper edge, is dropped for that direction. With
                    ' centerX 0 and sizeX 574 the edge is at -287, so markX1 = -300 sets spanX to
                    ' 0.
                    If spanX > 0 And (markX1 <= centerX - sizeX / 2 Or markX2 >= centerX + sizeX / 2) Then
                        spanX = 0
                    End If
                    If spanY > 0 And (markY1 <= centerY - sizeY / 2 Or markY2 >= centerY + sizeY / 2) Then
                        spanY = 0
                    End If
                    ' Every circular bar is created with nodeType 1 and nodeDir 0; only the
                    ' rectangular path varies these per position.
                    nodeType = 1
                    nodeDir = 0
                    If spanX = 0 And spanY = 0 Then

                        ' With no usable opening, x1Main bars are spread evenly round the full
                        ' circle; the y and sub counts are not used on this path.
                        If x1Main > 0 Then
                            barDia = mainDia
                            barCount = x1Main
                        Else
                            barCount = 0
                        End If
                        If barCount > 0 Then
                            angleStep = 2 * Math.PI / barCount
                        Else
                            angleStep = 0
                        End If
                        ' Bar centres sit half a converted bar size inside the working circle, so
                        ' each bar touches the hoop line from inside.
                        radius = sizeX / 2 - Detail3D.ToLargerBarSize(barDia) / 2
                        ' Angles run from one step up to 2π, so the last bar lands at angle 0. For
                        ' 8 bars the step is π/4 and the bars sit at 45°, 90°, … 360°.
                        For barNo As Integer = 1 To barCount
                            mainCount = mainCount + 1
                            barX = centerX + radius * Math.Cos(barNo * angleStep)
                            barY = centerY + radius * Math.Sin(barNo * angleStep)
                            offX = barX - centerX
                            offY = barY - centerY
                            AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        Next barNo

                    Else

                        ' Each arc row stores the bar share in column 0, the start angle in column
                        ' 1, the end angle in column 2 and the length in column 3. Rows 1 to 4 are
                        ' used, one per possible corner overlap.
                        Dim arcs(4, 3) As Double
                        arcCount = 0
                        hasTop = 0
                        hasBottom = 0
                        hasLeft = 0
                        hasRight = 0

                        barDia = mainDia
                        ' The opening is widened on each side by one converted bar size and
                        ' treated as square, using the larger of the two spans, so bars keep clear
                        ' of it in both directions.
                        If spanX > spanY Then
                            halfSpan = spanX / 2 + Detail3D.ToLargerBarSize(barDia)
                        Else
                            halfSpan = spanY / 2 + Detail3D.ToLargerBarSize(barDia)
                        End If
                        markMidY = (markY1 + markY2) / 2
                        markMidX = (markX1 + markX2) / 2
                        circleX = centerX
                        circleY = centerY
                        ' The circle for arc placement is the working diameter halved; the bar
                        ' inset is applied only when positions are computed.
                        circleR = sizeX / 2
                        Dim totalAngle As Double
                        Dim balanced As Integer
                        If spanY <> 0 Then
                            If markMidY + halfSpan < circleY + circleR Then '上向き
                                Dim topAngle As Double = Math.Atan(Math.Abs(markMidY + halfSpan - circleY) / Math.Sqrt(circleR * circleR - (markMidY + halfSpan - circleY) * (markMidY + halfSpan - circleY)))
                                topStart = topAngle
                                topEnd = Math.PI - topAngle
                                ' When the line lies below the centre the arc wraps past both
                                ' horizontal points, so it runs from -angle to π + angle.
                                If markMidY + halfSpan < circleY Then
                                    topStart = -topAngle
                                    topEnd = Math.PI + topAngle
                                End If
                                hasTop = -1
                            End If
                            ' The bottom arc is the part of the circle below y = markMidY -
                            ' halfSpan; if that line is above the centre the arc widens to π -
                            ' angle through 2π + angle.
                            If markMidY - halfSpan > circleY - circleR Then '下向き
                                Dim bottomAngle As Double = Math.Atan(Math.Abs(markMidY - halfSpan - circleY) / Math.Sqrt(circleR * circleR - (markMidY - halfSpan - circleY) * (markMidY - halfSpan - circleY)))
                                bottomStart = Math.PI + bottomAngle
                                bottomEnd = 2 * Math.PI - bottomAngle
                                If markMidY - halfSpan > circleY Then
                                    bottomStart = Math.PI - bottomAngle
                                    bottomEnd = 2 * Math.PI + bottomAngle
                                End If
                                hasBottom = -1
                            End If
                        End If
                        If spanX <> 0 Then
                            ' This arc is the part of the circle on the +X side of x = markMidX +
                            ' halfSpan, centred on angle 0. The angle here is measured from the X
                            ' axis, hence the swapped ratio inside Atan.
                            If markMidX + halfSpan < circleX + circleR Then '左向き
                                Dim leftAngle As Double = Math.Atan(Math.Sqrt(circleR * circleR - (markMidX + halfSpan - circleX) * (markMidX + halfSpan - circleX)) / Math.Abs(markMidX + halfSpan - circleX))
                                leftStart = -leftAngle
                                leftEnd = leftAngle
                                If markMidX + halfSpan < circleX Then
                                    leftStart = -Math.PI + leftAngle
                                    leftEnd = Math.PI - leftAngle
                                End If
                                hasLeft = -1
                            End If
                            ' This arc is the part of the circle on the -X side of x = markMidX -
                            ' halfSpan, centred on π, and it widens to angle … 2π - angle when the
                            ' line is right of the centre.
                            If markMidX - halfSpan > circleX - circleR Then '右向き
                                Dim rightAngle As Double = Math.Atan(Math.Sqrt(circleR * circleR - (markMidX - halfSpan - circleX) * (markMidX - halfSpan - circleX)) / Math.Abs(markMidX - halfSpan - circleX))
                                rightStart = Math.PI - rightAngle
                                rightEnd = Math.PI + rightAngle
                                If markMidX - halfSpan > circleX Then
                                    rightStart = rightAngle
                                    rightEnd = 2 * Math.PI - rightAngle
                                End If
                                hasRight = -1
                            End If
                        End If
                        If arcCount < 4 Then
                            ' An opening in one direction only leaves two separate arcs, one on
                            ' each side of it, kept whole.
                            If spanY <> 0 And spanX = 0 Then
                                If hasTop <> 0 Then
                                    arcCount = arcCount + 1
                                    arcs(arcCount, 1) = topStart : arcs(arcCount, 2) = topEnd
                                End If
                                If hasBottom <> 0 Then
                                    arcCount = arcCount + 1
                                    arcs(arcCount, 1) = bottomStart : arcs(arcCount, 2) = bottomEnd
                                End If
                            ElseIf spanX <> 0 And spanY = 0 Then
                                If hasLeft <> 0 Then
                                    arcCount = arcCount + 1
                                    arcs(arcCount, 1) = leftStart : arcs(arcCount, 2) = leftEnd
                                End If
                                If hasRight <> 0 Then
                                    arcCount = arcCount + 1
                                    arcs(arcCount, 1) = rightStart : arcs(arcCount, 2) = rightEnd
                                End If
                            Else
                                ' An opening in both directions leaves up to four corner arcs.
                                ' Each runs from the start of one arc to the end of its neighbour,
                                ' kept only if that end, wound into range, falls inside the first
                                ' arc.
                                If hasTop <> 0 And hasLeft <> 0 Then
                                    Dim upperLeftEnd As Double = leftEnd
                                    ' The loop winds the end down below the start and adds one
                                    ' turn back, giving the equivalent angle in [start, start +
                                    ' 2π). With topStart 0.5 and leftEnd 1.0 it returns 1.0, and
                                    ' since 0.5 < 1.0 < π - 0.5 the arc 0.5 to 1.0 is kept.
                                    Do Until upperLeftEnd < topStart
                                        upperLeftEnd = upperLeftEnd - 2 * Math.PI
                                    Loop
                                    upperLeftEnd = upperLeftEnd + 2 * Math.PI
                                    If topStart < upperLeftEnd And upperLeftEnd < topEnd Then
                                        arcCount = arcCount + 1
                                        arcs(arcCount, 1) = topStart : arcs(arcCount, 2) = upperLeftEnd
                                    End If
                                End If
                                If hasTop <> 0 And hasRight <> 0 Then
                                    Dim upperRightEnd As Double = topEnd
                                    Do Until upperRightEnd < rightStart
                                        upperRightEnd = upperRightEnd - 2 * Math.PI
                                    Loop
                                    upperRightEnd = upperRightEnd + 2 * Math.PI
                                    ' This pair alone accepts an end equal to the start (<= rather
                                    ' than <), so a zero-length upper-right arc can still be
                                    ' recorded.
                                    If rightStart <= upperRightEnd And upperRightEnd < rightEnd Then
                                        arcCount = arcCount + 1
                                        arcs(arcCount, 1) = rightStart : arcs(arcCount, 2) = upperRightEnd
                                    End If
                                End If
                                If hasBottom <> 0 And hasRight <> 0 Then
                                    Dim lowerRightEnd As Double = rightEnd
                                    Do Until lowerRightEnd < bottomStart
                                        lowerRightEnd = lowerRightEnd - 2 * Math.PI
                                    Loop
                                    lowerRightEnd = lowerRightEnd + 2 * Math.PI
                                    If bottomStart < lowerRightEnd And lowerRightEnd < bottomEnd Then
                                        arcCount = arcCount + 1
                                        arcs(arcCount, 1) = bottomStart : arcs(arcCount, 2) = lowerRightEnd
                                    End If
                                End If
                                If hasBottom <> 0 And hasLeft <> 0 Then
                                    Dim lowerLeftEnd As Double = bottomEnd
                                    Do Until lowerLeftEnd < leftStart
                                        lowerLeftEnd = lowerLeftEnd - 2 * Math.PI
                                    Loop
                                    lowerLeftEnd = lowerLeftEnd + 2 * Math.PI
                                    If leftStart < lowerLeftEnd And lowerLeftEnd < leftEnd Then
                                        arcCount = arcCount + 1
                                        arcs(arcCount, 1) = leftStart : arcs(arcCount, 2) = lowerLeftEnd
                                    End If
                                End If
                            End If
                        End If
                        ' When no arc survives, one arc from 0 to 0 is stored; the normalisation
                        ' below turns it into a full turn, 0 to 2π, so all bars go round the whole
                        ' circle.
                        If arcCount = 0 Then
                            arcCount = 1
                            arcs(arcCount, 1) = 0.0 : arcs(arcCount, 2) = 0.0
                        End If
                        totalAngle = 0
                        ' Starts are moved to 0 or above, and ends past their starts, so lengths
                        ' are positive. An arc from -π/6 to 7π/6 becomes 11π/6 to 19π/6, with
                        ' length 4π/3.
                        For arcNo As Integer = 1 To arcCount '方向と角度の変換
                            Dim startAngle As Double = arcs(arcNo, 1)
                            Do Until startAngle >= 0
                                startAngle = startAngle + 2 * Math.PI
                            Loop
                            Dim endAngle As Double = arcs(arcNo, 2)
                            Do Until endAngle > startAngle
                                endAngle = endAngle + 2 * Math.PI
                            Loop
                            arcs(arcNo, 1) = startAngle
                            arcs(arcNo, 2) = endAngle
                            arcs(arcNo, 3) = endAngle - startAngle
                            totalAngle = totalAngle + arcs(arcNo, 3)
                        Next arcNo

                        assigned = 0
                        For arcNo As Integer = 1 To arcCount
                            ' Bars are shared in proportion to arc length and rounded by CInt,
                            ' which rounds halves to even. Arcs of 1 and 2 radians with x1Main 5
                            ' get 2 and 3; two equal arcs with 5 bars get 2 and 2, and the loop
                            ' below adds the missing one.
                            Dim share As Integer = CInt(arcs(arcNo, 3) * x1Main / totalAngle)
                            arcs(arcNo, 0) = share
                            assigned = assigned + share
                        Next arcNo

                        balanced = 0
                        Do
                            Dim bestRatio As Double
                            ' A shortfall is given, one bar at a time, to the arc with the fewest
                            ' bars per radian. On a tie the first such arc wins because the
                            ' comparison is strict.
                            If x1Main > assigned Then
                                bestRatio = 1000.0
                                For arcNo As Integer = 1 To arcCount
                                    Dim ratio As Double = arcs(arcNo, 0) / arcs(arcNo, 3)
                                    If ratio < bestRatio Then
                                        bestRatio = ratio
                                        bestArc = arcNo
                                    End If
                                Next arcNo
                                arcs(bestArc, 0) = CInt(arcs(bestArc, 0)) + 1
                                assigned = assigned + 1
                            ElseIf x1Main < assigned Then
                                bestRatio = 2 * Math.PI
                                For arcNo As Integer = 1 To arcCount
                                    If arcs(arcNo, 0) <> 0 Then
                                        Dim ratio As Double = arcs(arcNo, 3) / arcs(arcNo, 0)
                                        If ratio < bestRatio Then
                                            bestRatio = ratio
                                            bestArc = arcNo
                                        End If
                                    End If
                                Next arcNo
                                arcs(bestArc, 0) = CInt(arcs(bestArc, 0)) - 1
                                assigned = assigned - 1
                            Else
                                balanced = 1
                                Exit Do
                            End If
                        Loop Until balanced = 1

                        For arcNo As Integer = 1 To arcCount
                            Dim arcFrom As Double = arcs(arcNo, 1)
                            Dim arcTo As Double = arcs(arcNo, 2)
                            ' A single bar is centred on its arc rather than placed at the arc's
                            ' start.
                            If arcs(arcNo, 0) = 1 Then
                                mainCount = mainCount + 1
                                Dim midAngle As Double = (arcFrom + arcTo) / 2
                                barX = circleX + (circleR - Detail3D.ToLargerBarSize(barDia) / 2) * Math.Cos(midAngle)
                                barY = circleY + (circleR - Detail3D.ToLargerBarSize(barDia) / 2) * Math.Sin(midAngle)
                                offX = barX - centerX
                                offY = barY - centerY
                                AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                            ElseIf arcs(arcNo, 0) <> 0 Then
                                Dim divisions As Double
                                ' A full turn is split into as many steps as bars, so no bar
                                ' repeats at 2π. A partial arc is split into one step fewer, so
                                ' bars sit on both ends. For example, 3 bars on 0 to π/2 sit at 0,
                                ' π/4 and π/2.
                                If arcs(arcNo, 3) = 2 * Math.PI Then
                                    divisions = CInt(arcs(arcNo, 0))
                                Else
                                    divisions = CInt(arcs(arcNo, 0)) - 1
                                End If
                                Dim arcStep As Double = arcs(arcNo, 3) / divisions
                                For barNo As Integer = 1 To CInt(arcs(arcNo, 0))
                                    mainCount = mainCount + 1
                                    Dim angle As Double = arcFrom + (barNo - 1) * arcStep
                                    barX = circleX + (circleR - Detail3D.ToLargerBarSize(barDia) / 2) * Math.Cos(angle)
                                    barY = circleY + (circleR - Detail3D.ToLargerBarSize(barDia) / 2) * Math.Sin(angle)
                                    offX = barX - centerX
                                    offY = barY - centerY
                                    AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                                Next barNo
                            End If
                        Next arcNo

                    End If
                Else '角形の場合

                    ' The four outer corners use main bars when both outer counts have at least
                    ' two, otherwise sub bars when both sub counts do; with neither, no corner
                    ' bars are made.
                    If x1Main >= 2 And y1Main >= 2 Then
                        barDia = mainDia
                        nodeType = 0
                        leftX = centerX - sizeX / 2 + Detail3D.ToLargerBarSize(barDia) / 2
                        rightX = centerX + sizeX / 2 - Detail3D.ToLargerBarSize(barDia) / 2
                        lowY = centerY - sizeY / 2 + Detail3D.ToLargerBarSize(barDia) / 2
                        highY = centerY + sizeY / 2 - Detail3D.ToLargerBarSize(barDia) / 2
                        mainCount = mainCount + 4
                        barX = leftX
                        barY = lowY
                        ' Corner offsets are the sign pair of the corner, not distances. nodeDir
                        ' combines face codes used elsewhere here (1 bottom, 2 right, 4 top, 8
                        ' left): 9 = left+bottom, 3 = right+bottom, 12 = left+top, 6 = right+top.
                        offX = -1.0 : offY = -1.0
                        nodeDir = 9
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = rightX
                        barY = lowY
                        offX = 1.0 : offY = -1.0
                        nodeDir = 3
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = leftX
                        barY = highY
                        offX = -1.0 : offY = 1.0
                        nodeDir = 12
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = rightX
                        barY = highY
                        offX = 1.0 : offY = 1.0
                        nodeDir = 6
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)

                        ' Each corner bar counts in both the x1 and the y1 row, so two are removed
                        ' from each. The corner coordinates fill the first slot and the reserved
                        ' end slot of both position arrays.
                        x1Main = x1Main - 2
                        y1Main = y1Main - 2
                        xPosCount = xPosCount + 1
                        yPosCount = yPosCount + 1
                        xPositions(xPosCount) = leftX : xPositions(yTotal) = rightX
                        yPositions(yPosCount) = lowY : yPositions(xTotal) = highY

                    ElseIf x1Sub >= 2 And y1Sub >= 2 Then
                        barDia = subDia
                        nodeType = 0
                        leftX = centerX - sizeX / 2 + Detail3D.ToLargerBarSize(barDia) / 2
                        rightX = centerX + sizeX / 2 - Detail3D.ToLargerBarSize(barDia) / 2
                        lowY = centerY - sizeY / 2 + Detail3D.ToLargerBarSize(barDia) / 2
                        highY = centerY + sizeY / 2 - Detail3D.ToLargerBarSize(barDia) / 2
                        subCount = subCount + 4
                        barX = leftX
                        barY = lowY
                        offX = -1.0 : offY = -1.0
                        nodeDir = 9
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = rightX
                        barY = lowY
                        offX = 1.0 : offY = -1.0
                        nodeDir = 3
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = leftX
                        barY = highY
                        offX = -1.0 : offY = 1.0
                        nodeDir = 12
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = rightX
                        barY = highY
                        offX = 1.0 : offY = 1.0
                        nodeDir = 6
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        ' The sub-bar corners consume the sub counts the same way as main corners
                        ' consume main counts.
                        x1Sub = x1Sub - 2
                        y1Sub = y1Sub - 2
                        xPosCount = xPosCount + 1
                        yPosCount = yPosCount + 1
                        xPositions(xPosCount) = leftX : xPositions(yTotal) = rightX
                        yPositions(yPosCount) = lowY : yPositions(xTotal) = highY

                    End If

                    ' These flags record whether the inner layers exist and whether their corners
                    ' or end bars joined the outer rows; later steps read them to shrink the outer
                    ' runs and to add position entries.
                    hasSideEnds = 0
                    hasTopEnds = 0
                    sideNo = 1
                    sideJoint = 0
                    topJoint = 0

                    Dim cornerType As Integer
                    ' Inner corner bars need at least four inner bars in each direction. Main bars
                    ' are used only when both inner main counts reach four; every other qualifying
                    ' mix, cornerType 0 included, takes the sub-bar branch.
                    If x2Main + x2Sub >= 4 And y2Main + y2Sub >= 4 Then
                        cornerType = 0
                        If x2Main >= 4 And y2Main >= 4 Then
                            cornerType = 1
                        ElseIf x2Main >= 2 And y2Main >= 2 And x2Sub >= 2 And y2Sub >= 2 Then
                            cornerType = 2
                        ElseIf x2Main >= 2 And x2Sub >= 2 And y2Sub >= 4 Then
                            cornerType = 2
                        ElseIf y2Main >= 2 And y2Sub >= 2 And x2Sub >= 4 Then
                            cornerType = 2
                        ElseIf x2Sub >= 4 And y2Sub >= 4 Then
                            cornerType = 2
                        End If
                        If cornerType = 1 Then
                            barDia = mainDia
                            ' Inner bars sit 1.5 converted sizes plus 1.5 diameters in from the
                            ' working face. For a diameter of 25 with converted size L, that is
                            ' 1.5·L + 37.5.
                            leftX = centerX - sizeX / 2 + 1.5 * Detail3D.ToLargerBarSize(mainDia) + 1.5 * mainDia
                            rightX = centerX + sizeX / 2 - 1.5 * Detail3D.ToLargerBarSize(mainDia) - 1.5 * mainDia
                            lowY = centerY - sizeY / 2 + 1.5 * Detail3D.ToLargerBarSize(mainDia) + 1.5 * mainDia
                            highY = centerY + sizeY / 2 - 1.5 * Detail3D.ToLargerBarSize(mainDia) - 1.5 * mainDia
                            mainCount = mainCount + 4
                            x2Main = x2Main - 2
                            y2Main = y2Main - 2
                        Else
                            barDia = subDia
                            leftX = centerX - sizeX / 2 + 1.5 * Detail3D.ToLargerBarSize(subDia) + 1.5 * subDia
                            rightX = centerX + sizeX / 2 - 1.5 * Detail3D.ToLargerBarSize(subDia) - 1.5 * subDia
                            lowY = centerY - sizeY / 2 + 1.5 * Detail3D.ToLargerBarSize(subDia) + 1.5 * subDia
                            highY = centerY + sizeY / 2 - 1.5 * Detail3D.ToLargerBarSize(subDia) - 1.5 * subDia
                            subCount = subCount + 4
                            x2Sub = x2Sub - 2
                            y2Sub = y2Sub - 2
                        End If
                        ' Inner corners use nodeType 32 and set both joint flags, so the outer
                        ' side and top runs later add extra entries to the position arrays.
                        nodeType = 32
                        barX = leftX
                        barY = lowY
                        offX = -1.0 : offY = -1.0
                        nodeDir = 9
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = rightX
                        barY = lowY
                        offX = 1.0 : offY = -1.0
                        nodeDir = 3
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = leftX
                        barY = highY
                        offX = -1.0 : offY = 1.0
                        nodeDir = 12
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        barX = rightX
                        barY = highY
                        offX = 1.0 : offY = 1.0
                        nodeDir = 6
                        AppendContourNode(offX, offY, side, barDia, barX, barY, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        sideJoint = 1
                        topJoint = 1
                    End If

                    ' Inner bars counted by x2 run in two vertical lines near the left and right
                    ' faces (pathType 2). Their existence alone sets hasTopEnds, which later
                    ' narrows the outer top and bottom runs.
                    If x2Main + x2Sub > 0 Then
                        endFlag = 1
                        nodeType = 22
                        hasTopEnds = 1
                        ' The inner lines are placed only when the outer top/bottom rows hold at
                        ' least two bars, and two of those are consumed: main ones if x2Main and
                        ' y1Main allow, otherwise sub ones.
                        If y1Main + y1Sub >= 2 Then
                            If x2Main >= 2 And y1Main >= 2 Then
                                y1Main = y1Main - 2
                                topJoint = 1
                            ElseIf x2Sub >= 2 And y1Sub >= 2 Then
                                y1Sub = y1Sub - 2
                                topJoint = 1
                            End If
                            mainNum = x2Main : subNum = x2Sub
                            ' The run ends sit half a converted bar size inside the faces,
                            ' measured with the main diameter, or with the sub diameter when there
                            ' are no inner main bars.
                            lowY = centerY - sizeY / 2 + Detail3D.ToLargerBarSize(mainDia) / 2
                            highY = centerY + sizeY / 2 - Detail3D.ToLargerBarSize(mainDia) / 2
                            spanNetY = sizeY - Detail3D.ToLargerBarSize(mainDia) - spanY
                            If mainNum = 0 Then
                                lowY = centerY - sizeY / 2 + Detail3D.ToLargerBarSize(subDia) / 2
                                highY = centerY + sizeY / 2 - Detail3D.ToLargerBarSize(subDia) / 2
                                spanNetY = sizeY - Detail3D.ToLargerBarSize(subDia) - spanY
                            End If
                            pathType = 2
                            ' Bars are spaced over the clear length less the opening. With 540
                            ' clear and 4 bars the pitch is 540 / 3 = 180; with two or fewer bars
                            ' the pitch is the whole clear length plus the opening span.
                            If mainNum + subNum > 2 Then
                                pitchY = spanNetY / (mainNum + subNum - 1)
                            Else
                                pitchY = spanNetY + spanY
                            End If
                            extraFlag = 1
                            leftX = centerX - sizeX / 2 + 1.5 * Detail3D.ToLargerBarSize(mainDia) + 1.5 * mainDia
                            rightX = leftX
                            ' partX is the outer edge of the inner line, half a converted bar size
                            ' beyond its centre on the face side.
                            partX = leftX - Detail3D.ToLargerBarSize(mainDia) / 2
                            nodeDir = 8
                            BuildContourNodes(side, mainNum, subNum, pathType, extraFlag, leftX, lowY, rightX, highY, endFlag, sideNo, partX, partY, markX1, markX2, markY1, markY2, spanNetX, spanNetY, pitchX, pitchY, mainCount, subCount, mainDia, subDia, xPosCount, yPosCount, xPositions, yPositions, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                            ' With no openings the right line is built from the opposite end,
                            ' because the Y ends are exchanged between the two calls.
                            If swapEnds Then
                                CoordTool.SwapValue(lowY, highY)
                            End If

                            leftX = centerX + sizeX / 2 - 1.5 * Detail3D.ToLargerBarSize(mainDia) - 1.5 * mainDia
                            rightX = leftX
                            partX = leftX + Detail3D.ToLargerBarSize(mainDia) / 2
                            nodeDir = 2
                            BuildContourNodes(side, mainNum, subNum, pathType, extraFlag, leftX, lowY, rightX, highY, endFlag, sideNo, partX, partY, markX1, markX2, markY1, markY2, spanNetX, spanNetY, pitchX, pitchY, mainCount, subCount, mainDia, subDia, xPosCount, yPosCount, xPositions, yPositions, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        End If
                    End If

                    ' Inner bars counted by y2 mirror the x2 case as two horizontal lines near the
                    ' bottom and top faces (pathType 1, nodeDir 1 and 4), consuming two outer side
                    ' bars and setting hasSideEnds.
                    If y2Main + y2Sub > 0 Then
                        endFlag = 1
                        nodeType = 12
                        hasSideEnds = 1
                        If x1Main + x1Sub >= 2 Then
                            If y2Main >= 2 And x1Main >= 2 Then
                                x1Main = x1Main - 2
                                sideJoint = 1
                            ElseIf y2Sub >= 2 And x1Sub >= 2 Then
                                x1Sub = x1Sub - 2
                                sideJoint = 1
                            End If
                            mainNum = y2Main : subNum = y2Sub
                            leftX = centerX - sizeX / 2 + Detail3D.ToLargerBarSize(mainDia) / 2
                            rightX = centerX + sizeX / 2 - Detail3D.ToLargerBarSize(mainDia) / 2
                            spanNetX = sizeX - Detail3D.ToLargerBarSize(mainDia) - spanX
                            If mainNum = 0 Then
                                leftX = centerX - sizeX / 2 + Detail3D.ToLargerBarSize(subDia) / 2
                                rightX = centerX + sizeX / 2 - Detail3D.ToLargerBarSize(subDia) / 2
                                spanNetX = sizeX - Detail3D.ToLargerBarSize(subDia) - spanX
                            End If
                            pathType = 1
                            If mainNum + subNum > 2 Then
                                pitchX = spanNetX / (mainNum + subNum - 1)
                            Else
                                pitchX = spanNetX + spanX
                            End If
                            extraFlag = 1
                            lowY = centerY - sizeY / 2 + 1.5 * Detail3D.ToLargerBarSize(mainDia) + 1.5 * mainDia
                            highY = lowY
                            partY = lowY - Detail3D.ToLargerBarSize(mainDia) / 2
                            nodeDir = 1
                            BuildContourNodes(side, mainNum, subNum, pathType, extraFlag, leftX, lowY, rightX, highY, endFlag, sideNo, partX, partY, markX1, markX2, markY1, markY2, spanNetX, spanNetY, pitchX, pitchY, mainCount, subCount, mainDia, subDia, xPosCount, yPosCount, xPositions, yPositions, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                            If swapEnds Then
                                CoordTool.SwapValue(leftX, rightX)
                            End If
                            lowY = centerY + sizeY / 2 - 1.5 * Detail3D.ToLargerBarSize(mainDia) - 1.5 * mainDia
                            highY = lowY
                            partY = lowY + Detail3D.ToLargerBarSize(mainDia) / 2
                            nodeDir = 4
                            BuildContourNodes(side, mainNum, subNum, pathType, extraFlag, leftX, lowY, rightX, highY, endFlag, sideNo, partX, partY, markX1, markX2, markY1, markY2, spanNetX, spanNetY, pitchX, pitchY, mainCount, subCount, mainDia, subDia, xPosCount, yPosCount, xPositions, yPositions, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)

                        End If
                    End If

                    ' Outer left and right faces take the remaining x1 bars (nodeType 21, pathType
                    ' 2). They are built after the corner and inner steps because those steps
                    ' reduce x1Main and x1Sub.
                    If x1Main + x1Sub > 0 Then
                        endFlag = 0
                        nodeType = 21
                        mainNum = x1Main : subNum = x1Sub
                        pathType = 2
                        extraFlag = 0
                        ' When inner horizontal lines exist, the run starts two converted sizes in
                        ' from each face instead of half of one, and the clear length loses four
                        ' sizes instead of one.
                        If hasSideEnds = 1 Then
                            spanNetY = sizeY - 4 * Detail3D.ToLargerBarSize(mainDia) - spanY
                            If mainNum + subNum > 2 Then
                                pitchY = spanNetY / (mainNum + subNum - 1)
                            Else
                                pitchY = spanNetY + spanY
                            End If
                            lowY = centerY - sizeY / 2 + 2 * Detail3D.ToLargerBarSize(mainDia)
                            highY = centerY + sizeY / 2 - 2 * Detail3D.ToLargerBarSize(mainDia)
                        Else
                            spanNetY = sizeY - Detail3D.ToLargerBarSize(mainDia) - spanY
                            If mainNum + subNum > 2 Then
                                pitchY = spanNetY / (mainNum + subNum - 1)
                            Else
                                pitchY = spanNetY + spanY
                            End If
                            lowY = centerY - sizeY / 2 + Detail3D.ToLargerBarSize(mainDia) / 2
                            highY = centerY + sizeY / 2 - Detail3D.ToLargerBarSize(mainDia) / 2
                        End If
                        ' When inner bars joined the sides, the run's low end is added as one more
                        ' Y row for the tie lines.
                        If sideJoint = 1 Then
                            yPosCount = yPosCount + 1
                            yPositions(yPosCount) = lowY
                        End If
                        leftX = centerX - sizeX / 2 + Detail3D.ToLargerBarSize(mainDia) / 2
                        rightX = leftX
                        partX = centerX - sizeX / 2
                        sideNo = 0
                        nodeDir = 8
                        BuildContourNodes(side, mainNum, subNum, pathType, extraFlag, leftX, lowY, rightX, highY, endFlag, sideNo, partX, partY, markX1, markX2, markY1, markY2, spanNetX, spanNetY, pitchX, pitchY, mainCount, subCount, mainDia, subDia, xPosCount, yPosCount, xPositions, yPositions, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        ' The counter is advanced only up to xTotal, the reserved top-end slot, so
                        ' it never passes that slot.
                        If yPosCount < xTotal Then
                            yPosCount = yPosCount + 1
                        End If

                        ' The matching high end fills the slot just reached, and the counter
                        ' advances again within the same cap.
                        If sideJoint = 1 Then
                            yPositions(yPosCount) = highY
                            If yPosCount < xTotal Then
                                yPosCount = yPosCount + 1
                            End If
                        End If
                        If swapEnds Then
                            CoordTool.SwapValue(lowY, highY)
                        End If
                        leftX = centerX + sizeX / 2 - Detail3D.ToLargerBarSize(mainDia) / 2
                        rightX = leftX
                        pathType = 2
                        partX = centerX + sizeX / 2
                        sideNo = 1
                        nodeDir = 2
                        BuildContourNodes(side, mainNum, subNum, pathType, extraFlag, leftX, lowY, rightX, highY, endFlag, sideNo, partX, partY, markX1, markX2, markY1, markY2, spanNetX, spanNetY, pitchX, pitchY, mainCount, subCount, mainDia, subDia, xPosCount, yPosCount, xPositions, yPositions, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)

                    End If

                    ' Outer bottom and top faces mirror the side faces with the remaining y1 bars
                    ' (nodeType 11, pathType 1), narrowed when hasTopEnds is set and extending
                    ' xPositions when topJoint is set.
                    If y1Main + y1Sub > 0 Then
                        endFlag = 0
                        nodeType = 11
                        mainNum = y1Main : subNum = y1Sub
                        pathType = 1
                        extraFlag = 0
                        If hasTopEnds = 1 Then
                            spanNetX = sizeX - 4 * Detail3D.ToLargerBarSize(mainDia) - spanX
                            If mainNum + subNum > 2 Then
                                pitchX = spanNetX / (mainNum + subNum - 1)
                            Else
                                pitchX = spanNetX + spanX
                            End If
                            leftX = centerX - sizeX / 2 + 2 * Detail3D.ToLargerBarSize(mainDia)
                            rightX = centerX + sizeX / 2 - 2 * Detail3D.ToLargerBarSize(mainDia)
                        Else
                            spanNetX = sizeX - Detail3D.ToLargerBarSize(mainDia) - spanX
                            If mainNum + subNum > 2 Then
                                pitchX = spanNetX / (mainNum + subNum - 1)
                            Else
                                pitchX = spanNetX + spanX
                            End If
                            leftX = centerX - sizeX / 2 + Detail3D.ToLargerBarSize(mainDia) / 2
                            rightX = centerX + sizeX / 2 - Detail3D.ToLargerBarSize(mainDia) / 2
                        End If
                        If topJoint = 1 Then
                            xPosCount = xPosCount + 1
                            xPositions(xPosCount) = leftX
                        End If
                        sideNo = 0
                        lowY = centerY - sizeY / 2 + Detail3D.ToLargerBarSize(mainDia) / 2
                        highY = lowY
                        partY = centerY - sizeY / 2
                        nodeDir = 1
                        BuildContourNodes(side, mainNum, subNum, pathType, extraFlag, leftX, lowY, rightX, highY, endFlag, sideNo, partX, partY, markX1, markX2, markY1, markY2, spanNetX, spanNetY, pitchX, pitchY, mainCount, subCount, mainDia, subDia, xPosCount, yPosCount, xPositions, yPositions, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)
                        If xPosCount < yTotal Then
                            xPosCount = xPosCount + 1
                        End If

                        If topJoint = 1 Then
                            xPositions(xPosCount) = rightX
                            If xPosCount < yTotal Then
                                xPosCount = xPosCount + 1
                            End If
                        End If
                        If swapEnds Then
                            CoordTool.SwapValue(leftX, rightX)
                        End If
                        sideNo = 1
                        lowY = centerY + sizeY / 2 - Detail3D.ToLargerBarSize(mainDia) / 2
                        highY = lowY
                        partY = centerY + sizeY / 2
                        nodeDir = 4
                        BuildContourNodes(side, mainNum, subNum, pathType, extraFlag, leftX, lowY, rightX, highY, endFlag, sideNo, partX, partY, markX1, markX2, markY1, markY2, spanNetX, spanNetY, pitchX, pitchY, mainCount, subCount, mainDia, subDia, xPosCount, yPosCount, xPositions, yPositions, centerX, centerY, refX, refY, nodeType, nodeDir, bottomNodes, topNodes)

                    End If

                    ' The hoop counts choose how many interior tie lines each direction gets.
                    ' Counts below 3 match no case below, so no interior lines are made.
                    Select Case side
                        Case 0
                            xHoopNum = FileFormat.ColumnCoreSettings.BHOOP.XNUM
                            yHoopNum = FileFormat.ColumnCoreSettings.BHOOP.YNUM
                        Case 1
                            xHoopNum = FileFormat.ColumnCoreSettings.THOOP.XNUM
                            yHoopNum = FileFormat.ColumnCoreSettings.THOOP.YNUM
                    End Select

                    ' Horizontal tie lines span from the first to the reserved last X position, at
                    ' heights picked from yPositions.
                    pathType = 0
                    lineStart = xPositions(1)
                    lineEnd = xPositions(yTotal)
                    Select Case xHoopNum
                        ' One line at the middle row: n = 5 uses index 3, and n = 6 uses index 3.
                        Case 3

                            If yPosCount >= 3 Then
                                ' Comparing real division with integer division tests whether the
                                ' count is odd.
                                If (yPosCount / 2) <> (yPosCount \ 2) Then
                                    index1 = (yPosCount \ 2) + 1
                                    hoopY = yPositions(index1)
                                Else
                                    index1 = yPosCount \ 2
                                    hoopY = yPositions(index1)
                                End If
                                lineX1 = lineStart
                                lineY1 = hoopY
                                lineX2 = lineEnd
                                lineY2 = hoopY
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                            End If

                        ' Two lines are placed near the thirds. n = 4 gives rows 2 and 3, n = 5
                        ' gives 2 and 4, n = 7 gives 3 and 5, and n = 8 gives 3 and 6. Every
                        ' remainder gives the same first index.
                        Case 4

                            If yPosCount >= 4 Then
                                groupNo = (yPosCount - 1) \ 3
                                remainder = yPosCount - 1 - groupNo * 3
                                Select Case remainder
                                    Case 0
                                        index1 = 1 + groupNo
                                        hoopY = yPositions(index1)
                                    Case 1
                                        index1 = 1 + groupNo
                                        hoopY = yPositions(index1)
                                    Case 2
                                        index1 = 1 + groupNo
                                        hoopY = yPositions(index1)
                                End Select
                                lineX1 = lineStart
                                lineY1 = hoopY
                                lineX2 = lineEnd
                                lineY2 = hoopY
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)

                                Select Case remainder
                                    Case 0
                                        index2 = 1 + groupNo * 2
                                        hoopY = yPositions(index2)
                                    Case 1
                                        index2 = 1 + groupNo * 2 + 1
                                        hoopY = yPositions(index2)
                                    Case 2
                                        index2 = 1 + groupNo * 2 + 1
                                        hoopY = yPositions(index2)
                                End Select
                                lineX1 = lineStart
                                lineY1 = hoopY
                                lineX2 = lineEnd
                                lineY2 = hoopY
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)

                            End If
                            ' With exactly three rows a single line goes on the middle one.
                            If yPosCount = 3 Then
                                hoopY = yPositions(2)
                                lineX1 = lineStart
                                lineY1 = hoopY
                                lineX2 = lineEnd
                                lineY2 = hoopY
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                            End If

                        ' Up to three lines: the middle row, the middle of rows 1 … middle, and
                        ' the middle of rows middle … n. For n = 9 the rows are 5, 3 and 7; for n
                        ' = 7 they are 4, 2 and 5.
                        Case 5

                            If yPosCount >= 3 Then

                                If (yPosCount / 2) <> (yPosCount \ 2) Then
                                    index1 = (yPosCount \ 2) + 1
                                    hoopY = yPositions(index1)
                                Else
                                    index1 = yPosCount \ 2
                                    hoopY = yPositions(index1)
                                End If
                                lineX1 = lineStart
                                lineY1 = hoopY
                                lineX2 = lineEnd
                                lineY2 = hoopY
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)

                                If index1 >= 3 Then
                                    If (index1 / 2) <> (index1 \ 2) Then
                                        index2 = (index1 \ 2) + 1
                                        hoopY = yPositions(index2)
                                    Else
                                        index2 = index1 \ 2
                                        hoopY = yPositions(index2)
                                    End If
                                    lineX1 = lineStart
                                    lineY1 = hoopY
                                    lineX2 = lineEnd
                                    lineY2 = hoopY
                                    AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                                End If

                                ' restNum counts the rows from the middle one to the last, both
                                ' included.
                                restNum = yPosCount - index1 + 1
                                If restNum >= 3 Then
                                    If (restNum / 2) <> (restNum \ 2) Then
                                        index3 = index1 + (restNum \ 2)
                                        hoopY = yPositions(index3)
                                    Else
                                        index3 = index1 - 1 + (restNum \ 2)
                                        hoopY = yPositions(index3)
                                    End If
                                    lineX1 = lineStart
                                    lineY1 = hoopY
                                    lineX2 = lineEnd
                                    lineY2 = hoopY
                                    AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                                End If
                            End If

                        ' Lines are laid from both ends inward, alternating, until xHoopNum - 2
                        ' have been placed or the indices meet. xHoopNum 6 with 8 rows gives rows
                        ' 2, 7, 3 and 6.
                        Case Is > 5
                            stepNo = 0
                            index1 = 1
                            index2 = yPosCount
                            For hoopNo As Integer = 1 To xHoopNum - 2
                                stepNo = stepNo + 1
                                If stepNo <= xHoopNum - 2 Then
                                    index1 = index1 + 1
                                    If index1 < index2 Then
                                        hoopY = yPositions(index1)
                                        lineX1 = lineStart
                                        lineY1 = hoopY
                                        lineX2 = lineEnd
                                        lineY2 = hoopY
                                        AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                                    End If
                                End If

                                stepNo = stepNo + 1
                                If stepNo <= xHoopNum - 2 Then
                                    index2 = index2 - 1
                                    If index2 > index1 Then
                                        hoopY = yPositions(index2)
                                        lineX1 = lineStart
                                        lineY1 = hoopY
                                        lineX2 = lineEnd
                                        lineY2 = hoopY
                                        AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                                    End If
                                End If
                            Next hoopNo
                    End Select

                    ' Vertical tie lines mirror the horizontal ones: they span from the first to
                    ' the reserved last Y position at X values picked from xPositions, counted by
                    ' yHoopNum.
                    pathType = 1
                    colStart = yPositions(1)
                    colEnd = yPositions(xTotal)
                    Select Case yHoopNum
                        Case 3
                            If xPosCount >= 3 Then
                                If (xPosCount / 2) <> (xPosCount \ 2) Then
                                    index1 = (xPosCount \ 2) + 1
                                    hoopX = xPositions(index1)
                                Else
                                    index1 = xPosCount \ 2
                                    hoopX = xPositions(index1)
                                End If
                                lineX1 = hoopX
                                lineY1 = colStart
                                lineX2 = hoopX
                                lineY2 = colEnd
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                            End If

                        Case 4

                            If xPosCount >= 4 Then
                                groupNo = (xPosCount - 1) \ 3
                                remainder = xPosCount - 1 - groupNo * 3

                                Select Case remainder
                                    Case 0
                                        index1 = 1 + groupNo
                                        hoopX = xPositions(index1)
                                    Case 1
                                        index1 = 1 + groupNo
                                        hoopX = xPositions(index1)
                                    Case 2
                                        index1 = 1 + groupNo
                                        hoopX = xPositions(index1)
                                End Select
                                lineX1 = hoopX
                                lineY1 = colStart
                                lineX2 = hoopX
                                lineY2 = colEnd
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)

                                Select Case remainder
                                    Case 0
                                        index2 = 1 + groupNo * 2
                                        hoopX = xPositions(index2)
                                    Case 1
                                        index2 = 1 + groupNo * 2 + 1
                                        hoopX = xPositions(index2)
                                    Case 2
                                        index2 = 1 + groupNo * 2 + 1
                                        hoopX = xPositions(index2)
                                End Select
                                lineX1 = hoopX
                                lineY1 = colStart
                                lineX2 = hoopX
                                lineY2 = colEnd
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)

                            End If
                            If xPosCount = 3 Then
                                hoopX = xPositions(2)
                                lineX1 = hoopX
                                lineY1 = colStart
                                lineX2 = hoopX
                                lineY2 = colEnd
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                            End If

                        ' Up to three vertical lines: the middle entry, the middle of the lower
                        ' part and the middle of the upper part. For n = 9 the entries are 5, 3
                        ' and 7; for n = 7 they are 4, 2 and 6.
                        Case 5

                            If xPosCount >= 3 Then

                                If (xPosCount / 2) <> (xPosCount \ 2) Then
                                    index1 = (xPosCount \ 2) + 1
                                    hoopX = xPositions(index1)
                                Else
                                    index1 = xPosCount \ 2
                                    hoopX = xPositions(index1)
                                End If
                                lineX1 = hoopX
                                lineY1 = colStart
                                lineX2 = hoopX
                                lineY2 = colEnd
                                AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)

                                If index1 >= 3 Then
                                    If (index1 / 2) <> (index1 \ 2) Then
                                        index2 = (index1 \ 2) + 1
                                        hoopX = xPositions(index2)
                                    Else
                                        index2 = index1 \ 2
                                        hoopX = xPositions(index2)
                                    End If
                                    lineX1 = hoopX
                                    lineY1 = colStart
                                    lineX2 = hoopX
                                    lineY2 = colEnd
                                    AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                                End If

                                restNum = xPosCount - index1 + 1
                                If restNum >= 3 Then
                                    If (restNum / 2) <> (restNum \ 2) Then
                                        index3 = index1 + (restNum \ 2)
                                        hoopX = xPositions(index3)
                                    Else
                                        index3 = index1 + (restNum \ 2)
                                        hoopX = xPositions(index3)
                                    End If
                                    lineX1 = hoopX
                                    lineY1 = colStart
                                    lineX2 = hoopX
                                    lineY2 = colEnd
                                    AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                                End If
                            End If

                        ' As for the horizontal lines, positions are taken alternately from both
                        ' ends until yHoopNum - 2 lines exist or the indices cross.
                        Case Is > 5
                            stepNo = 0
                            index1 = 1
                            index2 = xPosCount
                            For hoopNo As Integer = 1 To yHoopNum - 2
                                stepNo = stepNo + 1
                                If stepNo <= yHoopNum - 2 Then
                                    index1 = index1 + 1
                                    If index1 < index2 Then
                                        hoopX = xPositions(index1)
                                        lineX1 = hoopX
                                        lineY1 = colStart
                                        lineX2 = hoopX
                                        lineY2 = colEnd
                                        AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                                    End If
                                End If

                                stepNo = stepNo + 1
                                If stepNo <= yHoopNum - 2 Then
                                    index2 = index2 - 1
                                    If index2 > index1 Then
                                        hoopX = xPositions(index2)
                                        lineX1 = hoopX
                                        lineY1 = colStart
                                        lineX2 = hoopX
                                        lineY2 = colEnd
                                        AppendObservedPolygons(side, mainDia, subDia, pathType, centerZ, outputAxes, lineX1, lineY1, lineX2, lineY2, jointPoints, bottomNodes, topNodes)
                                    End If
                                End If
                            Next hoopNo

                    End Select

                    ' The header records line counts, using the read-back at the end, which takes
                    ' three points per line. If side 0 ends with 9 points, Y = 3; if the total
                    ' then reaches 21 points, side 1's Z = 7 - 3 = 4. This runs only on the
                    ' rectangular path, the only path that adds tie lines.
                    Select Case side
                        Case 0
                            jointPoints(0).Y = UBound(jointPoints) \ 3
                        Case 1
                            jointPoints(0).Z = (UBound(jointPoints) \ 3) - jointPoints(0).Y
                    End Select

                End If

                ' The label for each side is built from that side's node list once all its bars
                ' exist.
                Select Case side
                    Case 0
                        BuildDetailLabel(mainDia, subDia, bottomNodes, bottomLabel)
                    Case 1
                        BuildDetailLabel(mainDia, subDia, topNodes, topLabel)
                End Select

NextSide:

            Next side

            ' After both sides, the bar sizes are gathered and nodes are paired across sections;
            ' the order matters, because the output loop below depends on both barSizes and the
            ' pairing flags.
            ReDim barSizes(0)
            For mIdx As Integer = 1 To UBound(bottomNodes) '重複を避ける
                Dim sizeIdx As Integer
                For sizeIdx = 1 To UBound(barSizes)
                    ' Sizes are compared as integers, so node sizes that round to the same CInt
                    ' value count as one size.
                    If barSizes(sizeIdx) = CInt(bottomNodes(mIdx).KEI) Then
                        Exit For
                    End If
                Next sizeIdx
                If sizeIdx > UBound(barSizes) Then
                    ReDim Preserve barSizes(UBound(barSizes) + 1)
                    barSizes(UBound(barSizes)) = CInt(bottomNodes(mIdx).KEI)
                End If
                ' A bottom node is paired with a top node that is still free, has the same integer
                ' size, and has KX and KY equal within 0.00001. KX and KY are the node positions
                ' relative to the section size, as their use further down shows.
                Select Case bottomNodes(mIdx).Flag
                    Case 0
                        For nIdx As Integer = 1 To UBound(topNodes)
                            Select Case topNodes(nIdx).Flag
                                Case 0
                                    If CInt(bottomNodes(mIdx).KEI) = CInt(topNodes(nIdx).KEI) And _
                                       Math.Abs(bottomNodes(mIdx).KX - topNodes(nIdx).KX) < 0.00001 And _
                                       Math.Abs(bottomNodes(mIdx).KY - topNodes(nIdx).KY) < 0.00001 Then
                                        ' Each side stores the other's 1-based index in Flag, so a
                                        ' positive Flag means paired and 0 means free.
                                        bottomNodes(mIdx).Flag = nIdx
                                        topNodes(nIdx).Flag = mIdx
                                    End If
                            End Select
                        Next nIdx
                End Select
            Next mIdx

            ' The same search is repeated from the top side, so top nodes still free after the
            ' first pass get another chance against free bottom nodes.
            For nIdx As Integer = 1 To UBound(topNodes)
                Dim sizeIdx As Integer
                For sizeIdx = 1 To UBound(barSizes)
                    If barSizes(sizeIdx) = CInt(topNodes(nIdx).KEI) Then
                        Exit For
                    End If
                Next sizeIdx
                If sizeIdx > UBound(barSizes) Then
                    ReDim Preserve barSizes(UBound(barSizes) + 1)
                    barSizes(UBound(barSizes)) = CInt(topNodes(nIdx).KEI)
                End If
                Select Case topNodes(nIdx).Flag
                    Case 0
                        For mIdx As Integer = 1 To UBound(bottomNodes)
                            Select Case bottomNodes(mIdx).Flag
                                Case 0
                                    If CInt(bottomNodes(mIdx).KEI) = CInt(topNodes(nIdx).KEI) And _
                                       Math.Abs(bottomNodes(mIdx).KX - topNodes(nIdx).KX) < 0.00001 And _
                                       Math.Abs(bottomNodes(mIdx).KY - topNodes(nIdx).KY) < 0.00001 Then
                                        bottomNodes(mIdx).Flag = nIdx
                                        topNodes(nIdx).Flag = mIdx
                                    End If
                            End Select
                        Next mIdx
                End Select
            Next nIdx

            ' The output origin's image is subtracted from each converted direction, so node
            ' vectors carry over as directions without the positional offset that Observation
            ' adds.
            CoordTool.Observation(0, 0, 0, outputAxes, offX, offY, offZ)
            ' Output is grouped by bar size; within each size, paired bars come first, then
            ' bottom-only bars, then top-only bars.
            For sizeNo As Integer = 1 To UBound(barSizes)
                For mNo As Integer = 1 To UBound(bottomNodes)
                    If (barSizes(sizeNo) = CInt(bottomNodes(mNo).KEI)) And (bottomNodes(mNo).Flag > 0) Then
                        Dim mate As Integer
                        mate = bottomNodes(mNo).Flag
                        ' A paired bar runs from the bottom node at the bottom section's height to
                        ' its partner at the top section's height, both converted into outputAxes.
                        CoordTool.Observation(bottomNodes(mNo).Px, bottomNodes(mNo).Py, sections(0).Z, outputAxes, startX, startY, startZ)
                        CoordTool.Observation(topNodes(mate).Px, topNodes(mate).Py, sections(2).Z, outputAxes, endX, endY, endZ)
                        CoordTool.Observation(bottomNodes(mNo).VecX, bottomNodes(mNo).VecY, 0, outputAxes, vecX, vecY, vecZ)
                        vecX = vecX - offX
                        vecY = vecY - offY
                        vecZ = vecZ - offZ
                        ' pointFlag is a running counter shared with the caller, so each bar
                        ' written here gets the next number after any bars already in detail.
                        pointFlag = pointFlag + 1
                        ' Negating both flags marks the pair as written; the Flag > 0 test then
                        ' skips it, and the Flag = 0 tests below do not treat it as free.
                        bottomNodes(mNo).Flag = -bottomNodes(mNo).Flag
                        topNodes(mate).Flag = -topNodes(mate).Flag
                        ' ShukinN is kept equal to the upper bound of Shukins, with index 0
                        ' unused, so each new bar grows the array by one and fills its last slot.
                        detail.ShukinN = detail.ShukinN + 1
                        ReDim Preserve detail.Shukins(detail.ShukinN)
                        detail.Shukins(detail.ShukinN) = New FileFormat.Detail3DShukinxStructure
                        detail.Shukins(detail.ShukinN).BzType = bzType
                        detail.Shukins(detail.ShukinN).Kei = barSizes(sizeNo).ToString
                        detail.Shukins(detail.ShukinN).MainPointNum = 2
                        ReDim detail.Shukins(detail.ShukinN).MainPoints(2)
                        detail.Shukins(detail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure
                        detail.Shukins(detail.ShukinN).MainPoints(1).x = startX
                        detail.Shukins(detail.ShukinN).MainPoints(1).y = startY
                        detail.Shukins(detail.ShukinN).MainPoints(1).z = startZ
                        detail.Shukins(detail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure
                        detail.Shukins(detail.ShukinN).MainPoints(2).x = endX
                        detail.Shukins(detail.ShukinN).MainPoints(2).y = endY
                        detail.Shukins(detail.ShukinN).MainPoints(2).z = endZ
                        detail.Shukins(detail.ShukinN).MainVecX = vecX
                        detail.Shukins(detail.ShukinN).MainVecY = vecY
                        detail.Shukins(detail.ShukinN).MainVecZ = vecZ
                        ' MainOrgDataBui tells the cases apart: 0 for a bar between both sections,
                        ' 1 for a bar from the bottom section only, -1 for a bar from the top
                        ' section only.
                        detail.Shukins(detail.ShukinN).MainOrgDataBui = 0
                        detail.Shukins(detail.ShukinN).MainOrgDataRot = orgRotation
                        detail.Shukins(detail.ShukinN).MainPointFlag = pointFlag
                        detail.Shukins(detail.ShukinN).MainPointNot = bottomNodes(mNo).Dankin
                        detail.Shukins(detail.ShukinN).TeiIndex = 0
                        detail.Shukins(detail.ShukinN).TeiDanmenFlag = danmenFlag

                    End If
                Next mNo

                ' Unpaired bottom nodes are aimed at the matching relative spot on the top
                ' section. That section's size is doubled when circular, as the radius is stored,
                ' with no hoop deduction here.
                centerX = sections(2).X
                centerY = sections(2).Y
                centerZ = sections(2).Z
                sizeX = sections(3).X
                sizeY = sections(3).Y
                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                    sizeX = sizeX * 2
                    sizeY = sizeX
                End If
                For mNo As Integer = 1 To UBound(bottomNodes)
                    If (barSizes(sizeNo) = CInt(bottomNodes(mNo).KEI)) And (bottomNodes(mNo).Flag = 0) Then
                        CoordTool.Observation(bottomNodes(mNo).Px, bottomNodes(mNo).Py, sections(0).Z, outputAxes, bottomBaseX, bottomBaseY, bottomBaseZ)
                        ' The direction point lies on the top section at the node's relative
                        ' position, so the bar follows the line from that point through the bottom
                        ' node.
                        CoordTool.Observation(centerX + bottomNodes(mNo).KX * sizeX, centerY + bottomNodes(mNo).KY * sizeY, centerZ, outputAxes, crossX, crossY, crossZ)
                        Dim bottomTipX As Double
                        Dim bottomTipY As Double
                        Dim bottomTipZ As Double
                        ' The tip ends on a horizontal plane at the midpoint between the heights
                        ' of sections(3) and sections(1), raised by 15 times the bar size when
                        ' both sides are built. With heights 0 and 3000 and size 25, that gives
                        ' 1500 + 375 = 1875.
                        If sideMode = 3 Then
                            Detail3D.ComputePlaneFromNormal(0, 0, 1, 0, 0, sections(3).Z + (sections(1).Z - sections(3).Z) / 2 + (barSizes(sizeNo) * 15), bottomPlaneA, bottomPlaneB, bottomPlaneC, bottomPlaneD)
                            CoordTool.CalcCrossLinePlane(crossX, crossY, crossZ, bottomBaseX, bottomBaseY, bottomBaseZ, bottomPlaneA, bottomPlaneB, bottomPlaneC, bottomPlaneD, leftX, lowY, resultZ)
                            bottomTipX = leftX : bottomTipY = lowY : bottomTipZ = resultZ
                        Else
                            Detail3D.ComputePlaneFromNormal(0, 0, 1, 0, 0, sections(3).Z + (sections(1).Z - sections(3).Z) / 2, bottomPlaneA, bottomPlaneB, bottomPlaneC, bottomPlaneD)
                            CoordTool.CalcCrossLinePlane(crossX, crossY, crossZ, bottomBaseX, bottomBaseY, bottomBaseZ, bottomPlaneA, bottomPlaneB, bottomPlaneC, bottomPlaneD, leftX, lowY, resultZ)
                            bottomTipX = leftX : bottomTipY = lowY : bottomTipZ = resultZ
                        End If
                        ' The base is moved along the same line onto the horizontal plane at
                        ' sections(3).Z, so the bar starts there rather than at the raw node
                        ' height.
                        Detail3D.ComputePlaneFromNormal(0, 0, 1, 0, 0, sections(3).Z, bottomPlaneA, bottomPlaneB, bottomPlaneC, bottomPlaneD)
                        CoordTool.CalcCrossLinePlane(crossX, crossY, crossZ, bottomBaseX, bottomBaseY, bottomBaseZ, bottomPlaneA, bottomPlaneB, bottomPlaneC, bottomPlaneD, leftX, lowY, resultZ)
                        bottomBaseX = leftX : bottomBaseY = lowY : bottomBaseZ = resultZ

                        CoordTool.Observation(bottomNodes(mNo).VecX, bottomNodes(mNo).VecY, 0, outputAxes, bottomVecX, bottomVecY, bottomVecZ)

                        bottomVecX = bottomVecX - offX
                        bottomVecY = bottomVecY - offY
                        bottomVecZ = bottomVecZ - offZ
                        pointFlag = pointFlag + 1
                        ' -9999 marks the node as written, so no later size pass picks it up
                        ' again.
                        bottomNodes(mNo).Flag = -9999
                        detail.ShukinN = detail.ShukinN + 1
                        ReDim Preserve detail.Shukins(detail.ShukinN)
                        detail.Shukins(detail.ShukinN) = New FileFormat.Detail3DShukinxStructure
                        detail.Shukins(detail.ShukinN).BzType = bzType
                        detail.Shukins(detail.ShukinN).Kei = barSizes(sizeNo).ToString
                        detail.Shukins(detail.ShukinN).MainPointNum = 2
                        ReDim detail.Shukins(detail.ShukinN).MainPoints(2)
                        detail.Shukins(detail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure
                        detail.Shukins(detail.ShukinN).MainPoints(1).x = bottomBaseX
                        detail.Shukins(detail.ShukinN).MainPoints(1).y = bottomBaseY
                        detail.Shukins(detail.ShukinN).MainPoints(1).z = bottomBaseZ
                        detail.Shukins(detail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure
                        detail.Shukins(detail.ShukinN).MainPoints(2).x = bottomTipX
                        detail.Shukins(detail.ShukinN).MainPoints(2).y = bottomTipY
                        detail.Shukins(detail.ShukinN).MainPoints(2).z = bottomTipZ
                        detail.Shukins(detail.ShukinN).MainVecX = bottomVecX
                        detail.Shukins(detail.ShukinN).MainVecY = bottomVecY
                        detail.Shukins(detail.ShukinN).MainVecZ = bottomVecZ
                        detail.Shukins(detail.ShukinN).MainOrgDataBui = 1
                        detail.Shukins(detail.ShukinN).MainOrgDataRot = orgRotation
                        detail.Shukins(detail.ShukinN).MainPointFlag = pointFlag
                        detail.Shukins(detail.ShukinN).MainPointNot = bottomNodes(mNo).Dankin
                        detail.Shukins(detail.ShukinN).TeiIndex = 0
                        detail.Shukins(detail.ShukinN).TeiDanmenFlag = danmenFlag

                    End If
                Next mNo

                ' Unpaired top nodes mirror the bottom case: they aim at the bottom section
                ' (doubled when circular), and the tip sits at mid-height less 15 times the bar
                ' size.
                centerX = sections(0).X
                centerY = sections(0).Y
                centerZ = sections(0).Z
                sizeX = sections(1).X
                sizeY = sections(1).Y
                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                    sizeX = sizeX * 2
                    sizeY = sizeX
                End If
                For nNo As Integer = 1 To UBound(topNodes)
                    If (barSizes(sizeNo) = CInt(topNodes(nNo).KEI)) And (topNodes(nNo).Flag = 0) Then
                        CoordTool.Observation(topNodes(nNo).Px, topNodes(nNo).Py, sections(2).Z, outputAxes, topBaseX, topBaseY, topBaseZ)
                        CoordTool.Observation(centerX + topNodes(nNo).KX * sizeX, centerY + topNodes(nNo).KY * sizeY, centerZ, outputAxes, crossX, crossY, crossZ)
                        Dim topTipX As Double
                        Dim topTipY As Double
                        Dim topTipZ As Double
                        If sideMode = 3 Then
                            ' With heights 0 and 3000 and size 25, the top tip plane lies at 3000
                            ' - 1500 - 375 = 1125.
                            Detail3D.ComputePlaneFromNormal(0, 0, 1, 0, 0, sections(1).Z - (sections(1).Z - sections(3).Z) / 2 - (barSizes(sizeNo) * 15), topPlaneA, topPlaneB, topPlaneC, topPlaneD)
                            CoordTool.CalcCrossLinePlane(crossX, crossY, crossZ, topBaseX, topBaseY, topBaseZ, topPlaneA, topPlaneB, topPlaneC, topPlaneD, leftX, lowY, resultZ)
                            topTipX = leftX : topTipY = lowY : topTipZ = resultZ
                        Else
                            Detail3D.ComputePlaneFromNormal(0, 0, 1, 0, 0, sections(1).Z - (sections(1).Z - sections(3).Z) / 2, topPlaneA, topPlaneB, topPlaneC, topPlaneD)
                            CoordTool.CalcCrossLinePlane(crossX, crossY, crossZ, topBaseX, topBaseY, topBaseZ, topPlaneA, topPlaneB, topPlaneC, topPlaneD, leftX, lowY, resultZ)
                            topTipX = leftX : topTipY = lowY : topTipZ = resultZ
                        End If
                        ' The base of a top-only bar is moved onto the plane at sections(1).Z.
                        Detail3D.ComputePlaneFromNormal(0, 0, 1, 0, 0, sections(1).Z, topPlaneA, topPlaneB, topPlaneC, topPlaneD)
                        CoordTool.CalcCrossLinePlane(crossX, crossY, crossZ, topBaseX, topBaseY, topBaseZ, topPlaneA, topPlaneB, topPlaneC, topPlaneD, leftX, lowY, resultZ)
                        topBaseX = leftX : topBaseY = lowY : topBaseZ = resultZ

                        CoordTool.Observation(topNodes(nNo).VecX, topNodes(nNo).VecY, 0, outputAxes, topVecX, topVecY, topVecZ)

                        topVecX = topVecX - offX
                        topVecY = topVecY - offY
                        topVecZ = topVecZ - offZ
                        pointFlag = pointFlag + 1
                        topNodes(nNo).Flag = -9999
                        detail.ShukinN = detail.ShukinN + 1
                        ReDim Preserve detail.Shukins(detail.ShukinN)
                        detail.Shukins(detail.ShukinN) = New FileFormat.Detail3DShukinxStructure
                        detail.Shukins(detail.ShukinN).BzType = bzType
                        detail.Shukins(detail.ShukinN).Kei = barSizes(sizeNo).ToString
                        detail.Shukins(detail.ShukinN).MainPointNum = 2
                        ReDim detail.Shukins(detail.ShukinN).MainPoints(2)
                        detail.Shukins(detail.ShukinN).MainPoints(1) = New FileFormat.Detail3DPointxStructure
                        detail.Shukins(detail.ShukinN).MainPoints(1).x = topBaseX
                        detail.Shukins(detail.ShukinN).MainPoints(1).y = topBaseY
                        detail.Shukins(detail.ShukinN).MainPoints(1).z = topBaseZ
                        detail.Shukins(detail.ShukinN).MainPoints(2) = New FileFormat.Detail3DPointxStructure
                        detail.Shukins(detail.ShukinN).MainPoints(2).x = topTipX
                        detail.Shukins(detail.ShukinN).MainPoints(2).y = topTipY
                        detail.Shukins(detail.ShukinN).MainPoints(2).z = topTipZ
                        detail.Shukins(detail.ShukinN).MainVecX = topVecX
                        detail.Shukins(detail.ShukinN).MainVecY = topVecY
                        detail.Shukins(detail.ShukinN).MainVecZ = topVecZ
                        detail.Shukins(detail.ShukinN).MainOrgDataBui = -1
                        detail.Shukins(detail.ShukinN).MainOrgDataRot = orgRotation
                        detail.Shukins(detail.ShukinN).MainPointFlag = pointFlag
                        detail.Shukins(detail.ShukinN).MainPointNot = topNodes(nNo).Dankin
                        detail.Shukins(detail.ShukinN).TeiIndex = 0
                        detail.Shukins(detail.ShukinN).TeiDanmenFlag = danmenFlag
                    End If
                Next nNo

            Next sizeNo

            ' A tie-line record is added only if some line was gathered; circular sections add
            ' none, so they never reach this block.
            If UBound(jointPoints) > 0 Then
                Dim hoopIdx As Integer
                ' UBound is read before the array grows, so SubHoopStp must already be an
                ' allocated array when this runs.
                hoopIdx = UBound(_detailResult.SubHoopStp) + 1
                ReDim Preserve _detailResult.SubHoopStp(hoopIdx)
                _detailResult.SubHoopStp(hoopIdx) = New FileFormat.Detail3DSubHoopStpxStructure
                _detailResult.SubHoopStp(hoopIdx).BzType = bzType
                Dim count1 As Integer
                Dim count2 As Integer
                ' The counts come from the header filled at the end of each side's pass, and the
                ' three arrays of each group are sized to them with index 0 unused.
                count1 = CInt(jointPoints(0).Y)
                count2 = CInt(jointPoints(0).Z)
                _detailResult.SubHoopStp(hoopIdx).Num1 = count1
                ReDim _detailResult.SubHoopStp(hoopIdx).StartPoints1(count1)
                ReDim _detailResult.SubHoopStp(hoopIdx).EndPoints1(count1)
                ReDim _detailResult.SubHoopStp(hoopIdx).Info_XYZ1(count1)
                _detailResult.SubHoopStp(hoopIdx).Num2 = count2
                ReDim _detailResult.SubHoopStp(hoopIdx).StartPoints2(count2)
                ReDim _detailResult.SubHoopStp(hoopIdx).EndPoints2(count2)
                ReDim _detailResult.SubHoopStp(hoopIdx).Info_XYZ2(count2)
                ' jointPoints is read in consecutive triples of start, end and extra point.
                ' pointNo carries on between the two loops, so side 1's lines are read straight
                ' after side 0's.
                Dim pointNo As Integer = 0
                For lineNo As Integer = 1 To count1
                    pointNo = pointNo + 1
                    Dim startPoint As New FileFormat.Detail3DPointxStructure
                    startPoint.x = jointPoints(pointNo).X
                    startPoint.y = jointPoints(pointNo).Y
                    startPoint.z = jointPoints(pointNo).Z
                    _detailResult.SubHoopStp(hoopIdx).StartPoints1(lineNo) = startPoint

                    pointNo = pointNo + 1
                    Dim endPoint As New FileFormat.Detail3DPointxStructure
                    endPoint.x = jointPoints(pointNo).X
                    endPoint.y = jointPoints(pointNo).Y
                    endPoint.z = jointPoints(pointNo).Z
                    _detailResult.SubHoopStp(hoopIdx).EndPoints1(lineNo) = endPoint

                    pointNo = pointNo + 1
                    Dim infoPoint As New FileFormat.Detail3DPointxStructure
                    infoPoint.x = jointPoints(pointNo).X
                    infoPoint.y = jointPoints(pointNo).Y
                    infoPoint.z = jointPoints(pointNo).Z
                    _detailResult.SubHoopStp(hoopIdx).Info_XYZ1(lineNo) = infoPoint
                Next lineNo

                ' The second group holds side 1's lines, which AppendObservedPolygons added after
                ' all of side 0's.
                For lineNo As Integer = 1 To count2
                    pointNo = pointNo + 1
                    Dim startPoint As New FileFormat.Detail3DPointxStructure
                    startPoint.x = jointPoints(pointNo).X
                    startPoint.y = jointPoints(pointNo).Y
                    startPoint.z = jointPoints(pointNo).Z
                    _detailResult.SubHoopStp(hoopIdx).StartPoints2(lineNo) = startPoint

                    pointNo = pointNo + 1
                    Dim endPoint As New FileFormat.Detail3DPointxStructure
                    endPoint.x = jointPoints(pointNo).X
                    endPoint.y = jointPoints(pointNo).Y
                    endPoint.z = jointPoints(pointNo).Z
                    _detailResult.SubHoopStp(hoopIdx).EndPoints2(lineNo) = endPoint

                    pointNo = pointNo + 1
                    Dim infoPoint As New FileFormat.Detail3DPointxStructure
                    infoPoint.x = jointPoints(pointNo).X
                    infoPoint.y = jointPoints(pointNo).Y
                    infoPoint.z = jointPoints(pointNo).Z
                    _detailResult.SubHoopStp(hoopIdx).Info_XYZ2(lineNo) = infoPoint
                Next lineNo

            End If

        End Sub

    End Class
End Namespace
