' Clips the solid points of one polygon against a horizontal plane. When a pair polygon exists, it
' is clipped against the same plane. The height of that plane comes from a polygon connected to
' the first one. ClipPolygonSolids runs only when Poly3D.MemberFlags.ConnectFlags(4) is set and
' polygonId is listed in targetIds. It then resolves a hatch record into the shared
' FileFormat.NodeNameHatch and checks that record's node. Next it scans the connections of polygon
' to pick one of three branches, keyed on the connected record's LineID. Each branch builds a
' plane with CoordTool.CalcMartinNewell and moves solid points onto it with
' CoordTool.CalcCrossLinePlane. The KisoID branch can also add a new polygon built from the
' connected record. The edited polygons are collected from index 1 of result, which is then
' trimmed, passed to Poly3D.MergePolygonsIntoModel and returned.
Imports GarroLor
Imports SCLib4

Namespace App.Geometry
    Partial Friend Class PolygonSplitter
        ''' <summary>
        ''' polygon is passed ByRef and its solid points are edited in place, so the caller also
        ''' sees the clipped coordinates. The return value is Nothing when ConnectFlags(4) is off.
        ''' Otherwise it is an array filled from index 1, with index 0 left at its default. After
        ''' trimming it holds zero or more polygons.
        ''' </summary>
        Private Shared Function ClipPolygonSolids(ByVal polygonId As Integer, ByRef polygon As FileFormat.Polygon3DArrayxStructure, ByVal targetIds As Integer()) As FileFormat.Polygon3DArrayxStructure()
            Dim result As FileFormat.Polygon3DArrayxStructure() = Nothing
            ' count is the number of filled result slots. It is incremented before each write, so
            ' the first polygon lands at index 1.
            Dim count As Integer = 0

            If Poly3D.MemberFlags.ConnectFlags(4) Then
                ' The array is sized to PolygonCount so that slots 1 through count can be written
                ' before the final trim. At most two or three entries are written per call.
                ReDim result(Poly3D.PolygonCount)
                Dim found As Boolean = False
                ' The search starts at index 1, so targetIds(0) is never compared. An empty array
                ' has UBound -1 and gives no match. In that case nothing is clipped, but the
                ' one-slot result is still merged and returned.
                For idx As Integer = 1 To UBound(targetIds)
                    If targetIds(idx) = polygonId Then found = True : Exit For
                Next

                If found Then
                    ' These start as 1x1 placeholders for SetPolygonPoint to fill. Later code
                    ' indexes them as (row, point) from 1 upward, for example pointX(1, 4).
                    Dim pointX As Double(,) = New Double(0, 0) {}
                    Dim pointY As Double(,) = New Double(0, 0) {}
                    Dim pointZ As Double(,) = New Double(0, 0) {}
                    Dim pairX As Double(,) = New Double(0, 0) {}
                    Dim pairY As Double(,) = New Double(0, 0) {}
                    Dim pairZ As Double(,) = New Double(0, 0) {}

                    Dim hatchFound As Boolean = False
                    ' Takes the first NNhai entry whose GID equals polygon.HaiRec and stores it in
                    ' the shared FileFormat.NodeNameHatch. Lines below read its GID, Fugo and
                    ' NodeID from there, and the value stays in that field after the method
                    ' returns.
                    For hatchNo As Integer = 1 To UBound(Poly3D.AllData.NNhai)
                        If Poly3D.AllData.NNhai(hatchNo).GID = polygon.HaiRec Then
                            FileFormat.NodeNameHatch = SetDataClass.SetNNNhai(Poly3D.AllData.NNhai(hatchNo))
                            hatchFound = True
                            Exit For
                        End If
                    Next
                    ' Without a matching hatch, or with AutoFlagB equal to 0, no clipping happens.
                    ' The method still trims result to its empty state and merges it.
                    If hatchFound AndAlso FileFormat.NodeNameHatch.AutoFlagB <> 0 Then
                        ' Every later test reads pairIndex > 0 as "a pair polygon was found". Zero
                        ' or a negative value means the polygon is clipped alone.
                        Dim pairIndex As Integer = SetDataClass.SearchPolyData({0, 2205}, FileFormat.NodeNameHatch.GID, Poly3D.AllData.PolygonArray)
                        Dim pairPolygon As FileFormat.Polygon3DArrayxStructure = Nothing
                        ' Spaces are removed from the symbol before it is passed to SetNNNstaData
                        ' below.
                        Dim symbol As String = SCLib4.RemoveSpaces(FileFormat.NodeNameHatch.Fugo)
                        Dim node As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.NodeNameHatch.NodeID)
                        ' A node whose ID is 0 means no usable node, so the whole clipping step is
                        ' skipped.
                        If node.ID <> 0 Then
                            Dim nodeX As Integer, nodeY As Integer, nodeZ As Integer
                            Dim nameX As String = ""
                            Dim nameY As String = ""
                            Dim nameZ As String = ""
                            ' Both checks must pass: GetNodeCoordinates must return True, and
                            ' SetNNNstaData must give a nonzero value for the node's Z and the
                            ' symbol. If either fails, polygon is left untouched and nothing is
                            ' added to result.
                            If CalcSub.GetNodeCoordinates(node, nodeX, nodeY, nodeZ, nameX, nameY, nameZ) AndAlso SetDataClass.SetNNNstaData(nodeZ, symbol) <> 0 Then
                                ' The unclipped points are read into pointX/pointY/pointZ here. In
                                ' the KisoID branch, row 1 of these arrays is later overwritten
                                ' with the clipped values.
                                SetDataClass.SetPolygonPoint(polygon, pointX, pointY, pointZ)
                                If pairIndex > 0 Then
                                    ' The pair record is loaded through SetPolygonData and its
                                    ' points are read into the pair arrays. It is the pairPolygon
                                    ' value, not the array entry, that gets clipped and returned.
                                    pairPolygon = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(pairIndex))
                                    SetDataClass.SetPolygonPoint(pairPolygon, pairX, pairY, pairZ)
                                End If

                                Dim index2002 As Integer = 0, index2102 As Integer = 0, index2402 As Integer = 0
                                ' Records the connected record index for each of the three LineIDs
                                ' of interest. If polygon connects to several records of the same
                                ' kind, the last one in Connect wins.
                                For connNo As Integer = 1 To UBound(polygon.Connect)
                                    Dim connectRec As Integer = polygon.Connect(connNo).ConnectHaiRec
                                    Select Case Poly3D.AllData.PolygonArray(connectRec).LineID
                                        Case CadLineID.KisoID : index2002 = connectRec
                                        Case CadLineID.FhasID : index2102 = connectRec
                                        Case CadLineID.RharID : index2402 = connectRec
                                    End Select
                                Next connNo

                                ' found is reused from here on. True now means that polygon, and
                                ' the pair if any, are appended to result at the end.
                                found = False
                                ' Only one branch runs, with FhasID taking priority over KisoID,
                                ' and KisoID over RharID. A polygon connected to both an FhasID
                                ' and a KisoID record is clipped only against the FhasID level.
                                If index2102 > 0 Then
                                    Dim connX As Double(,) = New Double(0, 0) {}
                                    Dim connY As Double(,) = New Double(0, 0) {}
                                    Dim connZ As Double(,) = New Double(0, 0) {}
                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(index2102), connX, connY, connZ)

                                    ' The level is the mean Z of points 5 to 8 in row 1 of the
                                    ' connected record. For example, Z values 10, 10, 12 and 12
                                    ' give a level of 11.
                                    Dim level As Double = (connZ(1, 5) + connZ(1, 6) + connZ(1, 7) + connZ(1, 8)) / 4
                                    Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
                                    ' The three points all have z = level and are not collinear,
                                    ' so the resulting plane is horizontal at that height.
                                    CoordTool.CalcMartinNewell(0, 0, level, 1000, 0, level, 0, 1000, level, planeA, planeB, planeC, planeD)

                                    ' A PointNum of -1 marks a solid that is handled as a single
                                    ' segment from Points(1) to Points(2), and only Points(1) is
                                    ' moved. Otherwise four edges are clipped. If
                                    ' CalcCrossLinePlane returns -1, there is no crossing and the
                                    ' point keeps its coordinates.
                                    If polygon.Solids(1).PointNum = -1 Then
                                        Dim startX As Double = polygon.Solids(1).Points(1).x
                                        Dim startY As Double = polygon.Solids(1).Points(1).y
                                        Dim startZ As Double = polygon.Solids(1).Points(1).z
                                        Dim endX As Double = polygon.Solids(1).Points(2).x
                                        Dim endY As Double = polygon.Solids(1).Points(2).y
                                        Dim endZ As Double = polygon.Solids(1).Points(2).z

                                        Dim crossX As Double, crossY As Double, crossZ As Double
                                        If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                            polygon.Solids(1).Points(1).x = crossX
                                            polygon.Solids(1).Points(1).y = crossY
                                            polygon.Solids(1).Points(1).z = crossZ
                                        End If
                                    Else
                                        ' Each of the first four points is paired with the point
                                        ' four places later (1-5, 2-6, 3-7, 4-8), and only the
                                        ' lower-numbered end moves. For example, with a level of
                                        ' 11, an edge running from z 0 to z 20 has its start moved
                                        ' to z 11.
                                        For pointNo As Integer = 1 To 4
                                            Dim startX As Double = polygon.Solids(1).Points(pointNo).x
                                            Dim startY As Double = polygon.Solids(1).Points(pointNo).y
                                            Dim startZ As Double = polygon.Solids(1).Points(pointNo).z
                                            Dim endX As Double = polygon.Solids(1).Points(pointNo + 4).x
                                            Dim endY As Double = polygon.Solids(1).Points(pointNo + 4).y
                                            Dim endZ As Double = polygon.Solids(1).Points(pointNo + 4).z

                                            Dim crossX As Double, crossY As Double, crossZ As Double
                                            If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                polygon.Solids(1).Points(pointNo).x = crossX
                                                polygon.Solids(1).Points(pointNo).y = crossY
                                                polygon.Solids(1).Points(pointNo).z = crossZ
                                            End If
                                        Next pointNo
                                    End If

                                    ' The pair is clipped against the same plane, so both polygons
                                    ' end at the same height.
                                    If pairIndex > 0 Then
                                        If pairPolygon.Solids(1).PointNum = -1 Then
                                            Dim startX As Double = pairPolygon.Solids(1).Points(1).x
                                            Dim startY As Double = pairPolygon.Solids(1).Points(1).y
                                            Dim startZ As Double = pairPolygon.Solids(1).Points(1).z
                                            Dim endX As Double = pairPolygon.Solids(1).Points(2).x
                                            Dim endY As Double = pairPolygon.Solids(1).Points(2).y
                                            Dim endZ As Double = pairPolygon.Solids(1).Points(2).z

                                            Dim crossX As Double, crossY As Double, crossZ As Double
                                            If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                pairPolygon.Solids(1).Points(1).x = crossX
                                                pairPolygon.Solids(1).Points(1).y = crossY
                                                pairPolygon.Solids(1).Points(1).z = crossZ
                                            End If
                                        Else
                                            For pointNo As Integer = 1 To 4
                                                Dim startX As Double = pairPolygon.Solids(1).Points(pointNo).x
                                                Dim startY As Double = pairPolygon.Solids(1).Points(pointNo).y
                                                Dim startZ As Double = pairPolygon.Solids(1).Points(pointNo).z
                                                Dim endX As Double = pairPolygon.Solids(1).Points(pointNo + 4).x
                                                Dim endY As Double = pairPolygon.Solids(1).Points(pointNo + 4).y
                                                Dim endZ As Double = pairPolygon.Solids(1).Points(pointNo + 4).z

                                                Dim crossX As Double, crossY As Double, crossZ As Double
                                                If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                    pairPolygon.Solids(1).Points(pointNo).x = crossX
                                                    pairPolygon.Solids(1).Points(pointNo).y = crossY
                                                    pairPolygon.Solids(1).Points(pointNo).z = crossZ
                                                End If
                                            Next pointNo
                                        End If
                                    End If

                                    ' found is set even if no crossing was found and no point
                                    ' moved, so polygon is still returned in that case.
                                    found = True
                                ElseIf index2002 > 0 Then
                                    Dim connX(0, 0) As Double
                                    Dim connY(0, 0) As Double
                                    Dim connZ(0, 0) As Double
                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(index2002), connX, connY, connZ)
                                    ' This branch reads the last row of the KisoID record, whereas
                                    ' the FhasID branch reads row 1. With a single row, both refer
                                    ' to the same row.
                                    Dim lastRow As Integer = UBound(connX)
                                    Dim level As Double = (connZ(lastRow, 5) + connZ(lastRow, 6) + connZ(lastRow, 7) + connZ(lastRow, 8)) / 4
                                    Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
                                    ' Built the same way as in the FhasID branch: a horizontal
                                    ' plane at the averaged Z of points 5 to 8.
                                    CoordTool.CalcMartinNewell(0, 0, level, 1000, 0, level, 0, 1000, level, planeA, planeB, planeC, planeD)

                                    If polygon.Solids(1).PointNum = -1 Then
                                        Dim startX As Double = polygon.Solids(1).Points(1).x
                                        Dim startY As Double = polygon.Solids(1).Points(1).y
                                        Dim startZ As Double = polygon.Solids(1).Points(1).z
                                        Dim endX As Double = polygon.Solids(1).Points(2).x
                                        Dim endY As Double = polygon.Solids(1).Points(2).y
                                        Dim endZ As Double = polygon.Solids(1).Points(2).z

                                        Dim crossX As Double, crossY As Double, crossZ As Double
                                        If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                            polygon.Solids(1).Points(1).x = crossX
                                            ' The clipped coordinates are also written into row 1
                                            ' of pointX/pointY/pointZ. ResizeAndCopyMatrices below
                                            ' then works from the clipped positions rather than
                                            ' the ones read earlier.
                                            pointX(1, 1) = crossX
                                            polygon.Solids(1).Points(1).y = crossY
                                            pointY(1, 1) = crossY
                                            polygon.Solids(1).Points(1).z = crossZ
                                            pointZ(1, 1) = crossZ
                                        End If
                                    Else
                                        For pointNo As Integer = 1 To 4
                                            Dim startX As Double = polygon.Solids(1).Points(pointNo).x
                                            Dim startY As Double = polygon.Solids(1).Points(pointNo).y
                                            Dim startZ As Double = polygon.Solids(1).Points(pointNo).z
                                            Dim endX As Double = polygon.Solids(1).Points(pointNo + 4).x
                                            Dim endY As Double = polygon.Solids(1).Points(pointNo + 4).y
                                            Dim endZ As Double = polygon.Solids(1).Points(pointNo + 4).z

                                            Dim crossX As Double, crossY As Double, crossZ As Double
                                            If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                polygon.Solids(1).Points(pointNo).x = crossX
                                                ' Column pointNo of row 1 mirrors
                                                ' Solids(1).Points(pointNo). Only columns 1 to 4
                                                ' change, and columns beyond 4 keep the values read
                                                ' before clipping.
                                                pointX(1, pointNo) = crossX
                                                polygon.Solids(1).Points(pointNo).y = crossY
                                                pointY(1, pointNo) = crossY
                                                polygon.Solids(1).Points(pointNo).z = crossZ
                                                pointZ(1, pointNo) = crossZ
                                            End If
                                        Next pointNo
                                    End If

                                    If pairIndex > 0 Then
                                        If pairPolygon.Solids(1).PointNum = -1 Then
                                            Dim startX As Double = pairPolygon.Solids(1).Points(1).x
                                            Dim startY As Double = pairPolygon.Solids(1).Points(1).y
                                            Dim startZ As Double = pairPolygon.Solids(1).Points(1).z
                                            Dim endX As Double = pairPolygon.Solids(1).Points(2).x
                                            Dim endY As Double = pairPolygon.Solids(1).Points(2).y
                                            Dim endZ As Double = pairPolygon.Solids(1).Points(2).z

                                            Dim crossX As Double, crossY As Double, crossZ As Double
                                            If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                pairPolygon.Solids(1).Points(1).x = crossX
                                                ' The pair arrays are updated the same way, so the
                                                ' new polygon built below reflects the clipped pair
                                                ' as well.
                                                pairX(1, 1) = crossX
                                                pairPolygon.Solids(1).Points(1).y = crossY
                                                pairY(1, 1) = crossY
                                                pairPolygon.Solids(1).Points(1).z = crossZ
                                                pairZ(1, 1) = crossZ
                                            End If
                                        Else
                                            For pointNo As Integer = 1 To 4
                                                Dim startX As Double = pairPolygon.Solids(1).Points(pointNo).x
                                                Dim startY As Double = pairPolygon.Solids(1).Points(pointNo).y
                                                Dim startZ As Double = pairPolygon.Solids(1).Points(pointNo).z
                                                Dim endX As Double = pairPolygon.Solids(1).Points(pointNo + 4).x
                                                Dim endY As Double = pairPolygon.Solids(1).Points(pointNo + 4).y
                                                Dim endZ As Double = pairPolygon.Solids(1).Points(pointNo + 4).z

                                                Dim crossX As Double, crossY As Double, crossZ As Double
                                                If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                    pairPolygon.Solids(1).Points(pointNo).x = crossX
                                                    ' The pair arrays follow the same column mapping as
                                                    ' pointX: only columns 1 to 4 of row 1 take clipped
                                                    ' values.
                                                    pairX(1, pointNo) = crossX
                                                    pairPolygon.Solids(1).Points(pointNo).y = crossY
                                                    pairY(1, pointNo) = crossY
                                                    pairPolygon.Solids(1).Points(pointNo).z = crossZ
                                                    pairZ(1, pointNo) = crossZ
                                                End If
                                            Next pointNo
                                        End If
                                    End If

                                    Dim newPolygon As FileFormat.Polygon3DArrayxStructure
                                    Dim newX As Double(,)
                                    Dim newY As Double(,)
                                    Dim newZ As Double(,)
                                    ' Checks whether some polygon with HaiFile "CCCHAI" and LineID
                                    ' RhasID already connects to index2002 through a Connect entry
                                    ' whose BUI is 2. If one does, building the new polygon is
                                    ' skipped by jumping to the label. polygon itself is still
                                    ' returned, because found is set after the label.
                                    For polyNo As Integer = 1 To Poly3D.PolygonCount
                                        If Poly3D.AllData.PolygonArray(polyNo).HaiFile = "CCCHAI" AndAlso
                                           Poly3D.AllData.PolygonArray(polyNo).LineID = CadLineID.RhasID Then
                                            For linkNo As Integer = 1 To UBound(Poly3D.AllData.PolygonArray(polyNo).Connect)
                                                If Poly3D.AllData.PolygonArray(polyNo).Connect(linkNo).BUI = 2 AndAlso
                                                   Poly3D.AllData.PolygonArray(polyNo).Connect(linkNo).ConnectHaiRec = index2002 Then
                                                    GoTo LABELNEXTSRF1
                                                End If
                                            Next linkNo
                                        End If
                                    Next polyNo
                                    ' The new polygon starts from the KisoID record's data.
                                    ' ResizeAndCopyMatrices gathers the clipped point and pair
                                    ' arrays into newX/newY/newZ, using pairIndex to tell whether
                                    ' the pair arrays hold data. ComputeCornerPositions then works
                                    ' with connX/connY/connZ together with those arrays. Finally,
                                    ' LoadPolygonStructure loads connX/connY/connZ into
                                    ' newPolygon.
                                    newPolygon = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(index2002))
                                    newX = New Double(0, 0) {}
                                    newY = New Double(0, 0) {}
                                    newZ = New Double(0, 0) {}
                                    ResizeAndCopyMatrices(newX, newY, newZ, pointX, pointY, pointZ, pairX, pairY, pairZ, pairIndex)
                                    ComputeCornerPositions(UBound(connX), connX, connY, connZ, newX, newY, newZ)
                                    CalcSub.LoadPolygonStructure(newPolygon, connX, connY, connZ)
                                    ' The new polygon takes the slot before polygon and its pair,
                                    ' so in this branch result can hold up to three entries.
                                    count += 1
                                    result(count) = SetDataClass.SetPolygonData(newPolygon)
' The label is reached both by normal flow and by the skip from the search above. Either way,
' polygon is marked for output.
LABELNEXTSRF1:
                                    found = True
                                ElseIf index2402 > 0 Then
                                    ' hit records whether a height was found. height starts at
                                    ' Double.MaxValue, which serves as "no height yet" in the
                                    ' comparison after the loop.
                                    Dim hit As Boolean = False
                                    Dim height As Double = Double.MaxValue

                                    Dim connX(0, 0) As Double
                                    Dim connY(0, 0) As Double
                                    Dim connZ(0, 0) As Double
                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(index2402), connX, connY, connZ)

                                    Dim minDistance As Double = Double.MaxValue
                                    Dim nearestHeight As Double = height
                                    ' Each row of the RharID record is tried in turn, using its
                                    ' points 3, 4, 7 and 8 as the corners of a face.
                                    For rowNo As Integer = 1 To UBound(connX)
                                        Dim corner1 As Integer = 3
                                        Dim corner2 As Integer = 4
                                        Dim corner3 As Integer = 7
                                        Dim corner4 As Integer = 8

                                        ' The bounding box is built with Z forced to 0, so only
                                        ' the plan (X, Y) extent of the four corners counts.
                                        Dim box As New CoordTool.BoundingBox3D
                                        CoordTool.MinMax3D(New CoordTool.Point3D(connX(rowNo, corner1), connY(rowNo, corner1), 0), 0, box)
                                        CoordTool.MinMax3D(New CoordTool.Point3D(connX(rowNo, corner2), connY(rowNo, corner2), 0), 0, box)
                                        CoordTool.MinMax3D(New CoordTool.Point3D(connX(rowNo, corner3), connY(rowNo, corner3), 0), 0, box)
                                        CoordTool.MinMax3D(New CoordTool.Point3D(connX(rowNo, corner4), connY(rowNo, corner4), 0), 0, box)

                                        Dim cornerX(4) As Double
                                        Dim cornerY(4) As Double
                                        cornerX(1) = connX(rowNo, corner1)
                                        cornerY(1) = connY(rowNo, corner1)
                                        cornerX(2) = connX(rowNo, corner2)
                                        cornerY(2) = connY(rowNo, corner2)
                                        cornerX(3) = connX(rowNo, corner4)
                                        cornerY(3) = connY(rowNo, corner4)
                                        cornerX(4) = connX(rowNo, corner3)
                                        cornerY(4) = connY(rowNo, corner3)

                                        Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
                                        ' Unlike the other branches, this plane passes through
                                        ' corners 3, 4 and 7 with their real Z values, so it can
                                        ' be sloped. It is used only to find a height.
                                        CoordTool.CalcMartinNewell(connX(rowNo, corner1), connY(rowNo, corner1), connZ(rowNo, corner1), connX(rowNo, corner2), connY(rowNo, corner2), connZ(rowNo, corner2), connX(rowNo, corner3), connY(rowNo, corner3), connZ(rowNo, corner3), planeA, planeB, planeC, planeD)

                                        ' If the start point (SinSx, SinSy) lies within the box
                                        ' widened by CalcSub.Tolerance on every side, the segment
                                        ' from SinS to SinE is intersected with this row's plane.
                                        ' The first row that gives a crossing sets height to the
                                        ' crossing's Z and ends the search.
                                        If box.Xmin - CalcSub.Tolerance <= polygon.SinSx And polygon.SinSx <= box.Xmax + CalcSub.Tolerance AndAlso
                                           box.Ymin - CalcSub.Tolerance <= polygon.SinSy And polygon.SinSy <= box.Ymax + CalcSub.Tolerance Then
                                            Dim crossX As Double, crossY As Double, crossZ As Double
                                            If CoordTool.CalcCrossLinePlane(polygon.SinSx, polygon.SinSy, polygon.SinSz, polygon.SinEx, polygon.SinEy, polygon.SinEz, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                hit = True
                                                height = crossZ
                                                GoTo LABELNEXTSRF2
                                            End If
                                        End If

                                        ' As a fallback, the code measures the plan distance from
                                        ' the start point to the midpoint of corners 3-4 and to
                                        ' the midpoint of corners 7-8, and keeps the mean Z of the
                                        ' nearest midpoint over all rows. For example, distances
                                        ' of 3 and 5 with mean Z values of 2.0 and 2.5 leave a
                                        ' nearestHeight of 2.0.
                                        Dim distance As Double = Math.Abs(CoordTool.PointPointDist((connX(rowNo, corner1) + connX(rowNo, corner2)) / 2, (connY(rowNo, corner1) + connY(rowNo, corner2)) / 2, polygon.SinSx, polygon.SinSy))
                                        If minDistance > distance Then
                                            nearestHeight = (connZ(rowNo, corner1) + connZ(rowNo, corner2)) / 2
                                            minDistance = distance
                                        End If
                                        distance = Math.Abs(CoordTool.PointPointDist((connX(rowNo, corner3) + connX(rowNo, corner4)) / 2, (connY(rowNo, corner3) + connY(rowNo, corner4)) / 2, polygon.SinSx, polygon.SinSy))
                                        If minDistance > distance Then
                                            nearestHeight = (connZ(rowNo, corner3) + connZ(rowNo, corner4)) / 2
                                            minDistance = distance
                                        End If
                                    Next rowNo
                                    ' Reached only when no row gave a direct crossing, so height
                                    ' is still MaxValue and any nearest height found is smaller
                                    ' and is taken. If the record has no rows, nearestHeight stays
                                    ' at MaxValue. In that case hit stays False, nothing is
                                    ' clipped, and found remains False.
                                    If height > nearestHeight Then
                                        hit = True
                                        height = nearestHeight
                                    End If
' Both a direct crossing and the nearest-midpoint fallback arrive here with height set. The
' fallback case also arrives with hit True.
LABELNEXTSRF2:
                                    If hit Then
                                        Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
                                        ' A horizontal plane at the chosen height, built the same
                                        ' way as in the other branches. The sloped row plane is
                                        ' not used for the clipping itself.
                                        CoordTool.CalcMartinNewell(0, 0, height, 1000, 0, height, 0, 1000, height, planeA, planeB, planeC, planeD)

                                        ' The segment and four-edge cases follow the same rules as
                                        ' in the FhasID branch: only Points(1), or Points(1) to
                                        ' Points(4), move, and a -1 result leaves a point
                                        ' unchanged.
                                        If polygon.Solids(1).PointNum = -1 Then
                                            Dim startX As Double = polygon.Solids(1).Points(1).x
                                            Dim startY As Double = polygon.Solids(1).Points(1).y
                                            Dim startZ As Double = polygon.Solids(1).Points(1).z
                                            Dim endX As Double = polygon.Solids(1).Points(2).x
                                            Dim endY As Double = polygon.Solids(1).Points(2).y
                                            Dim endZ As Double = polygon.Solids(1).Points(2).z

                                            Dim crossX As Double, crossY As Double, crossZ As Double
                                            If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                polygon.Solids(1).Points(1).x = crossX
                                                polygon.Solids(1).Points(1).y = crossY
                                                polygon.Solids(1).Points(1).z = crossZ
                                            End If
                                        Else
                                            For pointNo As Integer = 1 To 4
                                                Dim startX As Double = polygon.Solids(1).Points(pointNo).x
                                                Dim startY As Double = polygon.Solids(1).Points(pointNo).y
                                                Dim startZ As Double = polygon.Solids(1).Points(pointNo).z
                                                Dim endX As Double = polygon.Solids(1).Points(pointNo + 4).x
                                                Dim endY As Double = polygon.Solids(1).Points(pointNo + 4).y
                                                Dim endZ As Double = polygon.Solids(1).Points(pointNo + 4).z

                                                Dim crossX As Double, crossY As Double, crossZ As Double
                                                If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                    polygon.Solids(1).Points(pointNo).x = crossX
                                                    polygon.Solids(1).Points(pointNo).y = crossY
                                                    polygon.Solids(1).Points(pointNo).z = crossZ
                                                End If
                                            Next pointNo
                                        End If

                                        ' When a pair exists, it is clipped against the same
                                        ' horizontal plane, so both polygons end at the chosen
                                        ' height.
                                        If pairIndex > 0 Then
                                            If pairPolygon.Solids(1).PointNum = -1 Then
                                                Dim startX As Double = pairPolygon.Solids(1).Points(1).x
                                                Dim startY As Double = pairPolygon.Solids(1).Points(1).y
                                                Dim startZ As Double = pairPolygon.Solids(1).Points(1).z
                                                Dim endX As Double = pairPolygon.Solids(1).Points(2).x
                                                Dim endY As Double = pairPolygon.Solids(1).Points(2).y
                                                Dim endZ As Double = pairPolygon.Solids(1).Points(2).z

                                                Dim crossX As Double, crossY As Double, crossZ As Double
                                                If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                    pairPolygon.Solids(1).Points(1).x = crossX
                                                    pairPolygon.Solids(1).Points(1).y = crossY
                                                    pairPolygon.Solids(1).Points(1).z = crossZ
                                                End If
                                            Else
                                                For pointNo As Integer = 1 To 4
                                                    Dim startX As Double = pairPolygon.Solids(1).Points(pointNo).x
                                                    Dim startY As Double = pairPolygon.Solids(1).Points(pointNo).y
                                                    Dim startZ As Double = pairPolygon.Solids(1).Points(pointNo).z
                                                    Dim endX As Double = pairPolygon.Solids(1).Points(pointNo + 4).x
                                                    Dim endY As Double = pairPolygon.Solids(1).Points(pointNo + 4).y
                                                    Dim endZ As Double = pairPolygon.Solids(1).Points(pointNo + 4).z

                                                    Dim crossX As Double, crossY As Double, crossZ As Double
                                                    If CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                        pairPolygon.Solids(1).Points(pointNo).x = crossX
                                                        pairPolygon.Solids(1).Points(pointNo).y = crossY
                                                        pairPolygon.Solids(1).Points(pointNo).z = crossZ
                                                    End If
                                                Next pointNo
                                            End If
                                        End If

                                        ' found is set only when hit is True. A RharID record that
                                        ' yields no height leaves polygon and its pair out of
                                        ' result, although polygon's points are not changed
                                        ' either.
                                        found = True
                                    End If
                                End If

                                ' polygon is appended first and the pair second. This is the order
                                ' in which Poly3D.MergePolygonsIntoModel receives them.
                                If found Then
                                    count += 1
                                    result(count) = SetDataClass.SetPolygonData(polygon)
                                    If pairIndex > 0 Then
                                        count += 1
                                        result(count) = SetDataClass.SetPolygonData(pairPolygon)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Trims the array to the number of slots used. When count is 0, one slot at index
                ' 0 remains and holds its default value.
                ReDim Preserve result(count)
                ' Called whenever ConnectFlags(4) is set, including when no polygon was produced.
                Poly3D.MergePolygonsIntoModel(result)
            End If
            ' Nothing is returned only when ConnectFlags(4) is off. In that case no merge happens
            ' and polygon is left untouched.
            Return result
        End Function

    End Class
End Namespace
