' Builds 3D wall solids from wall records, and draws a polygon's solids as 2D lines for one view
' axis. For each record, BuildWallPolygons places it in the shared FileFormat.CrossWallHatch or
' WebWallHatch field, turns its corner nodes into points and a floor range, and looks up its
' section. It then hands body, frame and opening templates to TryBuildSolids, which reads the
' shared hatch field and fills them in. Records are processed one at a time because each
' overwrites that field. Kept polygons are cloned into a growing 1-based array, which is trimmed
' and merged into the model. BuildArrangedDraw works on its own on any polygon passed in.
Imports GarroLor

Namespace App.Geometry
    Partial Friend Class ElementGeometryBuilder
        ''' <summary>
        ''' 1-based list of the index values whose slice grid showed no line deviation, with slot 0
        ''' unused. Each BuildWallPolygons run that gets past its flag check resets it, and
        ''' TryBuildSolids grows it by one slot per skipped record.
        ''' </summary>
        Private Shared SkippedIndices() As Integer

        ''' <summary>
        ''' Builds the solids of every wall record: the body (2602), the body widened by the
        ''' thickening widths (2605) and one solid per opening (2652, WWKHAI). Returns Nothing when
        ''' the job has no walls to build; otherwise a 1-based array whose slot 0 stays empty,
        ''' merged into the model before it is returned.
        ''' </summary>
        Friend Shared Function BuildWwhaiPolygons() As FileFormat.Polygon3DArrayxStructure()
            Return BuildWallPolygons(False)
        End Function

        ''' <summary>
        ''' The same for the misc wall records (XWWHAI), whose openings are XWKHAI.
        ''' </summary>
        Friend Shared Function BuildXwwhaiPolygons() As FileFormat.Polygon3DArrayxStructure()
            Return BuildWallPolygons(True)
        End Function

        ''' <summary>
        ''' The misc flag selects the record set, the wall and opening file names, the progress step
        ''' name and which member flag gates the build, so one loop serves both record kinds.
        ''' </summary>
        Private Shared Function BuildWallPolygons(ByVal misc As Boolean) As FileFormat.Polygon3DArrayxStructure()
            ' Both early returns happen before SkippedIndices is reset, so a skipped build leaves
            ' the previous run's list in place.
            If misc AndAlso Poly3D.MemberFlags.HasMiscWall = False Then Return Nothing
            If Not misc AndAlso Poly3D.MemberFlags.HasWall = False Then Return Nothing

            Dim wallFile As String = If(misc, "XWWHAI", "WWWHAI")
            Dim openFile As String = If(misc, "XWKHAI", "WWKHAI")
            Dim stepName As String = Poly3D.MemberFlags.ItemNames(If(misc, Poly3D.MemberFlags.MiscWallIndex, Poly3D.MemberFlags.WallIndex))
            ' Records are 1-based, so the loop starts at 1. If UBound is 0 the loop never runs,
            ' and only the empty slot 0 is merged and returned.
            Dim lastIndex As Integer = If(misc, UBound(Poly3D.CalcData.XWhai), UBound(Poly3D.CalcData.WWhai))
            ' Slot 0 stays empty; StoreWallPolygon fills from slot 1 and grows the array in
            ' chunks.
            Dim polygons(0) As FileFormat.Polygon3DArrayxStructure
            Dim polygonCount As Integer = 0
            ' TryBuildSolids appends the records it skips, so the list must exist before the first
            ' call.
            ReDim SkippedIndices(0)

            For index As Integer = 1 To lastIndex
                If Poly3D.GaugeEnabled Then
                    ' Percent example: index 25 of 200 gives CInt(12.5), which rounds to even and
                    ' shows 12; lastIndex is at least 1 whenever this runs.
                    BasicTool.GaugeProgress.GaugePercent(CInt(index / lastIndex * 100), stepName)
                End If

                ' The record is placed in the shared field that TryBuildSolids and its helpers
                ' read. Its corners are Point(1) to Point(Corner).
                Dim gid As Integer, fugo As String, guid As String, openCount As Integer
                Dim leftWidth As Double, rightWidth As Double
                Dim nodeIds() As Integer, offsets() As CoordTool.Point3D
                If misc Then
                    ' The converted record stays in the shared field until the next iteration,
                    ' because TryBuildSolids and its helpers read it there instead of taking it as
                    ' an argument.
                    FileFormat.CrossWallHatch = SetDataClass.SetXWWhai(Poly3D.CalcData.XWhai(index))
                    With FileFormat.CrossWallHatch
                        gid = .GroupId : fugo = .WFugo : guid = .GUID : openCount = UBound(.Open)
                        leftWidth = .Thickness.LW : rightWidth = .Thickness.RW
                        ' Both arrays are sized to Corner with slot 0 left unused, so corner i
                        ' sits at index i, matching the record's Point(i).
                        ReDim nodeIds(.Corner), offsets(.Corner)
                        For i As Integer = 1 To .Corner
                            nodeIds(i) = .Point(i).NodeID
                            offsets(i) = New CoordTool.Point3D(.Point(i).Offset.X, .Point(i).Offset.Y, .Point(i).Offset.Z)
                        Next
                    End With
                Else
                    FileFormat.WebWallHatch = SetDataClass.SetWWWhai(Poly3D.CalcData.WWhai(index))
                    With FileFormat.WebWallHatch
                        gid = .GroupId : fugo = .WFugo : guid = .GUID : openCount = UBound(.Open)
                        leftWidth = .Thickness.LW : rightWidth = .Thickness.RW
                        ReDim nodeIds(.Corner), offsets(.Corner)
                        For i As Integer = 1 To .Corner
                            nodeIds(i) = .Point(i).NodeID
                            offsets(i) = New CoordTool.Point3D(.Point(i).Offset.X, .Point(i).Offset.Y, .Point(i).Offset.Z)
                        Next
                    End With
                End If

                ' The outline is 0-based: corner i sits at points(i - 1), its node position plus
                ' its offset. Floors run from the lowest to the highest corner floor. A corner
                ' whose node is missing drops the wall, and TryBuildSolids needs three corners.
                Dim cornerCount As Integer = UBound(nodeIds)
                ' A wall needs three corners to span a plane, and TryBuildSolids reads points(2);
                ' a record with Corner = 2 is dropped here.
                If cornerCount < 3 Then Continue For
                Dim nodes(cornerCount - 1) As FileFormat.KEINODExStructure
                Dim points(cornerCount - 1) As CoordTool.Point3D
                Dim floorFrom As Integer = Integer.MaxValue, floorTo As Integer = Integer.MinValue
                Dim resolved As Boolean = True
                For i As Integer = 1 To cornerCount
                    Dim gridX As Integer, gridY As Integer, gridZ As Integer
                    ' A node with ID 0, or one whose grid coordinates cannot be resolved, marks
                    ' the wall unresolved and stops the corner loop at once.
                    nodes(i - 1) = CalcSub.GetPolyNode(nodeIds(i))
                    If nodes(i - 1).ID = 0 OrElse CalcSub.GetNodeCoordinates(nodes(i - 1), gridX, gridY, gridZ, "", "", "") = False Then
                        resolved = False
                        Exit For
                    End If
                    ' Example: a node at (1000, 0, 3000) with offset (0, 50, 0) gives the point
                    ' (1000, 50, 3000).
                    points(i - 1) = New CoordTool.Point3D(nodes(i - 1).PosiX + offsets(i).x, nodes(i - 1).PosiY + offsets(i).y, nodes(i - 1).PosiZ + offsets(i).z)
                    ' Corners on grid floors 2, 2, 3 and 3 give floorFrom 2 and floorTo 3; every
                    ' built solid carries this range.
                    If floorFrom > gridZ Then floorFrom = gridZ
                    If floorTo < gridZ Then floorTo = gridZ
                Next
                If resolved = False Then Continue For

                ' A blank mark, or one with no wall section, skips the record.
                Dim memberCode As String = SCLib4.RemoveSpaces(fugo)
                If memberCode = "" Then Continue For
                Dim staFile As String = ""
                ' SetWWWstaData fills staFile by reference and returns the section record number;
                ' 0 means no wall section was found for the mark.
                Dim staRec As Integer = SetDataClass.SetWWWstaData(memberCode, staFile)
                If staRec = 0 Then Continue For

                ' Body and frame share every field except line and width. The frame's Buzai1 adds
                ' both thickening widths, e.g. UpperLength 100 with LW 20 and RW 30 gives 150.
                Dim body As New FileFormat.Polygon3DArrayxStructure With {
                        .LineID = CadLineID.RkabID, .HaiFile = wallFile, .HaiRec = gid, .StaFile = staFile, .StaRec = staRec,
                        .JointId = 2601, .FgoName = memberCode, .Buzai1 = FileFormat.WebWallSettings.UpperLength,
                        .GUID = guid, .FloorFrom = floorFrom, .FloorTo = floorTo}
                Dim frame As New FileFormat.Polygon3DArrayxStructure With {
                        .LineID = CadLineID.RkabFs, .HaiFile = wallFile, .HaiRec = gid, .StaFile = staFile, .StaRec = staRec,
                        .JointId = 2601, .FgoName = memberCode, .Buzai1 = FileFormat.WebWallSettings.UpperLength + leftWidth + rightWidth,
                        .GUID = guid, .FloorFrom = floorFrom, .FloorTo = floorTo}
                ' One slot per opening; TryBuildSolids sets the mark, record and GUID of each.
                Dim openings(openCount) As FileFormat.Polygon3DArrayxStructure
                ' Slot 0 gets a template too, but only slots 1 to UBound are stored below.
                For i As Integer = 0 To openCount
                    openings(i) = New FileFormat.Polygon3DArrayxStructure With {
                        .LineID = CadLineID.RkaiID, .HaiFile = openFile, .StaFile = staFile, .StaRec = staRec,
                        .JointId = 2651, .FloorFrom = floorFrom, .FloorTo = floorTo}
                Next

                If misc Then
                    ' The misc call passes the group id where the other call passes the loop
                    ' index, so SkippedIndices holds different kinds of values for the two record
                    ' sets.
                    If TryBuildSolids(gid, floorFrom, floorTo, Poly3D.PolyNodes, nodes, points, body, frame, openings) = False Then Continue For
                Else
                    Dim slits As New FileFormat.Polygon3DArrayxStructure
                    ' slits receives TryBuildSolids' bottom solids, which come back flagged
                    ' PointNot.
                    If TryBuildSolids(index, floorFrom, floorTo, Poly3D.PolyNodes, nodes, points, body, frame, openings, slits) = False Then Continue For
                    ' The slit solids are flagged PointNot and join the body ahead of its closing
                    ' outline solid, which later steps read as Solids(SolidNum).
                    If body.SolidNum > 0 AndAlso slits.SolidNum > 0 Then
                        ' The outline is saved first because the first slit is written over its
                        ' slot. Example: body SolidNum 3 and 2 slits → array sized 5, slits at 3
                        ' and 4, SolidNum 5, outline moved to 5.
                        Dim outline As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid = body.Solids(body.SolidNum)
                        ReDim Preserve body.Solids(body.SolidNum + slits.SolidNum)
                        For i As Integer = 1 To slits.SolidNum
                            body.Solids(body.SolidNum - 1 + i) = slits.Solids(i)
                        Next
                        body.SolidNum += slits.SolidNum
                        body.Solids(body.SolidNum) = outline
                    End If
                End If

                ' The thickening and the openings are kept only with a body, and follow it.
                If body.SolidNum = 0 Then Continue For
                StoreWallPolygon(polygons, polygonCount, body)
                If frame.SolidNum > 0 Then StoreWallPolygon(polygons, polygonCount, frame)
                For i As Integer = 1 To UBound(openings)
                    If openings(i).SolidNum > 0 Then StoreWallPolygon(polygons, polygonCount, openings(i))
                Next
            Next

            ' Trims the spare capacity so UBound equals the number stored. With nothing stored,
            ' only the empty slot 0 remains.
            ReDim Preserve polygons(polygonCount)
            ' Merging happens before the return, so the caller receives polygons that are already
            ' in the model.
            Poly3D.MergePolygonsIntoModel(polygons)
            If Poly3D.GaugeEnabled Then
                BasicTool.GaugeProgress.GaugePercent(100, stepName)
            End If
            Return polygons
        End Function

        ''' <summary>
        ''' Appends at polygonCount + 1. When that passes the end, the array grows to 1000 spare
        ''' slots beyond it, e.g. UBound 0 with count 1 gives ReDim to 1000. The stored element is
        ''' polygon.Clone().
        ''' </summary>
        Private Shared Sub StoreWallPolygon(ByRef polygons() As FileFormat.Polygon3DArrayxStructure, ByRef polygonCount As Integer, ByVal polygon As FileFormat.Polygon3DArrayxStructure)
            polygonCount += 1
            If polygonCount > UBound(polygons) Then ReDim Preserve polygons(polygonCount + 999)
            polygons(polygonCount) = polygon.Clone()
        End Sub

        ''' <summary>
        ''' Fills the Simple and Detail line sets of one draw object with the same edges. For "Z",
        ''' every solid not flagged PointNot is drawn. For "X" and "Y", solids are chosen by the
        ''' direction of their first edge, and the fallback traces one outline from point pairs.
        ''' </summary>
        Friend Shared Function BuildArrangedDraw(polygon As FileFormat.Polygon3DArrayxStructure,
                                                  axis As String,
                                                  plane As CoordTool.Plane3D) As Poly3D.PolyDataArrangeDraw
            Dim drawData As New Poly3D.PolyDataArrangeDraw
            '雨仕舞線を作成
            Select Case axis
                Case "Z"
                    With polygon
                        For i = 1 To .SolidNum
                            ' PointNot solids, such as the closing outline and the slit solids,
                            ' are left out of the Z view.
                            If .Solids(i).PointNot = True Then Continue For
                            CalcSub.DrawSolidEdges(axis,
                                                   .Solids(i),
                                                   drawData.Simple)
                            CalcSub.DrawSolidEdges(axis,
                                                   .Solids(i),
                                                   drawData.Detail)
                        Next
                    End With
                Case Else
                    Dim li%, lo%
                    Dim lx1#, ly1#, lx2#, ly2#
                    With polygon
                        For i = 1 To .SolidNum
                            ' The X view takes solids whose first edge runs more along x than
                            ' along y. For example, an edge from (0, 0) to (100, 10) has dy 10 <
                            ' dx 100. "And" evaluates both sides, so every solid needs at least
                            ' two points.
                            If axis = "X" And
                                Math.Abs(.Solids(i).Points(1).y - .Solids(i).Points(2).y) <
                                Math.Abs(.Solids(i).Points(1).x - .Solids(i).Points(2).x) Then
                                CalcSub.DrawSolidEdges(axis,
                                                       .Solids(i),
                                                       drawData.Simple)
                                CalcSub.DrawSolidEdges(axis,
                                                       .Solids(i),
                                                       drawData.Detail)
                            ElseIf axis = "Y" And
                                Math.Abs(.Solids(i).Points(1).y - .Solids(i).Points(2).y) >
                                Math.Abs(.Solids(i).Points(1).x - .Solids(i).Points(2).x) Then
                                CalcSub.DrawSolidEdges(axis,
                                                       .Solids(i),
                                                       drawData.Simple)
                                CalcSub.DrawSolidEdges(axis,
                                                       .Solids(i),
                                                       drawData.Detail)
                            Else
                                ' Setting the loop variable to SolidNum makes this pass draw the
                                ' last solid's outline and ends the outer loop after it. Only the
                                ' first PointNum \ 2 points are joined, the last back to the
                                ' first: PointNum 8 gives edges 1-2, 2-3, 3-4 and 4-1.
                                i = .SolidNum
                                For m = 1 To .Solids(i).PointNum \ 2
                                    li = m
                                    lo = m + 1
                                    If m = .Solids(i).PointNum \ 2 Then
                                        lo = 1
                                    End If
                                    ' The X view projects onto (y, z) and the Y view onto (x, z).
                                    Select Case axis
                                        Case "X"
                                            lx1 = .Solids(i).Points(li).y
                                            ly1 = .Solids(i).Points(li).z
                                            lx2 = .Solids(i).Points(lo).y
                                            ly2 = .Solids(i).Points(lo).z
                                        Case "Y"
                                            lx1 = .Solids(i).Points(li).x
                                            ly1 = .Solids(i).Points(li).z
                                            lx2 = .Solids(i).Points(lo).x
                                            ly2 = .Solids(i).Points(lo).z
                                    End Select
                                    ' Only Simple is checked for an existing line, and Detail is
                                    ' added under the same test, so both sets skip the same
                                    ' repeated edges.
                                    If drawData.Simple.Contains(lx1, ly1, lx2, ly2) = False Then '重複していたら線を作成しない
                                        drawData.Simple.AddLine(lx1,
                                                                ly1,
                                                                lx2,
                                                                ly2)
                                        drawData.Detail.AddLine(lx1,
                                                                ly1,
                                                                lx2,
                                                                ly2)
                                    End If
                                Next
                            End If
                        Next
                    End With
            End Select

            BuildArrangedDraw = drawData
        End Function

        ''' <summary>
        ''' Turns the wall outline into four groups of solids. slopePoly gets the slices at half
        ''' width plus a closing outline. hollowPoly gets the slices widened by the thickening
        ''' widths plus the outline. sidePolys gets one solid per opening, and bottomPoly the
        ''' PointNot bottom solids. Sizes and widths come from the shared FileFormat.WebWallHatch.
        ''' It returns False, recording index in SkippedIndices, when the slice grid shows no line
        ''' deviation.
        ''' </summary>
        Private Shared Function TryBuildSolids(ByVal index%, ByVal floorFrom%, ByVal floorTo%,
                                               ByVal polyNodes() As Poly3D.PolyNodeClass,
                                               ByVal nodes() As FileFormat.KEINODExStructure,
                                               ByVal points() As CoordTool.Point3D,
                                               ByRef slopePoly As FileFormat.Polygon3DArrayxStructure,
                                               ByRef hollowPoly As FileFormat.Polygon3DArrayxStructure,
                                               ByRef sidePolys() As FileFormat.Polygon3DArrayxStructure,
                                               ByRef bottomPoly As FileFormat.Polygon3DArrayxStructure) As Boolean

            Dim startPt As New CoordTool.Point3D
            Dim endPt As New CoordTool.Point3D
            Dim openCount%, pointSlots%, sliceCount%, sliceMax%
            Dim sliceX(,) As Double
            Dim sliceY(,) As Double
            Dim sliceZ(,) As Double
            Dim hollowCount%, hollowMax%
            Dim hollowX(,) As Double
            Dim hollowY(,) As Double
            Dim hollowZ(,) As Double
            Dim sideCount%, sideMax%
            Dim sideX(,) As Double
            Dim sideY(,) As Double
            Dim sideZ(,) As Double
            Dim sideNames$()
            Dim sideHaiRecs%()
            Dim sideGuids$()
            Dim bottomCount%, bottomMax%
            Dim bottomX(,) As Double
            Dim bottomY(,) As Double
            Dim bottomZ(,) As Double
            Dim KickConnID%()
            Dim KickConnHai%()

            startPt.x = points(0).x
            startPt.y = points(0).y
            startPt.z = points(0).z
            ' startPt is the first corner. endPt comes from FindFarthestPlaneIntersection on the
            ' first edge and the whole outline. This pair sets the angle below and is stored as
            ' the Sin* start and end of every output polygon.
            FindFarthestPlaneIntersection(points(0), points(1), points, endPt)
            Dim sliceRows% = 1

            ' Point is 1-based with an empty slot 0, so a 4-corner wall has Point.Count 5 and gets
            ' (5 - 1) * 2 = 8 slots per slice row.
            pointSlots = (FileFormat.WebWallHatch.Point.Count - 1) * 2
            openCount = FileFormat.WebWallHatch.Open.Count - 1

            sliceCount = 0
            sliceMax = pointSlots
            ' In each grid, column 0 of a row holds that row's point count and columns 1 onward
            ' hold coordinates; the output loops below read them this way.
            ReDim sliceX(sliceRows, sliceMax)
            ReDim sliceY(sliceRows, sliceMax)
            ReDim sliceZ(sliceRows, sliceMax)

            hollowCount = 0
            hollowMax = pointSlots
            ReDim hollowX(hollowCount, hollowMax)
            ReDim hollowY(hollowCount, hollowMax)
            ReDim hollowZ(hollowCount, hollowMax)

            ' One row per opening plus row 0, with up to 8 points each.
            sideCount = openCount
            sideMax = 8
            ReDim sideX(sideCount, sideMax)
            ReDim sideY(sideCount, sideMax)
            ReDim sideZ(sideCount, sideMax)
            ReDim sideNames(sideCount)
            ReDim sideHaiRecs(sideCount)
            ReDim sideGuids(sideCount)

            bottomCount = 0
            bottomMax = 8
            ReDim bottomX(bottomCount, bottomMax)
            ReDim bottomY(bottomCount, bottomMax)
            ReDim bottomZ(bottomCount, bottomMax)

            Dim SuihanFlg%
            SuihanFlg = 0
            Dim testKak#
            ' The angle is in degrees, counterclockwise positive. SuihanFlg is 1 when the
            ' start-to-end direction lies strictly within 45–135 or 225–315. For example, 90 gives
            ' 1, while 30 and exactly 45 give 0.
            testKak = CoordTool.PointPointDegree360(startPt.x, startPt.y, endPt.x, endPt.y)
            '雨仕舞の角度を求める 角度は左回りに正
            If 45 < testKak And testKak < 135 Then SuihanFlg = 1
            If 225 < testKak And testKak < 315 Then SuihanFlg = 1

            Dim ProcPolyNormalVec As New CoordTool.Vector3D
            Dim vecA As New CoordTool.Point3D
            Dim vecB As New CoordTool.Point3D
            ' The plane normal is the cross product of the edges from points(1) to points(0) and
            ' from points(1) to the last corner.
            CoordTool.KeiVec(points(1), points(0), vecA)
            CoordTool.KeiVec(points(1), points(UBound(points)), vecB)
            CoordTool.KeiGaiseki(New CoordTool.Vector3D(vecA.x, vecA.y, vecA.z), New CoordTool.Vector3D(vecB.x, vecB.y, vecB.z), ProcPolyNormalVec)
            Dim Ox#, Oy#, Oz#, Bx#, By#, Bz#, Px#, Py#, Pz#
            Ox = points(1).x : Oy = points(1).y : Oz = points(1).z
            Bx = points(2).x : By = points(2).y : Bz = points(2).z
            Px = points(0).x : Py = points(0).y : Pz = points(0).z
            Dim ProcPolyInvPM(3, 4) As Double
            Dim ProcPolyPM(3, 4) As Double
            ' ProcPolyPM maps a local frame whose origin is points(0) and whose axes point toward
            ' points(1) and points(2); ProcPolyInvPM is its inverse, for mapping back.
            CoordTool.CalcUVNMatrix(Ox - Px, Oy - Py, Oz - Pz, Bx - Px, By - Py, Bz - Pz, Px, Py, Pz, ProcPolyPM)
            CoordTool.InverseMatrix(ProcPolyPM, ProcPolyInvPM)
            ReDim KickConnID(0), KickConnHai(0)

            Dim KickPtInt(points.Count - 1) As Double
            ' The helpers below take ProcPoint3D, a point-by-point copy of the outline, rather
            ' than points.
            Dim ProcPoint3D(points.Count - 1) As CoordTool.Point3D
            For I1 = 0 To points.Count - 1
                ProcPoint3D(I1) = New CoordTool.Point3D(points(I1))
            Next
            '接続線個所
            Dim cns1(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
            Dim cns2(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
            '最初のデータを持つポリゴンをさがす
            Dim CPtr% = 0
            Dim basePoly As FileFormat.Polygon3DArrayxStructure
            ' CPtr stays 0 when no polygon carries GroupId.
            For I1 = 1 To Poly3D.PolygonCount
                If Poly3D.AllData.PolygonArray(I1).HaiRec = FileFormat.WebWallHatch.GroupId Then
                    CPtr = I1
                    Exit For
                End If
            Next
            ' basePoly wraps the outline as a single PointNot solid with 1-based points, tagged
            ' with the group id, so that connections to other model polygons can be found.
            basePoly = New FileFormat.Polygon3DArrayxStructure With {.FloorFrom = floorFrom, .FloorTo = floorTo, .SolidNum = 1, .HaiRec = FileFormat.WebWallHatch.GroupId}
            ReDim basePoly.Solids(1)
            basePoly.Solids(1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = points.Count, .PointNot = True}
            ReDim basePoly.Solids(1).Points(basePoly.Solids(1).PointNum)
            For I1 = 1 To basePoly.Solids(1).PointNum
                basePoly.Solids(1).Points(I1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(points(I1 - 1).x, points(I1 - 1).y, points(I1 - 1).z)
            Next

            ' cns2 keeps this connection list for the opening check below.
            cns1 = CalcSub.BuildPolygonConnections(CPtr, basePoly, 0)
            cns2 = cns1
            ' Edges wrap around: with 4 points they are 0-1, 1-2, 2-3 and 3-0, passed as edge
            ' numbers 1 to 4.
            For I1 = 0 To points.Count - 1
                Dim I2 = I1 + 1
                If I2 > points.Count - 1 Then I2 = 0
                KickPtInt(I1) = ProjectRingToSurface(floorFrom, floorTo, points, ProcPolyNormalVec, I1 + 1, points(I1), points(I2), cns1, ProcPoint3D, KickConnID, KickConnHai)
            Next
            Dim regionStart(4) As CoordTool.Point3D
            Dim regionEnd(4) As CoordTool.Point3D
            ComputeRegionCorners(ProcPoint3D, ProcPolyNormalVec, ProcPolyPM, ProcPolyInvPM, regionStart, regionEnd)
            ' When the first opening's StartYMode is "F" and a connection exists, the region is
            ' recomputed. The z of the first two corners is replaced by the connected polygon's
            ' SinSz and SinEz. Open(1) is reached only after the AndAlso checks confirm at least
            ' one opening.
            If FileFormat.WebWallHatch.Open IsNot Nothing AndAlso
                UBound(FileFormat.WebWallHatch.Open) <> 0 AndAlso
                (FileFormat.WebWallHatch.Open(1).StartYMode = "F" And
                UBound(cns2) > 0) Then
                Dim adjPoints(points.Count - 1) As CoordTool.Point3D
                For I3 = 0 To points.Count - 1
                    adjPoints(I3) = New CoordTool.Point3D(ProcPoint3D(I3))
                Next
                adjPoints(0).z = Poly3D.AllData.PolygonArray(cns2(1).ConnectHaiRec).SinSz
                adjPoints(1).z = Poly3D.AllData.PolygonArray(cns2(1).ConnectHaiRec).SinEz
                ComputeRegionCorners(adjPoints, ProcPolyNormalVec, ProcPolyPM, ProcPolyInvPM, regionStart, regionEnd)
            End If


            ' Half the upper length is used on each side of the line, e.g. UpperLength 100 gives
            ' 50 left and 50 right.
            Dim sw# = FileFormat.WebWallSettings.UpperLength / 2


            FillSliceGrid(ProcPoint3D, startPt, endPt, SuihanFlg, sw, sw, ProcPolyPM, ProcPolyInvPM, sliceCount, sliceX, sliceY, sliceZ, 0)
            ' A skipped record returns here, before any output polygon is filled, so the caller's
            ' templates keep their initial solids.
            If HasLineDeviation(sliceCount, sliceX, sliceY, sliceZ) = False Then
                ReDim Preserve SkippedIndices(UBound(SkippedIndices) + 1)
                SkippedIndices(UBound(SkippedIndices)) = index
                TryBuildSolids = False
                Exit Function
            End If


            ' The hollow grid is offset from the slice grid by the left and right thickening
            ' widths.
            OffsetGridSlices(SuihanFlg, sliceCount, sliceX, sliceY, sliceZ, hollowCount, hollowX, hollowY,
                             hollowZ,
                             FileFormat.WebWallHatch.Thickness.LW, FileFormat.WebWallHatch.Thickness.RW)

            TrimPolygonEdges(KickConnID, KickConnHai, ProcPoint3D, testKak, sw, sw, sliceCount, sliceX, sliceY, sliceZ)
            '雨仕舞線を動かした時に接続している端部に対して勾配値計算
            If FileFormat.WebWallHatch.Thickness.LW > 0 OrElse
                FileFormat.WebWallHatch.Thickness.RW > 0 Then
                ' The hollow grid is trimmed only when a thickening width is positive; with both
                ' at 0 it keeps its offset shape untrimmed.
                TrimPolygonEdges(KickConnID, KickConnHai, ProcPoint3D, testKak, sw + FileFormat.WebWallHatch.Thickness.RW, sw +
                FileFormat.WebWallHatch.Thickness.LW, hollowCount, hollowX, hollowY, hollowZ)
            End If

            ' Opening sides use the full widened half-widths, e.g. sw 50, LW 20 and RW 30 give 70
            ' and 80.
            BuildSectionMesh(ProcPolyNormalVec, sw + FileFormat.WebWallHatch.Thickness.LW, sw + FileFormat.WebWallHatch.Thickness.RW, ProcPolyPM, ProcPolyInvPM, ProcPoint3D,
                             regionStart, regionEnd,
                             sideCount, sideX, sideY, sideZ, sideNames, sideHaiRecs, sideGuids)
            '水切り短手底面を作成
            BuildSlitPath(ProcPolyNormalVec, sw + FileFormat.WebWallHatch.Thickness.LW, sw + FileFormat.WebWallHatch.Thickness.RW, ProcPolyPM, ProcPolyInvPM, ProcPoint3D, sideCount,
                          sideX, sideY, sideZ,
                          bottomCount, bottomX, bottomY, bottomZ)

            '1横隔を対象とした方向、勾配を設定
            slopePoly.SinSx = startPt.x
            slopePoly.SinSy = startPt.y
            slopePoly.SinSz = startPt.z
            slopePoly.SinEx = endPt.x
            slopePoly.SinEy = endPt.y
            slopePoly.SinEz = endPt.z
            '面を定義
            slopePoly.SolidNum = UBound(sliceX, 1)
            ReDim slopePoly.Solids(slopePoly.SolidNum)
            For I1 = 1 To slopePoly.SolidNum
                slopePoly.Solids(I1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = CInt(sliceX(I1, 0)), .PointFlag = 0, .PointNot = False}
                ReDim slopePoly.Solids(I1).Points(CInt(sliceX(I1, 0)))
                For I2 = 1 To CInt(sliceX(I1, 0))
                    slopePoly.Solids(I1).Points(I2) =
                        New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = sliceX(I1, I2), .y = sliceY(I1, I2), .z = sliceZ(I1, I2)}
                Next
            Next I1

            ' The outline is appended as the last solid, flagged PointNot. BuildWallPolygons
            ' relies on this slot when it inserts the slit solids before it.
            If slopePoly.SolidNum <> 0 Then
                slopePoly.SolidNum += 1
                '複合面
                ReDim Preserve slopePoly.Solids(slopePoly.SolidNum)
                slopePoly.Solids(slopePoly.SolidNum) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = ProcPoint3D.Count, .PointFlag = 0, .PointNot = True}
                ReDim slopePoly.Solids(slopePoly.SolidNum).Points(ProcPoint3D.Count)
                For I1 = 1 To ProcPoint3D.Count
                    slopePoly.Solids(slopePoly.SolidNum).Points(I1) =
                        New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = ProcPoint3D(I1 - 1).x,
                            .y = ProcPoint3D(I1 - 1).y,
                            .z = ProcPoint3D(I1 - 1).z}
                Next
            End If

            ' Connections are 1-based like KickConnID, and slot 0 is left empty.
            ReDim slopePoly.Connect(UBound(KickConnID))
            For I1 = 1 To UBound(KickConnID)
                '戻り値
                slopePoly.Connect(I1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(KickConnHai(I1), KickConnID(I1))
            Next

            '1横隔を対象とした方向、中空部分を設定
            hollowPoly.SinSx = startPt.x
            hollowPoly.SinSy = startPt.y
            hollowPoly.SinSz = startPt.z
            hollowPoly.SinEx = endPt.x
            hollowPoly.SinEy = endPt.y
            hollowPoly.SinEz = endPt.z
            '面を定義
            hollowPoly.SolidNum = UBound(hollowX, 1)
            ReDim hollowPoly.Solids(hollowPoly.SolidNum)
            For I1 = 1 To hollowPoly.SolidNum
                hollowPoly.Solids(I1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = CInt(hollowX(I1, 0)), .PointFlag = 0, .PointNot = False}
                ReDim hollowPoly.Solids(I1).Points(CInt(hollowX(I1, 0)))
                For I2 = 1 To CInt(hollowX(I1, 0))
                    hollowPoly.Solids(I1).Points(I2) =
                        New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = hollowX(I1, I2), .y = hollowY(I1, I2), .z = hollowZ(I1, I2)}
                Next
            Next I1

            If hollowPoly.SolidNum <> 0 Then
                hollowPoly.SolidNum += 1
                '複合面
                ReDim Preserve hollowPoly.Solids(hollowPoly.SolidNum)
                hollowPoly.Solids(hollowPoly.SolidNum) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = ProcPoint3D.Count, .PointFlag = 0, .PointNot = True}
                ReDim hollowPoly.Solids(hollowPoly.SolidNum).Points(ProcPoint3D.Count)
                For I1 = 1 To ProcPoint3D.Count
                    hollowPoly.Solids(hollowPoly.SolidNum).Points(I1) =
                        New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = ProcPoint3D(I1 - 1).x,
                            .y = ProcPoint3D(I1 - 1).y,
                            .z = ProcPoint3D(I1 - 1).z}
                Next
            End If


            ReDim hollowPoly.Connect(UBound(KickConnID))
            For I1 = 1 To UBound(KickConnID)
                hollowPoly.Connect(I1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(KickConnHai(I1), KickConnID(I1))
            Next


            ' sidePolys is written at 1 to sideCount and must already hold a polygon in each of
            ' those slots; the caller's opening templates provide them.
            For I1 = 1 To sideCount
                '1横隔を対象とした方向、勾配を設定
                sidePolys(I1).SinSx = startPt.x
                sidePolys(I1).SinSy = startPt.y
                sidePolys(I1).SinSz = startPt.z
                sidePolys(I1).SinEx = endPt.x
                sidePolys(I1).SinEy = endPt.y
                sidePolys(I1).SinEz = endPt.z
                '面を定義
                sidePolys(I1).SolidNum = 1
                sidePolys(I1).FgoName = sideNames(I1)
                sidePolys(I1).HaiRec = sideHaiRecs(I1)
                sidePolys(I1).GUID = sideGuids(I1)
                ReDim sidePolys(I1).Solids(sidePolys(I1).SolidNum)
                For I2 = 1 To sidePolys(I1).SolidNum
                    sidePolys(I1).Solids(I2) =
                        New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = CInt(sideX(I1, 0)), .PointFlag = sideY(I1, 0), .PointNot = False}
                    ReDim sidePolys(I1).Solids(I2).Points(CInt(sideX(I1, 0)))
                    For I3 = 1 To CInt(sideX(I1, 0))
                        sidePolys(I1).Solids(I2).Points(I3) =
                            New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = sideX(I1, I3), .y = sideY(I1, I3), .z = sideZ(I1, I3)}
                    Next
                Next
            Next

            '最後にリサイズ
            ReDim Preserve sidePolys(sideCount)

            bottomPoly.SinSx = startPt.x
            bottomPoly.SinSy = startPt.y
            bottomPoly.SinSz = startPt.z
            bottomPoly.SinEx = endPt.x
            bottomPoly.SinEy = endPt.y
            bottomPoly.SinEz = endPt.z

            '短手底辺
            bottomPoly.SolidNum = UBound(bottomX, 1)
            ReDim bottomPoly.Solids(bottomPoly.SolidNum)
            For I1 = 1 To bottomPoly.SolidNum
                bottomPoly.Solids(I1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = CInt(bottomX(I1, 0)), .PointFlag = bottomY(I1, 0), .PointNot = True}
                ReDim bottomPoly.Solids(I1).Points(CInt(bottomX(I1, 0)))
                For I2 = 1 To CInt(bottomX(I1, 0))
                    bottomPoly.Solids(I1).Points(I2) =
                        New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {.x = bottomX(I1, I2), .y = bottomY(I1, I2), .z = bottomZ(I1, I2)}
                Next
            Next I1

            ' Reached only after all four output groups are filled.
            TryBuildSolids = True
        End Function
    End Class
End Namespace
