' Computes plan positions for the anchors of a base plate and then builds each anchor's nodes at a
' given height. The corner arrays (plateX/plateY, row 1) and the flange corner arrays
' (flangeX/flangeY) must already be filled by the caller. The pattern code and, for some patterns,
' the Type value in GarroLor.FileFormat.BasePlateSettings choose how positions are derived from
' those corners. Each case writes 1-based entries into local anchorX/anchorY arrays through
' CoordTool helpers. A final loop then passes every index, 1 to pointCount, to ComputeAnchorRow,
' which fills the caller's node arrays.
Imports SCLib4

Namespace App.Geometry
Partial Friend Class PolygonBuilder2
    ''' <summary>
    ''' Places anchors 1 to pointCount for the pattern in BasePlateSettings.Pat, then builds each
    ''' anchor's nodes at baseZ. pointCount must cover every anchor the pattern writes, or the
    ''' anchor arrays are indexed past their end. Any index the pattern does not reach stays at (0,
    ''' 0), as does every anchor for an unmatched pattern.
    ''' </summary>
    Private Shared Sub BuildPoints(ByVal pointCount As Integer, ByRef nodeX(,) As Double, ByRef nodeY(,) As Double, ByRef nodeZ(,) As Double, ByVal plateX(,) As Double, ByVal plateY(,) As Double, ByVal plateZ(,) As Double, ByVal baseZ As Double, ByVal flangeX(,) As Double, ByVal flangeY(,) As Double)
        Dim p1X, p1Y, p2X, p2Y, p3X, p3Y, p4X, p4Y As Double
        Dim startX, startY, endX, endY As Double
        Dim q1X, q1Y, q2X, q2Y, q3X, q3Y, q4X, q4Y As Double
        Dim r1X, r1Y, r2X, r2Y As Double
        ' All settings are read once on entry. anchorLength starts from ANKLL, but the LX and LY
        ' cases replace it with a length measured between plate corners.
        Dim anchorDiameter As Double = GarroLor.FileFormat.BasePlateSettings.ANKDD
        Dim anchorCount1, anchorCount2 As Integer
        Dim anchorLength As Double = GarroLor.FileFormat.BasePlateSettings.ANKLL
        Dim edge1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE1
        Dim edge2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE2
        anchorCount1 = GarroLor.FileFormat.BasePlateSettings.ANKN1
        anchorCount2 = GarroLor.FileFormat.BasePlateSettings.ANKN2
        Dim pitch1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKL1
        Dim pitch2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKL2
        ' ReDim without Preserve replaces the caller's arrays (they are ByRef) with zero-filled
        ' ones bounded 0..pointCount by 0..4, so any earlier node data is dropped before
        ' ComputeAnchorRow writes into them.
        ReDim nodeX(pointCount, 4)
        ReDim nodeY(pointCount, 4)
        ReDim nodeZ(pointCount, 4)
        ' Sized pointCount + 1 so anchors can be addressed 1..pointCount, leaving index 0 unused;
        ' entries no case writes stay at 0.0.
        Dim anchorX As Double() = New Double(pointCount) {}
        Dim anchorY As Double() = New Double(pointCount) {}
        Dim midX1, midY1, midX2, midY2, midX3, midY3, midX4, midY4 As Double
        Dim idx, row, cornerIndex As Integer
        Dim spacing, extraLength As Double
        Dim midX(), midY() As Double
        Dim sideX(,), sideY(,) As Double
        Dim centerX, centerY As Double
        ' The result of RemoveSpaces on the pattern code is compared exactly, so an unlisted code
        ' skips every case and all anchors remain (0, 0).
        Select Case RemoveSpaces(GarroLor.FileFormat.BasePlateSettings.Pat)
            Case "H"
                ' Val reads the leading number of Type, so "3" gives 3.0 and non-numeric text
                ' gives 0. For Type 3 the p points are skipped because that branch works from q
                ' points instead.
                If Val(GarroLor.FileFormat.BasePlateSettings.Type) <> 3.0 Then
                    midX1 = (plateX(1, 1) + plateX(1, 2)) / 2.0
                    midY1 = (plateY(1, 1) + plateY(1, 2)) / 2.0
                    midX2 = (plateX(1, 4) + plateX(1, 3)) / 2.0
                    midY2 = (plateY(1, 4) + plateY(1, 3)) / 2.0
                    ' p1 and p3 are both moved by pitch1 from the midpoint of corners 1–2, with
                    ' the two corner pairs given in opposite order; p2 and p4 do the same from the
                    ' midpoint of corners 4–3.
                    GarroLor.CoordTool.CalcMove(midX1, midY1, plateX(1, 2), plateY(1, 2), plateX(1, 1), plateY(1, 1), pitch1, p1X, p1Y)
                    GarroLor.CoordTool.CalcMove(midX2, midY2, plateX(1, 3), plateY(1, 3), plateX(1, 4), plateY(1, 4), pitch1, p2X, p2Y)
                    GarroLor.CoordTool.CalcMove(midX1, midY1, plateX(1, 1), plateY(1, 1), plateX(1, 2), plateY(1, 2), pitch1, p3X, p3Y)
                    GarroLor.CoordTool.CalcMove(midX2, midY2, plateX(1, 4), plateY(1, 4), plateX(1, 3), plateY(1, 3), pitch1, p4X, p4Y)
                End If
                ' Only 1, 2 and 3 are handled, so any other Type leaves every H anchor at (0, 0)
                ' even though p1..p4 were computed above.
                Select Case Val(GarroLor.FileFormat.BasePlateSettings.Type)
                    Case 1.0
                        ' Reusing midX1..midY2 for the midpoints of edges 1–4 and 2–3 is only
                        ' harmless because p1..p4 have already been derived from the earlier
                        ' midpoints; moving these lines above the CalcMove calls would change
                        ' p1..p4.
                        midX1 = (plateX(1, 1) + plateX(1, 4)) / 2.0
                        midY1 = (plateY(1, 1) + plateY(1, 4)) / 2.0
                        midX2 = (plateX(1, 2) + plateX(1, 3)) / 2.0
                        midY2 = (plateY(1, 2) + plateY(1, 3)) / 2.0
                        ' Anchors 1 and 2 come from CalcCross, which is given the p1–p2 pair and
                        ' the p3–p4 pair, each with the same two edge midpoints.
                        GarroLor.CoordTool.CalcCross(p1X, p1Y, p2X, p2Y, midX1, midY1, midX2, midY2, anchorX(1), anchorY(1))
                        GarroLor.CoordTool.CalcCross(p3X, p3Y, p4X, p4Y, midX1, midY1, midX2, midY2, anchorX(2), anchorY(2))
                    Case 2.0
                        ' idx numbers the anchors one after another across both rows, so the first
                        ' row takes 1..n and the second takes n+1..2n.
                        idx = 0
                        ' Both ends of the row are pulled in by edge1 + pitch2, one moving toward
                        ' p2 and one toward p1, so the holes are spread only over the shortened
                        ' span.
                        GarroLor.CoordTool.CalcMove(p1X, p1Y, p1X, p1Y, p2X, p2Y, edge1 + pitch2, startX, startY)
                        GarroLor.CoordTool.CalcMove(p2X, p2Y, p2X, p2Y, p1X, p1Y, edge1 + pitch2, endX, endY)
                        ' A single anchor is placed at half the span: length / (1 + 1). For
                        ' example, a span of 300 puts it 150 from the start.
                        If anchorCount1 = 1 Then
                            spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount1 + 1)
                            idx += 1
                            GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing, anchorX(idx), anchorY(idx))
                        Else
                            ' With n anchors the gaps are length / (n − 1), and the offsets run 0,
                            ' spacing, ..., length. For example, span 300 with n = 4 gives spacing
                            ' 100 and holes at 0, 100, 200 and 300, both ends included.
                            spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount1 - 1)
                            ' With a count of 0 the divisor above is −1, but this loop runs zero
                            ' times, so the row adds no anchors and idx does not advance.
                            For hole As Integer = 1 To anchorCount1
                                idx += 1
                                GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing * (hole - 1), anchorX(idx), anchorY(idx))
                            Next
                        End If
                        ' The second row repeats the first along p3→p4 with the same count,
                        ' continuing idx from where the first row stopped.
                        GarroLor.CoordTool.CalcMove(p3X, p3Y, p3X, p3Y, p4X, p4Y, edge1 + pitch2, startX, startY)
                        GarroLor.CoordTool.CalcMove(p4X, p4Y, p4X, p4Y, p3X, p3Y, edge1 + pitch2, endX, endY)
                        If anchorCount1 = 1 Then
                            spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount1 + 1)
                            idx += 1
                            GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing, anchorX(idx), anchorY(idx))
                        Else
                            spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount1 - 1)
                            For hole As Integer = 1 To anchorCount1
                                idx += 1
                                GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing * (hole - 1), anchorX(idx), anchorY(idx))
                            Next
                        End If
                    Case 3.0
                        idx = 0
                        ' For Type 3, q1 and q3 sit edge2 inward from corners 1 and 4 along edge
                        ' 1–4, and q2 and q4 sit edge2 inward from corners 2 and 3 along edge 2–3.
                        ' The rows then run q1→q2 and q3→q4.
                        GarroLor.CoordTool.CalcMove(plateX(1, 1), plateY(1, 1), plateX(1, 1), plateY(1, 1), plateX(1, 4), plateY(1, 4), edge2, q1X, q1Y)
                        GarroLor.CoordTool.CalcMove(plateX(1, 2), plateY(1, 2), plateX(1, 2), plateY(1, 2), plateX(1, 3), plateY(1, 3), edge2, q2X, q2Y)
                        GarroLor.CoordTool.CalcMove(plateX(1, 4), plateY(1, 4), plateX(1, 4), plateY(1, 4), plateX(1, 1), plateY(1, 1), edge2, q3X, q3Y)
                        GarroLor.CoordTool.CalcMove(plateX(1, 3), plateY(1, 3), plateX(1, 3), plateY(1, 3), plateX(1, 2), plateY(1, 2), edge2, q4X, q4Y)
                        ' These rows use anchorCount2 rather than anchorCount1, so pointCount must
                        ' be at least twice that count, with a count of 1 still placing one anchor
                        ' per row.
                        GarroLor.CoordTool.CalcMove(q1X, q1Y, q1X, q1Y, q2X, q2Y, edge1 + pitch2, startX, startY)
                        GarroLor.CoordTool.CalcMove(q2X, q2Y, q2X, q2Y, q1X, q1Y, edge1 + pitch2, endX, endY)
                        If anchorCount2 = 1 Then
                            spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount2 + 1)
                            idx += 1
                            GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing, anchorX(idx), anchorY(idx))
                        Else
                            spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount2 - 1)
                            For hole As Integer = 1 To anchorCount2
                                idx += 1
                                GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing * (hole - 1), anchorX(idx), anchorY(idx))
                            Next
                        End If
                        GarroLor.CoordTool.CalcMove(q3X, q3Y, q3X, q3Y, q4X, q4Y, edge1 + pitch2, startX, startY)
                        GarroLor.CoordTool.CalcMove(q4X, q4Y, q4X, q4Y, q3X, q3Y, edge1 + pitch2, endX, endY)
                        If anchorCount2 = 1 Then
                            spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount2 + 1)
                            idx += 1
                            GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing, anchorX(idx), anchorY(idx))
                        Else
                            spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount2 - 1)
                            For hole As Integer = 1 To anchorCount2
                                idx += 1
                                GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing * (hole - 1), anchorX(idx), anchorY(idx))
                            Next
                        End If
                End Select
            Case "B"
                ' With Type 1 the B pattern places exactly four anchors. Each anchor is edge2 in
                ' from the midpoint of one plate edge, moving toward the midpoint of the opposite
                ' edge.
                If Val(GarroLor.FileFormat.BasePlateSettings.Type) = 1.0 Then
                    midX1 = (plateX(1, 1) + plateX(1, 2)) / 2.0
                    midY1 = (plateY(1, 1) + plateY(1, 2)) / 2.0
                    midX2 = (plateX(1, 3) + plateX(1, 4)) / 2.0
                    midY2 = (plateY(1, 3) + plateY(1, 4)) / 2.0
                    midX3 = (plateX(1, 4) + plateX(1, 1)) / 2.0
                    midY3 = (plateY(1, 4) + plateY(1, 1)) / 2.0
                    midX4 = (plateX(1, 2) + plateX(1, 3)) / 2.0
                    midY4 = (plateY(1, 2) + plateY(1, 3)) / 2.0
                    ' Anchors 1 and 2 pair edges 1–2 and 3–4, and anchors 3 and 4 pair edges 4–1
                    ' and 2–3, each moved toward its partner.
                    GarroLor.CoordTool.CalcMove(midX1, midY1, midX1, midY1, midX2, midY2, edge2, anchorX(1), anchorY(1))
                    GarroLor.CoordTool.CalcMove(midX2, midY2, midX2, midY2, midX1, midY1, edge2, anchorX(2), anchorY(2))
                    GarroLor.CoordTool.CalcMove(midX3, midY3, midX3, midY3, midX4, midY4, edge2, anchorX(3), anchorY(3))
                    GarroLor.CoordTool.CalcMove(midX4, midY4, midX4, midY4, midX3, midY3, edge2, anchorX(4), anchorY(4))
                Else
                    ' For any other Type, four rows are laid out. The first two run between points
                    ' edge2 in from the corners along edges 1–2 and 4–3 and use anchorCount1. The
                    ' last two use points along edges 1–4 and 2–3 and use anchorCount2. Together
                    ' they need 2·anchorCount1 + 2·anchorCount2 slots.
                    idx = 0
                    GarroLor.CoordTool.CalcMove(plateX(1, 1), plateY(1, 1), plateX(1, 1), plateY(1, 1), plateX(1, 2), plateY(1, 2), edge2, p1X, p1Y)
                    GarroLor.CoordTool.CalcMove(plateX(1, 4), plateY(1, 4), plateX(1, 4), plateY(1, 4), plateX(1, 3), plateY(1, 3), edge2, p2X, p2Y)
                    GarroLor.CoordTool.CalcMove(plateX(1, 2), plateY(1, 2), plateX(1, 2), plateY(1, 2), plateX(1, 1), plateY(1, 1), edge2, p3X, p3Y)
                    GarroLor.CoordTool.CalcMove(plateX(1, 3), plateY(1, 3), plateX(1, 3), plateY(1, 3), plateX(1, 4), plateY(1, 4), edge2, p4X, p4Y)
                    ' Each row end is trimmed by edge2 + edge2 + pitch2. With edge2 = 40 and
                    ' pitch2 = 100, each end loses 180, so a 900 span between p1 and p2 leaves 540
                    ' for the holes.
                    GarroLor.CoordTool.CalcMove(p1X, p1Y, p1X, p1Y, p2X, p2Y, edge2 + edge2 + pitch2, startX, startY)
                    GarroLor.CoordTool.CalcMove(p2X, p2Y, p2X, p2Y, p1X, p1Y, edge2 + edge2 + pitch2, endX, endY)
                    If anchorCount1 = 1 Then
                        spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount1 + 1)
                        idx += 1
                        GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing, anchorX(idx), anchorY(idx))
                    Else
                        spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount1 - 1)
                        ' Counting hole from 0 and multiplying by spacing gives the same offsets
                        ' as the H loops, which count from 1 and use hole − 1.
                        For hole As Integer = 0 To anchorCount1 - 1
                            idx += 1
                            GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing * hole, anchorX(idx), anchorY(idx))
                        Next
                    End If
                    GarroLor.CoordTool.CalcMove(p3X, p3Y, p3X, p3Y, p4X, p4Y, edge2 + edge2 + pitch2, startX, startY)
                    GarroLor.CoordTool.CalcMove(p4X, p4Y, p4X, p4Y, p3X, p3Y, edge2 + edge2 + pitch2, endX, endY)
                    If anchorCount1 = 1 Then
                        spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount1 + 1)
                        idx += 1
                        GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing, anchorX(idx), anchorY(idx))
                    Else
                        spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount1 - 1)
                        For hole As Integer = 0 To anchorCount1 - 1
                            idx += 1
                            GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing * hole, anchorX(idx), anchorY(idx))
                        Next
                    End If
                    ' The q points are recomputed from the plate corners here, independent of the
                    ' p rows above, and idx continues numbering after the anchorCount1 rows.
                    GarroLor.CoordTool.CalcMove(plateX(1, 1), plateY(1, 1), plateX(1, 1), plateY(1, 1), plateX(1, 4), plateY(1, 4), edge2, q1X, q1Y)
                    GarroLor.CoordTool.CalcMove(plateX(1, 2), plateY(1, 2), plateX(1, 2), plateY(1, 2), plateX(1, 3), plateY(1, 3), edge2, q2X, q2Y)
                    GarroLor.CoordTool.CalcMove(plateX(1, 4), plateY(1, 4), plateX(1, 4), plateY(1, 4), plateX(1, 1), plateY(1, 1), edge2, q3X, q3Y)
                    GarroLor.CoordTool.CalcMove(plateX(1, 3), plateY(1, 3), plateX(1, 3), plateY(1, 3), plateX(1, 2), plateY(1, 2), edge2, q4X, q4Y)
                    GarroLor.CoordTool.CalcMove(q1X, q1Y, q1X, q1Y, q2X, q2Y, edge2 + edge2 + pitch2, startX, startY)
                    GarroLor.CoordTool.CalcMove(q2X, q2Y, q2X, q2Y, q1X, q1Y, edge2 + edge2 + pitch2, endX, endY)
                    If anchorCount2 = 1 Then
                        spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount2 + 1)
                        idx += 1
                        GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing, anchorX(idx), anchorY(idx))
                    Else
                        spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount2 - 1)
                        For hole As Integer = 0 To anchorCount2 - 1
                            idx += 1
                            GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing * hole, anchorX(idx), anchorY(idx))
                        Next
                    End If
                    GarroLor.CoordTool.CalcMove(q3X, q3Y, q3X, q3Y, q4X, q4Y, edge2 + edge2 + pitch2, startX, startY)
                    GarroLor.CoordTool.CalcMove(q4X, q4Y, q4X, q4Y, q3X, q3Y, edge2 + edge2 + pitch2, endX, endY)
                    If anchorCount2 = 1 Then
                        spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount2 + 1)
                        idx += 1
                        GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing, anchorX(idx), anchorY(idx))
                    Else
                        spacing = Math.Sqrt((endX - startX) ^ 2.0 + (endY - startY) ^ 2.0) / (anchorCount2 - 1)
                        For hole As Integer = 0 To anchorCount2 - 1
                            idx += 1
                            GarroLor.CoordTool.CalcMove(startX, startY, startX, startY, endX, endY, spacing * hole, anchorX(idx), anchorY(idx))
                        Next
                    End If
                End If
            Case "P"
                ' midX/midY are sized by pointCount but only indices 1..4 are used, so pointCount
                ' must be at least 4 for the P case.
                midX = New Double(pointCount) {}
                midY = New Double(pointCount) {}
                idx = 0
                Dim prevCorner As Integer
                ' corner takes 1, 3, 5, 7 and pairs each with the corner before it; corner 1 wraps
                ' to 8. This gives the midpoints of edges 8–1, 2–3, 4–5 and 6–7 of an eight-corner
                ' outline.
                For corner As Integer = 1 To 8 Step 2
                    prevCorner = corner - 1
                    If prevCorner < 1 Then
                        prevCorner = 8
                    End If
                    idx += 1
                    midX(idx) = (plateX(1, corner) + plateX(1, prevCorner)) / 2.0
                    midY(idx) = (plateY(1, corner) + plateY(1, prevCorner)) / 2.0
                Next
                ' Each anchor is moved edge2 from its midpoint toward the midpoint two positions
                ' on, so midpoints 1 and 3 and midpoints 2 and 4 are paired in both directions.
                GarroLor.CoordTool.CalcMove(midX(1), midY(1), midX(1), midY(1), midX(3), midY(3), edge2, anchorX(1), anchorY(1))
                GarroLor.CoordTool.CalcMove(midX(2), midY(2), midX(2), midY(2), midX(4), midY(4), edge2, anchorX(2), anchorY(2))
                GarroLor.CoordTool.CalcMove(midX(3), midY(3), midX(3), midY(3), midX(1), midY(1), edge2, anchorX(3), anchorY(3))
                GarroLor.CoordTool.CalcMove(midX(4), midY(4), midX(4), midY(4), midX(2), midY(2), edge2, anchorX(4), anchorY(4))
                midX = Nothing
                midY = Nothing
            Case "T"
                ' Three plate edges are used: 1–2, 3–4 and 5–6. On each, two points are moved
                ' pitch1 from the edge midpoint toward its two corners.
                centerX = (plateX(1, 1) + plateX(1, 2)) / 2.0
                centerY = (plateY(1, 1) + plateY(1, 2)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, plateX(1, 1), plateY(1, 1), pitch1, r1X, r1Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, plateX(1, 2), plateY(1, 2), pitch1, r2X, r2Y)
                ' Anchors 1 and 2 start from r1 and r2 but take their direction from flange row 4,
                ' corner 4 to corner 1, moved by edge1 + pitch2.
                GarroLor.CoordTool.CalcMove(r1X, r1Y, flangeX(4, 4), flangeY(4, 4), flangeX(4, 1), flangeY(4, 1), edge1 + pitch2, anchorX(1), anchorY(1))
                GarroLor.CoordTool.CalcMove(r2X, r2Y, flangeX(4, 4), flangeY(4, 4), flangeX(4, 1), flangeY(4, 1), edge1 + pitch2, anchorX(2), anchorY(2))
                centerX = (plateX(1, 3) + plateX(1, 4)) / 2.0
                centerY = (plateY(1, 3) + plateY(1, 4)) / 2.0
                ' p1 and p3 come from edge 3–4 and p2 and p4 from edge 5–6, paired so that p1 goes
                ' with p2 and p3 with p4.
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, plateX(1, 3), plateY(1, 3), pitch1, p1X, p1Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, plateX(1, 4), plateY(1, 4), pitch1, p3X, p3Y)
                centerX = (plateX(1, 5) + plateX(1, 6)) / 2.0
                centerY = (plateY(1, 5) + plateY(1, 6)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, plateX(1, 6), plateY(1, 6), pitch1, p2X, p2Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, plateX(1, 5), plateY(1, 5), pitch1, p4X, p4Y)
                ' Anchors 3..6 are each moved edge1 + pitch2 toward the partner point, so anchors
                ' 3 and 5 mirror each other, as do anchors 4 and 6.
                GarroLor.CoordTool.CalcMove(p1X, p1Y, p1X, p1Y, p2X, p2Y, edge1 + pitch2, anchorX(3), anchorY(3))
                GarroLor.CoordTool.CalcMove(p3X, p3Y, p3X, p3Y, p4X, p4Y, edge1 + pitch2, anchorX(4), anchorY(4))
                GarroLor.CoordTool.CalcMove(p2X, p2Y, p2X, p2Y, p1X, p1Y, edge1 + pitch2, anchorX(5), anchorY(5))
                GarroLor.CoordTool.CalcMove(p4X, p4Y, p4X, p4Y, p3X, p3Y, edge1 + pitch2, anchorX(6), anchorY(6))
            Case "L"
                ' L follows the same six-anchor layout as T but takes every edge from the flange
                ' arrays (rows 4, 1 and 2) instead of the plate.
                centerX = (flangeX(4, 3) + flangeX(4, 4)) / 2.0
                centerY = (flangeY(4, 3) + flangeY(4, 4)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(4, 3), flangeY(4, 3), pitch1, r1X, r1Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(4, 4), flangeY(4, 4), pitch1, r2X, r2Y)
                ' Unlike T, the L offsets use pitch2 alone, with no edge1 added.
                GarroLor.CoordTool.CalcMove(r1X, r1Y, flangeX(4, 4), flangeY(4, 4), flangeX(4, 1), flangeY(4, 1), pitch2, anchorX(1), anchorY(1))
                GarroLor.CoordTool.CalcMove(r2X, r2Y, flangeX(4, 4), flangeY(4, 4), flangeX(4, 1), flangeY(4, 1), pitch2, anchorX(2), anchorY(2))
                centerX = (flangeX(1, 1) + flangeX(1, 2)) / 2.0
                centerY = (flangeY(1, 1) + flangeY(1, 2)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(1, 1), flangeY(1, 1), pitch1, p1X, p1Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(1, 2), flangeY(1, 2), pitch1, p3X, p3Y)
                centerX = (flangeX(2, 4) + flangeX(2, 3)) / 2.0
                centerY = (flangeY(2, 4) + flangeY(2, 3)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(2, 4), flangeY(2, 4), pitch1, p2X, p2Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(2, 3), flangeY(2, 3), pitch1, p4X, p4Y)
                GarroLor.CoordTool.CalcMove(p1X, p1Y, p1X, p1Y, p2X, p2Y, pitch2, anchorX(3), anchorY(3))
                GarroLor.CoordTool.CalcMove(p3X, p3Y, p3X, p3Y, p4X, p4Y, pitch2, anchorX(4), anchorY(4))
                GarroLor.CoordTool.CalcMove(p2X, p2Y, p2X, p2Y, p1X, p1Y, pitch2, anchorX(5), anchorY(5))
                GarroLor.CoordTool.CalcMove(p4X, p4Y, p4X, p4Y, p3X, p3Y, pitch2, anchorX(6), anchorY(6))
            Case "LX"
                ' The sign of BKbr.FX chooses which plate edge length is measured: corners 2–3
                ' when negative, otherwise corners 1–5.
                If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FX < 0.0 Then
                    anchorLength = Math.Sqrt((plateX(1, 3) - plateX(1, 2)) ^ 2.0 + (plateY(1, 3) - plateY(1, 2)) ^ 2.0)
                Else
                    anchorLength = Math.Sqrt((plateX(1, 5) - plateX(1, 1)) ^ 2.0 + (plateY(1, 5) - plateY(1, 1)) ^ 2.0)
                End If
                ' extraLength is whatever the measured length leaves after two edge1 margins and
                ' two pitch2 gaps. For example, 600 − (50 + 100 + 100 + 50) = 300. It becomes
                ' negative when the length is shorter than that sum.
                extraLength = anchorLength - (edge1 + pitch2 + pitch2 + edge1)
                ' Anchors 1 and 2 come from flange row 1. Each is moved pitch2 from a point offset
                ' pitch1 about the row's edge 3–4 midpoint, in the direction from flange corner 4
                ' to corner 1.
                row = 1
                centerX = (flangeX(row, 3) + flangeX(row, 4)) / 2.0
                centerY = (flangeY(row, 3) + flangeY(row, 4)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(row, 4), flangeY(row, 4), pitch1, r1X, r1Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(row, 3), flangeY(row, 3), pitch1, r2X, r2Y)
                GarroLor.CoordTool.CalcMove(r1X, r1Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2, anchorX(1), anchorY(1))
                GarroLor.CoordTool.CalcMove(r2X, r2Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2, anchorX(2), anchorY(2))
                ' Row 3 supplies anchors 3..6. r1 and r2 are overwritten here, so anchors 1 and 2
                ' must be placed before this point.
                row = 3
                centerX = (flangeX(row, 3) + flangeX(row, 4)) / 2.0
                centerY = (flangeY(row, 3) + flangeY(row, 4)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(row, 4), flangeY(row, 4), pitch1, r1X, r1Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(row, 3), flangeY(row, 3), pitch1, r2X, r2Y)
                GarroLor.CoordTool.CalcMove(r1X, r1Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2, anchorX(3), anchorY(3))
                GarroLor.CoordTool.CalcMove(r2X, r2Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2, anchorX(4), anchorY(4))
                ' Anchors 5 and 6 reuse the row 3 start points but go pitch2 + extraLength along
                ' the same direction. With the numbers above that is 100 + 300 = 400.
                GarroLor.CoordTool.CalcMove(r1X, r1Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2 + extraLength, anchorX(5), anchorY(5))
                GarroLor.CoordTool.CalcMove(r2X, r2Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2 + extraLength, anchorX(6), anchorY(6))
            Case "LY"
                ' When BKbr.FY is negative, the length runs from corner 4 to corner 3 or 5, chosen
                ' by the sign of BKbr.FX. Otherwise it is the length of edge 1–2.
                If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FY < 0.0 Then
                    If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FX < 0.0 Then
                        cornerIndex = 3
                    Else
                        cornerIndex = 5
                    End If
                    anchorLength = Math.Sqrt((plateX(1, 4) - plateX(1, cornerIndex)) ^ 2.0 + (plateY(1, 4) - plateY(1, cornerIndex)) ^ 2.0)
                Else
                    anchorLength = Math.Sqrt((plateX(1, 2) - plateX(1, 1)) ^ 2.0 + (plateY(1, 2) - plateY(1, 1)) ^ 2.0)
                End If
                extraLength = anchorLength - (edge1 + pitch2 + pitch2 + edge1)
                ' LY mirrors LX with the flange rows swapped: row 3 gives anchors 1 and 2, and row
                ' 1 gives anchors 3..6, including the two moved by pitch2 + extraLength.
                row = 3
                centerX = (flangeX(row, 3) + flangeX(row, 4)) / 2.0
                centerY = (flangeY(row, 3) + flangeY(row, 4)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(row, 4), flangeY(row, 4), pitch1, r1X, r1Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(row, 3), flangeY(row, 3), pitch1, r2X, r2Y)
                GarroLor.CoordTool.CalcMove(r1X, r1Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2, anchorX(1), anchorY(1))
                GarroLor.CoordTool.CalcMove(r2X, r2Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2, anchorX(2), anchorY(2))
                row = 1
                centerX = (flangeX(row, 3) + flangeX(row, 4)) / 2.0
                centerY = (flangeY(row, 3) + flangeY(row, 4)) / 2.0
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(row, 4), flangeY(row, 4), pitch1, r1X, r1Y)
                GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, flangeX(row, 3), flangeY(row, 3), pitch1, r2X, r2Y)
                GarroLor.CoordTool.CalcMove(r1X, r1Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2, anchorX(3), anchorY(3))
                GarroLor.CoordTool.CalcMove(r2X, r2Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2, anchorX(4), anchorY(4))
                GarroLor.CoordTool.CalcMove(r1X, r1Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2 + extraLength, anchorX(5), anchorY(5))
                GarroLor.CoordTool.CalcMove(r2X, r2Y, flangeX(row, 4), flangeY(row, 4), flangeX(row, 1), flangeY(row, 1), pitch2 + extraLength, anchorX(6), anchorY(6))
            Case "C"
                ' sideX/sideY hold two points for each of four plate edges, addressed (edge, end).
                ' Only rows 1..4 are used, so pointCount must be at least 4, and 8 for the anchors
                ' written below.
                sideX = New Double(pointCount, 2) {}
                sideY = New Double(pointCount, 2) {}
                idx = 0
                Dim nextCorner As Integer
                ' corner takes 1, 3, 5, 7 and pairs each with the next corner, covering edges 1–2,
                ' 3–4, 5–6 and 7–8. Each edge's two points sit pitch1 either side of its midpoint.
                For corner As Integer = 1 To 7 Step 2
                    nextCorner = corner + 1
                    idx += 1
                    centerX = (plateX(1, corner) + plateX(1, nextCorner)) / 2.0
                    centerY = (plateY(1, corner) + plateY(1, nextCorner)) / 2.0
                    GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, plateX(1, corner), plateY(1, corner), pitch1, sideX(idx, 1), sideY(idx, 1))
                    GarroLor.CoordTool.CalcMove(centerX, centerY, centerX, centerY, plateX(1, nextCorner), plateY(1, nextCorner), pitch1, sideX(idx, 2), sideY(idx, 2))
                Next
                ' Swapping the ends of edges 3 and 4 means end 1 of edge 1 is later paired with
                ' what was end 2 of edge 3, and likewise for edges 2 and 4. Removing the swap
                ' would cross the pairings.
                GarroLor.CoordTool.SwapValue(sideX(3, 1), sideX(3, 2))
                GarroLor.CoordTool.SwapValue(sideY(3, 1), sideY(3, 2))
                GarroLor.CoordTool.SwapValue(sideX(4, 1), sideX(4, 2))
                GarroLor.CoordTool.SwapValue(sideY(4, 1), sideY(4, 2))
                idx = 0
                ' offset pairs edge 1 with 3 and edge 2 with 4 (+2), and edges 3 and 4 back with 1
                ' and 2 (−2), so every edge has a partner and side + offset stays within 1..4.
                For side As Integer = 1 To 4
                    Dim offset As Integer
                    If side < 3 Then
                        offset = 2
                    Else
                        offset = -2
                    End If
                    For endIndex As Integer = 1 To 2
                        idx += 1
                        ' Anchors are numbered edge by edge, two per edge, giving eight anchors.
                        ' Each is moved edge1 + pitch2 from its point toward the matching end on
                        ' the partner edge.
                        GarroLor.CoordTool.CalcMove(sideX(side, endIndex), sideY(side, endIndex), sideX(side, endIndex), sideY(side, endIndex), sideX(side + offset, endIndex), sideY(side + offset, endIndex), edge1 + pitch2, anchorX(idx), anchorY(idx))
                    Next
                Next
                sideX = Nothing
                sideY = Nothing
        End Select
        ' Every index up to pointCount is passed on, including any the pattern did not write,
        ' which arrive as (0, 0). All use the same baseZ.
        For pointIndex As Integer = 1 To pointCount
            ComputeAnchorRow(anchorX(pointIndex), anchorY(pointIndex), baseZ, pointIndex, nodeX, nodeY, nodeZ)
        Next
        anchorX = Nothing
        anchorY = Nothing
    End Sub

End Class
End Namespace
