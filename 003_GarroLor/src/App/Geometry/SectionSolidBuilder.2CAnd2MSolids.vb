' Builds six rectangular boxes that together form two channel sections placed back to back about a
' local origin, each running from startPoint to endPoint, and appends them to solids. The section
' sizes come from the shared FileFormat.GirderGroupSettings and are picked by shapeKind. Each
' corner is placed by a CalcSub transform from a base point plus two local offsets, u and v. For
' each box the same point array is refilled: slots 1 to 4 hold the corners at startPoint and slots
' 5 to 8 the matching corners at endPoint. Optional cuts then pass those points to
' CalcSub.ProjectPointsToPlane before CalcSub.AppendSolid adds the box with its member code.
Imports GarroLor


Namespace App.Geometry
Partial Friend Class SectionSolidBuilder

    ''' <summary>
    ''' Results leave only through solids, which gains six boxes per call in this order: bottom
    ''' plate, top plate and web on the negative u side, then the same three on the positive u side.
    ''' </summary>
    Private Shared Sub BuildSectionSolids2(ByVal startPoint As CoordTool.Point3D,
                        ByVal endPoint As CoordTool.Point3D,
                        ByVal vector1 As CoordTool.Vector3D,
                        ByVal vector2 As CoordTool.Vector3D,
                        ByVal vector3 As CoordTool.Vector3D,
                        ByVal direction As Integer, ByVal shapeKind As Integer, ByVal cutFlags As Integer,
                        ByRef solids As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        ' Half the CShape height. For every shapeKind the top edge of the section sits at v =
        ' +_HH.
        Dim _HH As Double
        ' Distance from the origin down to the bottom edge. It equals _HH for shapeKind 1;
        ' otherwise it grows by the side shape's extra height.
        Dim _BH As Double
        ' _BB is the plate width on the negative u side and _BT on the positive side. All three
        ' cases set them equal, so the two sides mirror.
        Dim _BB As Double
        Dim _BT As Double
        ' _TW is the web thickness and _TF the plate thickness, used as the v depth of the top and
        ' bottom plates.
        Dim _TW As Double
        Dim _TF As Double
        ' Code passed to AppendSolid with every box from this call: 2 for shapeKind 1, 1 for 2 and
        ' 3 for 3.
        Dim _Member As Integer

        ' Any shapeKind other than 1, 2 or 3 leaves every dimension and _Member at 0. Six boxes
        ' are still appended, with every corner computed from zero offsets.
        Select Case shapeKind
            Case 1
                _HH = FileFormat.GirderGroupSettings.CShape.HH / 2.0
                _BH = _HH
                _BB = FileFormat.GirderGroupSettings.CShape.BB
                _BT = _BB
                _TW = FileFormat.GirderGroupSettings.CShape.TW
                _TF = FileFormat.GirderGroupSettings.CShape.TF
                _Member = 2
            Case 2
                _HH = FileFormat.GirderGroupSettings.CShape.HH / 2.0
                ' Example: with CShape.HH = 600 and LShape.HH = 800, _HH = 300 and _BH = 300 + 200
                ' = 500. The section then spans v from -500 to +300, so it is 800 deep and its top
                ' matches case 1.
                _BH = _HH + (FileFormat.GirderGroupSettings.LShape.HH - FileFormat.GirderGroupSettings.CShape.HH)
                _BB = FileFormat.GirderGroupSettings.LShape.BB
                _BT = FileFormat.GirderGroupSettings.LShape.BB
                _TW = FileFormat.GirderGroupSettings.LShape.TW
                _TF = FileFormat.GirderGroupSettings.LShape.TF
                _Member = 1
            Case 3
                _HH = FileFormat.GirderGroupSettings.CShape.HH / 2.0
                ' Same rule as case 2 but using RShape. With RShape.HH smaller than CShape.HH, _BH
                ' drops below _HH and the section becomes shallower at the bottom.
                _BH = _HH + (FileFormat.GirderGroupSettings.RShape.HH - FileFormat.GirderGroupSettings.CShape.HH)
                _BB = FileFormat.GirderGroupSettings.RShape.BB
                _BT = FileFormat.GirderGroupSettings.RShape.BB
                _TW = FileFormat.GirderGroupSettings.RShape.TW
                _TF = FileFormat.GirderGroupSettings.RShape.TF
                _Member = 3
        End Select


        ' Slots 0 to 8 are created, but the loops below fill only 1 to 8. Each slot gets an
        ' instance before the transforms write into its x, y and z.
        Dim pt(8) As CoordTool.Point3D
        For l = 0 To 8
            pt(l) = New CoordTool.Point3D
        Next

        ' l = 0 works from startPoint and fills slots 1 to 4; l = 1 works from endPoint and fills
        ' slots 5 to 8. Slot k and slot k + 4 are therefore the same corner at the two ends, for
        ' example 3 and 7.
        For l = 0 To 0 + 1
            Dim x As Double, y As Double, z As Double
            Select Case l
                Case 0
                    x = startPoint.x : y = startPoint.y : z = startPoint.z
                Case 1
                    x = endPoint.x : y = endPoint.y : z = endPoint.z
            End Select


            ' For direction 0 the offsets go with vector2 and vector3 through
            ' TransformPointOffset. Any other value uses TransformPointReversed with vector1 in
            ' place of vector2, so vector1 is unused when direction is 0 and vector2 is unused
            ' otherwise.
            If direction = 0 Then
                ' The corners run round the rectangle (-_BB, -_BH), (0, -_BH), (0, -_BH + _TF),
                ' (-_BB, -_BH + _TF). With _BB = 200, _TF = 20 and _BH = 500, this bottom plate
                ' spans u from -200 to 0 and v from -500 to -480.
                CalcSub.TransformPointOffset(x, y, z, -_BB, -_BH, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, -_BH, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, -_BH + _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -_BB, -_BH + _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, -_BB, -_BH, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, -_BH, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, -_BH + _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -_BB, -_BH + _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            End If
        Next
        ' Bit 1 of cutFlags cuts the start face (last argument 0) and bit 2 cuts the end face
        ' (last argument 1); cutFlags = 3 does both. The plane (1, 0, 0, -startPoint.x) read as ax
        ' + by + cz + d = 0 is x = startPoint.x. Direction 1 uses the matching y planes. Any other
        ' direction builds the boxes uncut.
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
        End If
        ' Adds the first box. The next block refills slots 1 to 8 of this same array for the
        ' following box.
        CalcSub.AppendSolid(pt, solids, _Member)

        For l = 0 To 0 + 1
            Dim x As Double, y As Double, z As Double
            Select Case l
                Case 0
                    x = startPoint.x : y = startPoint.y : z = startPoint.z
                Case 1
                    x = endPoint.x : y = endPoint.y : z = endPoint.z
            End Select


            If direction = 0 Then
                ' Top plate on the negative side, spanning v from _HH - _TF to _HH. With _HH = 300
                ' and _TF = 20, that is 280 to 300, the same for every shapeKind.
                CalcSub.TransformPointOffset(x, y, z, -_BB, _HH - _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, _HH - _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, _HH, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -_BB, _HH, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, -_BB, _HH - _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, _HH - _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, _HH, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -_BB, _HH, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            End If
        Next
        ' The cuts repeat for each box because the corners were just recomputed from the uncut
        ' base points.
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
        End If
        ' Adds the top plate with the same member code as the first box.
        CalcSub.AppendSolid(pt, solids, _Member)

        For l = 0 To 0 + 1
            Dim x As Double, y As Double, z As Double
            Select Case l
                Case 0
                    x = startPoint.x : y = startPoint.y : z = startPoint.z
                Case 1
                    x = endPoint.x : y = endPoint.y : z = endPoint.z
            End Select


            If direction = 0 Then
                ' Negative-side web, _TW thick, spanning v from -_BH + _TF to _HH - _TF. That is
                ' exactly the gap between the two plates, so the boxes touch without overlapping;
                ' in the case 2 example it is -480 to 280.
                CalcSub.TransformPointOffset(x, y, z, -_TW, -_BH + _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, -_BH + _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, _HH - _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, -_TW, _HH - _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, -_TW, -_BH + _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, -_BH + _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, _HH - _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, -_TW, _HH - _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
        End If
        ' Adds the negative-side web. This completes the first channel, which opens toward
        ' negative u.
        CalcSub.AppendSolid(pt, solids, _Member)

        For l = 0 To 0 + 1
            Dim x As Double, y As Double, z As Double
            Select Case l
                Case 0
                    x = startPoint.x : y = startPoint.y : z = startPoint.z
                Case 1
                    x = endPoint.x : y = endPoint.y : z = endPoint.z
            End Select


            If direction = 0 Then
                ' Mirror of the first box on the positive u side, from 0 to _BT. Because _BT
                ' equals _BB in every case, it is as wide as its negative-side partner.
                CalcSub.TransformPointOffset(x, y, z, 0.0, -_BH, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, _BT, -_BH, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, _BT, -_BH + _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, -_BH + _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, 0.0, -_BH, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, _BT, -_BH, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, _BT, -_BH + _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, -_BH + _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
        End If
        ' Adds the positive-side bottom plate.
        CalcSub.AppendSolid(pt, solids, _Member)

        For l = 0 To 0 + 1
            Dim x As Double, y As Double, z As Double
            Select Case l
                Case 0
                    x = startPoint.x : y = startPoint.y : z = startPoint.z
                Case 1
                    x = endPoint.x : y = endPoint.y : z = endPoint.z
            End Select


            If direction = 0 Then
                ' Positive-side top plate, sharing the v range _HH - _TF to _HH with the
                ' negative-side top plate, so the top edge is level across both channels.
                CalcSub.TransformPointOffset(x, y, z, 0.0, _HH - _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, _BT, _HH - _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, _BT, _HH, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, _HH, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, 0.0, _HH - _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, _BT, _HH - _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, _BT, _HH, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, _HH, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
        End If
        ' Adds the positive-side top plate.
        CalcSub.AppendSolid(pt, solids, _Member)

        For l = 0 To 0 + 1
            Dim x As Double, y As Double, z As Double
            Select Case l
                Case 0
                    x = startPoint.x : y = startPoint.y : z = startPoint.z
                Case 1
                    x = endPoint.x : y = endPoint.y : z = endPoint.z
            End Select


            If direction = 0 Then
                ' Positive-side web from u = 0 to _TW. It meets the other web at u = 0, so the
                ' combined web is 2 * _TW thick; with _TW = 12 it spans -12 to 12.
                CalcSub.TransformPointOffset(x, y, z, 0.0, -_BH + _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, _TW, -_BH + _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, _TW, _HH - _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointOffset(x, y, z, 0.0, _HH - _TF, vector2.x, vector2.y, vector2.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            Else
                CalcSub.TransformPointReversed(x, y, z, 0.0, -_BH + _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(1 + l * 4).x, pt(1 + l * 4).y, pt(1 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, _TW, -_BH + _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(2 + l * 4).x, pt(2 + l * 4).y, pt(2 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, _TW, _HH - _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(3 + l * 4).x, pt(3 + l * 4).y, pt(3 + l * 4).z)
                CalcSub.TransformPointReversed(x, y, z, 0.0, _HH - _TF, vector1.x, vector1.y, vector1.z, vector3.x, vector3.y, vector3.z, pt(4 + l * 4).x, pt(4 + l * 4).y, pt(4 + l * 4).z)
            End If
        Next
        If direction = 0 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
        End If
        If direction = 1 Then
            If (cutFlags And 1) = 1 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            If (cutFlags And 2) = 2 Then CalcSub.ProjectPointsToPlane(pt, New CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
        End If
        ' Last of the six appends. The sub returns nothing else, so callers read every result from
        ' solids.
        CalcSub.AppendSolid(pt, solids, _Member)

    End Sub

End Class
End Namespace
