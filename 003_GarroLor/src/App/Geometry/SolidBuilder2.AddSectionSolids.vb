' Turns one member segment, given by its two end points, into 3D geometry appended to polygon
' arrays. AddSectionSolids picks plate sizes from the section record by SHAPE. It builds four
' rectangular plates (bottom, top, left and right) as eight-corner prisms running from LPoint to
' RPoint, optionally flattens either end onto a plane of constant x or y, and hands each prism to
' CalcSub.AppendSolid. AddSectionPlanePolygons grows its ByRef array by two four-point records.
' These carry the end points, the values left by CoordTool.KeiVec and a height in PointFlag.
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat

Namespace App.Geometry
    Friend Partial Class SolidBuilder2

        ''' <summary>
        ''' Builds the section in a local frame around each end point. The first offset runs across
        ''' the width from -W1 to W2 and the second up the height from -H2 to H1. The four plates
        ''' form a closed rectangular ring in cross-section: flanges of thickness TF span the full
        ''' width at bottom and top, and webs of thickness TW sit against the left and right edges
        ''' between them, so no plate overlaps another. PlaneSide is a bit mask: 1 trims the LPoint
        ''' end, 2 the RPoint end, 3 both.
        ''' </summary>
        Private Shared Sub AddSectionSolids(ByVal member As GGGHAIxStructure, ByVal section As GGGSTAxStructure, ByVal LPoint As Point3D, ByVal RPoint As Point3D, ByVal Vector As Vector3D, ByVal Normal As Vector3D, ByVal VERTICAL As Vector3D, ByVal axisIndex As Integer, ByVal SHAPE As Integer, ByVal PlaneSide As Integer, ByRef Polygons As Polygon3DArrayxStructure.Polygon3DSolid(), ByVal GUISection As Integer)
            ' H1 is the extent above the end point and H2 the extent below; they differ only in
            ' SHAPE 4 and 5, when the end shape's height differs from the centre shape's.
            Dim H1, H2 As Double
            ' W1 is the extent to the left and W2 to the right; SHAPE 4 and 5 shift the section
            ' sideways by a SUIHEIS value while keeping W1 + W2 equal to the full width BB.
            Dim W1, W2 As Double
            Dim TW, TF As Double

            ' InsertPolygon is passed unchanged to every AppendSolid call; SHAPE 1 to 3 give 2,
            ' and SHAPE 4 and 5 choose 1 or 3 from GUISection and the end-shape test.
            Dim InsertPolygon As Integer

            ' A SHAPE outside 1 to 5 matches no case, so every size and InsertPolygon stay 0 and
            ' the four prisms appended below have no extent.
            Select Case SHAPE
                Case 1, 2, 3
                    H1 = section.CShape.HH / 2
                    H2 = H1
                    W1 = section.CShape.BB / 2
                    W2 = W1
                    TW = section.CShape.TW
                    TF = section.CShape.TF

                    InsertPolygon = 2
                Case 4
                    H1 = section.CShape.HH / 2
                    ' With CShape.HH = 400 and LShape.HH = 500, H1 = 200 and H2 = 300: the top
                    ' stays at the centre shape's +200 while the bottom drops to -300, giving the
                    ' end shape's full 500.
                    H2 = H1 + (section.LShape.HH - section.CShape.HH)
                    ' With LShape.BB = 200 and SUIHEIS.S = 20, W1 = 80 and W2 = 120: still 200
                    ' wide, but centred 20 to the right of the end point.
                    W1 = section.LShape.BB / 2 - member.SUIHEIS.S
                    W2 = section.LShape.BB / 2 + member.SUIHEIS.S
                    TW = section.LShape.TW
                    TF = section.LShape.TF

                    ' InsertPolygon is 3 for GUISection 1 or 2 and 1 for any other value, unless
                    ' the end-shape test below forces 3.
                    InsertPolygon = 1
                    If GUISection = 1 Then InsertPolygon = 3
                    If GUISection = 2 Then InsertPolygon = 3

                    ' bResult selects the RShape and SUIHEIS.E sizes: for TypeS "O" whenever
                    ' DeLengS is non-zero, and for "L" or "D" only when DeLengS is negative. And
                    ' evaluates both operands, so each line checks DeLengS and TypeS every time.
                    Dim bResult As Boolean = False
                    If member.DeLengS <> 0 And section.TypeS = "O" Then bResult = True
                    If member.DeLengS < 0 And section.TypeS = "L" Then bResult = True
                    If member.DeLengS < 0 And section.TypeS = "D" Then bResult = True

                    ' When set, every size from the LShape branch is replaced; the sizes then
                    ' equal the SHAPE 5 case, but InsertPolygon is 3 whatever GUISection holds.
                    If bResult = True Then
                        H1 = section.CShape.HH / 2
                        H2 = H1 + (section.RShape.HH - section.CShape.HH)
                        W1 = section.RShape.BB / 2 - member.SUIHEIS.E
                        W2 = section.RShape.BB / 2 + member.SUIHEIS.E
                        TW = section.RShape.TW
                        TF = section.RShape.TF

                        InsertPolygon = 3
                    End If
                Case 5
                    H1 = section.CShape.HH / 2
                    H2 = H1 + (section.RShape.HH - section.CShape.HH)
                    W1 = section.RShape.BB / 2 - member.SUIHEIS.E
                    W2 = section.RShape.BB / 2 + member.SUIHEIS.E
                    TW = section.RShape.TW
                    TF = section.RShape.TF

                    ' SHAPE 5 uses 1 for GUISection 1 or 3 and keeps 3 for any other value.
                    InsertPolygon = 3
                    If GUISection = 1 Then InsertPolygon = 1
                    If GUISection = 3 Then InsertPolygon = 1
            End Select

            ' P holds one prism: indices 1 to 4 are the corners at LPoint and 5 to 8 the matching
            ' corners at RPoint, so corners k and k + 4 lie on the same edge along the member.
            ' Index 0 is created but not written by the transform calls. The same array is
            ' refilled for each of the four plates.
            Dim P(0 To 8) As Point3D
            Dim endIndex As Integer
            Dim i As Integer
            Dim PX, PY, PZ As Double

            For i = 0 To 8
                P(i) = New Point3D()
            Next i

            ' Each pass writes the four corners for one end starting at 1 + endIndex * 4: endIndex
            ' 0 fills 1 to 4 from LPoint and endIndex 1 fills 5 to 8 from RPoint. Corners go in
            ' the order (-W1, bottom), (W2, bottom), (W2, top), (-W1, top), the same at both ends.
            For endIndex = 0 To 1
                Select Case endIndex
                    Case 0
                        PX = LPoint.x
                        PY = LPoint.y
                        PZ = LPoint.z
                    Case 1
                        PX = RPoint.x
                        PY = RPoint.y
                        PZ = RPoint.z
                End Select
                ' axisIndex 0 builds the face frame from Normal through TransformPointOffset. Every
                ' other value uses Vector through TransformPointReversed.
                If axisIndex = 0 Then
                    ' First plate, the bottom flange: the full width from -W1 to W2, and from -H2
                    ' up to -H2 + TF.
                    CalcSub.TransformPointOffset(PX, PY, PZ, -W1, -H2, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(1 + endIndex * 4).x, P(1 + endIndex * 4).y, P(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, W2, -H2, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(2 + endIndex * 4).x, P(2 + endIndex * 4).y, P(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, W2, -H2 + TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(3 + endIndex * 4).x, P(3 + endIndex * 4).y, P(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -W1, -H2 + TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(4 + endIndex * 4).x, P(4 + endIndex * 4).y, P(4 + endIndex * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -W1, -H2, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(1 + endIndex * 4).x, P(1 + endIndex * 4).y, P(1 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, W2, -H2, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(2 + endIndex * 4).x, P(2 + endIndex * 4).y, P(2 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, W2, -H2 + TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(3 + endIndex * 4).x, P(3 + endIndex * 4).y, P(3 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -W1, -H2 + TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(4 + endIndex * 4).x, P(4 + endIndex * 4).y, P(4 + endIndex * 4).z)
                End If
            Next endIndex
            ' Plane3D(1, 0, 0, -LPoint.x) describes x - LPoint.x = 0, the plane x = LPoint.x; with
            ' LPoint.x = 2500 that is x = 2500. Bit 1 of PlaneSide projects onto that plane, and
            ' bit 2 onto x = RPoint.x. The last argument is 0 for the LPoint plane and 1 for the
            ' RPoint plane, matching endIndex above. For example, PlaneSide 2 trims only the
            ' RPoint end.
            If axisIndex = 0 Then
                If (PlaneSide And 1) = 1 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(1.0, 0.0, 0.0, -LPoint.x), 0)
                End If
                If (PlaneSide And 2) = 2 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(1.0, 0.0, 0.0, -RPoint.x), 1)
                End If
            End If
            ' axisIndex 1 cuts the ends on planes of constant y instead. Any axisIndex other than 0 or 1
            ' adds no projection.
            If axisIndex = 1 Then
                If (PlaneSide And 1) = 1 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(0.0, 1.0, 0.0, -LPoint.y), 0)
                End If
                If (PlaneSide And 2) = 2 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(0.0, 1.0, 0.0, -RPoint.y), 1)
                End If
            End If
            ' Projection has to run before AppendSolid, and each plate repeats the whole fill,
            ' project, append sequence because the next plate overwrites P.
            CalcSub.AppendSolid(P, Polygons, InsertPolygon)

            For endIndex = 0 To 1
                Select Case endIndex
                    Case 0
                        PX = LPoint.x
                        PY = LPoint.y
                        PZ = LPoint.z
                    Case 1
                        PX = RPoint.x
                        PY = RPoint.y
                        PZ = RPoint.z
                End Select
                If axisIndex = 0 Then
                    ' Second plate, the top flange: full width, from H1 - TF up to H1.
                    CalcSub.TransformPointOffset(PX, PY, PZ, -W1, H1 - TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(1 + endIndex * 4).x, P(1 + endIndex * 4).y, P(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, W2, H1 - TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(2 + endIndex * 4).x, P(2 + endIndex * 4).y, P(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, W2, H1, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(3 + endIndex * 4).x, P(3 + endIndex * 4).y, P(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -W1, H1, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(4 + endIndex * 4).x, P(4 + endIndex * 4).y, P(4 + endIndex * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -W1, H1 - TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(1 + endIndex * 4).x, P(1 + endIndex * 4).y, P(1 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, W2, H1 - TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(2 + endIndex * 4).x, P(2 + endIndex * 4).y, P(2 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, W2, H1, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(3 + endIndex * 4).x, P(3 + endIndex * 4).y, P(3 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -W1, H1, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(4 + endIndex * 4).x, P(4 + endIndex * 4).y, P(4 + endIndex * 4).z)
                End If
            Next endIndex
            If axisIndex = 0 Then
                If (PlaneSide And 1) = 1 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(1.0, 0.0, 0.0, -LPoint.x), 0)
                End If
                If (PlaneSide And 2) = 2 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(1.0, 0.0, 0.0, -RPoint.x), 1)
                End If
            End If
            If axisIndex = 1 Then
                If (PlaneSide And 1) = 1 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(0.0, 1.0, 0.0, -LPoint.y), 0)
                End If
                If (PlaneSide And 2) = 2 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(0.0, 1.0, 0.0, -RPoint.y), 1)
                End If
            End If
            CalcSub.AppendSolid(P, Polygons, InsertPolygon)

            For endIndex = 0 To 1
                Select Case endIndex
                    Case 0
                        PX = LPoint.x
                        PY = LPoint.y
                        PZ = LPoint.z
                    Case 1
                        PX = RPoint.x
                        PY = RPoint.y
                        PZ = RPoint.z
                End Select
                If axisIndex = 0 Then
                    ' Third plate, the left web: from -W1 to -W1 + TW across, and between the
                    ' inner faces of the flanges, so it overlaps neither. With H1 = 200, H2 = 300
                    ' and TF = 16 it runs from -284 to 184.
                    CalcSub.TransformPointOffset(PX, PY, PZ, -W1, -H2 + TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(1 + endIndex * 4).x, P(1 + endIndex * 4).y, P(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -W1 + TW, -H2 + TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(2 + endIndex * 4).x, P(2 + endIndex * 4).y, P(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -W1 + TW, H1 - TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(3 + endIndex * 4).x, P(3 + endIndex * 4).y, P(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -W1, H1 - TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(4 + endIndex * 4).x, P(4 + endIndex * 4).y, P(4 + endIndex * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -W1, -H2 + TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(1 + endIndex * 4).x, P(1 + endIndex * 4).y, P(1 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -W1 + TW, -H2 + TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(2 + endIndex * 4).x, P(2 + endIndex * 4).y, P(2 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -W1 + TW, H1 - TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(3 + endIndex * 4).x, P(3 + endIndex * 4).y, P(3 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -W1, H1 - TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(4 + endIndex * 4).x, P(4 + endIndex * 4).y, P(4 + endIndex * 4).z)
                End If
            Next endIndex
            If axisIndex = 0 Then
                If (PlaneSide And 1) = 1 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(1.0, 0.0, 0.0, -LPoint.x), 0)
                End If
                If (PlaneSide And 2) = 2 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(1.0, 0.0, 0.0, -RPoint.x), 1)
                End If
            End If
            If axisIndex = 1 Then
                If (PlaneSide And 1) = 1 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(0.0, 1.0, 0.0, -LPoint.y), 0)
                End If
                If (PlaneSide And 2) = 2 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(0.0, 1.0, 0.0, -RPoint.y), 1)
                End If
            End If
            CalcSub.AppendSolid(P, Polygons, InsertPolygon)

            For endIndex = 0 To 1
                Select Case endIndex
                    Case 0
                        PX = LPoint.x
                        PY = LPoint.y
                        PZ = LPoint.z
                    Case 1
                        PX = RPoint.x
                        PY = RPoint.y
                        PZ = RPoint.z
                End Select
                If axisIndex = 0 Then
                    ' Fourth plate, the right web: the mirror of the left one, from W2 - TW to W2
                    ' across and the same height.
                    CalcSub.TransformPointOffset(PX, PY, PZ, W2 - TW, -H2 + TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(1 + endIndex * 4).x, P(1 + endIndex * 4).y, P(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, W2, -H2 + TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(2 + endIndex * 4).x, P(2 + endIndex * 4).y, P(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, W2, H1 - TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(3 + endIndex * 4).x, P(3 + endIndex * 4).y, P(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, W2 - TW, H1 - TF, Normal.x, Normal.y, Normal.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(4 + endIndex * 4).x, P(4 + endIndex * 4).y, P(4 + endIndex * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, W2 - TW, -H2 + TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(1 + endIndex * 4).x, P(1 + endIndex * 4).y, P(1 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, W2, -H2 + TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(2 + endIndex * 4).x, P(2 + endIndex * 4).y, P(2 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, W2, H1 - TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(3 + endIndex * 4).x, P(3 + endIndex * 4).y, P(3 + endIndex * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, W2 - TW, H1 - TF, Vector.x, Vector.y, Vector.z, _
                       VERTICAL.x, VERTICAL.y, VERTICAL.z, P(4 + endIndex * 4).x, P(4 + endIndex * 4).y, P(4 + endIndex * 4).z)
                End If
            Next endIndex
            If axisIndex = 0 Then
                If (PlaneSide And 1) = 1 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(1.0, 0.0, 0.0, -LPoint.x), 0)
                End If
                If (PlaneSide And 2) = 2 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(1.0, 0.0, 0.0, -RPoint.x), 1)
                End If
            End If
            If axisIndex = 1 Then
                If (PlaneSide And 1) = 1 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(0.0, 1.0, 0.0, -LPoint.y), 0)
                End If
                If (PlaneSide And 2) = 2 Then
                    CalcSub.ProjectPointsToPlane(P, New Plane3D(0.0, 1.0, 0.0, -RPoint.y), 1)
                End If
            End If
            ' AppendSolid is called four times in all, in the order bottom flange, top flange,
            ' left web, right web, each with the same InsertPolygon.
            CalcSub.AppendSolid(P, Polygons, InsertPolygon)
        End Sub

        ''' <summary>
        ''' Appends two records to Polygon that both hold LPoint, RPoint and the same three-value
        ''' set in Points(3) and Points(4). They differ only in PointFlag: H1 for the first and H1 -
        ''' TW for the second.
        ''' </summary>
        Private Shared Sub AddSectionPlanePolygons(ByVal member As GGGHAIxStructure, ByVal section As GGGSTAxStructure, ByVal LPoint As Point3D, ByVal RPoint As Point3D, ByVal axisIndex As Integer, ByVal SHAPE As Integer, ByRef Polygon As Polygon3DArrayxStructure.Polygon3DSolid())
            Dim U1, U2, V1, V2 As Double
            Dim W1, W2 As Double

            ' These starting values depend on axisIndex and are passed to KeiVec along with the two end
            ' points.
            If axisIndex = 0 Then
                U1 = 1.0
                U2 = 0.0
                V1 = 0.0
                W1 = 1.0
                W2 = 0.0
                V2 = 0.0
            Else
                ' For any axisIndex other than 0, the 1 moves from the first to the second
                ' component of both starting sets.
                U1 = 0.0
                U2 = 1.0
                V1 = 0.0
                W1 = 0.0
                W2 = 1.0
                V2 = 0.0
            End If

            CoordTool.KeiVec(LPoint.x, LPoint.y, LPoint.z, RPoint.x, RPoint.y, RPoint.z, U1, U2, V1)
            ' W1, W2 and V2 take whatever U1, U2 and V1 hold after KeiVec, so the starting W
            ' values are replaced, and Points(3) and Points(4) always carry the same values.
            W1 = U1
            W2 = U2
            V2 = V1

            Dim H1 As Double
            Dim TW As Double

            ' Sizes follow the same SHAPE and end-shape rules as AddSectionSolids, except that
            ' SHAPE 4 takes H1 from half the LShape height rather than the centre shape's; only H1
            ' and TW are needed. A SHAPE outside 1 to 5 leaves both at 0, so both PointFlag values
            ' are 0.
            Select Case SHAPE
                Case 1, 2, 3
                    H1 = section.CShape.HH / 2
                    TW = section.CShape.TW
                Case 4
                    H1 = section.LShape.HH / 2
                    TW = section.LShape.TW

                    Dim bResult As Boolean = False
                    If member.DeLengS <> 0 And section.TypeS = "O" Then bResult = True
                    If member.DeLengS < 0 And section.TypeS = "L" Then bResult = True
                    If member.DeLengS < 0 And section.TypeS = "D" Then bResult = True

                    ' With RShape.HH = 600 and RShape.TW = 12, H1 = 300 and the two records below
                    ' get PointFlag 300 and 288.
                    If bResult = True Then
                        H1 = section.RShape.HH / 2
                        TW = section.RShape.TW
                    End If
                Case 5
                    H1 = section.RShape.HH / 2
                    TW = section.RShape.TW
            End Select

            ' UBound on a Nothing array throws, so Polygon must already be allocated. A
            ' zero-length array has UBound -1, and this ReDim then gives it one slot at index 0.
            ' Preserve keeps every earlier entry.
            ReDim Preserve Polygon(UBound(Polygon) + 1)
            ' Both records set PointNum to -1 and put a height in PointFlag. Points(1) to
            ' Points(4) are written next, which needs the Points array built from the argument 4
            ' to reach index 4.
            Polygon(UBound(Polygon)) = New Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = H1}
            With Polygon(UBound(Polygon))
                .Points(1).x = LPoint.x
                .Points(1).y = LPoint.y
                .Points(1).z = LPoint.z
                .Points(2).x = RPoint.x
                .Points(2).y = RPoint.y
                .Points(2).z = RPoint.z
                ' Points(3) and Points(4) hold the values set by axisIndex and KeiVec, not a
                ' position taken from the end points.
                .Points(3).x = U1
                .Points(3).y = U2
                .Points(3).z = V1
                .Points(4).x = W1
                .Points(4).y = W2
                .Points(4).z = V2
            End With
            ' The second record repeats the first with PointFlag lowered by TW; for example, H1 =
            ' 200 and TW = 9 give 191.
            ReDim Preserve Polygon(UBound(Polygon) + 1)
            Polygon(UBound(Polygon)) = New Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = H1 - TW}
            With Polygon(UBound(Polygon))
                .Points(1).x = LPoint.x
                .Points(1).y = LPoint.y
                .Points(1).z = LPoint.z
                .Points(2).x = RPoint.x
                .Points(2).y = RPoint.y
                .Points(2).z = RPoint.z
                .Points(3).x = U1
                .Points(3).y = U2
                .Points(3).z = V1
                .Points(4).x = W1
                .Points(4).y = W2
                .Points(4).z = V2
            End With
        End Sub

    End Class
End Namespace
