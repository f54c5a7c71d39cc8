' Finds which other polygons in Poly3D.AllData meet the start or end of one given polygon and
' returns those links as Polygon3DConnect entries. BuildConnections first builds a four-corner
' footprint around the polygon's start and end. It then scans every other polygon, filtered by
' LineID and by matching floors, and tests plan overlap with RegionsOverlap plus height checks.
' Candidates go into separate start and end collections that are only merged into the result after
' the scan, tagged with side 2 for the start and side 1 for the end.
Option Explicit On
Imports SCLib4.SCLib4
Imports GarroLor.Tool
Imports GarroLor.CoordTool
Imports System.Math

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' The result is indexed from 1; slot 0 of the returned array is an unused placeholder, so
    ''' callers should read from 1 to UBound. It is read-only over Poly3D.AllData and returns only
    ''' the placeholder when nothing matches.
    ''' </summary>
    Friend Shared Function BuildConnections(polygonIndex As Integer, polygon As FileFormat.Polygon3DArrayxStructure) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()
        Dim connects(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect, colEx, colEy, colSx, colSy, colX(0, 0) As Double, colY(0, 0) As Double, colZ(0, 0) As Double
        Dim startFaceX(0) As Double, startFaceY(0) As Double, endFaceX(0) As Double, endFaceY(0) As Double
        colSx = polygon.SinSx
        colSy = polygon.SinSy
        colEx = polygon.SinEx
        colEy = polygon.SinEy
        ' SetPolygonPoint fills colX/colY/colZ with the polygon's outline; row 1 is the one used
        ' here, and column 0 holds either a point count or the round-section marker -1.
        SetDataClass.SetPolygonPoint(polygon, colX, colY, colZ)
        ' Start and end footprints are 1-based with four corners each; element 0 stays unused.
        ReDim startFaceX(4), startFaceY(4), endFaceX(4), endFaceY(4)
        ' A -1 in colX(1,0) marks a round section: colY(1,0) is the radius and columns 1 and 2
        ' hold the start and end centres. Each centre is boxed by a square of half-side radius;
        ' for example a centre at (10, 20) with radius 0.15 gives corners (9.85, 19.85), (10.15,
        ' 19.85), (10.15, 20.15) and (9.85, 20.15).
        If colX(1, 0) = -1 Then
            Dim radius As Double
            radius = colY(1, 0)
            startFaceX(1) = colX(1, 1) - radius : startFaceY(1) = colY(1, 1) - radius : endFaceX(1) = colX(1, 2) - radius : endFaceY(1) = colY(1, 2) - radius
            startFaceX(2) = colX(1, 1) + radius : startFaceY(2) = colY(1, 1) - radius : endFaceX(2) = colX(1, 2) + radius : endFaceY(2) = colY(1, 2) - radius
            startFaceX(3) = colX(1, 1) + radius : startFaceY(3) = colY(1, 1) + radius : endFaceX(3) = colX(1, 2) + radius : endFaceY(3) = colY(1, 2) + radius
            startFaceX(4) = colX(1, 1) - radius : startFaceY(4) = colY(1, 1) + radius : endFaceX(4) = colX(1, 2) - radius : endFaceY(4) = colY(1, 2) + radius
        Else
            ' Otherwise points 1 to 4 of the outline form the start face and points 5 to 8 form
            ' the end face, corner for corner.
            startFaceX(1) = colX(1, 1) : startFaceY(1) = colY(1, 1) : endFaceX(1) = colX(1, 5) : endFaceY(1) = colY(1, 5)
            startFaceX(2) = colX(1, 2) : startFaceY(2) = colY(1, 2) : endFaceX(2) = colX(1, 6) : endFaceY(2) = colY(1, 6)
            startFaceX(3) = colX(1, 3) : startFaceY(3) = colY(1, 3) : endFaceX(3) = colX(1, 7) : endFaceY(3) = colY(1, 7)
            startFaceX(4) = colX(1, 4) : startFaceY(4) = colY(1, 4) : endFaceX(4) = colX(1, 8) : endFaceY(4) = colY(1, 8)
        End If

        ' The A and B pairs keep the lowest end height among overlapping FhasID and KisoID
        ' polygons. startIndex and endIndex keep the last matching RhasID polygon on each side.
        Dim nearestIndexA As Integer = 0, nearestZA As Double = Double.MaxValue, nearestIndexB As Integer = 0, nearestZB As Double = Double.MaxValue, startList() As Integer, endList() As Integer, startIndex As Integer = 0, endIndex As Integer = 0
        ' Both lists start with only slot 0, so UBound greater than zero means at least one RharID
        ' index was added.
        ReDim startList(0), endList(0)

        ' Skipping polygonIndex keeps the polygon from linking to itself; GoTo NextPolygon jumps
        ' straight to the next candidate when floors don't match.
        For idx As Integer = 1 To Poly3D.PolygonCount
            If idx <> polygonIndex Then
                Select Case Poly3D.AllData.PolygonArray(idx).LineID
                    Case CadLineID.KisoID
                        ' KisoID and FhasID candidates must start on the same floor as this
                        ' polygon.
                        If polygon.FloorFrom <> Poly3D.AllData.PolygonArray(idx).FloorFrom Then GoTo NextPolygon

                        Dim endX As Double = 0, endY As Double = 0, endZ As Double = 0, ptX(0, 0) As Double, ptY(0, 0) As Double, ptZ(0, 0) As Double, edgeX(0) As Double, edgeY(0) As Double
                        endX = Poly3D.AllData.PolygonArray(idx).SinEx
                        endY = Poly3D.AllData.PolygonArray(idx).SinEy
                        endZ = Poly3D.AllData.PolygonArray(idx).SinEz
                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), ptX, ptY, ptZ)
                        Dim count As Integer
                        ' Column 0 holds the outline's point count and the second half is its end
                        ' face. With count 8, for example, edgeX/edgeY take points 5 to 8.
                        count = CInt(ptX(1, 0))
                        ReDim edgeX(count \ 2), edgeY(count \ 2)
                        For pt As Integer = 1 To count \ 2
                            edgeX(pt) = ptX(1, count \ 2 + pt)
                            edgeY(pt) = ptY(1, count \ 2 + pt)
                        Next
                        ' The candidate's end point and end face are tested against this polygon's
                        ' start point and start face. Among overlaps the smallest SinEz wins; with
                        ' end heights 3.0 and 2.5 the second is kept.
                        If RegionsOverlap(colSx, colSy, startFaceX, startFaceY, endX, endY, edgeX, edgeY) = True Then
                            If nearestZB > endZ Then
                                nearestZB = endZ
                                nearestIndexB = idx
                            End If
                        End If
                    ' Same test as the KisoID branch, but the result goes to the A pair, which
                    ' takes priority when the connections are written.
                    Case CadLineID.FhasID

                        If polygon.FloorFrom <> Poly3D.AllData.PolygonArray(idx).FloorFrom Then GoTo NextPolygon

                        Dim endX As Double = 0, endY As Double = 0, endZ As Double = 0, ptX(0, 0) As Double, ptY(0, 0) As Double, ptZ(0, 0) As Double, edgeX(0) As Double, edgeY(0) As Double
                        endX = Poly3D.AllData.PolygonArray(idx).SinEx
                        endY = Poly3D.AllData.PolygonArray(idx).SinEy
                        endZ = Poly3D.AllData.PolygonArray(idx).SinEz
                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), ptX, ptY, ptZ)
                        Dim count As Integer
                        count = CInt(ptX(1, 0))
                        ReDim edgeX(count \ 2), edgeY(count \ 2)
                        For pt As Integer = 1 To count \ 2
                            edgeX(pt) = ptX(1, count \ 2 + pt)
                            edgeY(pt) = ptY(1, count \ 2 + pt)
                        Next
                        If RegionsOverlap(colSx, colSy, startFaceX, startFaceY, endX, endY, edgeX, edgeY) = True Then
                            If nearestZA > endZ Then
                                nearestZA = endZ
                                nearestIndexA = idx
                            End If
                        End If
                    Case CadLineID.RharID

                        ' Because the four tests are joined with And, the RharID candidate is
                        ' skipped only when none of the floor pairings match.
                        If polygon.FloorFrom <> Poly3D.AllData.PolygonArray(idx).FloorFrom And polygon.FloorFrom <> Poly3D.AllData.PolygonArray(idx).FloorTo And polygon.FloorTo <> Poly3D.AllData.PolygonArray(idx).FloorFrom And polygon.FloorTo <> Poly3D.AllData.PolygonArray(idx).FloorTo Then GoTo NextPolygon

                        Dim startX As Double = 0, startY As Double = 0, startZ As Double = 0, endX As Double = 0, endY As Double = 0, endZ As Double = 0, ptX(0, 0) As Double, ptY(0, 0) As Double, ptZ(0, 0) As Double, edgeX(0) As Double, edgeY(0) As Double
                        Dim startHit As Boolean = False, endHit As Boolean = False

                        Dim startOffset As Double = 0, endOffset As Double = 0
                        ' The offsets come from the GGhai group whose GroupId equals the
                        ' candidate's HaiRec. They widen the height tolerance below, and if no
                        ' group matches both stay 0.
                        For gIdx As Integer = 1 To UBound(Poly3D.AllData.GGhai)
                            If Poly3D.AllData.GGhai(gIdx).GroupId = Poly3D.AllData.PolygonArray(idx).HaiRec Then
                                startOffset = Poly3D.AllData.GGhai(gIdx).OffsetRC.SZ
                                endOffset = Poly3D.AllData.GGhai(gIdx).OffsetRC.EZ
                                Exit For
                            End If
                        Next

                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), ptX, ptY, ptZ)
                        ReDim edgeX(4), edgeY(4)
                        ' The candidate has no outline check here; a band is built from its centre
                        ' line instead, with half its Buzai1 plus Tolerance on each side.
                        Dim halfWidth As Double = Poly3D.AllData.PolygonArray(idx).Buzai1 / 2 + Tolerance
                        startX = Poly3D.AllData.PolygonArray(idx).SinSx : startY = Poly3D.AllData.PolygonArray(idx).SinSy : startZ = Poly3D.AllData.PolygonArray(idx).SinSz
                        endX = Poly3D.AllData.PolygonArray(idx).SinEx : endY = Poly3D.AllData.PolygonArray(idx).SinEy : endZ = Poly3D.AllData.PolygonArray(idx).SinEz
                        ' dirX/dirY start as the end point and are used as the reference point in
                        ' the CalcMove calls. The start is moved by -Tolerance and the end by
                        ' +Tolerance, and the end call uses the already moved start.
                        Dim dirX As Double = endX, dirY As Double = endY
                        CalcMove(startX, startY, startX, startY, dirX, dirY, -Tolerance, startX, startY) : CalcMove(endX, endY, startX, startY, dirX, dirY, Tolerance, endX, endY)
                        ' Rotating the reference point 90 degrees about the start lets the next
                        ' four CalcMove calls offset sideways. edgeX/edgeY(1..4) become the band's
                        ' corners at -halfWidth and +halfWidth around the moved start and end.
                        Call CoordTool.Rotate(startX, startY, 90#, dirX, dirY)
                        CalcMove(startX, startY, startX, startY, dirX, dirY, -halfWidth, edgeX(1), edgeY(1)) : CalcMove(endX, endY, startX, startY, dirX, dirY, -halfWidth, edgeX(2), edgeY(2))
                        CalcMove(endX, endY, startX, startY, dirX, dirY, halfWidth, edgeX(3), edgeY(3)) : CalcMove(startX, startY, startX, startY, dirX, dirY, halfWidth, edgeX(4), edgeY(4))

                        ' Start side, first pass: the candidate's moved start point is compared
                        ' with this polygon's start face when both start on the same floor.
                        If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorFrom Then

                            If RegionsOverlap(colSx, colSy, startFaceX, startFaceY, startX, startY, edgeX, edgeY) = True Then
                                ' A hit needs the heights within Tolerance plus the group's start
                                ' offset. For example, with an offset of 0.2, a height gap of 0.15
                                ' always passes.
                                If Abs(startZ - polygon.SinSz) <= Tolerance + Abs(startOffset) Then
                                    Call AddUnique(idx, startList)
                                    startHit = True
                                ElseIf startIndex = 0 Then
                                    If polygon.SinSz - 0.00001 <= startZ And startZ <= polygon.SinEz + 0.00001 Then
                                        Call AddUnique(idx, startList)
                                        startHit = True
                                    End If
                                End If
                            End If
                        End If
                        ' Second pass for the start side: if the candidate's start didn't match,
                        ' its moved end is tried against this polygon's start on the FloorTo
                        ' pairing, using the end offset.
                        If startHit = False Then
                            If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorTo Then
                                If RegionsOverlap(colSx, colSy, startFaceX, startFaceY, endX, endY, edgeX, edgeY) = True Then
                                    If Abs(endZ - polygon.SinSz) <= Tolerance + Abs(endOffset) Then
                                        Call AddUnique(idx, startList)
                                        startHit = True
                                    ElseIf startIndex = 0 Then
                                        If polygon.SinSz - 0.00001 <= endZ And endZ <= polygon.SinEz + 0.00001 Then
                                            Call AddUnique(idx, startList)
                                            startHit = True
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' End side: only an exact height match within Tolerance plus offset counts
                        ' here; there is no in-range fallback as on the start side.
                        If polygon.FloorTo = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                            If RegionsOverlap(colEx, colEy, endFaceX, endFaceY, startX, startY, edgeX, edgeY) = True Then
                                If Abs(startZ - polygon.SinEz) <= Tolerance + Abs(startOffset) Then
                                    Call AddUnique(idx, endList)
                                    endHit = True
                                End If
                            End If
                        End If
                        ' As on the start side, the candidate's end is tried only when its start
                        ' gave no end hit.
                        If endHit = False Then
                            If polygon.FloorTo = Poly3D.AllData.PolygonArray(idx).FloorTo Then
                                If RegionsOverlap(colEx, colEy, endFaceX, endFaceY, endX, endY, edgeX, edgeY) = True Then
                                    If Abs(endZ - polygon.SinEz) <= Tolerance + Abs(endOffset) Then
                                        Call AddUnique(idx, endList)
                                        endHit = True
                                    End If
                                End If
                            End If
                        End If

                    Case CadLineID.RhasID
                        ' A RhasID is considered only when it ends on this polygon's start floor
                        ' or starts on its end floor.
                        If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorTo Or polygon.FloorTo = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                            Dim startX As Double = 0, startY As Double = 0, startZ As Double = 0, endX As Double = 0, endY As Double = 0, endZ As Double = 0, ptX(0, 0) As Double, ptY(0, 0) As Double, ptZ(0, 0) As Double, edgeX(0) As Double, edgeY(0) As Double

                            startX = Poly3D.AllData.PolygonArray(idx).SinSx
                            startY = Poly3D.AllData.PolygonArray(idx).SinSy
                            startZ = Poly3D.AllData.PolygonArray(idx).SinSz
                            endX = Poly3D.AllData.PolygonArray(idx).SinEx
                            endY = Poly3D.AllData.PolygonArray(idx).SinEy
                            endZ = Poly3D.AllData.PolygonArray(idx).SinEz
                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(idx), ptX, ptY, ptZ)
                            Dim count As Integer
                            count = CInt(ptX(1, 0))
                            ReDim edgeX(count \ 2), edgeY(count \ 2)
                            ' The end face (second half) is used for the first pairing and the
                            ' start face (first half) for the second. When both pairings hold,
                            ' only the end face is loaded and both tests below use it.
                            If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorTo Then
                                For pt As Integer = 1 To count \ 2
                                    edgeX(pt) = ptX(1, count \ 2 + pt)
                                    edgeY(pt) = ptY(1, count \ 2 + pt)
                                Next
                            ElseIf polygon.FloorTo = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                                For pt As Integer = 1 To count \ 2
                                    edgeX(pt) = ptX(1, pt)
                                    edgeY(pt) = ptY(1, pt)
                                Next
                            End If
                            If polygon.FloorFrom = Poly3D.AllData.PolygonArray(idx).FloorTo Then
                                If RegionsOverlap(colSx, colSy, startFaceX, startFaceY, endX, endY, edgeX, edgeY) = True Then
                                    ' And binds tighter than Or, so this reads: within Tolerance
                                    ' of SinSz, or inside [SinSz, SinEz) and nearer SinSz. For
                                    ' example, with SinSz 0, SinEz 3 and endZ 1 it passes; with
                                    ' endZ 2 it fails unless within Tolerance.
                                    If Abs(endZ - polygon.SinSz) <= Tolerance Or endZ >= polygon.SinSz And endZ < polygon.SinEz And Abs(endZ - polygon.SinSz) < Abs(endZ - polygon.SinEz) Then
                                        ' A later matching RhasID overwrites an earlier one, so
                                        ' only one start link of this kind survives.
                                        startIndex = idx
                                    End If
                                End If
                            End If
                            If polygon.FloorTo = Poly3D.AllData.PolygonArray(idx).FloorFrom Then
                                If RegionsOverlap(colEx, colEy, endFaceX, endFaceY, startX, startY, edgeX, edgeY) = True Then
                                    ' The end side needs the candidate's start within Tolerance of
                                    ' SinEz, and the last such match is kept.
                                    If Abs(startZ - polygon.SinEz) <= Tolerance Then
                                        endIndex = idx
                                    End If
                                End If
                            End If

                        End If
                    Case Else
                End Select
            End If
NextPolygon:
        Next
        ' Side 2 tags every start-side link. Only one of the FhasID or KisoID nearest hits is
        ' written, and FhasID wins when both exist.
        If nearestIndexB > 0 Or nearestIndexA > 0 Or UBound(startList) > 0 Or startIndex > 0 Then
            Dim startSide As Integer = 2
            If nearestIndexA > 0 Then
                ReDim Preserve connects(UBound(connects) + 1)
                connects(UBound(connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(startSide, nearestIndexA)
            ElseIf nearestIndexB > 0 Then
                ReDim Preserve connects(UBound(connects) + 1)
                connects(UBound(connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(startSide, nearestIndexB)
            End If

            ' RharID start hits follow in scan order and are then followed by the RhasID start
            ' link, if any.
            For listIdx As Integer = 1 To UBound(startList)
                ReDim Preserve connects(UBound(connects) + 1)
                connects(UBound(connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(startSide, startList(listIdx))
            Next
            If startIndex > 0 Then
                ReDim Preserve connects(UBound(connects) + 1)
                connects(UBound(connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(startSide, startIndex)
            End If
        End If
        ' End-side links use side 1 and are appended after all start-side links, with RharID
        ' entries first and then the RhasID link.
        If UBound(endList) > 0 Or endIndex > 0 Then
            Dim endSide As Integer = 1
            For listIdx As Integer = 1 To UBound(endList)
                ReDim Preserve connects(UBound(connects) + 1)
                connects(UBound(connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(endSide, endList(listIdx))
            Next
            If endIndex > 0 Then
                ReDim Preserve connects(UBound(connects) + 1)
                connects(UBound(connects)) = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(endSide, endIndex)
            End If
        End If
        ' Each ReDim Preserve grows the array by one, so its length is one more than the number of
        ' links found.
        BuildConnections = connects
    End Function

End Class
End Namespace
