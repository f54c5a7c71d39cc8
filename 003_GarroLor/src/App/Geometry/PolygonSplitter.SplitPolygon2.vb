' Extends one member polygon so that its start end and end end meet the nearest face of a
' connected member, and does the same to its paired polygon. SplitPolygon2 only acts when the
' polygon index is in the target list and a matching hatch record, both nodes, their coordinates
' and section data are all found. It then gathers connected polygons of the RkobID line type,
' split by connection side 1 (start) or 2 (end). For each side whose auto flag is set, it finds
' the candidate face crossed by the polygon's center line closest to the opposite end. It moves
' the first or last solid's corners onto that plane, then stores copies of the changed polygons
' and merges them into the model.
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat

Namespace App.Geometry
Friend Partial Class PolygonSplitter

    'モック作成補助　特定の開始面と終端面の所属部材を延長して開始面と終端面にて生成
    Private Shared Function SplitPolygon2(ByVal polyIndex As Integer, ByRef polygon As FileFormat.Polygon3DArrayxStructure, targetList() As Integer, _
                               startLinks() As Integer, endLinks() As Integer) As FileFormat.Polygon3DArrayxStructure()
        Dim result() As FileFormat.Polygon3DArrayxStructure = Nothing
        Dim resultCount As Integer = 0
        ' Slack allowed on each side of a face's X and Y range when testing a crossing point, e.g.
        ' a box with Xmin 10 and Xmax 20 accepts x = 20.05 but rejects 20.2.
        Dim tolerance As Double = 0.1
        ' All work, including the merge, depends on ConnectFlags(11).
        If Poly3D.MemberFlags.ConnectFlags(11) Then
            ' Sized to PolygonCount, but at most two slots are filled, 1 and 2 for the polygon and
            ' its pair; slot 0 is never written.
            ReDim result(Poly3D.PolygonCount)
            Dim startDone As Boolean = False
            Dim endDone As Boolean = False
            Dim ptX(,) As Double, ptY(,) As Double, ptZ(,) As Double, pairX(,) As Double, pairY(,) As Double, pairZ(,) As Double
            Dim idx As Integer
            ' Scans from index 1, so targetList(0) is never compared; if polyIndex is absent,
            ' nothing is edited and an empty result still reaches the merge.
            For idx = 1 To UBound(targetList)
                If targetList(idx) = polyIndex Then
                    startDone = True
                    endDone = True
                    Exit For
                End If
            Next
            ' Both flags are set together by the search above, so these two tests only mean that
            ' polyIndex was found in targetList.
            If startDone Then
                If endDone Then
                    ' The corner arrays start as 1x1 arrays; SetPolygonPoint later fills
                    ' ptX/ptY/ptZ, and pairX/pairY/pairZ only when a pair exists.
                    ReDim ptX(0, 0), ptY(0, 0), ptZ(0, 0), pairX(0, 0), pairY(0, 0), pairZ(0, 0)

                    Dim hatchIdx As Integer
                    Dim hatchFound As Boolean = False
                    ' If no KOBAhai record has a GID equal to polygon.HaiRec, KobanHatch keeps
                    ' whatever value it held before this call, and no edit is made.
                    For hatchIdx = 1 To UBound(Poly3D.AllData.KOBAhai)
                        ' Matches on the hatch record GID against polygon.HaiRec; the first match
                        ' wins, so later records with the same GID are ignored.
                        If Poly3D.AllData.KOBAhai(hatchIdx).GID = polygon.HaiRec Then
                            KobanHatch = SetDataClass.SetKOBAhai(Poly3D.AllData.KOBAhai(hatchIdx))
                            hatchFound = True
                            Exit For
                        End If
                    Next
                    ' The pair lookup runs before hatchFound is checked and may use a KobanHatch
                    ' left over from before, but the hatchFound test below stops all edits in that
                    ' case; pairIndex > 0 means a pair polygon exists.
                    Dim pairIndex As Integer = SetDataClass.SearchPolyData({0, 2505}, KobanHatch.GID, Poly3D.AllData.PolygonArray)
                    Dim pairPolygon As FileFormat.Polygon3DArrayxStructure = Nothing
                    ' Strips spaces from Fugo before SetBBBstaData looks it up.
                    SCLib4.RemoveSpaces(KobanHatch.Fugo)

                    Dim startNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(KobanHatch.SNodeID)
                    ' Work goes on only when a hatch was found and its start node resolves to a
                    ' nonzero ID; the end node is checked the same way next.
                    If hatchFound AndAlso startNode.ID <> 0 Then
                        Dim endNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(KobanHatch.ENodeID)
                        If endNode.ID <> 0 Then
                            Dim startX As Integer, startY As Integer, startZ As Integer, endX As Integer, endY As Integer, endZ As Integer
                            Dim startNameX As String = "", startNameY As String = "", startNameZ As String = ""
                            ' Each coordinate lookup acts as a gate: if either node's coordinates
                            ' cannot be read, the polygon is left unchanged.
                            If CalcSub.GetNodeCoordinates(startNode, startX, startY, startZ, startNameX, startNameY, startNameZ) Then
                                Dim endNameX As String = "", endNameY As String = "", endNameZ As String = ""
                                If CalcSub.GetNodeCoordinates(endNode, endX, endY, endZ, endNameX, endNameY, endNameZ) Then
                                    Dim startLevel As Integer = startZ, endLevel As Integer = endZ
                                    Dim sectionCode As String = ""
                                    ' Section data for the trimmed Fugo must be found, or no edit
                                    ' is made.
                                    If SetDataClass.SetBBBstaData(KobanHatch.Fugo, sectionCode) Then
                                        Dim sinSx As Double = polygon.SinSx, sinSy As Double = polygon.SinSy, sinSz As Double = polygon.SinSz, _
                                            sinEx As Double = polygon.SinEx, sinEy As Double = polygon.SinEy, sinEz As Double = polygon.SinEz
                                        ' The center line from startPoint to endPoint is the line
                                        ' intersected with every candidate face on both sides.
                                        Dim startPoint As New Point3D(sinSx, sinSy, sinSz)
                                        Dim endPoint As New Point3D(sinEx, sinEy, sinEz)
                                        PointPointDegree360(sinSx, sinSy, sinEx, sinEy)
                                        ' The corner arrays are read once here and never
                                        ' refreshed, so side 2 reads the coordinates as they were
                                        ' before any side 1 edit.
                                        SetDataClass.SetPolygonPoint(polygon, ptX, ptY, ptZ)
                                        If pairIndex > 0 Then
                                            ' The pair polygon record from PolygonArray is what
                                            ' gets edited and stored in the result, using the same
                                            ' plane as this polygon.
                                            pairPolygon = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(pairIndex))
                                            SetDataClass.SetPolygonPoint(pairPolygon, pairX, pairY, pairZ)
                                        End If

                                        Dim firstSolid As Integer = 0, lastSolid As Integer = 0
                                        ' SetLeftRightCounts sets firstSolid and lastSolid from
                                        ' ptX; side 1 edits only solid firstSolid and side 2 only
                                        ' solid lastSolid.
                                        SetLeftRightCounts(ptX, firstSolid, lastSolid)

                                        ' Both lists are 1-based with an unused slot 0, so UBound
                                        ' > 0 means at least one candidate.
                                        Dim startList() As Integer = New Integer(0) {}, endList() As Integer = New Integer(0) {}

                                        Dim connIdx As Integer, connRec As Integer, connSide As Integer, lineId As Integer
                                        ' Connect(0) is skipped; ConnectHaiRec is used directly as
                                        ' an index into PolygonArray, and duplicates are kept.
                                        For connIdx = 1 To UBound(polygon.Connect)
                                            connRec = polygon.Connect(connIdx).ConnectHaiRec
                                            connSide = polygon.Connect(connIdx).BUI
                                            lineId = Poly3D.AllData.PolygonArray(connRec).LineID
                                            ' Only connected polygons with the RkobID line type
                                            ' are candidates; BUI 1 files one under the start
                                            ' side, BUI 2 under the end side, and any other BUI
                                            ' value is dropped.
                                            If lineId = CadLineID.RkobID Then
                                                If connSide = 1 Then
                                                    ReDim Preserve startList(UBound(startList) + 1) : startList(UBound(startList)) = connRec
                                                End If
                                                If connSide = 2 Then
                                                    ReDim Preserve endList(UBound(endList) + 1) : endList(UBound(endList)) = connRec
                                                End If
                                            End If
                                        Next


                                        ' From here the flags mean "this side was moved", and they
                                        ' decide whether anything is added to the result.
                                        startDone = False : endDone = False
                                        Dim side As Integer
                                        For side = 1 To 2
                                            ' A zero AutoFlagS or AutoFlagE turns off the
                                            ' adjustment for that side, even when candidates
                                            ' exist.
                                            If side = 1 AndAlso KobanHatch.AutoFlagS = 0 Then Continue For
                                            If side = 2 AndAlso KobanHatch.AutoFlagE = 0 Then Continue For

                                            ' Lets a side through only if its own list has
                                            ' candidates; the inner blocks then pick the side.
                                            If ((side = 1 AndAlso UBound(startList) > 0) Or (side = 2 AndAlso UBound(endList) > 0)) Then


                                                If side = 1 AndAlso UBound(startList) > 0 Then

                                                    Dim nearPlane As New Plane3D

                                                    Dim nearDist As Double = Double.MaxValue

                                                    ' For each start-side candidate, every face of every
                                                    ' solid is tested and the nearest hit is kept in
                                                    ' nearPlane and nearDist.
                                                    Dim listCount As Integer = UBound(startList)
                                                    For listIdx = 1 To listCount

                                                        ' A candidate is skipped when this polygon's start
                                                        ' link points at it and it links back by its start
                                                        ' or end link. With And both operands are evaluated,
                                                        ' so startLinks and endLinks must cover every
                                                        ' candidate index.
                                                        If (startLinks(polyIndex) = startList(listIdx) And startLinks(startList(listIdx)) = polyIndex) Then Continue For
                                                        If (startLinks(polyIndex) = startList(listIdx) And endLinks(startList(listIdx)) = polyIndex) Then Continue For

                                                        Dim otherSx As Double = Poly3D.AllData.PolygonArray(startList(listIdx)).SinSx
                                                        Dim otherSy As Double = Poly3D.AllData.PolygonArray(startList(listIdx)).SinSy
                                                        Dim otherSz As Double = Poly3D.AllData.PolygonArray(startList(listIdx)).SinSz
                                                        Dim otherEx As Double = Poly3D.AllData.PolygonArray(startList(listIdx)).SinEx
                                                        Dim otherEy As Double = Poly3D.AllData.PolygonArray(startList(listIdx)).SinEy
                                                        Dim otherEz As Double = Poly3D.AllData.PolygonArray(startList(listIdx)).SinEz

                                                        ' Candidates are skipped when IsPointNearAnyCorner
                                                        ' reports startPoint close to the candidate's
                                                        ' start/end coordinates.
                                                        If Not IsPointNearAnyCorner(startPoint, otherSx, otherSy, otherSz, otherEx, otherEy, otherEz) Then

                                                            Dim otherX(,) As Double = New Double(0, 0) {}
                                                            Dim otherY(,) As Double = New Double(0, 0) {}
                                                            Dim otherZ(,) As Double = New Double(0, 0) {}
                                                            ' Loads the candidate's solids as rows of corner
                                                            ' arrays, with corners 1 to 8 per solid.
                                                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(startList(listIdx)), otherX, otherY, otherZ)

                                                            Dim solidIdx As Integer, faceIdx As Integer, corner1 As Integer, corner2 As Integer, corner3 As Integer, corner4 As Integer
                                                            For solidIdx = 1 To UBound(otherX)
                                                                ' Only two quads per solid are tested: corners
                                                                ' 1,5,8,4 and corners 2,6,7,3.
                                                                For faceIdx = 1 To 2
                                                                    Select Case faceIdx
                                                                        Case 1
                                                                            corner1 = 1 : corner2 = 5 : corner3 = 8 : corner4 = 4
                                                                        Case 2
                                                                            corner1 = 2 : corner2 = 6 : corner3 = 7 : corner4 = 3
                                                                    End Select

                                                                    ' The box is grown from the four corners and is used
                                                                    ' only for the X/Y containment test.
                                                                    Dim faceBox As New BoundingBox3D
                                                                    MinMax3D(New Point3D(otherX(solidIdx, corner1), otherY(solidIdx, corner1), otherZ(solidIdx, corner1)), 0, faceBox)
                                                                    MinMax3D(New Point3D(otherX(solidIdx, corner2), otherY(solidIdx, corner2), otherZ(solidIdx, corner2)), 0, faceBox)
                                                                    MinMax3D(New Point3D(otherX(solidIdx, corner3), otherY(solidIdx, corner3), otherZ(solidIdx, corner3)), 0, faceBox)
                                                                    MinMax3D(New Point3D(otherX(solidIdx, corner4), otherY(solidIdx, corner4), otherZ(solidIdx, corner4)), 0, faceBox)

                                                                    ' The plane passes through the first three corners;
                                                                    ' the fourth corner only widens the bounding box.
                                                                    Dim facePlane As New Plane3D(otherX(solidIdx, corner1), otherY(solidIdx, corner1), otherZ(solidIdx, corner1), otherX(solidIdx, corner2), otherY(solidIdx, corner2), otherZ(solidIdx, corner2), otherX(solidIdx, corner3), otherY(solidIdx, corner3), otherZ(solidIdx, corner3))
                                                                    Dim crossPoint As New Point3D
                                                                    ' A return of -1 means the center line has no
                                                                    ' crossing with this plane, and the face is passed
                                                                    ' over.
                                                                    If CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPoint) <> -1 Then
                                                                        ' Only X and Y are checked against the box, widened
                                                                        ' by tolerance; the crossing's Z is not limited.
                                                                        If (faceBox.Xmin - tolerance <= crossPoint.x And crossPoint.x <= faceBox.Xmax + tolerance) AndAlso _
                                                                        (faceBox.Ymin - tolerance <= crossPoint.y And crossPoint.y <= faceBox.Ymax + tolerance) Then
                                                                            ' Distance is measured from this polygon's end
                                                                            ' point, so on the start side the face whose
                                                                            ' crossing lies closest to the far end wins. For
                                                                            ' example, crossings 3 and 5 units from the end
                                                                            ' point keep the one at 3.
                                                                            Dim dist As Double = PointPointDist3D(sinEx, sinEy, sinEz, crossPoint.x, crossPoint.y, crossPoint.z)
                                                                            If nearDist > dist Then
                                                                                nearDist = dist
                                                                                ' Stores a separate plane built from the winning
                                                                                ' face's coefficients.
                                                                                nearPlane = New Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
                                                                            End If
                                                                        End If
                                                                    End If

                                                                Next
                                                            Next

                                                        End If
                                                    Next

                                                    ' nearDist still at MaxValue means no face was hit,
                                                    ' so startDone stays False for this side.
                                                    If nearDist < Double.MaxValue Then

                                                        Dim planeA As Double = nearPlane.NormalX, planeB As Double = nearPlane.NormalY, _
                                                           planeC As Double = nearPlane.NormalZ, planeD As Double = nearPlane.Offset

                                                        ' A -1 in slot 0 of the solid's row selects the
                                                        ' two-point form, where only points 1 and 2 make up
                                                        ' the solid.
                                                        If CInt(ptX(firstSolid, 0)) = -1 Then
                                                            Dim x1 As Double = ptX(firstSolid, 1), y1 As Double = ptY(firstSolid, 1), z1 As Double = ptZ(firstSolid, 1), x2 As Double = ptX(firstSolid, 2), y2 As Double = ptY(firstSolid, 2), z2 As Double = ptZ(firstSolid, 2)
                                                            Dim crossX As Double, crossY As Double, crossZ As Double
                                                            If CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                polygon.Solids(firstSolid).Points(1).x = crossX : polygon.Solids(firstSolid).Points(1).y = crossY : polygon.Solids(firstSolid).Points(1).z = crossZ
                                                            End If
                                                            ' The pair is cut with the same plane and the same
                                                            ' solid index firstSolid taken from this polygon, so
                                                            ' pairX must have that row.
                                                            If pairIndex > 0 Then
                                                                Dim pairX1 As Double = pairX(firstSolid, 1), pairY1 As Double = pairY(firstSolid, 1), pairZ1 As Double = pairZ(firstSolid, 1), pairX2 As Double = pairX(firstSolid, 2), pairY2 As Double = pairY(firstSolid, 2), pairZ2 As Double = pairZ(firstSolid, 2)
                                                                Dim pairCrossX As Double, pairCrossY As Double, pairCrossZ As Double
                                                                If CalcCrossLinePlane(pairX1, pairY1, pairZ1, pairX2, pairY2, pairZ2, planeA, planeB, planeC, planeD, pairCrossX, pairCrossY, pairCrossZ) <> -1 Then
                                                                    pairPolygon.Solids(firstSolid).Points(1).x = pairCrossX : pairPolygon.Solids(firstSolid).Points(1).y = pairCrossY : pairPolygon.Solids(firstSolid).Points(1).z = pairCrossZ
                                                                End If
                                                            End If

                                                        Else
                                                            Dim cornerIdx As Integer
                                                            ' In the eight-corner form, each start corner k (1
                                                            ' to 4) slides along edge k→k+4 onto the plane; for
                                                            ' example, corner 2 moves along edge 2–6. Corners 5
                                                            ' to 8 stay fixed.
                                                            For cornerIdx = 1 To 4
                                                                Dim x1 As Double = ptX(firstSolid, cornerIdx), y1 As Double = ptY(firstSolid, cornerIdx), z1 As Double = ptZ(firstSolid, cornerIdx), x2 As Double = ptX(firstSolid, cornerIdx + 4), y2 As Double = ptY(firstSolid, cornerIdx + 4), z2 As Double = ptZ(firstSolid, cornerIdx + 4)
                                                                Dim crossX As Double, crossY As Double, crossZ As Double
                                                                ' An edge parallel to the plane returns -1, and that
                                                                ' corner keeps its old position.
                                                                If CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    polygon.Solids(firstSolid).Points(cornerIdx).x = crossX : polygon.Solids(firstSolid).Points(cornerIdx).y = crossY : polygon.Solids(firstSolid).Points(cornerIdx).z = crossZ
                                                                End If
                                                            Next
                                                            ' Pair corners 1 to 4 are moved the same way along
                                                            ' their own k→k+4 edges.
                                                            If pairIndex > 0 Then
                                                                Dim pairCornerIdx As Integer
                                                                For pairCornerIdx = 1 To 4
                                                                    Dim pairX1 As Double = pairX(firstSolid, pairCornerIdx), pairY1 As Double = pairY(firstSolid, pairCornerIdx), pairZ1 As Double = pairZ(firstSolid, pairCornerIdx), pairX2 As Double = pairX(firstSolid, pairCornerIdx + 4), pairY2 As Double = pairY(firstSolid, pairCornerIdx + 4), pairZ2 As Double = pairZ(firstSolid, pairCornerIdx + 4)
                                                                    Dim pairCrossX As Double, pairCrossY As Double, pairCrossZ As Double
                                                                    If CalcCrossLinePlane(pairX1, pairY1, pairZ1, pairX2, pairY2, pairZ2, planeA, planeB, planeC, planeD, pairCrossX, pairCrossY, pairCrossZ) <> -1 Then
                                                                        pairPolygon.Solids(firstSolid).Points(pairCornerIdx).x = pairCrossX : pairPolygon.Solids(firstSolid).Points(pairCornerIdx).y = pairCrossY : pairPolygon.Solids(firstSolid).Points(pairCornerIdx).z = pairCrossZ
                                                                    End If
                                                                Next
                                                            End If
                                                        End If

                                                        startDone = True
                                                        ' Skips the rest of this pass so the loop goes on to
                                                        ' side 2.
                                                        Continue For

                                                    End If

                                                End If

                                                ' The end side mirrors the start side, using
                                                ' endList, endPoint, lastSolid and corners 5 to 8.
                                                If side = 2 AndAlso UBound(endList) > 0 Then
                                                    Dim nearPlane As New Plane3D

                                                    Dim nearDist As Double = Double.MaxValue

                                                    Dim listCount As Integer = UBound(endList)
                                                    For listIdx = 1 To listCount

                                                        ' The same back-link skip as on the start side,
                                                        ' keyed on this polygon's end link instead.
                                                        If (endLinks(polyIndex) = endList(listIdx) And startLinks(endList(listIdx)) = polyIndex) Then Continue For
                                                        If (endLinks(polyIndex) = endList(listIdx) And endLinks(endList(listIdx)) = polyIndex) Then Continue For

                                                        Dim otherSx As Double = Poly3D.AllData.PolygonArray(endList(listIdx)).SinSx
                                                        Dim otherSy As Double = Poly3D.AllData.PolygonArray(endList(listIdx)).SinSy
                                                        Dim otherSz As Double = Poly3D.AllData.PolygonArray(endList(listIdx)).SinSz
                                                        Dim otherEx As Double = Poly3D.AllData.PolygonArray(endList(listIdx)).SinEx
                                                        Dim otherEy As Double = Poly3D.AllData.PolygonArray(endList(listIdx)).SinEy
                                                        Dim otherEz As Double = Poly3D.AllData.PolygonArray(endList(listIdx)).SinEz

                                                        ' On the end side, nearness is tested against
                                                        ' endPoint.
                                                        If Not IsPointNearAnyCorner(endPoint, otherSx, otherSy, otherSz, otherEx, otherEy, otherEz) Then

                                                            Dim otherX(,) As Double = New Double(0, 0) {}
                                                            Dim otherY(,) As Double = New Double(0, 0) {}
                                                            Dim otherZ(,) As Double = New Double(0, 0) {}
                                                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(endList(listIdx)), otherX, otherY, otherZ)

                                                            Dim solidIdx As Integer, faceIdx As Integer, corner1 As Integer, corner2 As Integer, corner3 As Integer, corner4 As Integer
                                                            ' Every solid of the end-side candidate is tested
                                                            ' with the same two quads and the same X/Y box check
                                                            ' as on the start side.
                                                            For solidIdx = 1 To UBound(otherX)
                                                                For faceIdx = 1 To 2
                                                                    Select Case faceIdx
                                                                        Case 1
                                                                            corner1 = 1 : corner2 = 5 : corner3 = 8 : corner4 = 4
                                                                        Case 2
                                                                            corner1 = 2 : corner2 = 6 : corner3 = 7 : corner4 = 3
                                                                    End Select

                                                                    Dim faceBox As New BoundingBox3D
                                                                    MinMax3D(New Point3D(otherX(solidIdx, corner1), otherY(solidIdx, corner1), otherZ(solidIdx, corner1)), 0, faceBox)
                                                                    MinMax3D(New Point3D(otherX(solidIdx, corner2), otherY(solidIdx, corner2), otherZ(solidIdx, corner2)), 0, faceBox)
                                                                    MinMax3D(New Point3D(otherX(solidIdx, corner3), otherY(solidIdx, corner3), otherZ(solidIdx, corner3)), 0, faceBox)
                                                                    MinMax3D(New Point3D(otherX(solidIdx, corner4), otherY(solidIdx, corner4), otherZ(solidIdx, corner4)), 0, faceBox)

                                                                    Dim facePlane As New Plane3D(otherX(solidIdx, corner1), otherY(solidIdx, corner1), otherZ(solidIdx, corner1), otherX(solidIdx, corner2), otherY(solidIdx, corner2), otherZ(solidIdx, corner2), otherX(solidIdx, corner3), otherY(solidIdx, corner3), otherZ(solidIdx, corner3))
                                                                    Dim crossPoint As New Point3D
                                                                    If CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPoint) <> -1 Then
                                                                        If (faceBox.Xmin - tolerance <= crossPoint.x And crossPoint.x <= faceBox.Xmax + tolerance) AndAlso _
                                                                       (faceBox.Ymin - tolerance <= crossPoint.y And crossPoint.y <= faceBox.Ymax + tolerance) Then
                                                                            ' Distance here is measured from this polygon's
                                                                            ' start point, so the face whose crossing lies
                                                                            ' closest to the far start end wins.
                                                                            Dim dist As Double = PointPointDist3D(sinSx, sinSy, sinSz, crossPoint.x, crossPoint.y, crossPoint.z)
                                                                            If nearDist > dist Then
                                                                                nearDist = dist
                                                                                nearPlane = New Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Next
                                                            Next

                                                        End If
                                                    Next

                                                    ' No hit leaves endDone False and lastSolid
                                                    ' unchanged.
                                                    If nearDist < Double.MaxValue Then

                                                        Dim planeA As Double = nearPlane.NormalX, planeB As Double = nearPlane.NormalY, _
                                                           planeC As Double = nearPlane.NormalZ, planeD As Double = nearPlane.Offset

                                                        ' Same -1 marker test, applied to lastSolid.
                                                        If CInt(ptX(lastSolid, 0)) = -1 Then
                                                            Dim x1 As Double = ptX(lastSolid, 1), y1 As Double = ptY(lastSolid, 1), z1 As Double = ptZ(lastSolid, 1), x2 As Double = ptX(lastSolid, 2), y2 As Double = ptY(lastSolid, 2), z2 As Double = ptZ(lastSolid, 2)
                                                            Dim crossX As Double, crossY As Double, crossZ As Double
                                                            If CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                ' In the two-point form, point 2 is moved onto the
                                                                ' plane and point 1 is kept.
                                                                polygon.Solids(lastSolid).Points(2).x = crossX : polygon.Solids(lastSolid).Points(2).y = crossY : polygon.Solids(lastSolid).Points(2).z = crossZ
                                                            End If
                                                            ' The pair's point 2 of lastSolid is cut with the
                                                            ' same plane.
                                                            If pairIndex > 0 Then
                                                                Dim pairX1 As Double = pairX(lastSolid, 1), pairY1 As Double = pairY(lastSolid, 1), pairZ1 As Double = pairZ(lastSolid, 1), pairX2 As Double = pairX(lastSolid, 2), pairY2 As Double = pairY(lastSolid, 2), pairZ2 As Double = pairZ(lastSolid, 2)
                                                                Dim pairCrossX As Double, pairCrossY As Double, pairCrossZ As Double
                                                                If CalcCrossLinePlane(pairX1, pairY1, pairZ1, pairX2, pairY2, pairZ2, planeA, planeB, planeC, planeD, pairCrossX, pairCrossY, pairCrossZ) <> -1 Then
                                                                    pairPolygon.Solids(lastSolid).Points(2).x = pairCrossX : pairPolygon.Solids(lastSolid).Points(2).y = pairCrossY : pairPolygon.Solids(lastSolid).Points(2).z = pairCrossZ
                                                                End If
                                                            End If
                                                        Else
                                                            Dim cornerIdx As Integer
                                                            ' Each end corner k (5 to 8) slides along edge
                                                            ' (k-4)→k onto the plane. The ptX values come from
                                                            ' before side 1, so if firstSolid equals lastSolid,
                                                            ' corners 1 to 4 are read as they were before they
                                                            ' moved.
                                                            For cornerIdx = 5 To 8
                                                                Dim x1 As Double = ptX(lastSolid, cornerIdx - 4), y1 As Double = ptY(lastSolid, cornerIdx - 4), z1 As Double = ptZ(lastSolid, cornerIdx - 4), x2 As Double = ptX(lastSolid, cornerIdx), y2 As Double = ptY(lastSolid, cornerIdx), z2 As Double = ptZ(lastSolid, cornerIdx)
                                                                Dim crossX As Double, crossY As Double, crossZ As Double
                                                                If CalcCrossLinePlane(x1, y1, z1, x2, y2, z2, planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    polygon.Solids(lastSolid).Points(cornerIdx).x = crossX : polygon.Solids(lastSolid).Points(cornerIdx).y = crossY : polygon.Solids(lastSolid).Points(cornerIdx).z = crossZ
                                                                End If
                                                            Next
                                                            ' Pair corners 5 to 8 are moved along their own
                                                            ' (k-4)→k edges.
                                                            If pairIndex > 0 Then
                                                                Dim pairCornerIdx As Integer
                                                                For pairCornerIdx = 5 To 8
                                                                    Dim pairX1 As Double = pairX(lastSolid, pairCornerIdx - 4), pairY1 As Double = pairY(lastSolid, pairCornerIdx - 4), pairZ1 As Double = pairZ(lastSolid, pairCornerIdx - 4), pairX2 As Double = pairX(lastSolid, pairCornerIdx), pairY2 As Double = pairY(lastSolid, pairCornerIdx), pairZ2 As Double = pairZ(lastSolid, pairCornerIdx)
                                                                    Dim pairCrossX As Double, pairCrossY As Double, pairCrossZ As Double
                                                                    If CalcCrossLinePlane(pairX1, pairY1, pairZ1, pairX2, pairY2, pairZ2, planeA, planeB, planeC, planeD, pairCrossX, pairCrossY, pairCrossZ) <> -1 Then
                                                                        pairPolygon.Solids(lastSolid).Points(pairCornerIdx).x = pairCrossX : pairPolygon.Solids(lastSolid).Points(pairCornerIdx).y = pairCrossY : pairPolygon.Solids(lastSolid).Points(pairCornerIdx).z = pairCrossZ
                                                                    End If
                                                                Next
                                                            End If
                                                        End If

                                                        ' Marks the end side as moved, so the result entries
                                                        ' are written below.
                                                        endDone = True

                                                    End If

                                                End If

                                            End If

                                        Next

                                        ' The polygon is stored if either side was moved; if
                                        ' neither was, result stays empty.
                                        If startDone Or endDone Then

                                            ' polygon is passed ByRef, so the corner edits reach
                                            ' the caller's variable as well as this result entry.
                                            resultCount += 1 : result(resultCount) = SetDataClass.SetPolygonData(polygon)
                                            ' The pair is added whenever it exists and a side was
                                            ' moved, taking slot 2 right after the polygon.
                                            If pairIndex > 0 Then resultCount += 1 : result(resultCount) = SetDataClass.SetPolygonData(pairPolygon)

                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If

                End If

            End If

            ' Trims the array to slots 0..resultCount; with no edits, it keeps only slot 0.
            ReDim Preserve result(resultCount)

            ' The merge runs whenever ConnectFlags(11) is set, even if no polygon was adjusted.
            Poly3D.MergePolygonsIntoModel(result)

        End If
        ' The function returns Nothing when ConnectFlags(11) is False, and nothing is merged in that case.
        Return result

    End Function

End Class
End Namespace
