' Lays out bar and hoop positions across a column section and records the resulting detail
' geometry. GenerateDistributedCoordinates appends evenly spaced nodes with a side tag, and
' SpreadStripPositions re-spaces unanchored nodes between anchored ones. ArrangeHoopIndices picks
' nodes outward from the middle of each free run and claims a slot for each;
' MatchOppositeSideNodes then claims further slots for the nodes it flagged, and SnapPointsToSlots
' places slots on given points. Node and slot tables share one row layout (row 1 a coordinate, row
' 2 a width, row 3 a state flag, row 4 a side tag on nodes), and all loops start at index 1.
' ProcessHaikinSegments turns nodes into contour nodes, FindNearestSolidFace reads Z levels from
' eight-point solids, and WriteDetailRecords appends finished elements into JobData.DetailArray.
Imports SCADCSVC.COMMON
Imports SCADCSVC.SCADMATHSVC


Namespace GarroLor
Partial Public Class DetailColumn
    ''' <summary>
    ''' For each point, in order 1 to pointCount or reversed when direction is 0, finds the slot
    ''' nearest to the point's section coordinate and moves it onto the point. The search runs from
    ''' slotCount down to 1 and skips only slots whose row-3 flag is exactly 1, so slots flagged 2
    ''' stay eligible. On equal distances the higher slot index wins, because only a strictly
    ''' smaller distance replaces the choice. leftCount and rightCount are only checked for a
    ''' positive sum.
    ''' </summary>
    Private Shared Sub SnapPointsToSlots(ByVal leftCount As Integer, ByVal rightCount As Integer,
                            ByVal pointCount As Integer, ByVal sections As Double(,), ByVal order() As Integer, ByVal positions() As Double, ByVal slotCount As Integer,
                            ByRef slots(,) As Double, ByVal direction As Integer)

        Dim dl_Ysiten As Double
        Dim nearest As Integer
        Dim mGeoD As Double
        Dim slot As Integer
        Dim my3D_Danmenkaizou As Integer
        Dim startIdx As Integer
        Dim endIdx As Integer, idx As Integer, stepVal As Integer

        If leftCount + rightCount <= 0 Then Exit Sub

        startIdx = 1
        endIdx = pointCount
        stepVal = 1

        ' Because each placement flags its slot, the walk order decides which point gets a slot
        ' that two points are both nearest to.
        If direction = 0 Then
            'PANELを節点番号で配列した場合
            startIdx = pointCount
            endIdx = 1
            stepVal = -1
        End If

        For idx = startIdx To endIdx Step stepVal

            ' order(idx) may be negative; only its magnitude selects the section column, while its
            ' sign later decides which side of the point the slot is offset to.
            dl_Ysiten = sections(1, Math.Abs(order(idx)))
            nearest = 0
            ' Starting the best distance at Double.MaxValue lets any eligible slot win; if every
            ' slot is flagged 1, nearest stays 0 and the point is left unplaced.
            mGeoD = Double.MaxValue
            For slot = slotCount To 1 Step -1
                my3D_Danmenkaizou = CInt(slots(3, slot))
                If my3D_Danmenkaizou = 1 Then Continue For

                Dim dist As Double = Math.Abs(dl_Ysiten - slots(1, slot))
                If mGeoD > dist Then
                    nearest = slot
                    mGeoD = dist
                End If
            Next
            If nearest > 0 Then
                '座標とフラグを設定する
                slots(1, nearest) = positions(idx) + Math.Sign(-order(idx)) * slots(2, nearest) / 2.0R
                slots(3, nearest) = 1
            End If
        Next

    End Sub

    '***************************************
    '2D_SETSEITEN()  '平面用一時節点の座標を設定する
    '***************************************
    Private Shared Sub SpreadStripPositions(ByVal leftCount As Integer, ByVal rightCount As Integer,
                            ByVal side As Integer, ByVal barMode As Integer, ByVal basePos As Double,
                            ByVal length As Double, ByVal cover1 As Double, ByVal cover2 As Double, ByVal barSize As Double,
                            ByVal nodeCount As Integer, ByRef nodes(,) As Double, ByVal reverse As Integer)

        ' Builds the usable range mXStart to mXEnd inside the strip, then gives each unanchored
        ' node (row-3 flag below 1) an evenly spaced coordinate between its neighbouring anchors,
        ' using mXStart before the first anchor and mXEnd after the last. Anchored nodes keep
        ' their coordinate. leftCount and rightCount only gate the call by their sum.
        Dim mXStart As Double
        Dim mXEnd As Double

        Dim lastPos As Double
        Dim pos As Double
        Dim pitch As Double
        Dim startIdx As Integer
        Dim cur As Integer
        Dim idx As Integer

        If leftCount + rightCount <= 0 Then Exit Sub

        'LPOS=1:左より
        'LPOS=2:右より

        If side = 1 Then
            ' side 1 measures from basePos in the positive direction, any other side in the
            ' negative one. The inset at each end is the average of the two covers plus twice the
            ' larger bar size in barMode 1, or half of it otherwise; for example base 0, length
            ' 1000, covers 40 and 60, and a larger size of 20 outside barMode 1 give 60 to 940.
            If barMode = 1 Then
                mXStart = basePos + (cover1 + cover2) / 2.0R + (2.0R * Detail3D.ToLargerBarSize(barSize))
                mXEnd = basePos + length - (cover1 + cover2) / 2.0R - (2.0R * Detail3D.ToLargerBarSize(barSize))
            Else
                mXStart = basePos + (cover1 + cover2) / 2.0R + Detail3D.ToLargerBarSize(barSize) / 2.0R
                mXEnd = basePos + length - (cover1 + cover2) / 2.0R - Detail3D.ToLargerBarSize(barSize) / 2.0R
            End If
        Else
            If barMode = 1 Then
                mXStart = basePos - (cover1 + cover2) / 2.0R - (2.0R * Detail3D.ToLargerBarSize(barSize))
                mXEnd = basePos - length + (cover1 + cover2) / 2.0R + (2.0R * Detail3D.ToLargerBarSize(barSize))
            Else
                mXStart = basePos - (cover1 + cover2) / 2.0R - Detail3D.ToLargerBarSize(barSize) / 2.0R
                mXEnd = basePos - length + (cover1 + cover2) / 2.0R + Detail3D.ToLargerBarSize(barSize) / 2.0R
            End If
        End If
        ' reverse 1 swaps the ends, so the spacing then runs from the far end back toward basePos.
        If reverse = 1 Then CoordTool.SwapValue(mXStart, mXEnd)

        lastPos = mXStart

        ' startIdx marks the first node of the current unanchored run and lastPos the coordinate
        ' that run starts after; cur scans forward until an anchor closes the run.
        startIdx = 1
        cur = 0
        Do While startIdx <= nodeCount
            cur = cur + 1
            If cur > nodeCount Then Exit Do
            If nodes(3, cur) >= 1 Then

                '部材中に基準点が存在する
                pos = nodes(1, cur)
                ' A run of k free nodes between lastPos and the anchor is split into k+1 equal
                ' gaps, with no node on either end: lastPos 0, anchor 90 and two free nodes give
                ' 30 and 60. Adjacent anchors (k = 0) change nothing.
                If cur - startIdx > 0 Then

                    pitch = (pos - lastPos) / (cur - startIdx + 1.0R)

                    For idx = startIdx To cur - 1
                        nodes(1, idx) = lastPos + pitch
                        lastPos = lastPos + pitch
                    Next idx
                End If

                ' The anchor becomes the new start, and the next run begins just after it.
                lastPos = pos
                startIdx = cur + 1
            End If
        Loop

        ' After the scan cur is nodeCount+1 when the last node is free, so cur - startIdx counts
        ' the trailing free nodes, which spread up to mXEnd the same way; when the last node is an
        ' anchor the difference is -1 and nothing happens. With no anchors at all every node
        ' spreads from mXStart to mXEnd, so three nodes over 0 to 100 land at 25, 50 and 75.
        If cur - startIdx > 0 Then
            pos = mXEnd
            pitch = (pos - lastPos) / (cur - startIdx + 1.0R)
            For idx = startIdx To cur - 1
                nodes(1, idx) = lastPos + pitch
                lastPos = lastPos + pitch
            Next idx
        End If

    End Sub

    '***************************************
    'ZANDAN_2D_TMP_SETTEN() '断面複数配置用の一次的な節点を設定する
    '***************************************
    Private Shared Sub ArrangeHoopIndices(ByVal mode As Integer, ByVal totalCount As Integer, ByRef usedCount As Integer, ByVal nodeCount As Integer,
                            ByRef nodes(,) As Double, ByVal slotCount As Integer, ByRef slots(,) As Double,
                            ByVal positions() As Double, ByRef directions() As Integer)

        ' Chooses up to totalCount - usedCount free nodes, about half from the leading free run
        ' and half from the trailing one, each taken outward from the middle of its run. For each
        ' choice it claims the nearest free slot (flag 2), appends an edge coordinate to
        ' positions, flags the node 2 and records its side in directions: -1 for the leading run,
        ' +1 for the trailing one.
        Dim remain As Integer
        Dim leftCount As Integer
        Dim rightCount As Integer
        Dim count As Integer
        Dim maxCount As Integer
        Dim counter As Integer
        Dim center As Integer
        Dim nearest As Integer
        Dim pos As Double
        Dim minDist As Double
        Dim dist As Double
        Dim idx As Integer
        Dim slot As Integer
        Dim order() As Integer

        If totalCount - usedCount <= 0 Then Exit Sub

        remain = totalCount - usedCount
        ' order is sized remain + 1 so the 1-based list can hold every choice, since the two
        ' shares add up to remain.
        ReDim order(totalCount - usedCount)

        ' leftCount becomes the number of free nodes before the first node with a positive flag;
        ' with no flagged node it becomes nodeCount.
        leftCount = 0
        For idx = 1 To nodeCount
            If CInt(nodes(3, idx)) > 0 Then Exit For
            leftCount = idx
        Next idx

        ' rightCount is the index where the trailing free run starts, not a count: nodes 8 to 10
        ' free after a flagged node 7 give 8, a flagged last node gives 0, and no flagged node
        ' gives 1.
        rightCount = 0
        For idx = nodeCount To 1 Step -1
            If CInt(nodes(3, idx)) > 0 Then Exit For
            rightCount = idx
        Next idx

        count = 0

        ' The leading run takes the rounded-up half of remain, 3 of 5, and the trailing run the
        ' rounded-down half, 2 of 5; an empty run contributes nothing and its share is not moved
        ' to the other side.
        If ((remain \ 2 + remain Mod 2) > 0) And (leftCount > 0) Then

            maxCount = (remain \ 2 + remain Mod 2)

            counter = 0

            ' center is the middle of 1 to leftCount, the upper of two middles on an even count: 5
            ' gives 3 and 4 gives 3. Nodes are listed from center down to 1, then from center+1
            ' up, so 4 nodes with a share of 3 give 3, 2, 1; indices are stored negated to mark
            ' the leading side.
            center = (leftCount + 1) \ 2 + CInt(IIf((leftCount Mod 2) > 0, 0, 1))

            For idx = center To 1 Step -1
                counter = counter + 1
                If counter <= maxCount Then
                    count = count + 1
                    order(count) = -idx
                End If
            Next idx

            For idx = center + 1 To leftCount
                counter = counter + 1
                If counter <= maxCount Then
                    count = count + 1
                    order(count) = -idx
                End If
            Next idx
        End If

        If remain \ 2 > 0 And rightCount > 0 Then
            maxCount = remain \ 2
            counter = 0

            ' With n = nodeCount - rightCount + 1 trailing nodes, center is the middle of the run,
            ' the lower of two middles when n is even: nodeCount 10 with rightCount 7 gives 8, so
            ' a share of 3 lists 8, 9, 10 before 7 is reached. Trailing indices stay positive.
            center = rightCount + (nodeCount - rightCount + 1) \ 2 - CInt(IIf(((nodeCount - rightCount + 1) Mod 2 > 0), 0, 1))

            For idx = center To nodeCount
                counter = counter + 1
                If counter <= maxCount Then
                    count = count + 1
                    order(count) = idx
                End If
            Next idx

            For idx = center - 1 To rightCount Step -1
                counter = counter + 1
                If counter <= maxCount Then
                    count = count + 1
                    order(count) = idx
                End If
            Next idx
        End If

        ' Each chosen node, in list order, takes the nearest slot with a flag below 1; the scan
        ' runs from slotCount down, so ties go to the higher index, and a slot flagged 2 here is
        ' out of later searches in this method and in MatchOppositeSideNodes.
        For idx = 1 To count
            pos = nodes(1, Math.Abs(order(idx)))

            nearest = 0

            minDist = Double.MaxValue
            For slot = slotCount To 1 Step -1
                If slots(3, slot) < 1 Then
                    dist = Math.Abs(pos - slots(1, slot))
                    If minDist > dist Then
                        nearest = slot
                        minDist = dist
                    End If
                End If
            Next slot

            ' When no free slot remains the node is still counted, flagged and recorded below;
            ' only the slot placement is skipped.
            If nearest > 0 Then
                ' The slot is placed flush with the node's edge on its own side: a node at 100
                ' with width 30 and a slot of width 10 gives 90 for a leading node (both start at
                ' 85) and 110 for a trailing one (both end at 115).
                slots(1, nearest) = nodes(1, Math.Abs(order(idx))) + Math.Sign(order(idx)) * nodes(2, Math.Abs(order(idx))) / 2.0R + Math.Sign(-order(idx)) * slots(2, nearest) / 2.0R
                slots(3, nearest) = 2
            End If

            ' Both branches flag the node 2 and store its side; they differ only in the edge
            ' appended to positions. Mode 2 takes the edge away from the node's side (115 for the
            ' leading node above), any other mode the edge on its side (85).
            If mode = 2 Then
                usedCount = usedCount + 1
                positions(usedCount) = nodes(1, Math.Abs(order(idx))) + Math.Sign(-order(idx)) * nodes(2, Math.Abs(order(idx))) / 2.0R
                nodes(3, Math.Abs(order(idx))) = 2
                directions(Math.Abs(order(idx))) = Math.Sign(order(idx))
            Else
                usedCount = usedCount + 1
                positions(usedCount) = nodes(1, Math.Abs(order(idx))) + Math.Sign(order(idx)) * nodes(2, Math.Abs(order(idx))) / 2.0R
                nodes(3, Math.Abs(order(idx))) = 2
                directions(Math.Abs(order(idx))) = Math.Sign(order(idx))
            End If
        Next idx

    End Sub

    '***************************************
    '断面複数配置用の一次的な節点を設定する
    '***************************************
    Private Shared Sub MatchOppositeSideNodes(ByVal mode As Integer, ByVal nodeCount As Integer, ByVal nodes(,) As Double, ByVal slotCount As Integer,
                            ByRef slots(,) As Double, ByVal directions() As Integer)

        ' For each node flagged above 1, in index order, claims the nearest slot still free (flag
        ' below 1), places it flush with one edge of the node and flags it 1. The scan goes from
        ' slot 1 up, so on equal distances the lower slot index wins. nodes and directions are
        ' only read; directions supplies each node's side sign as ArrangeHoopIndices writes it.
        Dim slot As Integer
        Dim idx As Integer
        Dim pos As Double
        Dim nearest As Integer
        Dim minDist As Double

        For idx = 1 To nodeCount
            pos = nodes(1, idx)

            ' Nodes flagged 1 are passed over, so only nodes chosen by ArrangeHoopIndices get a
            ' slot here.
            If CInt(nodes(3, idx)) > 1 Then
                nearest = 0
                minDist = Double.MaxValue

                For slot = 1 To slotCount
                    If CInt(slots(3, slot)) < 1 Then
                        Dim dl_HanniBo As Double = Math.Abs(pos - slots(1, slot))
                        If minDist > dl_HanniBo Then
                            nearest = slot
                            minDist = dl_HanniBo
                        End If
                    End If
                Next slot

                If nearest > 0 Then
                    ' In mode 2 the slot sits on the node's edge away from its side: a leading
                    ' node (direction -1) at 100, width 30, with slot width 10 gives 110, ending
                    ' at 115; any other mode uses the near edge and gives 90. So in mode 2 this
                    ' slot lands on the opposite edge from the one ArrangeHoopIndices used, and in
                    ' other modes on the same edge.
                    If mode = 2 Then
                        slots(1, nearest) = nodes(1, idx) + Math.Sign(-directions(idx)) * nodes(2, idx) / 2.0R + Math.Sign(directions(idx)) * slots(2, nearest) / 2.0R
                    Else
                        slots(1, nearest) = nodes(1, idx) - Math.Sign(-directions(idx)) * nodes(2, idx) / 2.0R - Math.Sign(directions(idx)) * slots(2, nearest) / 2.0R
                    End If
                    slots(3, nearest) = 1
                End If

            End If
        Next idx

    End Sub

    '***************************************
    '2D_TEMP_SETSEITEN()  '平面用一時節点の座標を設定する
    '***************************************
    Private Shared Sub GenerateDistributedCoordinates(ByVal leftCount As Integer, ByVal rightCount As Integer,
                            ByVal startPos As Double, ByVal endPos As Double, ByVal basePos As Double,
                            ByVal length As Double, ByVal leftSize As Double, ByVal rightSize As Double, ByVal mode As Integer,
                            ByRef nodes(,) As Double, ByRef nodeCount As Integer)

        ' Appends leftCount + rightCount nodes after the current nodeCount at evenly spaced
        ' coordinates, with row 2 the side's width and row 4 the side tag (1 left, 2 right). Row 3
        ' is not written and basePos is not read. Sides are interleaved symmetrically: half the
        ' left nodes, half the right, an odd right node, an odd left node, then the right and left
        ' halves again. nodes must already be large enough for the added entries.
        Dim total As Integer
        Dim idx As Integer
        Dim forward() As Double
        Dim backward() As Double
        Dim leftHalf As Integer
        Dim rightHalf As Integer
        Dim dirSign As Double
        Dim cnt As Integer

        total = leftCount + rightCount
        ' No nodes are added when the sum is zero or less, and nodeCount is left as it was.
        If total <= 0 Then Exit Sub

        ReDim forward(total)
        ReDim backward(total)

        ' forward and backward get the same values, only the one for the current mode, and each
        ' later read uses that same array. Coordinate k is startPos + k times length/(total+1)
        ' toward endPos, so length is split into total+1 gaps with no node at either end: length
        ' 600 and five nodes give offsets 100 to 500. endPos only fixes the sign; when it equals
        ' startPos the nodes run downward.
        If mode = 1 Then
            If endPos > startPos Then
                dirSign = 1.0R
            Else
                dirSign = -1.0R
            End If
            For cnt = 1 To total
                forward(cnt) = startPos + cnt * dirSign * length / (total + 1.0R)
            Next cnt
        Else
            If endPos > startPos Then
                dirSign = 1.0R
            Else
                dirSign = -1.0R
            End If
            For cnt = 1 To total
                backward(cnt) = startPos + cnt * dirSign * length / (total + 1.0R)
            Next cnt
        End If

        ' idx is the next coordinate to use and walks through all total values in turn; For bounds
        ' are fixed when each loop starts, so advancing idx inside does not change how many times
        ' a loop runs.
        idx = 1
        leftHalf = leftCount \ 2
        For cnt = idx To idx + leftHalf - 1

            nodeCount = nodeCount + 1
            If mode = 1 Then
                nodes(1, nodeCount) = forward(idx)
            Else
                nodes(1, nodeCount) = backward(idx)
            End If
            nodes(2, nodeCount) = leftSize
            nodes(4, nodeCount) = 1

            idx = idx + 1
        Next cnt

        rightHalf = rightCount \ 2
        For cnt = idx To idx + rightHalf - 1
            nodeCount = nodeCount + 1
            If mode = 1 Then
                nodes(1, nodeCount) = forward(idx)
            Else
                nodes(1, nodeCount) = backward(idx)
            End If
            nodes(2, nodeCount) = rightSize
            nodes(4, nodeCount) = 2

            idx = idx + 1
        Next cnt

        ' rightCount \ 2 <> rightCount / 2 holds only for odd counts, since / keeps the fraction.
        ' The odd nodes land in the middle: leftCount 3 and rightCount 2 give the side order 1, 2,
        ' 1, 2, 1.
        If rightCount \ 2 <> rightCount / 2 Then
            nodeCount = nodeCount + 1

            If mode = 1 Then
                nodes(1, nodeCount) = forward(idx)
            Else
                nodes(1, nodeCount) = backward(idx)
            End If
            nodes(2, nodeCount) = rightSize
            nodes(4, nodeCount) = 2

            idx = idx + 1
        End If

        If leftCount \ 2 <> leftCount / 2 Then
            nodeCount = nodeCount + 1

            If mode = 1 Then
                nodes(1, nodeCount) = forward(idx)
            Else
                nodes(1, nodeCount) = backward(idx)
            End If
            nodes(2, nodeCount) = leftSize
            nodes(4, nodeCount) = 1

            idx = idx + 1
        End If

        rightHalf = rightCount \ 2
        For cnt = idx To idx + rightHalf - 1
            nodeCount = nodeCount + 1
            If mode = 1 Then
                nodes(1, nodeCount) = forward(idx)
            Else
                nodes(1, nodeCount) = backward(idx)
            End If
            nodes(2, nodeCount) = rightSize
            nodes(4, nodeCount) = 2

            idx = idx + 1
        Next cnt

        leftHalf = leftCount \ 2
        For cnt = idx To idx + leftHalf - 1

            nodeCount = nodeCount + 1
            If mode = 1 Then
                nodes(1, nodeCount) = forward(idx)
            Else
                nodes(1, nodeCount) = backward(idx)
            End If
            nodes(2, nodeCount) = leftSize
            nodes(4, nodeCount) = 1

            idx = idx + 1
        Next cnt

        Erase forward
        Erase backward

    End Sub

    '***************************************
    Private Shared Sub ProcessHaikinSegments(ByVal basePos As Double, ByVal offsetSign As Double, ByVal direction As Integer,
                            ByVal leftBar As Double, ByVal rightBar As Double, ByVal nodes(,) As Double, ByVal nodeCount As Integer,
                            ByRef leftNum As Integer, ByRef rightNum As Integer, ByVal levelFrom As Double, ByVal levelTo As Double,
                            ByRef haikinA() As HaikinStructure, ByRef haikinB() As HaikinStructure,
                            ByVal barType As Integer, ByVal kindA As Integer, ByVal kindB As Integer,
                            ByVal zStart As Double, ByVal zEnd As Double, ByVal sideMark As String)

        ' For each node, in index order, builds one contour node on a line at basePos, offset by
        ' half the larger bar size times offsetSign, and passes it to AppendContourNode with the Z
        ' range, levels, kinds and both HaikinStructure arrays. Row 4 tag 1 picks leftBar and
        ' bumps leftNum; any other tag picks rightBar and bumps rightNum. Both counters are ByRef
        ' and are added to, not reset.
        Dim barSize As Double
        Dim offset As Double
        Dim px As Double, py As Double
        Dim dirX As Double, dirY As Double
        Dim idx As Integer

        For idx = 1 To nodeCount
            If nodes(4, idx) = 1 Then
                leftNum = leftNum + 1
                barSize = leftBar
            Else
                rightNum = rightNum + 1
                barSize = rightBar
            End If
            ' offsetSign chooses which side of basePos the bar centre sits on; with offsetSign 1
            ' and a larger size of 20 the point lies 10 beyond basePos.
            offset = Detail3D.ToLargerBarSize(barSize) / 2.0R * offsetSign
            ' direction 1 lays nodes along X at a fixed Y with a vertical direction, up when
            ' sideMark starts with U and down otherwise; any other direction lays them along Y at
            ' a fixed X, pointing -X when sideMark starts with L and +X otherwise. An empty
            ' sideMark gives an empty Mid result and so the down or +X case.
            If direction = 1 Then
                px = nodes(1, idx)
                py = basePos + offset
                If Mid(sideMark, 1, 1) = "U" Then
                    dirX = 0.0R
                    dirY = 1.0R
                Else
                    dirX = 0.0R
                    dirY = -1.0R
                End If
                AppendContourNode(dirX, dirY, barType, barSize, px, py, zStart, zEnd, levelFrom, levelTo, kindA, kindB, haikinA, haikinB)
            Else
                px = basePos + offset
                py = nodes(1, idx)
                If Mid(sideMark, 1, 1) = "L" Then
                    dirX = -1.0R
                    dirY = 0.0R
                Else
                    dirX = 1.0R
                    dirY = 0.0R
                End If
                AppendContourNode(dirX, dirY, barType, barSize, px, py, zStart, zEnd, levelFrom, levelTo, kindA, kindB, haikinA, haikinB)
            End If
        Next idx

    End Sub

    '***************************************
    Private Shared Sub FindNearestSolidFace(ByVal pointX As Double, ByVal pointY As Double, ByVal tolerance As Double,
                            ByVal line1X As Double, ByVal line1Y As Double, ByVal line1Z As Double,
                            ByVal line2X As Double, ByVal line2Y As Double, ByVal line2Z As Double,
                            ByVal polygon As FileFormat.Polygon3DArrayxStructure, ByRef resultZ1 As Double, ByRef resultZ2 As Double)

        ' Finds Z levels for a plan point from the eight-point solids of polygon and returns them
        ' in resultZ1 and resultZ2. A first pass matches the point in plan against an edge
        ' midpoint of each solid's two four-point faces; only if none lies within tolerance does a
        ' second pass intersect the line from line1 to line2 with two side faces of every solid.
        ' When neither pass hits, both results keep the values the caller passed in.
        Dim mSolidNum As Integer
        Dim pointCount As Integer
        Dim cx(,) As Double
        Dim cy(,) As Double
        Dim cz(,) As Double

        Dim solid As Integer
        Dim minDist As Double
        Dim side As Integer
        Dim pn1 As Integer
        Dim pn2 As Integer
        Dim pn3 As Integer, pn4 As Integer
        Dim xc As Double, yc As Double, zc As Double
        Dim cLnX() As Double, cLnY() As Double
        Dim dist As Double
        Dim found As Boolean
        Dim pl1 As Double, pl2 As Double, pl3 As Double, pl4 As Double

        mSolidNum = polygon.SolidNum

        ' Each solid is read as exactly eight points, 1 to 4 and 5 to 8, so Points must hold
        ' indices 1 to 8 for every solid.
        pointCount = 8
        ReDim cx(mSolidNum, pointCount)
        ReDim cy(mSolidNum, pointCount)
        ReDim cz(mSolidNum, pointCount)

        For solid = 1 To mSolidNum
            For side = 1 To pointCount
                cx(solid, side) = polygon.Solids(solid).Points(side).x
                cy(solid, side) = polygon.Solids(solid).Points(side).y
                cz(solid, side) = polygon.Solids(solid).Points(side).z
            Next
        Next

        minDist = Double.MaxValue
        found = False
        For solid = 1 To UBound(cx, 1)
            For side = 1 To 2
                If side = 1 Then
                    pn1 = 1
                    pn2 = 2
                    pn3 = 3
                    pn4 = 4
                End If
                If side = 2 Then
                    pn1 = 5
                    pn2 = 6
                    pn3 = 7
                    pn4 = 8
                End If

                ' Each face is represented by the plan midpoint of its third and fourth points; Z
                ' is ignored in the distance.
                xc = (cx(solid, pn3) + cx(solid, pn4)) / 2.0R
                yc = (cy(solid, pn3) + cy(solid, pn4)) / 2.0R
                zc = (cz(solid, pn3) + cz(solid, pn4)) / 2.0R

                dist = CoordTool.PointPointDist(pointX, pointY, xc, yc)
                ' The nearest midpoint within tolerance wins, with 0.00001 added so a distance
                ' equal to tolerance within rounding still counts; a later equal distance does not
                ' replace it. resultZ1 takes the Z midpoint of that face's points 3 and 4,
                ' resultZ2 that of points 1 and 2.
                If minDist > dist And dist <= tolerance + 0.00001 Then '壁厚の半分内の場合に適用
                    minDist = dist
                    resultZ1 = (cz(solid, pn3) + cz(solid, pn4)) / 2.0R
                    resultZ2 = (cz(solid, pn1) + cz(solid, pn2)) / 2.0R
                    found = True
                End If
            Next
        Next

        ' The plane through points 1, 2 and 6 is intersected with the line, and a hit whose plan
        ' position lies inside the quad 1, 2, 6, 5 sets resultZ2; the plane through 4, 3 and 7
        ' with quad 4, 3, 7, 8 sets resultZ1. Solids are tried in order, so a later hit overwrites
        ' an earlier one, and one result can be set without the other.
        If Not found Then

            For solid = 1 To UBound(cx, 1)
                pn1 = 1
                pn2 = 2
                pn3 = 6
                pn4 = 5

                CoordTool.CalcMartinNewell(cx(solid, pn1), cy(solid, pn1), cz(solid, pn1),
                                            cx(solid, pn2), cy(solid, pn2), cz(solid, pn2),
                                            cx(solid, pn3), cy(solid, pn3), cz(solid, pn3),
                                            pl1, pl2, pl3, pl4)
                'COSS_Plan_Line　直線と面の交点を求める関数
                If CoordTool.CalcCrossLinePlane(line1X, line1Y, line1Z, line2X, line2Y, line2Z, pl1, pl2, pl3, pl4, xc, yc, zc) <> -1 Then
                    cLnX = New Double(4) {}
                    cLnY = New Double(4) {}
                    cLnX(1) = cx(solid, pn1)
                    cLnY(1) = cy(solid, pn1)
                    cLnX(2) = cx(solid, pn2)
                    cLnY(2) = cy(solid, pn2)
                    cLnX(3) = cx(solid, pn3)
                    cLnY(3) = cy(solid, pn3)
                    cLnX(4) = cx(solid, pn4)
                    cLnY(4) = cy(solid, pn4)
                    'CalcAreaInside 点が領域に含まれるかの調査関数
                    If CoordTool.CalcAreaInside(cLnX, cLnY, xc, yc) <> -1 Then
                        resultZ2 = zc
                    End If
                End If

                pn1 = 4
                pn2 = 3
                pn3 = 7
                pn4 = 8

                CoordTool.CalcMartinNewell(cx(solid, pn1), cy(solid, pn1), cz(solid, pn1),
                            cx(solid, pn2), cy(solid, pn2), cz(solid, pn2),
                            cx(solid, pn3), cy(solid, pn3), cz(solid, pn3),
                            pl1, pl2, pl3, pl4)

                If CoordTool.CalcCrossLinePlane(line1X, line1Y, line1Z, line2X, line2Y, line2Z, pl1, pl2, pl3, pl4, xc, yc, zc) <> -1 Then
                    cLnX = New Double(4) {}
                    cLnY = New Double(4) {}
                    cLnX(1) = cx(solid, pn1)
                    cLnY(1) = cy(solid, pn1)
                    cLnX(2) = cx(solid, pn2)
                    cLnY(2) = cy(solid, pn2)
                    cLnX(3) = cx(solid, pn3)
                    cLnY(3) = cy(solid, pn3)
                    cLnX(4) = cx(solid, pn4)
                    cLnY(4) = cy(solid, pn4)
                    If CoordTool.CalcAreaInside(cLnX, cLnY, xc, yc) <> -1 Then
                        resultZ1 = zc
                    End If
                End If

            Next
        End If

    End Sub

    '***************************************
    Private Shared Sub WriteDetailRecords(ByVal bzKind As Integer, ByVal elements() As ColumnElement,
                            ByVal notFlag As Double) ' 要素を登録

        ' Appends each element from index 1 upward to the detail record
        ' JobData.DetailArray(Det3DRec), by Kind: 11 and 12 add two-point and three-point solids
        ' to a Shukins entry, 13 adds an eight-point panel and 14 a plate; other kinds are
        ' ignored. Kinds 11 to 13 bump a counter and then ReDim Preserve the 1-based array to it,
        ' so counter and upper bound stay equal. notFlag is copied into PointNot of every solid
        ' written.
        Dim rec As Integer, gi_waribasyo_sn As Integer, sn As Integer
        Dim elemKind As Integer
        Dim pt As Integer
        Dim pointCount As Integer
        Dim typeHigh As Integer
        Dim typeLow As Integer
        Dim spMark As Integer
        Dim keiText As String
        Dim sizeText As String

        For gi_waribasyo_sn = 1 To UBound(elements)
            sn = elements(gi_waribasyo_sn).Det3DRec
            elemKind = elements(gi_waribasyo_sn).Kind
            Select Case elemKind

                Case 11
                    rec = elements(gi_waribasyo_sn).ShukinRec
                    ' Kinds 11, 12 and 14 need a positive ShukinRec; without one the element is
                    ' dropped.
                    If rec <= 0 Then Exit Select

                    ' CCDanmeFlag 2 sends the solid to the second list (TeiBlock2N and TeiSolid2),
                    ' any other value to the first; Exit Select keeps an element from being
                    ' written to both.
                    If elements(gi_waribasyo_sn).CCDanmeFlag <> 2 Then
                        With JobData.DetailArray(sn)
                            .Shukins(rec).TeiBlock1N += 1
                            ReDim Preserve .Shukins(rec).TeiSolid1(.Shukins(rec).TeiBlock1N)
                            .Shukins(rec).TeiSolid1(.Shukins(rec).TeiBlock1N) = New FileFormat.Detail3DSolidxStructure With {.PointNum = 2, .PointNot = notFlag}
                            ReDim .Shukins(rec).TeiSolid1(.Shukins(rec).TeiBlock1N).Points(2)
                            For pt = 1 To 2
                                .Shukins(rec).TeiSolid1(.Shukins(rec).TeiBlock1N).Points(pt) = New FileFormat.Detail3DPointxStructure With {
                                .x = elements(gi_waribasyo_sn).Points(pt).x,
                                .y = elements(gi_waribasyo_sn).Points(pt).y,
                                .z = elements(gi_waribasyo_sn).Points(pt).z
                            }
                            Next
                        End With
                        Exit Select
                    End If

                    '杭(0)・H鋼管(1)をソリッドのブロックとして情報を設定する
                    With JobData.DetailArray(sn)
                        .Shukins(rec).TeiBlock2N += 1
                        ReDim Preserve .Shukins(rec).TeiSolid2(.Shukins(rec).TeiBlock2N)
                        .Shukins(rec).TeiSolid2(.Shukins(rec).TeiBlock2N) = New FileFormat.Detail3DSolidxStructure With {.PointNum = 2, .PointNot = notFlag}
                        ReDim .Shukins(rec).TeiSolid2(.Shukins(rec).TeiBlock2N).Points(2)
                        For pt = 1 To 2
                            .Shukins(rec).TeiSolid2(.Shukins(rec).TeiBlock2N).Points(pt) = New FileFormat.Detail3DPointxStructure With {
                                .x = elements(gi_waribasyo_sn).Points(pt).x,
                                .y = elements(gi_waribasyo_sn).Points(pt).y,
                                .z = elements(gi_waribasyo_sn).Points(pt).z
                        }
                        Next

                    End With
                Case 12
                    rec = elements(gi_waribasyo_sn).ShukinRec
                    If rec <= 0 Then Exit Select

                    If elements(gi_waribasyo_sn).CCDanmeFlag <> 2 Then
                        With JobData.DetailArray(sn)
                            .Shukins(rec).TeiBlock1N += 1
                            ReDim Preserve .Shukins(rec).TeiSolid1(.Shukins(rec).TeiBlock1N)
                            ' Kind 12 solids carry PointNum -1 and keep the element's own PointNum
                            ' in PointFlag; three points are copied regardless of that value.
                            .Shukins(rec).TeiSolid1(.Shukins(rec).TeiBlock1N) = New FileFormat.Detail3DSolidxStructure With {.PointNum = -1, .PointFlag = elements(gi_waribasyo_sn).PointNum, .PointNot = notFlag}
                            ReDim .Shukins(rec).TeiSolid1(.Shukins(rec).TeiBlock1N).Points(3)
                            For pt = 1 To 3
                                .Shukins(rec).TeiSolid1(.Shukins(rec).TeiBlock1N).Points(pt) = New FileFormat.Detail3DPointxStructure With {
                                .x = elements(gi_waribasyo_sn).Points(pt).x,
                                .y = elements(gi_waribasyo_sn).Points(pt).y,
                                .z = elements(gi_waribasyo_sn).Points(pt).z
                            }

                            Next
                        End With
                        Exit Select
                    End If

                    '杭(0)・H鋼管(1)をソリッドのブロックとして情報を設定する
                    With JobData.DetailArray(sn)
                        .Shukins(rec).TeiBlock2N += 1
                        ReDim Preserve .Shukins(rec).TeiSolid2(.Shukins(rec).TeiBlock2N)
                        .Shukins(rec).TeiSolid2(.Shukins(rec).TeiBlock2N) = New FileFormat.Detail3DSolidxStructure With {.PointNum = -1, .PointFlag = elements(gi_waribasyo_sn).PointNum, .PointNot = notFlag}
                        ReDim .Shukins(rec).TeiSolid2(.Shukins(rec).TeiBlock2N).Points(3)
                        For pt = 1 To 3
                            .Shukins(rec).TeiSolid2(.Shukins(rec).TeiBlock2N).Points(pt) = New FileFormat.Detail3DPointxStructure With {
                                .x = elements(gi_waribasyo_sn).Points(pt).x,
                                .y = elements(gi_waribasyo_sn).Points(pt).y,
                                .z = elements(gi_waribasyo_sn).Points(pt).z
                        }
                        Next
                    End With
                Case 13
                    ' Typ is read as two 2-digit numbers followed by an optional S in fifth place:
                    ' "0312S" gives Type 312 and SpFlag 1. A non-empty Typ shorter than 4
                    ' characters, or non-digits, throws. An empty Typ leaves typeHigh, typeLow and
                    ' spMark at the previous kind-13 element's values, or 0 for the first.
                    If elements(gi_waribasyo_sn).Typ <> "" Then
                        typeHigh = Integer.Parse(elements(gi_waribasyo_sn).Typ.Substring(0, 2))
                        typeLow = Integer.Parse(elements(gi_waribasyo_sn).Typ.Substring(2, 2))
                        spMark = 0
                        If elements(gi_waribasyo_sn).Typ.Length > 4 Then
                            If elements(gi_waribasyo_sn).Typ.Substring(4, 1) = "S" Then
                                spMark = 1
                            End If
                        End If
                    End If

                    ' Both section-shape branches build the same record: HoopStpKind 1, Type from
                    ' the parsed Typ, Kei from Thickness as text, and Mate set only when the
                    ' element's Mate is non-empty, so an empty Mate leaves the new structure's
                    ' default.
                    If JobData.DetailArray(sn).SectionShape = 1 Then

                        pointCount = 8

                        With JobData.DetailArray(sn)
                            .PanelN += 1

                            ReDim Preserve .Panels(.PanelN)
                            .Panels(.PanelN) = New FileFormat.Detail3DHoopStpxStructure With {
                                .BzType = bzKind,
                                .HoopStpKind = 1,
                                .Pitch = elements(gi_waribasyo_sn).PIT,
                                .Num = elements(gi_waribasyo_sn).HNum,
                                .Kei = elements(gi_waribasyo_sn).Thickness.ToString,
                                .TekMark = elements(gi_waribasyo_sn).TekMark,
                                .SpFlag = spMark,
                                .Type = typeHigh * 100 + typeLow
                            }
                            If elements(gi_waribasyo_sn).Mate <> "" Then .Panels(.PanelN).Mate = elements(gi_waribasyo_sn).Mate


                            ' Points 1 to 8 are filled; index 0 stays unused.
                            ReDim Preserve .Panels(.PanelN).Points(pointCount)
                            For pt = 1 To pointCount
                                .Panels(.PanelN).Points(pt) = New FileFormat.Detail3DPointxStructure With {
                                .x = elements(gi_waribasyo_sn).Points(pt).x,
                                .y = elements(gi_waribasyo_sn).Points(pt).y,
                                .z = elements(gi_waribasyo_sn).Points(pt).z
                            }
                            Next
                        End With

                    Else

                        pointCount = 8

                        With JobData.DetailArray(sn)
                            .PanelN += 1

                            ReDim Preserve .Panels(.PanelN)
                            .Panels(.PanelN) = New FileFormat.Detail3DHoopStpxStructure With {
                                .BzType = bzKind,
                                .HoopStpKind = 1,
                                .Pitch = elements(gi_waribasyo_sn).PIT,
                                .Num = elements(gi_waribasyo_sn).HNum,
                                .Kei = elements(gi_waribasyo_sn).Thickness.ToString,
                                .TekMark = elements(gi_waribasyo_sn).TekMark,
                                .SpFlag = spMark,
                                .Type = typeHigh * 100 + typeLow
                            }
                            If elements(gi_waribasyo_sn).Mate <> "" Then .Panels(.PanelN).Mate = elements(gi_waribasyo_sn).Mate

                            ReDim Preserve .Panels(.PanelN).Points(pointCount)
                            For pt = 1 To pointCount
                                .Panels(.PanelN).Points(pt) = New FileFormat.Detail3DPointxStructure With {
                                .x = elements(gi_waribasyo_sn).Points(pt).x,
                                .y = elements(gi_waribasyo_sn).Points(pt).y,
                                .z = elements(gi_waribasyo_sn).Points(pt).z
                            }
                            Next
                        End With
                    End If

                Case 14
                    rec = elements(gi_waribasyo_sn).ShukinRec
                    If rec <= 0 Then Exit Select

                    ' PlateFlag is read as Kei before the first colon and plate size after it, so
                    ' "A:B" gives Kei A and size B; text after a second colon is dropped, and a
                    ' PlateFlag without a colon throws at index 1.
                    keiText = elements(gi_waribasyo_sn).PlateFlag.Split(":"c)(0)
                    sizeText = elements(gi_waribasyo_sn).PlateFlag.Split(":"c)(1)

                    ' The plate list grows to one past its current upper bound rather than by a
                    ' counter, so Plate1 or Plate2 must already be allocated. The element's
                    ' PointNum decides how many points are copied, and PlateFlg1 or PlateFlg2 is
                    ' set to 1 once a plate lands in that list; CCDanmeFlag 2 picks Plate2.
                    If elements(gi_waribasyo_sn).CCDanmeFlag <> 2 Then

                        Dim nk As Integer = UBound(JobData.DetailArray(sn).Shukins(rec).Plate1, 1) + 1
                        ReDim Preserve JobData.DetailArray(sn).Shukins(rec).Plate1(nk)
                        JobData.DetailArray(sn).Shukins(rec).Plate1(nk) = New FileFormat.Detail3DPlatexStructrue With {
                            .PosFlag = elements(gi_waribasyo_sn).PosFlag,
                            .Kei = keiText,
                            .PlateSize = sizeText,
                            .PointNum = elements(gi_waribasyo_sn).PointNum,
                            .PlateType = elements(gi_waribasyo_sn).PlateType
                        }
                        ReDim JobData.DetailArray(sn).Shukins(rec).Plate1(nk).Points(elements(gi_waribasyo_sn).PointNum)
                        For pt = 1 To elements(gi_waribasyo_sn).PointNum
                            JobData.DetailArray(sn).Shukins(rec).Plate1(nk).Points(pt) = New FileFormat.Detail3DPointxStructure With {
                                .x = elements(gi_waribasyo_sn).Points(pt).x,
                                .y = elements(gi_waribasyo_sn).Points(pt).y,
                                .z = elements(gi_waribasyo_sn).Points(pt).z
                            }
                        Next
                        JobData.DetailArray(sn).Shukins(rec).PlateFlg1 = 1
                    Else
                        Dim nk As Integer = UBound(JobData.DetailArray(sn).Shukins(rec).Plate2, 1) + 1
                        ReDim Preserve JobData.DetailArray(sn).Shukins(rec).Plate2(nk)
                        JobData.DetailArray(sn).Shukins(rec).Plate2(nk) = New FileFormat.Detail3DPlatexStructrue With {
                            .PosFlag = elements(gi_waribasyo_sn).PosFlag,
                            .Kei = keiText,
                            .PlateSize = sizeText,
                            .PointNum = elements(gi_waribasyo_sn).PointNum,
                            .PlateType = elements(gi_waribasyo_sn).PlateType
                        }
                        ReDim JobData.DetailArray(sn).Shukins(rec).Plate2(nk).Points(elements(gi_waribasyo_sn).PointNum)
                        For pt = 1 To elements(gi_waribasyo_sn).PointNum
                            JobData.DetailArray(sn).Shukins(rec).Plate2(nk).Points(pt) = New FileFormat.Detail3DPointxStructure With {
                                .x = elements(gi_waribasyo_sn).Points(pt).x,
                                .y = elements(gi_waribasyo_sn).Points(pt).y,
                                .z = elements(gi_waribasyo_sn).Points(pt).z
                            }
                        Next
                        JobData.DetailArray(sn).Shukins(rec).PlateFlg2 = 1
                    End If

            End Select

        Next
    End Sub


End Class
End Namespace
