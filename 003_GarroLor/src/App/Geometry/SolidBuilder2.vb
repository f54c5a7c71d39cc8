' Builds 3D solid records for girder groups by walking every girder group record from slot 1
' upward and turning each one that has valid end nodes, a member code and a section record into up
' to five polygon entries. BuildPolygonArray does this in one pass. CreatePolygonsParallel splits
' the same records into contiguous index ranges, hands each range a slot in the shared MultiData
' array and runs PolygonWorker.ProcessRange over them with Parallel.For, then joins the slots in
' order. Both merge the trimmed result into the model and push the gauge to 100.
' CreatePolyDataDrawing turns a single finished polygon record into simple and detail drawing
' data.
Imports GarroLor
Imports SCLib4

Namespace App.Geometry
Partial Friend Class SolidBuilder2
    ''' <summary>
    ''' One slot per parallel range, with slot 0 unused; it is redimensioned on every
    ''' CreatePolygonsParallel call, filled before Parallel.For and read back after it.
    ''' </summary>
    Private Shared MultiData() As MultiThreadData

    ''' <summary>
    ''' Returns a one-based array whose slot 0 is left empty, or Nothing when the model has no
    ''' girder flag set.
    ''' </summary>
    Friend Shared Function BuildPolygonArray() As FileFormat.Polygon3DArrayxStructure()
        Dim polygons() As FileFormat.Polygon3DArrayxStructure = Nothing
        ' Starts with 1000 usable slots (1 to 1000) and grows by 1000 whenever the next index
        ' would pass the upper bound.
        Dim polygonMax As Integer = 1000
        Dim polygonCount As Integer = 0

        ' Used only as the divisor for the progress percentage. With one record or none the loop
        ' never runs, so no division by zero is reached.
        Dim lastIndex As Integer = Poly3D.CalcData.GGhai.Length - 1
        Dim lastPercent As Integer = 0

        If Poly3D.MemberFlags.HasGirder = False Then Return Nothing

        ReDim polygons(polygonMax)

        ' Record slot 0 is never processed.
        For index As Integer = 1 To Poly3D.CalcData.GGhai.Length - 1
            If Poly3D.GaugeEnabled = True Then
                ' The gauge is redrawn only when the rounded percent changes. For example, with
                ' lastIndex 200, index 3 gives 1.5, which CInt rounds to 2.
                If lastPercent <> CInt(index / lastIndex * 100) Then
                    BasicTool.GaugeProgress.GaugePercent(CInt(index / lastIndex * 100), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.GirderIndex))
                End If
                lastPercent = CInt(index / lastIndex * 100)
            End If

            ' Stores the converted record in the shared FileFormat.GirderGroupHatch, which every
            ' later call in this iteration reads, so the order of these steps matters.
            FileFormat.GirderGroupHatch = SetDataClass.SetGGGhai(Poly3D.CalcData.GGhai(index))
            Dim startNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.SNodeID)
            Dim endNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.ENodeID)
            Dim startX As Integer, startY As Integer, startZ As Integer
            Dim endX As Integer, endY As Integer, endZ As Integer

            ' A node ID of 0 means no node was found for that end, and the record yields no
            ' polygons.
            If startNode.ID = 0 Then Continue For
            If endNode.ID = 0 Then Continue For

            ' The record is skipped unless both ends give coordinates. Their Z values become
            ' FloorFrom and FloorTo on every polygon built below.
            If CalcSub.GetNodeCoordinates(startNode, startX, startY, startZ, "", "", "") = True Then
                If CalcSub.GetNodeCoordinates(endNode, endX, endY, endZ, "", "", "") = True Then
                    ' A member code that is blank after space removal skips the record.
                    Dim memberCode As String = RemoveSpaces(FileFormat.GirderGroupHatch.Fugo)
                    If memberCode <> "" Then
                        Dim baseZ As Integer = CalcSub.MinNodeZ(FileFormat.GirderGroupHatch.SNodeID, FileFormat.GirderGroupHatch.ENodeID)
                        Dim staFile As String = ""
                        ' staFile starts empty and is passed in together with the lower node Z. A
                        ' returned record number of 0 means no section data, and nothing is built.
                        Dim staRec As Integer = SetDataClass.SetGGGstaData(FileFormat.GirderGroupHatch, baseZ, memberCode, staFile)
                        If staRec <> 0 Then
                            ' Stage 1 builds only the girder and sleeve solids, stage 2 builds
                            ' only the finish and frame solids, and any other value builds both
                            ' groups.
                            If FileFormat.GirderGroupSettings.StageNumber <> 2 Then
                                Dim girderPoly As New FileFormat.Polygon3DArrayxStructure

                                ' The girder body is sized by the centre bottom width and deck
                                ' depth taken from the group settings.
                                girderPoly.LineID = CadLineID.RharID
                                girderPoly.HaiFile = "GGGHAI"
                                girderPoly.HaiRec = FileFormat.GirderGroupHatch.GroupId
                                girderPoly.StaFile = staFile
                                girderPoly.StaRec = staRec
                                girderPoly.JointId = 2401
                                girderPoly.FgoName = memberCode
                                girderPoly.Buzai1 = FileFormat.GirderGroupSettings.CenterBottomWidth
                                girderPoly.Buzai2 = FileFormat.GirderGroupSettings.CenterDeckDepth
                                girderPoly.GUID = FileFormat.GirderGroupHatch.GUID
                                girderPoly.ShapeType = 0
                                girderPoly.FloorFrom = startZ
                                girderPoly.FloorTo = endZ


                                Dim sleevePoly As New FileFormat.Polygon3DArrayxStructure

                                sleevePoly.LineID = CadLineID.RharFs
                                sleevePoly.HaiFile = "GGGHAI"
                                sleevePoly.HaiRec = FileFormat.GirderGroupHatch.GroupId
                                sleevePoly.StaFile = staFile
                                sleevePoly.StaRec = staRec
                                sleevePoly.JointId = 2401
                                sleevePoly.FgoName = memberCode
                                ' The sleeve is the girder section enlarged by the side and
                                ' top/bottom thicknesses. For example, width 300 with LW 50 and RW
                                ' 50 gives 400.
                                sleevePoly.Buzai1 = FileFormat.GirderGroupSettings.CenterBottomWidth + FileFormat.GirderGroupHatch.Thickness.LW + FileFormat.GirderGroupHatch.Thickness.RW
                                sleevePoly.Buzai2 = FileFormat.GirderGroupSettings.CenterDeckDepth + FileFormat.GirderGroupHatch.Thickness.DW + FileFormat.GirderGroupHatch.Thickness.UW
                                sleevePoly.GUID = FileFormat.GirderGroupHatch.GUID
                                sleevePoly.ShapeType = 0
                                sleevePoly.FloorFrom = startZ
                                sleevePoly.FloorTo = endZ

                                ' Fills the solids of both polygons. SolidNum afterwards decides
                                ' whether each one is kept.
                                BuildOffsetSolids(FileFormat.GirderGroupHatch, FileFormat.GirderGroupSettings, startNode, endNode,
                                    girderPoly, sleevePoly)

                                If girderPoly.SolidNum > 0 Then
                                    polygonCount += 1
                                    ' For example, the 1001st polygon raises polygonMax to 2000
                                    ' before it is stored at index 1001.
                                    If polygonCount > polygonMax Then
                                        polygonMax += 1000
                                        ReDim Preserve polygons(polygonMax)
                                    End If
                                    ' Stores a Clone, so the local structure is not kept as the
                                    ' stored entry.
                                    polygons(polygonCount) = girderPoly.Clone

                                    '袖天井
                                    If sleevePoly.SolidNum > 0 Then
                                        polygonCount += 1
                                        If polygonCount > polygonMax Then
                                            polygonMax += 1000
                                            ReDim Preserve polygons(polygonMax)
                                        End If
                                        polygons(polygonCount) = sleevePoly.Clone
                                    End If
                                End If
                            End If

                            '天井仕上
                            If FileFormat.GirderGroupSettings.StageNumber <> 1 Then
                                Dim finishPoly As New FileFormat.Polygon3DArrayxStructure

                                finishPoly.LineID = CadLineID.SharID
                                finishPoly.HaiFile = "GGGHAI"
                                finishPoly.HaiRec = FileFormat.GirderGroupHatch.GroupId
                                finishPoly.StaFile = staFile
                                finishPoly.StaRec = staRec
                                finishPoly.JointId = 3101
                                finishPoly.FgoName = memberCode
                                finishPoly.GUID = FileFormat.GirderGroupHatch.GUID
                                ' Only the finish polygon gets a shape code from the settings. The
                                ' frame polygons keep their default ShapeType.
                                finishPoly.ShapeType = GetShapeCode(FileFormat.GirderGroupSettings)
                                finishPoly.FloorFrom = startZ
                                finishPoly.FloorTo = endZ


                                ' Both frame polygons point at the fixed "GJJSTA" section file and
                                ' get no StaRec.
                                Dim frameFirstPoly As New FileFormat.Polygon3DArrayxStructure

                                frameFirstPoly.LineID = CadLineID.TugPID
                                frameFirstPoly.HaiFile = "GGGHAI"
                                frameFirstPoly.HaiRec = FileFormat.GirderGroupHatch.GroupId
                                frameFirstPoly.StaFile = "GJJSTA"
                                frameFirstPoly.JointId = 3101
                                frameFirstPoly.FgoName = memberCode
                                frameFirstPoly.GUID = FileFormat.GirderGroupHatch.GUID

                                frameFirstPoly.FloorFrom = startZ
                                frameFirstPoly.FloorTo = endZ


                                Dim frameSecondPoly As New FileFormat.Polygon3DArrayxStructure

                                frameSecondPoly.LineID = CadLineID.TugBID
                                frameSecondPoly.HaiFile = "GGGHAI"
                                frameSecondPoly.HaiRec = FileFormat.GirderGroupHatch.GroupId
                                frameSecondPoly.StaFile = "GJJSTA"
                                frameSecondPoly.JointId = 3101
                                frameSecondPoly.FgoName = memberCode
                                frameSecondPoly.GUID = FileFormat.GirderGroupHatch.GUID

                                frameSecondPoly.FloorFrom = startZ
                                frameSecondPoly.FloorTo = endZ


                                ' One call fills the finish polygon and both frame polygons
                                ' together.
                                BuildSolids(FileFormat.GirderGroupHatch, FileFormat.GirderGroupSettings, startNode, endNode, finishPoly, frameFirstPoly, frameSecondPoly)
                                If finishPoly.SolidNum > 0 Then
                                    polygonCount += 1
                                    If polygonCount > polygonMax Then
                                        polygonMax += 1000
                                        ReDim Preserve polygons(polygonMax)
                                    End If
                                    polygons(polygonCount) = finishPoly.Clone

                                    '枠
                                    If frameFirstPoly.SolidNum > 0 Then
                                        polygonCount += 1
                                        If polygonCount > polygonMax Then
                                            polygonMax += 1000
                                            ReDim Preserve polygons(polygonMax)
                                        End If
                                        polygons(polygonCount) = frameFirstPoly.Clone
                                    End If

                                    If frameSecondPoly.SolidNum > 0 Then
                                        polygonCount += 1
                                        If polygonCount > polygonMax Then
                                            polygonMax += 1000
                                            ReDim Preserve polygons(polygonMax)
                                        End If
                                        polygons(polygonCount) = frameSecondPoly.Clone
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Trims the array to the used count. When nothing was built it still holds one empty slot
        ' 0.
        ReDim Preserve polygons(polygonCount)

        ' The model gets the same trimmed array that is returned.
        Poly3D.MergePolygonsIntoModel(polygons)

        If Poly3D.GaugeEnabled = True Then
            BasicTool.GaugeProgress.GaugePercent(100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.GirderIndex))
        End If
        Return polygons
    End Function

    ''' <summary>
    ''' Same output as BuildPolygonArray, but the records are split into contiguous ranges that run in
    ''' parallel. Each range works on its own copy of the record and model data.
    ''' </summary>
    Friend Shared Function CreatePolygonsParallel() As FileFormat.Polygon3DArrayxStructure()
        ' ProgressState and PolygonWorker are both constructed with their own still-Nothing
        ' variable as the argument.
        Dim progress As ProgressState = Nothing
        progress = New ProgressState(progress)
        Dim polygons() As FileFormat.Polygon3DArrayxStructure = Nothing
        Dim polygonMax As Integer = 1000
        Dim polygonCount As Integer = 0
        Dim threadCount As Integer
        Dim chunkSize As Integer
        Dim indexOffset As Integer

        ' TotalCount excludes slot 0 and is shared with the worker through the Progress property.
        progress.TotalCount = Poly3D.CalcData.GGhai.Length - 1
        progress.LastPercent = 0
        progress.CompletedCount = 0

        Dim worker As PolygonWorker = Nothing
        worker = New PolygonWorker(worker)
        worker.Progress = progress

        If Poly3D.MemberFlags.HasGirder = False Then Return Nothing
        ' Returns Nothing when only slot 0 exists, which also keeps threadCount from being 0 in
        ' the division below.
        If UBound(Poly3D.CalcData.GGhai) = 0 Then Return Nothing

        ReDim polygons(polygonMax)

        threadCount = System.Environment.ProcessorCount
        ' Never more ranges than records, so each range could hold at least one record.
        If threadCount > UBound(Poly3D.CalcData.GGhai) Then threadCount = UBound(Poly3D.CalcData.GGhai)

        ' Rounds the per-range size. For example, 10 records on 4 threads gives 2.5 + 0.5, so
        ' chunkSize is 3, while 9 records gives 2.75, which also rounds to 3.
        chunkSize = CInt(UBound(Poly3D.CalcData.GGhai) / threadCount + 0.5)

        ReDim MultiData(threadCount)

        indexOffset = 0
        ' Ranges are contiguous and one-based. With 10 records and chunkSize 3 they are 1-3, 4-6,
        ' 7-9 and 10-12, and the last is clamped to 10-10. A range that starts past the last
        ' record has both ends set to 0. With 9 records, slot 4 becomes 0-0.
        For threadIndex As Integer = 1 To threadCount
            MultiData(threadIndex).IndexStart = indexOffset + 1
            MultiData(threadIndex).IndexEnd = indexOffset + chunkSize
            indexOffset += chunkSize

            If MultiData(threadIndex).IndexStart > UBound(Poly3D.CalcData.GGhai) Then
                MultiData(threadIndex).IndexStart = 0
            End If

            If MultiData(threadIndex).IndexStart > 0 And MultiData(threadIndex).IndexEnd > UBound(Poly3D.CalcData.GGhai) Then
                MultiData(threadIndex).IndexEnd = UBound(Poly3D.CalcData.GGhai)
            End If

            If MultiData(threadIndex).IndexEnd > UBound(Poly3D.CalcData.GGhai) Then
                MultiData(threadIndex).IndexEnd = 0
            End If

            ' Each slot receives the Clone of every record, not only those in its own range.
            ReDim MultiData(threadIndex).GGhai(UBound(Poly3D.CalcData.GGhai))
            For dataIndex As Integer = 1 To UBound(Poly3D.CalcData.GGhai)
                MultiData(threadIndex).GGhai(dataIndex) = Poly3D.CalcData.GGhai(dataIndex).Clone
            Next

            ' Each slot also gets its own Clone of the model data.
            MultiData(threadIndex).AllData = Poly3D.AllData.Clone

            ' A per-slot output buffer that follows the same one-based, grow-by-1000 layout as the
            ' main array. PolyNo counts the entries written.
            MultiData(threadIndex).PolyNo = 0
            MultiData(threadIndex).PolyMax = 1000
            ReDim MultiData(threadIndex).PolyData(MultiData(threadIndex).PolyMax)


        Next

        ' A single lock object shared by every call of ProcessRange on this worker.
        worker.SyncRoot = New Object


        ' The upper bound passed to Parallel.For is exclusive, so slots 1 to threadCount run. The
        ' call returns only after every range has finished.
        Parallel.For(1, threadCount + 1, New Action(Of Integer)(AddressOf worker.ProcessRange))

        ' Joins the slot buffers in slot order 1 to threadCount, which follows the order of the
        ' index ranges.
        For threadIndex As Integer = 1 To threadCount
            For dataIndex As Integer = 1 To MultiData(threadIndex).PolyNo
                polygonCount += 1
                If polygonCount > polygonMax Then
                    polygonMax += 1000
                    ReDim Preserve polygons(polygonMax)
                End If
                polygons(polygonCount) = MultiData(threadIndex).PolyData(dataIndex).Clone
            Next
        Next

        ' The steps from here match the end of BuildPolygonArray: trim to the count, merge into
        ' the model, then set the gauge to 100.
        ReDim Preserve polygons(polygonCount)

        Poly3D.MergePolygonsIntoModel(polygons)

        If Poly3D.GaugeEnabled = True Then
            BasicTool.GaugeProgress.GaugePercent(100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.GirderIndex))
        End If
        Return polygons
    End Function

    ''' <summary>
    ''' Builds the simple and detail drawings for every solid, handling cylinder solids and
    ''' polyhedral solids differently.
    ''' </summary>
    Friend Shared Function CreatePolyDataDrawing(polyData As FileFormat.Polygon3DArrayxStructure, drawName As String, sectionPlane As CoordTool.Plane3D) As Poly3D.PolyDataArrangeDraw
        Dim drawing As Poly3D.PolyDataArrangeDraw = New Poly3D.PolyDataArrangeDraw()

        For solidIndex As Integer = 1 To polyData.SolidNum
            ' A PointNum of -1 marks a cylinder. Points 1 and 2 are its axis end points, and
            ' PointFlag is read as the radius.
            If polyData.Solids(solidIndex).PointNum = -1 Then
                Dim boxPoints(8) As CoordTool.Point3D
                Dim startPoint As New CoordTool.Point3D(polyData.Solids(solidIndex).Points(1).x, polyData.Solids(solidIndex).Points(1).y, polyData.Solids(solidIndex).Points(1).z)
                Dim endPoint As New CoordTool.Point3D(polyData.Solids(solidIndex).Points(2).x, polyData.Solids(solidIndex).Points(2).y, polyData.Solids(solidIndex).Points(2).z)
                Dim radius As Double = polyData.Solids(solidIndex).PointFlag

                ' Fills boxPoints with the bounding box of the cylinder around its axis.
                CalcSub.SetCylinderBox(startPoint, endPoint, radius, boxPoints)

                ' An axis whose x coordinates differ by more than 0.000001 is capped by planes
                ' built from the start and end x values. Otherwise the planes come from the start
                ' and end y values. The start plane is passed 0 and the end plane 1.
                If Math.Abs(startPoint.x - endPoint.x) > 0.000001 Then
                    CalcSub.ProjectPointsToPlane(boxPoints, New CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
                    CalcSub.ProjectPointsToPlane(boxPoints, New CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
                Else
                    CalcSub.ProjectPointsToPlane(boxPoints, New CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
                    CalcSub.ProjectPointsToPlane(boxPoints, New CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
                End If
                ' The same projected box is drawn against the section plane into both the simple
                ' and the detail drawing, with the polygon's LineID.
                CalcSub.DrawSectionOutline(drawName, sectionPlane, polyData.LineID, polyData.Solids(solidIndex), boxPoints, drawing.Simple, False)
                CalcSub.DrawSectionOutline(drawName, sectionPlane, polyData.LineID, polyData.Solids(solidIndex), boxPoints, drawing.Detail, False)
            Else
                ' Non-cylinder solids have their edges drawn into both drawings with no section
                ' plane.
                CalcSub.DrawSolidEdges(drawName, polyData.Solids(solidIndex), drawing.Simple)
                CalcSub.DrawSolidEdges(drawName, polyData.Solids(solidIndex), drawing.Detail)
            End If
        Next
        Return drawing
    End Function

End Class
End Namespace
