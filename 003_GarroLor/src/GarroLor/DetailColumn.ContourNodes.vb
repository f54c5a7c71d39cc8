' Lays out rows of main and sub bars along one axis of a section and turns each bar into a node
' record holding a size, a unit direction, scaled coordinates and a combined group/corner code.
' BuildContourNodes computes bar and tip positions and emits them through AddContourNode into a
' local buffer in a symmetric main/sub order. It then copies that buffer into nodesX or nodesY,
' alternating from both ends; AppendContourNode appends a single node of the same shape directly.
' AppendObservedPolygons later finds nodes in those same lists by position, using a tolerance
' equal to the offset BuildContourNodes gives sub bars, and appends marker triples. GetZRange and
' SetBoundaryByQuadrant are separate helpers for a polygon set's z extent and for picking a corner
' of a bounds record; node and marker arrays here are filled and read from index 1, with UBound
' taken as the last filled slot.
Namespace GarroLor
Partial Public Class DetailColumn
    ''' <summary>
    ''' Finds the lowest and highest z over all solids of polygon. With SolidNum of 0 or less
    ''' nothing is scanned, so maxZ stays Double.MinValue and minZ stays Double.MaxValue, leaving
    ''' maxZ below minZ for the caller to notice.
    ''' </summary>
    Private Shared Sub GetZRange(ByVal polygon As FileFormat.Polygon3DArrayxStructure, ByRef maxZ As Double, ByRef minZ As Double)

        ' Start each bound at the opposite extreme so the first z compared replaces it.
        maxZ = Double.MinValue
        minZ = Double.MaxValue

        Dim solidIndex As Integer

        For solidIndex = 1 To polygon.SolidNum
            ' A PointNum of -1 marks a two-point solid: only Points(1).z can lower minZ and only
            ' Points(2).z can raise maxZ.
            If polygon.Solids(solidIndex).PointNum = -1 Then
                If minZ > polygon.Solids(solidIndex).Points(1).z Then minZ = polygon.Solids(solidIndex).Points(1).z
                If maxZ < polygon.Solids(solidIndex).Points(2).z Then maxZ = polygon.Solids(solidIndex).Points(2).z
            Else
                Dim pointIndex As Integer

                ' Ordinary solids: every listed point counts toward both bounds; a PointNum of 0
                ' or any other negative value adds nothing.
                For pointIndex = 1 To polygon.Solids(solidIndex).PointNum

                    If maxZ < polygon.Solids(solidIndex).Points(pointIndex).z Then maxZ = polygon.Solids(solidIndex).Points(pointIndex).z
                    If minZ > polygon.Solids(solidIndex).Points(pointIndex).z Then minZ = polygon.Solids(solidIndex).Points(pointIndex).z

                Next pointIndex
            End If
        Next solidIndex

    End Sub

    ''' <summary>
    ''' Picks one corner of bounds: quadrants 0 and 3 take L, 1 and 2 take R, 0 and 1 take D, 2 and
    ''' 3 take U. Any other quadrant leaves boundX and boundY as the caller passed them, since both
    ''' are ByRef and no case writes them.
    ''' </summary>
    Private Shared Sub SetBoundaryByQuadrant(ByVal quadrant As Integer, ByVal bounds As RCCKABRxHAITI, ByRef boundX As Double, ByRef boundY As Double)
        Select Case quadrant
            Case 0 '左上
                boundX = bounds.L
                boundY = bounds.D
            Case 1 '右上
                boundX = bounds.R
                boundY = bounds.D
            Case 2 '右下
                boundX = bounds.R
                boundY = bounds.U
            Case 3 '左下
                boundX = bounds.L
                boundY = bounds.U
        End Select

    End Sub
    ''' <summary>
    ''' Appends one node to nodesX (side 0) or nodesY (side 1), growing that array by one; any other
    ''' side appends nothing. It stores the same fields AddContourNode writes, so these nodes and
    ''' those BuildContourNodes copies in look alike to AppendObservedPolygons. The target array
    ''' must already exist, because UBound is taken on it.
    ''' </summary>
    Private Shared Sub AppendContourNode(ByVal dirX As Double, ByVal dirY As Double, ByVal side As Integer, ByVal barSize As Double, ByVal pointX As Double, ByVal pointY As Double, ByVal originX As Double, ByVal originY As Double, ByVal scaleX As Double, ByVal scaleY As Double, ByVal barGroup As Integer, ByVal cornerCode As Integer, ByRef nodesX() As HaikinStructure, ByRef nodesY() As HaikinStructure)

        Dim length As Double
        Dim unitX As Double
        Dim unitY As Double

        ' The length is negated, so the stored unit vector points opposite to (dirX, dirY): dirX
        ' 3, dirY 4 gives length -5 and unit (-0.6, -0.8).
        length = -Math.Sqrt(dirX * dirX + dirY * dirY)
        unitX = 0.0#
        unitY = 0.0#

        ' A zero direction keeps the unit vector at (0, 0) instead of dividing by zero.
        If length <> 0.0# Then
            unitX = dirX / length
            unitY = dirY / length
        End If

        Select Case side
            Case 0
                ' The new node goes one past the current last slot; ReDim Preserve keeps the
                ' earlier nodes.
                Dim newIndex As Integer = UBound(nodesX) + 1
                ReDim Preserve nodesX(newIndex)
                nodesX(newIndex).KEI = barSize
                nodesX(newIndex).Px = pointX
                nodesX(newIndex).Py = pointY
                nodesX(newIndex).VecX = unitX
                nodesX(newIndex).VecY = unitY
                nodesX(newIndex).Flag = 0

                ' Coordinates are taken relative to the origin and divided by the scale; with
                ' Double division a zero scale yields infinity or NaN rather than an exception.
                nodesX(newIndex).KX = (pointX - originX) / scaleX
                nodesX(newIndex).KY = (pointY - originY) / scaleY
                ' Packs cornerCode into the hundreds: barGroup 3 with cornerCode 4 gives 403, so
                ' the two can be separated again only while barGroup stays within 0..99.
                nodesX(newIndex).Dankin = barGroup + cornerCode * 100

            Case 1
                ' Same record, appended to nodesY.
                Dim newIndex As Integer = UBound(nodesY) + 1
                ReDim Preserve nodesY(newIndex)
                nodesY(newIndex).KEI = barSize
                nodesY(newIndex).Px = pointX
                nodesY(newIndex).Py = pointY
                nodesY(newIndex).VecX = unitX
                nodesY(newIndex).VecY = unitY
                nodesY(newIndex).Flag = 0

                nodesY(newIndex).KX = (pointX - originX) / scaleX
                nodesY(newIndex).KY = (pointY - originY) / scaleY
                nodesY(newIndex).Dankin = barGroup + cornerCode * 100
        End Select
    End Sub

    ''' <summary>
    ''' Places total = mainCount + subCount bars in a row along Y (axis 1) or along Z (any other
    ''' axis), computes each bar's tip, and emits one node per bar. mainTotal and subTotal are
    ''' incremented per emitted bar and never reset, so they count across calls. recordCountY/Z and
    ''' recordedY/Z grow in the same way, and the recorded arrays must already be large enough
    ''' because they are not resized here.
    ''' </summary>
    Private Shared Sub BuildContourNodes(ByVal side As Integer, ByVal mainCount As Integer, ByVal subCount As Integer, ByVal axis As Integer, ByVal equalPitch As Integer, ByVal startY As Double, ByVal startZ As Double, ByVal endY As Double, ByVal endZ As Double, ByVal extendEnds As Integer, ByVal skipRecord As Integer, ByVal fixedTipY As Double, ByVal fixedTipZ As Double, ByVal splitY1 As Double, ByVal splitY2 As Double, ByVal splitZ1 As Double, ByVal splitZ2 As Double, ByVal spanY As Double, ByVal spanZ As Double, ByVal pitchY As Double, ByVal pitchZ As Double, ByRef mainTotal As Integer, ByRef subTotal As Integer, ByVal mainBarSize As Double, ByVal subBarSize As Double, ByRef recordCountY As Integer, ByRef recordCountZ As Integer, ByRef recordedY() As Double, ByRef recordedZ() As Double, ByVal originX As Double, ByVal originY As Double, ByVal scaleX As Double, ByVal scaleY As Double, ByVal barGroup As Integer, ByVal cornerCode As Integer, ByRef nodesX() As HaikinStructure, ByRef nodesY() As HaikinStructure)
        Dim total As Integer
        Dim nodeCount As Integer
        Dim nodes() As HaikinStructure
        Dim barY() As Double
        Dim barZ() As Double
        Dim tipY() As Double
        Dim tipZ() As Double

        Dim sign As Integer
        Dim index As Integer
        Dim firstSpan As Double
        Dim secondSpan As Double
        Dim firstCount As Integer
        Dim secondCount As Integer

        Dim barIndex As Integer
        Dim halfCount As Integer
        Dim startIndex As Integer
        Dim counter As Integer
        Dim barSize As Double
        Dim dirY As Double
        Dim dirZ As Double
        Dim posY As Double
        Dim posZ As Double

        ' nodes is a local buffer sized so AddContourNode can fill indices 1..total in place; it
        ' is merged into nodesX or nodesY at the end.
        total = mainCount + subCount
        nodeCount = 0
        ReDim nodes(total)

        ' With total of 0 or less, every step below is skipped, including the final copy, and no
        ' ByRef argument changes.
        If total > 0 Then
            ReDim barY(total)
            ReDim barZ(total)
            ReDim tipY(total)
            ReDim tipZ(total)

            ' axis 1 spreads bars along Y at the fixed Z startZ; the Else branch mirrors this
            ' along Z at the fixed Y startY.
            If axis = 1 Then
                ' sign carries the direction of travel, so every offset below moves toward endY;
                ' equal start and end counts as -1.
                If endY > startY Then
                    sign = 1
                Else
                    sign = -1
                End If

                ' With extendEnds set, tip Z equals bar Z, so any tip offset lies only along Y;
                ' otherwise every tip sits at fixedTipZ, giving each bar a direction across the
                ' row.
                For index = 1 To total
                    barZ(index) = startZ
                    If extendEnds <> 0 Then
                        tipZ(index) = startZ
                    Else
                        tipZ(index) = fixedTipZ
                    End If

                Next index

                ' Both split values at 0 means a single run. Equal pitch steps by pitchY from
                ' startY, including startY: pitch 150 and three bars give 0, 150, 300. Otherwise
                ' spanY is cut into total+1 gaps and both ends are skipped: startY 0, spanY 1000
                ' and four bars give 200, 400, 600, 800.
                If splitY1 = 0.0# And splitY2 = 0.0# Then
                    For index = 1 To total
                        If equalPitch = 1 Then
                            barY(index) = startY + CDbl(index - 1) * sign * pitchY
                        Else
                            barY(index) = startY + CDbl(index) * sign * spanY / (total + 1)
                        End If
                    Next index
                Else
                    ' With a split, firstCount bars cover the stretch up to the split point and
                    ' the rest cover the remainder; rising rows use splitY1 and falling rows use
                    ' splitY2.
                    If sign = 1 Then

                        firstSpan = splitY1 - startY

                        ' CInt rounds to the nearest integer, halves to even: total 5, firstSpan
                        ' 400, spanY 1000 gives 2. A result outside 0..total drops the first group
                        ' entirely.
                        firstCount = CInt(total * firstSpan / spanY)

                        If firstCount < 0 Or firstCount > total Then
                            firstCount = 0
                        End If
                        secondCount = total - firstCount

                    Else
                        firstSpan = startY - splitY2
                        firstCount = CInt(total * firstSpan / spanY)
                        If firstCount < 0 Or firstCount > total Then
                            firstCount = 0
                        End If
                        secondCount = total - firstCount
                    End If

                    ' Two bars are always split one each, whatever the proportion gave.
                    If total = 2 Then
                        firstCount = 1
                        secondCount = 1
                    End If

                    ' secondSpan is spanY minus firstSpan, so the second group's spacing follows
                    ' spanY rather than the distance from the split to endY.
                    secondSpan = spanY - firstSpan
                    ' Equal pitch pins the first bar at startY and the last at endY, then spreads
                    ' each group so its inner end lands on the split point. Trace startY 0, endY
                    ' 1000, spanY 1000, split 400, five bars, counts 2 and 3: 0, 400, 400, 700,
                    ' 1000. A group of zero or one bar skips its loop, so a zero firstCount-1 or
                    ' secondCount-1 is never divided by.
                    If equalPitch = 1 Then
                        barY(1) = startY
                        barY(total) = endY
                        For index = 2 To firstCount
                            barY(index) = startY + CDbl(index - 1) * sign * firstSpan / (firstCount - 1)
                        Next index
                        For index = 2 To secondCount
                            barY(total + 1 - index) = endY - CDbl(index - 1) * sign * secondSpan / (secondCount - 1)
                        Next index
                    Else
                        ' Otherwise each group leaves out its outer end and reaches the split
                        ' point: the same example gives 200, 400 for the first group and 400, 600,
                        ' 800 for the second. A group of zero bars skips its loop.
                        For index = 1 To firstCount
                            barY(index) = startY + CDbl(index) * sign * firstSpan / firstCount
                        Next index

                        For index = 1 To secondCount
                            barY(total + 1 - index) = endY - CDbl(index) * sign * secondSpan / secondCount
                        Next index
                    End If
                End If


                ' Tips start on the bars; only the two end bars are then pushed outward by
                ' _clearance, the first against the direction of travel and the last beyond it.
                ' With a single bar, slots 1 and total coincide, so the second assignment wins.
                For index = 1 To total
                    tipY(index) = barY(index)
                Next index
                If extendEnds <> 0 Then
                    If endY > startY Then
                        tipY(1) = barY(1) - _clearance
                        tipY(total) = barY(total) + _clearance
                    Else
                        tipY(1) = barY(1) + _clearance
                        tipY(total) = barY(total) - _clearance
                    End If
                End If
            Else
                If endZ > startZ Then
                    sign = 1
                Else
                    sign = -1
                End If

                For index = 1 To total
                    barY(index) = startY
                    If extendEnds <> 0 Then
                        tipY(index) = startY
                    Else
                        tipY(index) = fixedTipY
                    End If
                Next index

                If splitZ1 = 0.0# And splitZ2 = 0.0# Then
                    For index = 1 To total
                        If equalPitch = 1 Then
                            barZ(index) = startZ + (index - 1) * sign * pitchZ
                        Else
                            barZ(index) = startZ + index * sign * spanZ / (total + 1)
                        End If
                    Next index
                Else
                    If sign = 1 Then
                        firstSpan = splitZ1 - startZ
                        ' Same rounding and range check as for Y: a firstCount outside 0..total
                        ' becomes 0.
                        firstCount = CInt(total * firstSpan / spanZ)
                        If firstCount < 0 Or firstCount > total Then
                            firstCount = 0
                        End If
                        secondCount = total - firstCount
                    Else
                        firstSpan = startZ - splitZ2
                        firstCount = CInt(total * firstSpan / spanZ)
                        If firstCount < 0 Or firstCount > total Then
                            firstCount = 0
                        End If
                        secondCount = total - firstCount
                    End If

                    If total = 2 Then
                        firstCount = 1
                        secondCount = 1
                    End If

                    secondSpan = spanZ - firstSpan
                    If equalPitch = 1 Then
                        barZ(1) = startZ
                        barZ(total) = endZ
                        For index = 2 To firstCount
                            barZ(index) = startZ + CDbl(index - 1) * sign * firstSpan / (firstCount - 1)
                        Next index

                        For index = 2 To secondCount
                            barZ(total + 1 - index) = endZ - CDbl(index - 1) * sign * secondSpan / (secondCount - 1)
                        Next index
                    Else
                        For index = 1 To firstCount
                            barZ(index) = startZ + CDbl(index) * sign * firstSpan / firstCount
                        Next index
                        For index = 1 To secondCount
                            barZ(total + 1 - index) = endZ - CDbl(index) * sign * secondSpan / secondCount
                        Next index
                    End If
                End If

                For index = 1 To total
                    tipZ(index) = barZ(index)
                Next

                ' Here the end tips move by _offsetY, so the end extension along Z can differ from
                ' the _clearance used along Y.
                If extendEnds <> 0 Then
                    If endZ > startZ Then
                        tipZ(1) = barZ(1) - _offsetY
                        tipZ(total) = barZ(total) + _offsetY
                    Else
                        tipZ(1) = barZ(1) + _offsetY
                        tipZ(total) = barZ(total) - _offsetY
                    End If
                End If
            End If

            ' Emission order is symmetric: mainCount\2 mains, subCount\2 subs, the odd sub if
            ' subCount is odd, the odd main if mainCount is odd, then subCount\2 subs and
            ' mainCount\2 mains. With mainCount 3 and subCount 3 slots 1 to 6 become main, sub,
            ' sub, main, sub, main; with 4 and 2 they become main, main, sub, sub, main, main.
            ' Each slot 1..total is used exactly once.
            barIndex = 1
            halfCount = mainCount \ 2
            startIndex = barIndex
            ' The For bounds are fixed on entry, so the loop runs halfCount times while barIndex
            ' advances inside it; a halfCount of 0 skips it.
            For counter = startIndex To barIndex + halfCount - 1
                mainTotal = mainTotal + 1
                barSize = mainBarSize
                dirY = tipY(barIndex) - barY(barIndex)
                dirZ = tipZ(barIndex) - barZ(barIndex)
                posY = barY(barIndex)
                posZ = barZ(barIndex)
                ' The bar's Y and Z go in as AddContourNode's point X and Y, so a node's Px/Py
                ' hold this section's Y/Z, and its unit vector is the reverse of tip minus bar.
                AddContourNode(dirY, dirZ, nodeCount, nodes, barSize, posY, posZ, originX, originY, scaleX, scaleY, barGroup, cornerCode)

                ' Only when extendEnds and skipRecord are both 0 is the bar's coordinate along the
                ' row logged; the logged value is always the unshifted bar position, even for sub
                ' bars.
                If extendEnds = 0 And skipRecord = 0 Then

                    If axis = 1 Then
                        ' Counters are incremented before the store, so new values follow the
                        ' caller's earlier entries, the first at index 1.
                        recordCountY = recordCountY + 1
                        recordedY(recordCountY) = barY(barIndex)
                    Else
                        recordCountZ = recordCountZ + 1
                        recordedZ(recordCountZ) = barZ(barIndex)
                    End If
                End If
                barIndex = barIndex + 1
            Next counter

            halfCount = subCount \ 2
            startIndex = barIndex
            For counter = startIndex To barIndex + halfCount - 1
                subTotal = subTotal + 1
                barSize = subBarSize
                dirY = tipY(barIndex) - barY(barIndex)
                dirZ = tipZ(barIndex) - barZ(barIndex)
                posY = barY(barIndex)

                ' Sub bars shift toward one face by half the difference of the larger bar sizes:
                ' if ToLargerBarSize gives 25 for the main size and 19 for the sub size,
                ' cornerCode 8 moves posY by -3 and 2 by +3, while 1 and 4 move posZ by -3 and +3.
                ' Other codes leave the sub bar on the row, and main bars are never shifted.
                If cornerCode = 8 Then
                    posY = barY(barIndex) - Detail3D.ToLargerBarSize(mainBarSize) / 2 + Detail3D.ToLargerBarSize(subBarSize) / 2
                ElseIf cornerCode = 2 Then
                    posY = barY(barIndex) + Detail3D.ToLargerBarSize(mainBarSize) / 2 - Detail3D.ToLargerBarSize(subBarSize) / 2
                End If
                posZ = barZ(barIndex)
                If cornerCode = 1 Then
                    posZ = barZ(barIndex) - Detail3D.ToLargerBarSize(mainBarSize) / 2 + Detail3D.ToLargerBarSize(subBarSize) / 2
                ElseIf cornerCode = 4 Then
                    posZ = barZ(barIndex) + Detail3D.ToLargerBarSize(mainBarSize) / 2 - Detail3D.ToLargerBarSize(subBarSize) / 2
                End If

                AddContourNode(dirY, dirZ, nodeCount, nodes, barSize, posY, posZ, originX, originY, scaleX, scaleY, barGroup, cornerCode)
                If extendEnds = 0 And skipRecord = 0 Then
                    If axis = 1 Then
                        recordCountY = recordCountY + 1
                        recordedY(recordCountY) = barY(barIndex)
                    Else
                        recordCountZ = recordCountZ + 1
                        recordedZ(recordCountZ) = barZ(barIndex)
                    End If
                End If
                barIndex = barIndex + 1
            Next counter

            ' subCount / 2 is Double division, so it differs from the integer result of \ only
            ' when subCount is odd; that lone sub bar goes into the middle before the odd main
            ' bar.
            If subCount / 2 <> subCount \ 2 Then
                subTotal = subTotal + 1
                barSize = subBarSize
                dirY = tipY(barIndex) - barY(barIndex)
                dirZ = tipZ(barIndex) - barZ(barIndex)

                posY = barY(barIndex)
                If cornerCode = 8 Then
                    posY = barY(barIndex) - Detail3D.ToLargerBarSize(mainBarSize) / 2 + Detail3D.ToLargerBarSize(subBarSize) / 2
                ElseIf cornerCode = 2 Then
                    posY = barY(barIndex) + Detail3D.ToLargerBarSize(mainBarSize) / 2 - Detail3D.ToLargerBarSize(subBarSize) / 2
                End If

                posZ = barZ(barIndex)
                If cornerCode = 1 Then
                    posZ = barZ(barIndex) - Detail3D.ToLargerBarSize(mainBarSize) / 2 + Detail3D.ToLargerBarSize(subBarSize) / 2
                ElseIf cornerCode = 4 Then
                    posZ = barZ(barIndex) + Detail3D.ToLargerBarSize(mainBarSize) / 2 - Detail3D.ToLargerBarSize(subBarSize) / 2
                End If

                AddContourNode(dirY, dirZ, nodeCount, nodes, barSize, posY, posZ, originX, originY, scaleX, scaleY, barGroup, cornerCode)
                If extendEnds = 0 And skipRecord = 0 Then
                    If axis = 1 Then
                        recordCountY = recordCountY + 1
                        recordedY(recordCountY) = barY(barIndex)
                    Else
                        recordCountZ = recordCountZ + 1
                        recordedZ(recordCountZ) = barZ(barIndex)
                    End If
                End If
                barIndex = barIndex + 1
            End If
            ' The odd main bar, if any, follows; with both counts odd the two middle slots are sub
            ' then main.
            If mainCount / 2 <> mainCount \ 2 Then
                mainTotal = mainTotal + 1
                barSize = mainBarSize
                dirY = tipY(barIndex) - barY(barIndex)
                dirZ = tipZ(barIndex) - barZ(barIndex)
                posY = barY(barIndex)
                posZ = barZ(barIndex)
                AddContourNode(dirY, dirZ, nodeCount, nodes, barSize, posY, posZ, originX, originY, scaleX, scaleY, barGroup, cornerCode)
                If extendEnds = 0 And skipRecord = 0 Then
                    If axis = 1 Then
                        recordCountY = recordCountY + 1
                        recordedY(recordCountY) = barY(barIndex)
                    Else
                        recordCountZ = recordCountZ + 1
                        recordedZ(recordCountZ) = barZ(barIndex)
                    End If
                End If
                barIndex = barIndex + 1
            End If

            ' The second half mirrors the first: subs, then mains, ending at slot total.
            halfCount = subCount \ 2
            startIndex = barIndex
            For counter = startIndex To barIndex + halfCount - 1
                subTotal = subTotal + 1
                barSize = subBarSize
                dirY = tipY(barIndex) - barY(barIndex)
                dirZ = tipZ(barIndex) - barZ(barIndex)
                posY = barY(barIndex)

                If cornerCode = 8 Then

                    posY = barY(barIndex) - Detail3D.ToLargerBarSize(mainBarSize) / 2 + Detail3D.ToLargerBarSize(subBarSize) / 2
                ElseIf cornerCode = 2 Then
                    posY = barY(barIndex) + Detail3D.ToLargerBarSize(mainBarSize) / 2 - Detail3D.ToLargerBarSize(subBarSize) / 2
                End If
                posZ = barZ(barIndex)
                If cornerCode = 1 Then
                    posZ = barZ(barIndex) - Detail3D.ToLargerBarSize(mainBarSize) / 2 + Detail3D.ToLargerBarSize(subBarSize) / 2
                ElseIf cornerCode = 4 Then
                    posZ = barZ(barIndex) + Detail3D.ToLargerBarSize(mainBarSize) / 2 - Detail3D.ToLargerBarSize(subBarSize) / 2
                End If
                AddContourNode(dirY, dirZ, nodeCount, nodes, barSize, posY, posZ, originX, originY, scaleX, scaleY, barGroup, cornerCode)
                If extendEnds = 0 And skipRecord = 0 Then
                    If axis = 1 Then
                        recordCountY = recordCountY + 1
                        recordedY(recordCountY) = barY(barIndex)
                    Else
                        recordCountZ = recordCountZ + 1
                        recordedZ(recordCountZ) = barZ(barIndex)
                    End If
                End If
                barIndex = barIndex + 1
            Next counter

            ' The last mainCount\2 mains close the row.
            halfCount = mainCount \ 2
            startIndex = barIndex
            For counter = startIndex To barIndex + halfCount - 1
                mainTotal = mainTotal + 1
                barSize = mainBarSize
                dirY = tipY(barIndex) - barY(barIndex)
                dirZ = tipZ(barIndex) - barZ(barIndex)
                posY = barY(barIndex)
                posZ = barZ(barIndex)
                AddContourNode(dirY, dirZ, nodeCount, nodes, barSize, posY, posZ, originX, originY, scaleX, scaleY, barGroup, cornerCode)
                If extendEnds = 0 And skipRecord = 0 Then
                    If axis = 1 Then
                        recordCountY = recordCountY + 1
                        recordedY(recordCountY) = barY(barIndex)
                    Else
                        recordCountZ = recordCountZ + 1
                        recordedZ(recordCountZ) = barZ(barIndex)
                    End If
                End If
                barIndex = barIndex + 1
            Next counter

            ' Releases the working arrays; only nodes is needed for the copy.
            barY = Nothing
            barZ = Nothing
            tipY = Nothing
            tipZ = Nothing

            ' Copies the buffer into the chosen side list in outside-in order: nodeCount 5 gives
            ' 1, 5, 2, 4, 3. Any side other than 0 or 1 discards the nodes, although the totals
            ' and recorded values above are already updated.
            Select Case side
                Case 0
                    Dim lastIndex As Integer = UBound(nodesX)
                    ' Grows by exactly nodeCount past the current last slot; the target must
                    ' already exist for UBound.
                    ReDim Preserve nodesX(lastIndex + nodeCount)

                    Dim frontIndex As Integer = 1
                    Dim backIndex As Integer = nodeCount
                    ' Step 2 gives ceil(nodeCount/2) passes; each writes the front node and, while
                    ' front is before back, the back node, so exactly nodeCount entries are
                    ' written and an odd count ends with front equal to back.
                    For pairIndex As Integer = 1 To nodeCount Step 2
                        lastIndex = lastIndex + 1

                        nodesX(lastIndex).KEI = nodes(frontIndex).KEI
                        nodesX(lastIndex).Px = nodes(frontIndex).Px
                        nodesX(lastIndex).Py = nodes(frontIndex).Py
                        nodesX(lastIndex).VecX = nodes(frontIndex).VecX
                        nodesX(lastIndex).VecY = nodes(frontIndex).VecY
                        nodesX(lastIndex).Flag = nodes(frontIndex).Flag
                        nodesX(lastIndex).KX = nodes(frontIndex).KX
                        nodesX(lastIndex).KY = nodes(frontIndex).KY
                        nodesX(lastIndex).Dankin = nodes(frontIndex).Dankin

                        If frontIndex < backIndex Then
                            lastIndex = lastIndex + 1
                            nodesX(lastIndex).KEI = nodes(backIndex).KEI
                            nodesX(lastIndex).Px = nodes(backIndex).Px
                            nodesX(lastIndex).Py = nodes(backIndex).Py
                            nodesX(lastIndex).VecX = nodes(backIndex).VecX
                            nodesX(lastIndex).VecY = nodes(backIndex).VecY
                            nodesX(lastIndex).Flag = nodes(backIndex).Flag
                            nodesX(lastIndex).KX = nodes(backIndex).KX
                            nodesX(lastIndex).KY = nodes(backIndex).KY
                            nodesX(lastIndex).Dankin = nodes(backIndex).Dankin

                        End If
                        frontIndex = frontIndex + 1
                        backIndex = backIndex - 1
                    Next pairIndex

                ' Same interleaved copy, into nodesY.
                Case 1
                    Dim lastIndex As Integer = UBound(nodesY)
                    ReDim Preserve nodesY(lastIndex + nodeCount)

                    Dim frontIndex As Integer = 1
                    Dim backIndex As Integer = nodeCount
                    For pairIndex As Integer = 1 To nodeCount Step 2
                        lastIndex = lastIndex + 1

                        nodesY(lastIndex).KEI = nodes(frontIndex).KEI
                        nodesY(lastIndex).Px = nodes(frontIndex).Px
                        nodesY(lastIndex).Py = nodes(frontIndex).Py
                        nodesY(lastIndex).VecX = nodes(frontIndex).VecX
                        nodesY(lastIndex).VecY = nodes(frontIndex).VecY
                        nodesY(lastIndex).Flag = nodes(frontIndex).Flag
                        nodesY(lastIndex).KX = nodes(frontIndex).KX
                        nodesY(lastIndex).KY = nodes(frontIndex).KY
                        nodesY(lastIndex).Dankin = nodes(frontIndex).Dankin

                        If frontIndex < backIndex Then
                            lastIndex = lastIndex + 1
                            nodesY(lastIndex).KEI = nodes(backIndex).KEI
                            nodesY(lastIndex).Px = nodes(backIndex).Px
                            nodesY(lastIndex).Py = nodes(backIndex).Py
                            nodesY(lastIndex).VecX = nodes(backIndex).VecX
                            nodesY(lastIndex).VecY = nodes(backIndex).VecY
                            nodesY(lastIndex).Flag = nodes(backIndex).Flag
                            nodesY(lastIndex).KX = nodes(backIndex).KX
                            nodesY(lastIndex).KY = nodes(backIndex).KY
                            nodesY(lastIndex).Dankin = nodes(backIndex).Dankin
                        End If

                        frontIndex = frontIndex + 1
                        backIndex = backIndex - 1
                    Next pairIndex

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Writes the next node into a preallocated buffer instead of growing an array: count is
    ''' incremented first, so the node lands at the new count and count ends equal to the number
    ''' written. nodes must have room for index count+1; the stored fields match
    ''' AppendContourNode's.
    ''' </summary>
    Private Shared Sub AddContourNode(ByVal dirX As Double, ByVal dirY As Double, ByRef count As Integer, ByRef nodes() As HaikinStructure, ByVal barSize As Double, ByVal pointX As Double, ByVal pointY As Double, ByVal originX As Double, ByVal originY As Double, ByVal scaleX As Double, ByVal scaleY As Double, ByVal barGroup As Integer, ByVal cornerCode As Integer)
        Dim length As Double
        Dim unitX As Double
        Dim unitY As Double
        ' Same reversal as AppendContourNode: the unit vector points from the tip back toward the
        ' bar.
        length = -Math.Sqrt(dirX * dirX + dirY * dirY)
        unitX = 0.0#
        unitY = 0.0#

        If length <> 0.0# Then

            unitX = dirX / length
            unitY = dirY / length

        End If

        count = count + 1

        nodes(count).KEI = barSize
        nodes(count).Px = pointX
        nodes(count).Py = pointY
        nodes(count).VecX = unitX
        nodes(count).VecY = unitY
        nodes(count).Flag = 0

        nodes(count).KX = (pointX - originX) / scaleX
        nodes(count).KY = (pointY - originY) / scaleY
        ' Same hundreds packing of cornerCode as AppendContourNode.
        nodes(count).Dankin = barGroup + cornerCode * 100

    End Sub

    ''' <summary>
    ''' For each node on the chosen side near (startX, startY) and each node near (endX, endY),
    ''' appends three markers: observed start, observed end, and a record of the side code and the
    ''' two nodes' KEI values. The nested scan yields one triple per matching combination, and one
    ''' node can serve as both ends when the points are close. No match appends nothing, and a side
    ''' other than 0 or 1 does nothing.
    ''' </summary>
    Private Shared Sub AppendObservedPolygons(ByVal side As Integer, ByVal barSize1 As Double, ByVal barSize2 As Double, ByVal axis As Integer, ByVal elevation As Double, ByVal transform(,) As Double, ByVal startX As Double, ByVal startY As Double, ByVal endX As Double, ByVal endY As Double, ByRef markers() As Detail3D.Polygon3DStructure_Dbl, ByRef nodesX() As HaikinStructure, ByRef nodesY() As HaikinStructure)

        Dim DefKey As Double

        Dim D1y As Double
        Dim D1z As Double
        Dim D4y As Double
        Dim D4z As Double

        Dim markCode As Integer

        ' The tolerance defaults to 0.00001; when both sizes are positive it widens by half the
        ' difference of their larger sizes, the same shift BuildContourNodes gives sub bars, so a
        ' shifted sub node still matches its row position: larger sizes 25 and 19 give 3.00001.
        DefKey = 0.00001

        If barSize1 > 0.0# And barSize2 > 0.0# Then
            DefKey = Math.Abs(Detail3D.ToLargerBarSize(barSize1) - Detail3D.ToLargerBarSize(barSize2)) / 2 + 0.00001
        End If

        Select Case side
            Case 0

                ' Index 0 is skipped, matching how nodes are appended from index 1.
                For ir As Integer = 1 To UBound(nodesX)
                    If Math.Abs(nodesX(ir).Px - startX) < DefKey And Math.Abs(nodesX(ir).Py - startY) < DefKey Then
                        For iz As Integer = 1 To UBound(nodesX)
                            If Math.Abs(nodesX(iz).Px - endX) < DefKey And Math.Abs(nodesX(iz).Py - endY) < DefKey Then
                                ' axis selects the reference pair for a sign test on the start
                                ' point through CoordTool.PlanePointDist: axis 0 uses (0, 1000)
                                ' and (0, 0) and picks 2 for a non-negative result, else 8; axis 1
                                ' uses (1000, 0) and (0, 0) and picks 4 for a non-positive result,
                                ' else 1. These are the corner codes BuildContourNodes uses to
                                ' shift sub bars. Any other axis keeps markCode from the previous
                                ' match, or 0 before the first.
                                Select Case axis

                                    Case 0
                                        D1y = 0.0#
                                        D1z = 1000.0#
                                        D4y = 0.0#
                                        D4z = 0.0#

                                        If Math.Sign(CoordTool.PlanePointDist(D1y, D1z, D4y, D4z, startX, startY, elevation)) >= 0 Then
                                            markCode = 2
                                        Else
                                            markCode = 8
                                        End If
                                    Case 1
                                        D1y = 1000.0#
                                        D1z = 0.0#
                                        D4y = 0
                                        D4z = 0

                                        If Math.Sign(CoordTool.PlanePointDist(D1y, D1z, D4y, D4z, startX, startY, elevation)) <= 0 Then
                                            markCode = 4
                                        Else
                                            markCode = 1
                                        End If
                                End Select

                                ' Grows markers by three past the current last slot; markers must
                                ' already exist for UBound.
                                Dim Sunum As Integer = UBound(markers)
                                ReDim Preserve markers(Sunum + 3)

                                ' Start and end are passed with elevation and transform to
                                ' CoordTool.Observation, whose outputs go into the first two new
                                ' markers.
                                Call CoordTool.Observation(startX, startY, elevation, transform, markers(Sunum + 1).X, markers(Sunum + 1).Y, markers(Sunum + 1).Z)
                                Call CoordTool.Observation(endX, endY, elevation, transform, markers(Sunum + 2).X, markers(Sunum + 2).Y, markers(Sunum + 2).Z)

                                ' The third marker is a data record rather than a point: markCode
                                ' as a Double, then the KEI of the start node and of the end node.
                                markers(Sunum + 3).X = markCode
                                markers(Sunum + 3).Y = nodesX(ir).KEI
                                markers(Sunum + 3).Z = nodesX(iz).KEI

                            End If
                        Next iz

                    End If

                Next ir

            Case 1

                ' Same search over nodesY; the KEI values in the record come from nodesY.
                For ir As Integer = 1 To UBound(nodesY)
                    If Math.Abs(nodesY(ir).Px - startX) < DefKey And Math.Abs(nodesY(ir).Py - startY) < DefKey Then
                        For il As Integer = 1 To UBound(nodesY)
                            If Math.Abs(nodesY(il).Px - endX) < DefKey And Math.Abs(nodesY(il).Py - endY) < DefKey Then

                                Select Case axis

                                    Case 0
                                        D1y = 0.0#
                                        D1z = 1000.0#
                                        D4y = 0.0#
                                        D4z = 0.0#

                                        If Math.Sign(CoordTool.PlanePointDist(D1y, D1z, D4y, D4z, startX, startY, elevation)) >= 0 Then
                                            markCode = 2
                                        Else
                                            markCode = 8
                                        End If

                                    Case 1
                                        D1y = 1000.0#
                                        D1z = 0.0#
                                        D4y = 0
                                        D4z = 0

                                        If Math.Sign(CoordTool.PlanePointDist(D1y, D1z, D4y, D4z, startX, startY, elevation)) <= 0 Then
                                            markCode = 4
                                        Else
                                            markCode = 1
                                        End If
                                End Select


                                Dim Sunum As Integer = UBound(markers)
                                ReDim Preserve markers(Sunum + 3)

                                Call CoordTool.Observation(startX, startY, elevation, transform, markers(Sunum + 1).X, markers(Sunum + 1).Y, markers(Sunum + 1).Z)
                                Call CoordTool.Observation(endX, endY, elevation, transform, markers(Sunum + 2).X, markers(Sunum + 2).Y, markers(Sunum + 2).Z)

                                markers(Sunum + 3).X = markCode
                                markers(Sunum + 3).Y = nodesY(ir).KEI
                                markers(Sunum + 3).Z = nodesY(il).KEI

                            End If
                        Next il

                    End If

                Next ir

        End Select

    End Sub

End Class
End Namespace
