' Builds a beam segment between startPt and endPt as ten eight-corner solids and appends them to
' solids. Each solid is one rectangle of the cross-section, placed at both endpoints. Together the
' ten rectangles form two mirrored channels whose webs meet at horizontal offset 0. Each side has
' a bottom flange, a top flange, a web and two lips. Dimensions come from the
' FileFormat.GirderGroupSettings entry that shapeType selects. Each solid's corners are placed by
' TransformPointOffset or TransformPointReversed, optionally flattened at either end by
' ProjectPointsToPlane, then passed to AppendSolid, and one nine-slot point array is reused, so
' every block must fill slots 1 to 8 before its AppendSolid call.
Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.CoordTool

Namespace App.Geometry
Partial Friend Class SectionSolidBuilder

    ''' <summary>
    ''' Appends ten solids in a fixed order: left bottom flange, left top flange, left web, left
    ''' bottom lip, left top lip, then the same five on the right. Offsets are (u, v) pairs measured
    ''' from the axis points. u runs along vecAlongX when direction is 0 and along vecAlongY
    ''' otherwise, and v runs along vecUp. Bit 1 of cutFlags acts on the start face and bit 2 on the
    ''' end face, but only when direction is exactly 0 or 1.
    ''' </summary>
    Private Shared Sub BuildSectionSolids4(startPt As Point3D, endPt As Point3D, vecAlongY As Vector3D, vecAlongX As Vector3D, vecUp As Vector3D, direction As Integer, shapeType As Integer, cutFlags As Integer, ByRef solids As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        '
        'フェース生成
        '
        Dim HT As Double, HB As Double, TW As Double
        ' As the offsets below use them, HT is the reach from the axis up to the top face and HB
        ' the reach down to the bottom face. BB and BB2 are the left and right flange widths, TF1
        ' the u thickness of webs and lips, TF2 the v thickness of flanges, and TW the v reach of
        ' each lip from the outer flange face.
        Dim BB As Double, BB2 As Double, TF1 As Double, TF2 As Double
        Dim Material As Integer, pt3D As Point3D()

        ' Any shapeType other than 1, 2 or 3 leaves every dimension and Material at 0, so all ten
        ' solids collapse onto the two axis points and are still appended.
        Select Case shapeType
            ' Case 1 centres the section on the axis: with CShape.HH = 200, HT = HB = 100, so the
            ' section spans v from -100 to 100.
            Case 1
                HT = FileFormat.GirderGroupSettings.CShape.HH / 2#
                HB = HT
                BB = FileFormat.GirderGroupSettings.CShape.BB
                BB2 = BB
                TW = FileFormat.GirderGroupSettings.CShape.TW
                TF1 = FileFormat.GirderGroupSettings.CShape.TF
                TF2 = FileFormat.GirderGroupSettings.CShape.TF
                Material = 2
            ' HT still comes from CShape, so the top face lines up with a case 1 section and the
            ' extra depth goes below the axis. For example, CShape.HH = 200 and LShape.HH = 300
            ' give HT = 100 and HB = 100 + 100 = 200, a total depth of 300 that matches LShape.HH.
            Case 2
                HT = FileFormat.GirderGroupSettings.CShape.HH / 2#
                HB = HT + (FileFormat.GirderGroupSettings.LShape.HH - FileFormat.GirderGroupSettings.CShape.HH)
                BB = FileFormat.GirderGroupSettings.LShape.BB
                BB2 = FileFormat.GirderGroupSettings.LShape.BB
                TW = FileFormat.GirderGroupSettings.LShape.TW
                TF1 = FileFormat.GirderGroupSettings.LShape.TF
                TF2 = FileFormat.GirderGroupSettings.LShape.TF
                Material = 1
            ' Same layout as case 2 but reading RShape, so a deeper RShape also extends only
            ' downward; its solids carry Material 3.
            Case 3
                HT = FileFormat.GirderGroupSettings.CShape.HH / 2#
                HB = HT + (FileFormat.GirderGroupSettings.RShape.HH - FileFormat.GirderGroupSettings.CShape.HH)
                BB = FileFormat.GirderGroupSettings.RShape.BB
                BB2 = FileFormat.GirderGroupSettings.RShape.BB
                TW = FileFormat.GirderGroupSettings.RShape.TW
                TF1 = FileFormat.GirderGroupSettings.RShape.TF
                TF2 = FileFormat.GirderGroupSettings.RShape.TF
                Material = 3
        End Select
        ' Slots 1 to 4 hold the start face and slots 5 to 8 the end face, addressed as k + i * 4.
        ' Slot 0 exists because of the zero-based bound of 8 but is never written. All nine
        ' elements are created here, before any block writes into their fields.
        pt3D = New Point3D(8) {}
        For i As Integer = 0 To 8
            pt3D(i) = New Point3D
        Next

        ' i = 0 places the start face from startPt and i = 1 the end face from endPt, so both
        ' faces have the identical section before any cut is applied.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            ' Copies one endpoint into x, y, z so the four transform calls can share one argument
            ' list for both faces.
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            ' Direction 0 measures u along vecAlongX through TransformPointOffset. Any other value
            ' takes the else branch with vecAlongY and TransformPointReversed, so whichever axis
            ' vector the branch does not name is ignored.
            If direction = 0 Then
                ' Corners are listed as (-BB, -HB), (0, -HB), (0, -HB + TF2), (-BB, -HB + TF2).
                ' They start at the low-u, low-v corner and turn counterclockwise in (u, v),
                ' forming the left bottom flange of thickness TF2. Later blocks keep the same
                ' starting corner and turn.
                CalcSub.TransformPointOffset(x, y, z, -BB, -HB, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0, -HB, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -BB, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                ' Same four (u, v) pairs as the direction 0 branch, so the section shape does not
                ' depend on direction; only the frame used to place it changes.
                CalcSub.TransformPointReversed(x, y, z, -BB, -HB, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, -HB, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -BB, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        ' With direction 0, bit 1 hands the start face a plane with coefficients (1, 0, 0,
        ' -startPt.x), which vanish at x = startPt.x. Bit 2 does the same for the end face at x =
        ' endPt.x. The final 0 or 1 matches the i that built that face, cutFlags = 3 touches both
        ' ends, and 0 touches neither.
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        ' Direction 1 uses planes of constant y through startPt.y and endPt.y instead. Any other
        ' direction skips this step, even though its points came from the reversed branch.
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        ' Passes the eight corners just built with the Material set by shapeType; the next block
        ' overwrites the same slots for the following solid.
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' Second solid, the left top flange: u from -BB to 0 and v from HT - TF2 to HT. Its top
        ' face stays at HT even when HB is larger than HT.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                ' With HT = 100 and TF2 = 10, the first two corners sit at v = 90 and the last two
                ' at v = 100.
                CalcSub.TransformPointOffset(x, y, z, -BB, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0, HT, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -BB, HT, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, -BB, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, HT, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -BB, HT, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        ' The cut runs for each solid right after its corners are placed, because the next loop
        ' overwrites the slots. Applied once at the end, it would reach only the last solid.
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' Third solid, the left web: u from -TF1 to 0 and v from -HB + TF2 to HT - TF2, so it
        ' fills exactly the gap between the two flanges without overlapping either.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                CalcSub.TransformPointOffset(x, y, z, -TF1, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                ' With HB = HT = 100 and TF2 = 10, the web runs from v = -90 to 90, 180 tall.
                CalcSub.TransformPointOffset(x, y, z, 0, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -TF1, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, -TF1, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -TF1, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' Fourth solid, the left bottom lip at the free edge of the bottom flange: u from -BB to
        ' -BB + TF1 and v from -HB + TF2 to -HB + TW. Its height is TW - TF2, and the corners keep
        ' the usual counterclockwise turn only when TW is greater than TF2.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                CalcSub.TransformPointOffset(x, y, z, -BB, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -BB + TF1, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                ' With HB = 100, TF2 = 10 and TW = 25, the top of the lip sits at v = -75, 15
                ' above the flange.
                CalcSub.TransformPointOffset(x, y, z, -BB + TF1, -HB + TW, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -BB, -HB + TW, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, -BB, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -BB + TF1, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -BB + TF1, -HB + TW, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -BB, -HB + TW, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' Fifth solid, the left top lip: same u band as the bottom lip, hanging from the top
        ' flange between v = HT - TW and v = HT - TF2.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                ' With HT = 100, TW = 25 and TF2 = 10, this lip spans v = 75 to 90, the mirror in
                ' v of the bottom lip when HB equals HT.
                CalcSub.TransformPointOffset(x, y, z, -BB, HT - TW, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -BB + TF1, HT - TW, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -BB + TF1, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -BB, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, -BB, HT - TW, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -BB + TF1, HT - TW, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -BB + TF1, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -BB, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' The sixth to tenth solids build the right half. This one is the bottom flange from u = 0
        ' to BB2, and every shapeType case sets BB2 equal to BB, so the two halves mirror each
        ' other across u = 0.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                CalcSub.TransformPointOffset(x, y, z, 0, -HB, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                ' With BB2 = 75, the outer corner sits at u = 75, as far from the axis as the left
                ' flange's -BB corner.
                CalcSub.TransformPointOffset(x, y, z, BB2, -HB, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB2, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, 0, -HB, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB2, -HB, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB2, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' Seventh solid, the right top flange: u from 0 to BB2 and v from HT - TF2 to HT.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                CalcSub.TransformPointOffset(x, y, z, 0, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB2, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB2, HT, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0, HT, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, 0, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB2, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB2, HT, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, HT, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' Eighth solid, the right web, mirroring the third with u from 0 to TF1. Together the two
        ' webs form a back-to-back web 2 * TF1 thick, centred on the axis.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                CalcSub.TransformPointOffset(x, y, z, 0, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                ' TF1 again gives the web thickness in u, and the v limits match the left web, so
                ' both webs meet both flanges along the same lines.
                CalcSub.TransformPointOffset(x, y, z, TF1, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, TF1, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, 0, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, TF1, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, TF1, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' Ninth solid, the right bottom lip: u from BB - TF1 to BB. Its outer edge is taken from
        ' BB rather than BB2, which gives the same position while the two are equal.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                ' With BB = 75 and TF1 = 6, the lip spans u = 69 to 75, the mirror of the left
                ' lip's -75 to -69.
                CalcSub.TransformPointOffset(x, y, z, BB - TF1, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB, -HB + TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB, -HB + TW, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB - TF1, -HB + TW, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, BB - TF1, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB, -HB + TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB, -HB + TW, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB - TF1, -HB + TW, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)

        ' Tenth and last solid, the right top lip: v from HT - TW to HT - TF2. After its
        ' AppendSolid the method has added all ten solids.
        For i As Integer = 0 To 1
            Dim x As Double, y As Double, z As Double
            Select Case i
                Case 0
                    x = startPt.x : y = startPt.y : z = startPt.z
                Case 1
                    x = endPt.x : y = endPt.y : z = endPt.z
            End Select
            If direction = 0 Then
                CalcSub.TransformPointOffset(x, y, z, BB - TF1, HT - TW, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB, HT - TW, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointOffset(x, y, z, BB - TF1, HT - TF2, vecAlongX.x, vecAlongX.y, vecAlongX.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, BB - TF1, HT - TW, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(1 + i * 4).x, pt3D(1 + i * 4).y, pt3D(1 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB, HT - TW, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(2 + i * 4).x, pt3D(2 + i * 4).y, pt3D(2 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(3 + i * 4).x, pt3D(3 + i * 4).y, pt3D(3 + i * 4).z)
                CalcSub.TransformPointReversed(x, y, z, BB - TF1, HT - TF2, vecAlongY.x, vecAlongY.y, vecAlongY.z, vecUp.x, vecUp.y, vecUp.z, pt3D(4 + i * 4).x, pt3D(4 + i * 4).y, pt3D(4 + i * 4).z)
            End If
        Next
        ' The end cuts for the final solid use the same planes as every earlier solid, so with a
        ' cut set all ten parts end on one shared plane at each end.
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -startPt.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -startPt.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt3D, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(pt3D, solids, Material)
    End Sub


End Class
End Namespace
