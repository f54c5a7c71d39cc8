' Builds five box-shaped solids for one section member running from startPoint to endPoint, and
' appends each one to the caller's solids array. Section sizes come from the shared
' GirderGroupSettings shapes, chosen by shapeKind, and KobanHatch.OsaeS sets the lateral
' placement. Each solid takes eight corners: four at the start end and four at the end end, each
' found by mapping a 2-D section coordinate through CalcSub. When cutMask asks for it, the end
' corners are projected onto an axis-aligned plane through the start or end point. The solids are
' then handed to CalcSub.AppendSolid in a fixed order: bottom plate, top plate, one vertical
' member, lower lip, upper lip.
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat

Namespace App.Geometry
Partial Friend Class SectionSolidBuilder

    ''' <summary>
    ''' Produces two plates and three strips in section coordinates: the first (lateral) value comes
    ''' from widths and offsets, the second (vertical) from halfHeight and depth. pipeMode 0 maps
    ''' them with beamAxis and upAxis and cuts on x-planes. pipeMode 1 maps them with pipeAxis and
    ''' upAxis and cuts on y-planes. Any other pipeMode takes the pipeAxis mapping branch but
    ''' applies no cut. Bit 1 of cutMask cuts at the start end and bit 2 at the end end. solids is
    ''' passed ByRef so AppendSolid can grow it. The corners buffer is reused for all five solids.
    ''' </summary>
    Private Shared Sub BuildSectionSolids3( _
                        ByVal startPoint As Point3D, _
                        ByVal endPoint As Point3D, _
                        ByVal pipeAxis As Vector3D, _
                        ByVal beamAxis As Vector3D, _
                        ByVal upAxis As Vector3D, _
                        ByVal pipeMode As Integer, _
                        ByVal shapeKind As Integer, _
                        ByVal cutMask As Integer, _
                        ByRef solids As Polygon3DArrayxStructure.Polygon3DSolid())

        ' Vertical extent of the section above the base point; the top plate's outer face sits at
        ' +halfHeight.
        Dim halfHeight As Double
        ' Distance below the base point to the bottom plate's outer face, so the section spans
        ' vertically from -depth to +halfHeight.
        Dim depth As Double
        ' Lateral half widths used on each side of the plates. Every shapeKind case sets them
        ' equal, so the vertical strip and lip blocks, which use only halfWidthLeft, line up with
        ' the right edge of the plates as well.
        Dim halfWidthLeft As Double
        Dim halfWidthRight As Double
        ' In this method webThickness is used only as a vertical size, setting how far each lip
        ' reaches in from its plate's outer face.
        Dim webThickness As Double
        ' flangeThickness is the lateral width of the vertical strip and of both lips, and half of
        ' it goes into the lateral offsets below.
        Dim flangeThickness As Double
        ' Vertical thickness of the top and bottom plates; every case sets it equal to
        ' flangeThickness.
        Dim plateThickness As Double

        ' Passed unchanged to every AppendSolid call, so all five solids from one call share the
        ' same code: 2 for shapeKind 1, 1 for 2 and 3 for 3.
        Dim partCode As Integer

        ' Only shapeKind values 1, 2 and 3 are handled. Any other value leaves every dimension and
        ' partCode at their default 0, so all five solids collapse onto the base points.
        Select Case shapeKind

            Case 1
                halfHeight = GirderGroupSettings.CShape.HH / 2 '工事指令書データ
                ' With depth equal to halfHeight the section is vertically symmetric about the
                ' start and end points, spanning -HH/2 to +HH/2 of the CShape.
                depth = halfHeight
                halfWidthLeft = GirderGroupSettings.CShape.BB / 2 '工事指令書データ
                halfWidthRight = halfWidthLeft
                webThickness = GirderGroupSettings.CShape.TW '工事指令書データ
                flangeThickness = GirderGroupSettings.CShape.TF '工事指令書データ
                plateThickness = flangeThickness
                partCode = 2
            Case 2
                halfHeight = GirderGroupSettings.CShape.HH / 2 '工事指令書データ
                ' Keeps the top at the CShape's half height and stretches the bottom down by the
                ' height difference. For example, CShape.HH 200 and LShape.HH 260 give halfHeight
                ' 100 and depth 100 + 60 = 160, so the section spans -160 to +100, a total of 260
                ' = LShape.HH.
                depth = halfHeight + (GirderGroupSettings.LShape.HH - GirderGroupSettings.CShape.HH) '工事指令書データ(補助データ)
                ' In this case width and thicknesses come from LShape, while halfHeight still
                ' comes from CShape, so the top faces of the two shapes line up.
                halfWidthLeft = GirderGroupSettings.LShape.BB / 2 '工事指令書データ
                halfWidthRight = GirderGroupSettings.LShape.BB / 2 '工事指令書データ
                webThickness = GirderGroupSettings.LShape.TW '工事指令書データ
                flangeThickness = GirderGroupSettings.LShape.TF '工事指令書データ
                plateThickness = flangeThickness
                partCode = 1
            Case 3
                halfHeight = GirderGroupSettings.CShape.HH / 2 '工事指令書データ
                ' Same depth rule as case 2, with RShape.HH in place of LShape.HH; width and
                ' thicknesses are taken from RShape.
                depth = halfHeight + (GirderGroupSettings.RShape.HH - GirderGroupSettings.CShape.HH) '工事指令書データ(補助データ)
                halfWidthLeft = GirderGroupSettings.RShape.BB / 2 '工事指令書データ
                halfWidthRight = GirderGroupSettings.RShape.BB / 2 '工事指令書データ
                webThickness = GirderGroupSettings.RShape.TW '工事指令書データ
                flangeThickness = GirderGroupSettings.RShape.TF '工事指令書データ
                plateThickness = flangeThickness
                partCode = 3
        End Select

        ' Shifts the section sideways so that the vertical strip, which is flangeThickness wide
        ' and sits at the plate's left edge, ends up centred on the base point. Example: halfWidth
        ' 50 and flangeThickness 10 give offset 45, so the plates span -5 to 95 and the strip
        ' spans -5 to 5.
        Dim offsetLeft = halfWidthLeft - flangeThickness / 2
        Dim offsetRight = halfWidthRight - flangeThickness / 2

        ' An exact "R" mirrors the shift. With the numbers above the plates span -95 to 5, and the
        ' strip code in the third and later loops moves to the plate's right edge, so it again
        ' spans -5 to 5.
        If (KobanHatch.OsaeS = "R") Then

            ' Both offsets are negated together, so the plate width stays halfWidthLeft +
            ' halfWidthRight and only its position flips.
            offsetLeft = -offsetLeft
            offsetRight = -offsetRight

        ElseIf (SCLib4.RemoveSpaces(KobanHatch.OsaeS) = "") Then

            ' A value that is empty or only spaces keeps the plates centred on the base point, for
            ' example -50 to 50. The strips still take the non-"R" side: the vertical strip at -50
            ' to -40 and the lips at 40 to 50. Any other value that is not "R" keeps the positive
            ' shift.
            offsetLeft = 0
            offsetRight = 0

        End If

        '鋼板の各頂点
        Dim corners(8) As Point3D
        ' Only indices 1 to 8 are filled by the loops below; slot 0 is created but never given
        ' coordinates here. Every Point3D is built up front so the transform calls have a target
        ' to write into.
        For pointIndex As Integer = 0 To 8
            corners(pointIndex) = New Point3D
        Next pointIndex

        ' Runs once per end. endIndex 0 fills corners 1 to 4 from startPoint, and endIndex 1 fills
        ' corners 5 to 8 from endPoint, always in the same rectangle order, so corner k at one end
        ' pairs with corner k+4 at the other.
        For endIndex As Integer = 0 To 2 - 1

            Dim baseX As Double, baseY As Double, baseZ As Double

            ' Copies the end point into plain doubles, because the transform calls take the base
            ' as three separate values.
            Select Case endIndex
                Case 0 : baseX = startPoint.x : baseY = startPoint.y : baseZ = startPoint.z
                Case 1 : baseX = endPoint.x : baseY = endPoint.y : baseZ = endPoint.z
            End Select

            ' The choice of axes depends only on pipeMode; the same section coordinates are used
            ' in both branches.
            If (pipeMode = 0) Then
                ' Bottom plate, corner 1: left edge at the outer (lowest) face, -depth. The four
                ' calls walk the rectangle left-bottom, right-bottom, right-top, left-top.
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                   -halfWidthLeft + offsetLeft, -depth, _
                   beamAxis.x, beamAxis.y, beamAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z)
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                   halfWidthRight + offsetRight, -depth, _
                   beamAxis.x, beamAxis.y, beamAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z)
                ' The inner face of the bottom plate lies plateThickness above -depth. For
                ' example, depth 100 and thickness 10 put it at -90.
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                   halfWidthRight + offsetRight, -depth + plateThickness, _
                   beamAxis.x, beamAxis.y, beamAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z)
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                   -halfWidthLeft + offsetLeft, -depth + plateThickness, _
                   beamAxis.x, beamAxis.y, beamAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z)
            Else 'pipeMode=1
                ' In this branch the same four section points are placed with pipeAxis instead of
                ' beamAxis, through TransformPointReversed.
                CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                   -halfWidthLeft + offsetLeft, -depth, _
                   pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z) '断面位置と並進と首振
                CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                   halfWidthRight + offsetRight, -depth, _
                   pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z) '断面位置と並進と首振
                CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                   halfWidthRight + offsetRight, -depth + plateThickness, _
                   pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z) '断面位置と並進と首振
                CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                   -halfWidthLeft + offsetLeft, -depth + plateThickness, _
                   pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z) '断面位置と並進と首振
            End If
        Next endIndex

        '鋼板の各頂点をボックスの平面でカット
        If (pipeMode = 0) Then
            ' Bit 1 of cutMask moves the start-end corners onto the plane x = startPoint.x
            ' (Plane3D(1,0,0,-x0) is the plane x - x0 = 0). The trailing 0 matches endIndex 0 of
            ' the loop above.
            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -startPoint.x), 0)
            ' Bit 2 does the same at the end end, using x = endPoint.x and index 1. The two bits
            ' are tested separately, so mask 3 cuts both ends and mask 0 leaves the corners as
            ' transformed.
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -endPoint.x), 1)
        End If
        ' In pipe mode the cutting planes are y = startPoint.y and y = endPoint.y instead of
        ' x-planes.
        If (pipeMode = 1) Then
            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -startPoint.y), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -endPoint.y), 1)
        End If

        ' Stores the bottom plate. This must happen before the next loop, because that loop
        ' overwrites corners 1 to 8 for the top plate.
        CalcSub.AppendSolid(corners, solids, partCode)

        ' Second solid: the top plate. It has the same lateral span as the bottom plate and runs
        ' vertically from halfHeight - plateThickness up to halfHeight.
        For endIndex As Integer = 0 To 2 - 1

            Dim baseX As Double, baseY As Double, baseZ As Double

            Select Case endIndex
                Case 0 : baseX = startPoint.x : baseY = startPoint.y : baseZ = startPoint.z
                Case 1 : baseX = endPoint.x : baseY = endPoint.y : baseZ = endPoint.z
            End Select

            If (pipeMode = 0) Then

                ' The inner face comes first here, so corners 1 and 2 are the lower pair and 3 and
                ' 4 the outer face. For example, halfHeight 100 and thickness 10 give 90 to 100.
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                   -halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                   beamAxis.x, beamAxis.y, beamAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z)
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                   halfWidthRight + offsetRight, halfHeight - plateThickness, _
                   beamAxis.x, beamAxis.y, beamAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z)
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                   halfWidthRight + offsetRight, halfHeight, _
                   beamAxis.x, beamAxis.y, beamAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z)
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                   -halfWidthLeft + offsetLeft, halfHeight, _
                   beamAxis.x, beamAxis.y, beamAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z)
            Else 'pipeMode=1

                ' Pipe-mode version of the top plate, with the same section coordinates as the
                ' beam branch.
                CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                   -halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                   pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z) '断面位置と並進と首振
                CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                   halfWidthRight + offsetRight, halfHeight - plateThickness, _
                   pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z) '断面位置と並進と首振
                CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                   halfWidthRight + offsetRight, halfHeight, _
                   pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z) '断面位置と並進と首振
                CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                   -halfWidthLeft + offsetLeft, halfHeight, _
                   pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                   upAxis.x, upAxis.y, upAxis.z, _
                   corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z) '断面位置と並進と首振
            End If

        Next endIndex

        '鋼板の各頂点をボックスの平面でカット

        If (pipeMode = 0) Then

            ' The same end cuts as for the bottom plate, repeated because the corners were
            ' recomputed; without them the top plate would keep its untrimmed ends.
            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -startPoint.x), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -endPoint.x), 1)

        End If

        If (pipeMode = 1) Then

            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -startPoint.y), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -endPoint.y), 1)

        End If

        ' Stores the top plate before the buffer is reused for the vertical strip.
        CalcSub.AppendSolid(corners, solids, partCode)

        ' Third solid: a vertical strip, flangeThickness wide, that fills the gap between the
        ' inner faces of the two plates, from -depth + plateThickness to halfHeight -
        ' plateThickness.
        For endIndex As Integer = 0 To 2 - 1

            Dim baseX As Double, baseY As Double, baseZ As Double

            Select Case endIndex
                Case 0 : baseX = startPoint.x : baseY = startPoint.y : baseZ = startPoint.z
                Case 1 : baseX = endPoint.x : baseY = endPoint.y : baseZ = endPoint.z
            End Select

            If (pipeMode = 0) Then

                ' Which edge the strip sits on follows the same "R" test that negated the offsets.
                ' A blank OsaeS takes the Else branch, so it goes on the left edge.
                If (KobanHatch.OsaeS = "R") Then

                    ' With "R" the strip's outer face is at halfWidthLeft + offsetLeft, the
                    ' plate's right edge, and it extends flangeThickness inward. With 50, -45 and
                    ' 10 this is 5 down to -5.
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, -depth + plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, -depth + plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, halfHeight - plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z)
                Else

                    ' Otherwise the strip starts at the plate's left edge, -halfWidthLeft +
                    ' offsetLeft, and extends flangeThickness to the right. With 50, 45 and 10
                    ' this is -5 to 5.
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, -depth + plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, -depth + plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, halfHeight - plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z)

                End If

            Else  'pipeMode=1

                ' Pipe-mode version with the same edge choice: the right edge for "R" and the left
                ' edge for anything else.
                If (KobanHatch.OsaeS = "R") Then

                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, -depth + plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, -depth + plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, halfHeight - plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z) '断面位置と並進と首振

                Else

                    ' Left-edge strip placed with pipeAxis; the lateral and vertical values match
                    ' the beam-mode Else branch.
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, -depth + plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, -depth + plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, halfHeight - plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z) '断面位置と並進と首振
                End If

            End If

        Next endIndex

        '鋼板の各頂点をボックスの平面でカット

        If (pipeMode = 0) Then

            ' The end cuts are repeated for the vertical strip so its ends line up with the plates
            ' cut above.
            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -startPoint.x), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -endPoint.x), 1)

        End If

        If (pipeMode = 1) Then

            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -startPoint.y), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -endPoint.y), 1)

        End If

        ' Stores the vertical strip; the two lip solids follow and reuse the same buffer.
        CalcSub.AppendSolid(corners, solids, partCode)

        ' Fourth solid: the lower lip. It is flangeThickness wide on the edge opposite the
        ' vertical strip and rises from the bottom plate's inner face to -depth + webThickness.
        For endIndex As Integer = 0 To 2 - 1

            Dim baseX As Double, baseY As Double, baseZ As Double

            Select Case endIndex
                Case 0 : baseX = startPoint.x : baseY = startPoint.y : baseZ = startPoint.z
                Case 1 : baseX = endPoint.x : baseY = endPoint.y : baseZ = endPoint.z
            End Select

            If (pipeMode = 0) Then

                ' With "R" the vertical strip is on the right, so this lip goes on the left edge,
                ' from -halfWidthLeft + offsetLeft to flangeThickness further right. With 50, -45
                ' and 10 this is -95 to -85.
                If (KobanHatch.OsaeS = "R") Then

                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, -depth + plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, -depth + plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z)
                    ' The lip's height is webThickness - plateThickness, because it starts at the
                    ' plate's inner face. For example, depth 100, plate 10 and webThickness 20
                    ' give -90 to -80. If webThickness is less than plateThickness, the top
                    ' corners fall below the bottom ones.
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, -depth + webThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, -depth + webThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z)

                Else

                    ' Otherwise the lip sits on the right edge, from halfWidthLeft + offsetLeft -
                    ' flangeThickness to halfWidthLeft + offsetLeft. With 50, 45 and 10 this is 85
                    ' to 95.
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, -depth + plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, -depth + plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, -depth + webThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, -depth + webThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z)

                End If

            Else  'pipeMode=1

                ' Pipe-mode lower lip; the "R" branch again puts it on the left edge, opposite the
                ' strip.
                If (KobanHatch.OsaeS = "R") Then

                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, -depth + plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, -depth + plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, -depth + webThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, -depth + webThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z) '断面位置と並進と首振

                Else

                    ' Right-edge lower lip placed with pipeAxis, using the same coordinates as the
                    ' beam-mode Else branch.
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, -depth + plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, -depth + plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, -depth + webThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, -depth + webThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z) '断面位置と並進と首振

                End If

            End If

        Next endIndex

        '鋼板の各頂点をボックスの平面でカット

        If (pipeMode = 0) Then

            ' The lower lip gets the same optional end cuts as the other solids.
            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -startPoint.x), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -endPoint.x), 1)

        End If

        If (pipeMode = 1) Then

            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -startPoint.y), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -endPoint.y), 1)

        End If

        ' Stores the lower lip before the last loop rebuilds the corners for the upper lip.
        CalcSub.AppendSolid(corners, solids, partCode)

        ' Fifth solid: the upper lip. It mirrors the lower lip on the same edge, hanging from the
        ' top plate's inner face, halfHeight - plateThickness, down to halfHeight - webThickness.
        For endIndex As Integer = 0 To 2 - 1

            Dim baseX As Double, baseY As Double, baseZ As Double

            Select Case endIndex
                Case 0 : baseX = startPoint.x : baseY = startPoint.y : baseZ = startPoint.z
                Case 1 : baseX = endPoint.x : baseY = endPoint.y : baseZ = endPoint.z
            End Select

            If (pipeMode = 0) Then

                If (KobanHatch.OsaeS = "R") Then

                    ' Corner 1 is the lip's lower end, halfHeight - webThickness. With halfHeight
                    ' 100 and webThickness 20 that is 80, rising to 90 at corners 3 and 4.
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, halfHeight - webThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, halfHeight - webThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, halfHeight - plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z)

                Else

                    ' Right-edge upper lip for a non-"R" OsaeS, matching the lateral span of the
                    ' lower lip in the loop above.
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, halfHeight - webThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, halfHeight - webThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, halfHeight - plateThickness, _
                       beamAxis.x, beamAxis.y, beamAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z)

                End If

            Else  'pipeMode=1

                ' Pipe-mode upper lip, with the same edge choice as the pipe-mode lower lip.
                If (KobanHatch.OsaeS = "R") Then

                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, halfHeight - webThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, halfHeight - webThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft + flangeThickness, halfHeight - plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       -halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z) '断面位置と並進と首振

                Else

                    ' Right-edge upper lip placed with pipeAxis; the coordinates match the
                    ' beam-mode Else branch.
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, halfHeight - webThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(1 + endIndex * 4).x, corners(1 + endIndex * 4).y, corners(1 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, halfHeight - webThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(2 + endIndex * 4).x, corners(2 + endIndex * 4).y, corners(2 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft, halfHeight - plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(3 + endIndex * 4).x, corners(3 + endIndex * 4).y, corners(3 + endIndex * 4).z) '断面位置と並進と首振
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, _
                       halfWidthLeft + offsetLeft - flangeThickness, halfHeight - plateThickness, _
                       pipeAxis.x, pipeAxis.y, pipeAxis.z, _
                       upAxis.x, upAxis.y, upAxis.z, _
                       corners(4 + endIndex * 4).x, corners(4 + endIndex * 4).y, corners(4 + endIndex * 4).z) '断面位置と並進と首振

                End If

            End If

        Next endIndex

        '鋼板の各頂点をボックスの平面でカット

        If (pipeMode = 0) Then
            ' The end cuts are applied to the last solid too, so all five share the same start and
            ' end planes.
            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -startPoint.x), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(1, 0, 0, -endPoint.x), 1)
        End If
        If (pipeMode = 1) Then
            If ((cutMask And 1) = 1) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -startPoint.y), 0)
            If ((cutMask And 2) = 2) Then _
            CalcSub.ProjectPointsToPlane(corners, New Plane3D(0, 1, 0, -endPoint.y), 1)
        End If

        ' Stores the fifth solid. Each call therefore appends five solids to solids, in the order
        ' bottom plate, top plate, vertical strip, lower lip, upper lip, all with the same
        ' partCode.
        CalcSub.AppendSolid(corners, solids, partCode)

    End Sub

End Class
End Namespace
