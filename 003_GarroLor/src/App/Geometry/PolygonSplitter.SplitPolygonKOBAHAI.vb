' Trims the start and end of one target polygon, and of its paired polygon, onto the nearest face
' of the members connected at each end, then merges the trimmed copies into the model. It first
' loads the polygon's hatch record into the shared FileFormat.KobanHatch and resolves both end
' nodes and the section code. It then builds corner arrays for the polygon and its pair. For each
' end whose automatic flag is set, it intersects the line from the SinS point to the SinE point
' with two side faces of each qualifying connected solid. It keeps the nearest qualifying face and
' moves the end corners along their edges onto that plane.
Imports GarroLor

Namespace App.Geometry
Partial Friend Class PolygonSplitter
    ''' <summary>
    ''' This trims the start and end solids of the polygon at polygonIndex, and those of its paired
    ''' polygon, to the nearest face of the members connected at each end. polygon is ByRef and is
    ''' changed in place. targetIndices is read from slot 1. startLinks and endLinks are indexed by
    ''' polygon index and give the polygon linked at that end. The result has slot 0 unused, then
    ''' this polygon and, when found, its pair. It is Nothing when ConnectFlags(11) is off.
    ''' </summary>
    Private Shared Function SplitPolygon(ByVal polygonIndex As Integer, ByRef polygon As FileFormat.Polygon3DArrayxStructure, ByVal targetIndices() As Integer,
                               ByVal startLinks() As Integer, ByVal endLinks() As Integer) As FileFormat.Polygon3DArrayxStructure()
        ' result is indexed from 1 and sized to Poly3D.PolygonCount up front so it can hold any
        ' number of entries; the final ReDim Preserve cuts it down to the entries actually
        ' written.
        Dim result() As FileFormat.Polygon3DArrayxStructure = Nothing
        Dim resultCount As Integer = 0
        ' Tolerance in model units added on both sides of a face's X and Y extent when a crossing
        ' point is accepted; for a face spanning X 10 to 20, a crossing at X 20.05 passes and one
        ' at X 20.2 is rejected. Z is not tested.
        Dim tolerance As Double = 0.1
        ' These two flags first record whether polygonIndex is a target. After the connections are
        ' gathered they are reset and reused to record whether the start and the end were actually
        ' trimmed.
        Dim startAdjusted As Boolean
        Dim endAdjusted As Boolean
        Dim baseX As Double(,)
        Dim baseY As Double(,)
        Dim baseZ As Double(,)
        Dim pairX As Double(,)
        Dim pairY As Double(,)
        Dim pairZ As Double(,)
        Dim pairIndex As Integer
        Dim pairPolygon As FileFormat.Polygon3DArrayxStructure
        Dim startNode As FileFormat.KEINODExStructure
        Dim endNode As FileFormat.KEINODExStructure
        Dim startGridX As Integer
        Dim startGridY As Integer
        Dim startGridZ As Integer
        Dim endGridX As Integer
        Dim endGridY As Integer
        Dim endGridZ As Integer
        Dim targetPos As Integer
        Dim hatchIndex As Integer
        Dim sectionName As String
        Dim startX As Double
        Dim startY As Double
        Dim startZ As Double
        Dim endX As Double
        Dim endY As Double
        Dim endZ As Double
        Dim startPoint As CoordTool.Point3D
        Dim endPoint As CoordTool.Point3D
        Dim startSolid As Integer
        Dim endSolid As Integer
        Dim startMembers() As Integer
        Dim endMembers() As Integer
        Dim connectIndex As Integer
        Dim connectRec As Integer
        Dim connectSide As Integer
        Dim lineId As Integer
        Dim side As Integer
        Dim nearestPlane As CoordTool.Plane3D
        Dim nearestDist As Double
        Dim memberIndex As Integer
        Dim memberX As Double(,)
        Dim memberY As Double(,)
        Dim memberZ As Double(,)
        Dim solidIndex As Integer
        Dim faceSide As Integer
        Dim corner1 As Integer
        Dim corner2 As Integer
        Dim corner3 As Integer
        Dim corner4 As Integer
        Dim box As CoordTool.BoundingBox3D
        Dim facePlane As CoordTool.Plane3D
        Dim crossPoint As CoordTool.Point3D
        Dim dist As Double
        Dim planeA As Double
        Dim planeB As Double
        Dim planeC As Double
        Dim planeD As Double
        Dim x1 As Double
        Dim y1 As Double
        Dim z1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim z2 As Double
        Dim crossX As Double
        Dim crossY As Double
        Dim crossZ As Double
        Dim cornerIndex As Integer
        ' All work, including the final merge, happens only when connection flag 11 is on.
        If Poly3D.MemberFlags.ConnectFlags(11) Then
            ReDim result(Poly3D.PolygonCount)
            startAdjusted = False
            endAdjusted = False
            ' Slot 0 of targetIndices is skipped. A match sets both flags together, so the two
            ' nested checks below pass or fail as one.
            For targetPos = 1 To UBound(targetIndices)
                If targetIndices(targetPos) = polygonIndex Then startAdjusted = True : endAdjusted = True : Exit For
            Next
            If startAdjusted = True Then
                If endAdjusted = True Then
                    ' The base and pair corner arrays start as single-cell arrays and are filled
                    ' by SetPolygonPoint. The pair arrays stay single-cell when no pair is found,
                    ' which is why every pair step is guarded by pairIndex > 0.
                    ReDim baseX(0, 0) : ReDim baseY(0, 0) : ReDim baseZ(0, 0) : ReDim pairX(0, 0) : ReDim pairY(0, 0) : ReDim pairZ(0, 0)
                    Dim hatchFound As Boolean = False
                    ' Looks up the hatch record whose GID equals this polygon's HaiRec and loads
                    ' it into the shared FileFormat.KobanHatch. Every later step reads that record
                    ' for the pair search, the nodes, the section code and the automatic flags.
                    ' Without a match KobanHatch keeps its earlier contents, so hatchFound gates
                    ' the rest.
                    For hatchIndex = 1 To UBound(Poly3D.AllData.KOBAhai)
                        If Poly3D.AllData.KOBAhai(hatchIndex).GID = polygon.HaiRec Then
                            FileFormat.KobanHatch = SetDataClass.SetKOBAhai(Poly3D.AllData.KOBAhai(hatchIndex))
                            hatchFound = True
                            Exit For
                        End If
                    Next hatchIndex
                    ' A positive pairIndex is the PolygonArray slot of the paired polygon carrying
                    ' the same hatch GID; zero or less means no pair, and the pair is then neither
                    ' trimmed nor returned.
                    pairIndex = SetDataClass.SearchPolyData({0, 2505}, FileFormat.KobanHatch.GID, Poly3D.AllData.PolygonArray)
                    pairPolygon = Nothing
                    SCLib4.RemoveSpaces(FileFormat.KobanHatch.Fugo)
                    startNode = CalcSub.GetPolyNode(FileFormat.KobanHatch.SNodeID)
                    ' Each nested check below must succeed, in order: start node, end node, both
                    ' node coordinate lookups returning True, and a nonzero result from
                    ' SetBBBstaData for the section code. Any failure leaves the polygon untouched
                    ' and adds nothing to result.
                    If hatchFound AndAlso startNode.ID <> 0 Then
                        endNode = CalcSub.GetPolyNode(FileFormat.KobanHatch.ENodeID)
                        If endNode.ID <> 0 Then
                            If CalcSub.GetNodeCoordinates(startNode, startGridX, startGridY, startGridZ, "", "", "") = True Then
                                If CalcSub.GetNodeCoordinates(endNode, endGridX, endGridY, endGridZ, "", "", "") = True Then
                                    sectionName = ""
                                    If SetDataClass.SetBBBstaData(FileFormat.KobanHatch.Fugo, sectionName) <> 0 Then
                                        ' The SinS and SinE points define the line that is
                                        ' intersected with the faces of connected members;
                                        ' distances used to rank the crossings are measured from
                                        ' these same coordinates.
                                        startX = polygon.SinSx : startY = polygon.SinSy : startZ = polygon.SinSz
                                        endX = polygon.SinEx : endY = polygon.SinEy : endZ = polygon.SinEz
                                        startPoint = New CoordTool.Point3D(startX, startY, startZ)
                                        endPoint = New CoordTool.Point3D(endX, endY, endZ)
                                        CoordTool.PointPointDegree360(startX, startY, endX, endY)
                                        ' baseX, baseY and baseZ are indexed (solid, corner). When
                                        ' column 0 of a solid holds -1 the code treats that solid
                                        ' as a two-point segment using corners 1 and 2; otherwise
                                        ' it uses eight corners, where the edges run from corner k
                                        ' to corner k+4. The arrays are filled before any
                                        ' trimming, so edges are read from the untrimmed shape
                                        ' while writes go into polygon.Solids.
                                        Call SetDataClass.SetPolygonPoint(polygon, baseX, baseY, baseZ)
                                        If pairIndex > 0 Then
                                            ' The pair is loaded through SetPolygonData into a
                                            ' local structure, trimmed there, and only reaches the
                                            ' model through the merge at the end.
                                            pairPolygon = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(pairIndex))
                                            Call SetDataClass.SetPolygonPoint(pairPolygon, pairX, pairY, pairZ)
                                        End If
                                        startSolid = 0 : endSolid = 0
                                        ' SetLeftRightCounts picks the solid index at the start
                                        ' end and at the end end. The pair is later trimmed with
                                        ' these same indices, so its solids are expected to line
                                        ' up with this polygon's.
                                        Call SetLeftRightCounts(baseX, startSolid, endSolid)
                                        ReDim startMembers(0) : ReDim endMembers(0)
                                        ' Sorts connections from slot 1 into start-side and
                                        ' end-side lists. Only connections whose target polygon
                                        ' has LineID equal to CadLineID.RharID count; BUI 1 goes
                                        ' to the start list, BUI 2 to the end list, and other BUI
                                        ' values are dropped. Both lists keep slot 0 empty, so
                                        ' UBound greater than 0 means at least one member.
                                        For connectIndex = 1 To UBound(polygon.Connect)
                                            connectRec = polygon.Connect(connectIndex).ConnectHaiRec
                                            connectSide = polygon.Connect(connectIndex).BUI
                                            lineId = Poly3D.AllData.PolygonArray(connectRec).LineID
                                            If lineId = CadLineID.RharID Then
                                                If connectSide = 1 Then
                                                    ReDim Preserve startMembers(UBound(startMembers) + 1) : startMembers(UBound(startMembers)) = connectRec
                                                End If
                                                If connectSide = 2 Then
                                                    ReDim Preserve endMembers(UBound(endMembers) + 1) : endMembers(UBound(endMembers)) = connectRec
                                                End If
                                            End If
                                        Next connectIndex
                                        ' From here the flags mean that an end was trimmed; at
                                        ' least one must end up True for anything to be returned.
                                        startAdjusted = False : endAdjusted = False
                                        For side = 1 To 2
                                            ' An end whose automatic flag in the hatch record is 0
                                            ' is left as it is, even if members connect there.
                                            If (side = 1 AndAlso FileFormat.KobanHatch.AutoFlagS = 0) OrElse
                                            (side = 2 AndAlso FileFormat.KobanHatch.AutoFlagE = 0) Then Continue For
                                            If (side = 1 AndAlso UBound(startMembers) > 0) Or (side = 2 AndAlso UBound(endMembers) > 0) Then
                                                If side = 1 AndAlso UBound(startMembers) > 0 Then
                                                    nearestPlane = New CoordTool.Plane3D : nearestDist = Double.MaxValue
                                                    ' Scans every start-side member and keeps the single
                                                    ' face plane, over all of that member's solids,
                                                    ' whose crossing with the polygon's line lies
                                                    ' nearest the polygon's end point.
                                                    For memberIndex = 1 To UBound(startMembers)
                                                        ' Skips a member that is this polygon's start link
                                                        ' when that member links back to this polygon at
                                                        ' either of its ends. Because And evaluates both
                                                        ' sides, startLinks and endLinks must have an entry
                                                        ' for every member index, not only for polygonIndex.
                                                        If (startLinks(polygonIndex) = startMembers(memberIndex) And startLinks(startMembers(memberIndex)) = polygonIndex) OrElse
                                                        (startLinks(polygonIndex) = startMembers(memberIndex) And endLinks(startMembers(memberIndex)) = polygonIndex) Then Continue For
                                                        ReDim memberX(0, 0) : ReDim memberY(0, 0) : ReDim memberZ(0, 0)
                                                        Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(startMembers(memberIndex)), memberX, memberY, memberZ)
                                                        ' Solids of the member are read from index 1, and
                                                        ' each one contributes two candidate faces.
                                                        For solidIndex = 1 To UBound(memberX)
                                                            For faceSide = 1 To 2
                                                                Select Case faceSide
                                                                    ' Face 1 uses corners 1, 5, 8 and 4, and face 2 uses
                                                                    ' corners 2, 6, 7 and 3, so each face spans both
                                                                    ' ends of the member solid. The plane passes through
                                                                    ' the first three listed corners, and the box of all
                                                                    ' four limits where a crossing may fall.
                                                                    Case 1 : corner1 = 1 : corner2 = 5 : corner3 = 8 : corner4 = 4
                                                                    Case 2 : corner1 = 2 : corner2 = 6 : corner3 = 7 : corner4 = 3
                                                                End Select
                                                                box = New CoordTool.BoundingBox3D
                                                                Call CoordTool.MinMax3D(New CoordTool.Point3D(memberX(solidIndex, corner1), memberY(solidIndex, corner1), memberZ(solidIndex, corner1)), 0, box)
                                                                Call CoordTool.MinMax3D(New CoordTool.Point3D(memberX(solidIndex, corner2), memberY(solidIndex, corner2), memberZ(solidIndex, corner2)), 0, box)
                                                                Call CoordTool.MinMax3D(New CoordTool.Point3D(memberX(solidIndex, corner3), memberY(solidIndex, corner3), memberZ(solidIndex, corner3)), 0, box)
                                                                Call CoordTool.MinMax3D(New CoordTool.Point3D(memberX(solidIndex, corner4), memberY(solidIndex, corner4), memberZ(solidIndex, corner4)), 0, box)
                                                                facePlane = New CoordTool.Plane3D(memberX(solidIndex, corner1), memberY(solidIndex, corner1), memberZ(solidIndex, corner1),
                                                                                memberX(solidIndex, corner2), memberY(solidIndex, corner2), memberZ(solidIndex, corner2),
                                                                                memberX(solidIndex, corner3), memberY(solidIndex, corner3), memberZ(solidIndex, corner3))
                                                                crossPoint = New CoordTool.Point3D
                                                                ' A return of -1 means no crossing was found, and
                                                                ' that face is skipped. The box test that follows
                                                                ' checks only X and Y, each widened by tolerance.
                                                                If CoordTool.CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPoint) <> -1 Then
                                                                    If box.Xmin - tolerance <= crossPoint.x And crossPoint.x <= box.Xmax + tolerance AndAlso
                                                           box.Ymin - tolerance <= crossPoint.y And crossPoint.y <= box.Ymax + tolerance Then
                                                                        ' For the start side the distance is taken from the
                                                                        ' polygon's end point, so among the faces crossed,
                                                                        ' the one nearest that end wins. Ties keep the first
                                                                        ' face found because the comparison is strict.
                                                                        dist = CoordTool.PointPointDist3D(endX, endY, endZ, crossPoint.x, crossPoint.y, crossPoint.z)
                                                                        If nearestDist > dist Then
                                                                            nearestDist = dist
                                                                            ' Copies the plane from its normal and offset, so
                                                                            ' later faces in the loop cannot change the chosen
                                                                            ' one.
                                                                            nearestPlane = New CoordTool.Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next faceSide
                                                        Next solidIndex
                                                    Next memberIndex
                                                    ' If nearestDist is still Double.MaxValue, no face
                                                    ' passed the tests, so the start is left unchanged
                                                    ' and startAdjusted stays False.
                                                    If nearestDist < Double.MaxValue Then
                                                        planeA = nearestPlane.NormalX : planeB = nearestPlane.NormalY : planeC = nearestPlane.NormalZ : planeD = nearestPlane.Offset
                                                        ' For a two-point solid only point 1 moves: the line
                                                        ' through points 1 and 2 is cut by the plane and
                                                        ' point 1 is placed at the crossing. If the cut
                                                        ' fails, the point keeps its old position.
                                                        If CInt(baseX(startSolid, 0)) = -1 Then
                                                            x1 = baseX(startSolid, 1) : y1 = baseY(startSolid, 1) : z1 = baseZ(startSolid, 1)
                                                            x2 = baseX(startSolid, 2) : y2 = baseY(startSolid, 2) : z2 = baseZ(startSolid, 2)
                                                            If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                polygon.Solids(startSolid).Points(1).x = crossX
                                                                polygon.Solids(startSolid).Points(1).y = crossY
                                                                polygon.Solids(startSolid).Points(1).z = crossZ
                                                            End If
                                                            ' The pair is cut by the same plane, using the
                                                            ' pair's own points for the same solid index.
                                                            If pairIndex > 0 Then
                                                                x1 = pairX(startSolid, 1) : y1 = pairY(startSolid, 1) : z1 = pairZ(startSolid, 1)
                                                                x2 = pairX(startSolid, 2) : y2 = pairY(startSolid, 2) : z2 = pairZ(startSolid, 2)
                                                                If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    pairPolygon.Solids(startSolid).Points(1).x = crossX
                                                                    pairPolygon.Solids(startSolid).Points(1).y = crossY
                                                                    pairPolygon.Solids(startSolid).Points(1).z = crossZ
                                                                End If
                                                            End If
                                                        Else
                                                            ' For an eight-corner solid, each start corner k (1
                                                            ' to 4) slides along the edge to corner k+4 until it
                                                            ' meets the plane, so the start face lands on that
                                                            ' plane. Example: with corner 1 at X 0, corner 5 at
                                                            ' X 100 and the plane at X 12, corner 1 moves to X
                                                            ' 12.
                                                            For cornerIndex = 1 To 4
                                                                x1 = baseX(startSolid, cornerIndex) : y1 = baseY(startSolid, cornerIndex) : z1 = baseZ(startSolid, cornerIndex)
                                                                x2 = baseX(startSolid, cornerIndex + 4) : y2 = baseY(startSolid, cornerIndex + 4) : z2 = baseZ(startSolid, cornerIndex + 4)
                                                                If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    polygon.Solids(startSolid).Points(cornerIndex).x = crossX
                                                                    polygon.Solids(startSolid).Points(cornerIndex).y = crossY
                                                                    polygon.Solids(startSolid).Points(cornerIndex).z = crossZ
                                                                End If
                                                            Next cornerIndex
                                                            If pairIndex > 0 Then
                                                                For cornerIndex = 1 To 4
                                                                    x1 = pairX(startSolid, cornerIndex) : y1 = pairY(startSolid, cornerIndex) : z1 = pairZ(startSolid, cornerIndex)
                                                                    x2 = pairX(startSolid, cornerIndex + 4) : y2 = pairY(startSolid, cornerIndex + 4) : z2 = pairZ(startSolid, cornerIndex + 4)
                                                                    If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                        pairPolygon.Solids(startSolid).Points(cornerIndex).x = crossX
                                                                        pairPolygon.Solids(startSolid).Points(cornerIndex).y = crossY
                                                                        pairPolygon.Solids(startSolid).Points(cornerIndex).z = crossZ
                                                                    End If
                                                                Next cornerIndex
                                                            End If
                                                        End If
                                                        ' Continue For moves straight on to side 2 once the
                                                        ' start is trimmed.
                                                        startAdjusted = True : Continue For
                                                    End If
                                                End If
                                                ' The end side mirrors the start side, using
                                                ' endLinks for the skip test and measuring distance
                                                ' from the polygon's start point.
                                                If side = 2 AndAlso UBound(endMembers) > 0 Then
                                                    nearestPlane = New CoordTool.Plane3D : nearestDist = Double.MaxValue
                                                    For memberIndex = 1 To UBound(endMembers)
                                                        If (endLinks(polygonIndex) = endMembers(memberIndex) And startLinks(endMembers(memberIndex)) = polygonIndex) OrElse
                                                        (endLinks(polygonIndex) = endMembers(memberIndex) And endLinks(endMembers(memberIndex)) = polygonIndex) Then Continue For
                                                        ReDim memberX(0, 0) : ReDim memberY(0, 0) : ReDim memberZ(0, 0)
                                                        Call SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(endMembers(memberIndex)), memberX, memberY, memberZ)
                                                        For solidIndex = 1 To UBound(memberX)
                                                            For faceSide = 1 To 2
                                                                Select Case faceSide
                                                                    Case 1 : corner1 = 1 : corner2 = 5 : corner3 = 8 : corner4 = 4
                                                                    Case 2 : corner1 = 2 : corner2 = 6 : corner3 = 7 : corner4 = 3
                                                                End Select
                                                                box = New CoordTool.BoundingBox3D
                                                                Call CoordTool.MinMax3D(New CoordTool.Point3D(memberX(solidIndex, corner1), memberY(solidIndex, corner1), memberZ(solidIndex, corner1)), 0, box)
                                                                Call CoordTool.MinMax3D(New CoordTool.Point3D(memberX(solidIndex, corner2), memberY(solidIndex, corner2), memberZ(solidIndex, corner2)), 0, box)
                                                                Call CoordTool.MinMax3D(New CoordTool.Point3D(memberX(solidIndex, corner3), memberY(solidIndex, corner3), memberZ(solidIndex, corner3)), 0, box)
                                                                Call CoordTool.MinMax3D(New CoordTool.Point3D(memberX(solidIndex, corner4), memberY(solidIndex, corner4), memberZ(solidIndex, corner4)), 0, box)
                                                                facePlane = New CoordTool.Plane3D(memberX(solidIndex, corner1), memberY(solidIndex, corner1), memberZ(solidIndex, corner1),
                                                                                memberX(solidIndex, corner2), memberY(solidIndex, corner2), memberZ(solidIndex, corner2),
                                                                                memberX(solidIndex, corner3), memberY(solidIndex, corner3), memberZ(solidIndex, corner3))
                                                                crossPoint = New CoordTool.Point3D
                                                                If CoordTool.CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPoint) <> -1 Then
                                                                    If box.Xmin - tolerance <= crossPoint.x And crossPoint.x <= box.Xmax + tolerance AndAlso
                                                           box.Ymin - tolerance <= crossPoint.y And crossPoint.y <= box.Ymax + tolerance Then
                                                                        ' Distances here use the start point, so the chosen
                                                                        ' face is the crossed face nearest the polygon's
                                                                        ' start.
                                                                        dist = CoordTool.PointPointDist3D(startX, startY, startZ, crossPoint.x, crossPoint.y, crossPoint.z)
                                                                        If nearestDist > dist Then
                                                                            nearestDist = dist
                                                                            nearestPlane = New CoordTool.Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next faceSide
                                                        Next solidIndex
                                                    Next memberIndex
                                                    If nearestDist < Double.MaxValue Then
                                                        planeA = nearestPlane.NormalX : planeB = nearestPlane.NormalY : planeC = nearestPlane.NormalZ : planeD = nearestPlane.Offset
                                                        ' For a two-point solid only point 2 is moved, again
                                                        ' along the line through points 1 and 2.
                                                        If CInt(baseX(endSolid, 0)) = -1 Then
                                                            x1 = baseX(endSolid, 1) : y1 = baseY(endSolid, 1) : z1 = baseZ(endSolid, 1)
                                                            x2 = baseX(endSolid, 2) : y2 = baseY(endSolid, 2) : z2 = baseZ(endSolid, 2)
                                                            If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                polygon.Solids(endSolid).Points(2).x = crossX
                                                                polygon.Solids(endSolid).Points(2).y = crossY
                                                                polygon.Solids(endSolid).Points(2).z = crossZ
                                                            End If
                                                            If pairIndex > 0 Then
                                                                x1 = pairX(endSolid, 1) : y1 = pairY(endSolid, 1) : z1 = pairZ(endSolid, 1)
                                                                x2 = pairX(endSolid, 2) : y2 = pairY(endSolid, 2) : z2 = pairZ(endSolid, 2)
                                                                If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    pairPolygon.Solids(endSolid).Points(2).x = crossX
                                                                    pairPolygon.Solids(endSolid).Points(2).y = crossY
                                                                    pairPolygon.Solids(endSolid).Points(2).z = crossZ
                                                                End If
                                                            End If
                                                        Else
                                                            ' For an eight-corner solid, end corners 5 to 8
                                                            ' slide along the edges from corners 1 to 4, so only
                                                            ' the end face changes and the start face trimmed
                                                            ' above stays in place.
                                                            For cornerIndex = 5 To 8
                                                                x1 = baseX(endSolid, cornerIndex - 4) : y1 = baseY(endSolid, cornerIndex - 4) : z1 = baseZ(endSolid, cornerIndex - 4)
                                                                x2 = baseX(endSolid, cornerIndex) : y2 = baseY(endSolid, cornerIndex) : z2 = baseZ(endSolid, cornerIndex)
                                                                If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    polygon.Solids(endSolid).Points(cornerIndex).x = crossX
                                                                    polygon.Solids(endSolid).Points(cornerIndex).y = crossY
                                                                    polygon.Solids(endSolid).Points(cornerIndex).z = crossZ
                                                                End If
                                                            Next cornerIndex
                                                            If pairIndex > 0 Then
                                                                For cornerIndex = 5 To 8
                                                                    x1 = pairX(endSolid, cornerIndex - 4) : y1 = pairY(endSolid, cornerIndex - 4) : z1 = pairZ(endSolid, cornerIndex - 4)
                                                                    x2 = pairX(endSolid, cornerIndex) : y2 = pairY(endSolid, cornerIndex) : z2 = pairZ(endSolid, cornerIndex)
                                                                    If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                        pairPolygon.Solids(endSolid).Points(cornerIndex).x = crossX
                                                                        pairPolygon.Solids(endSolid).Points(cornerIndex).y = crossY
                                                                        pairPolygon.Solids(endSolid).Points(cornerIndex).z = crossZ
                                                                    End If
                                                                Next cornerIndex
                                                            End If
                                                        End If
                                                        endAdjusted = True
                                                    End If
                                                End If
                                            End If
                                        Next side
                                        ' Slot 1 receives this polygon after trimming, and slot 2
                                        ' the pair when one exists. If neither end was trimmed,
                                        ' nothing is added.
                                        If startAdjusted = True Or endAdjusted = True Then
                                            resultCount += 1 : result(resultCount) = SetDataClass.SetPolygonData(polygon)
                                            If pairIndex > 0 Then resultCount += 1 : result(resultCount) = SetDataClass.SetPolygonData(pairPolygon)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' The merge runs whenever the flag is on, even when result holds only the unused slot
            ' 0, for example when polygonIndex is not a target or a lookup failed.
            ReDim Preserve result(resultCount) : Poly3D.MergePolygonsIntoModel(result)
        End If
        ' result is sized only inside the flag check, so it is Nothing when ConnectFlags(11) is off.
        Return result
    End Function

End Class
End Namespace
