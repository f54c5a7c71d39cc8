' Builds the three box solids of a channel-type steel member (bottom flange, top flange, web)
' between two axis points, in two layouts: the web centred under flanges that straddle it, or
' flanges run out to one side of the web as set by SideHold. Each method first picks the section
' dimensions and a shape index from shapeType, sideIndex and the member and section records. For
' each plate it then fills slots 1 to 8 of a point array, with 1–4 at startPt and 5–8 at endPt. It
' may project those points onto axis-aligned cut planes and hands the box to AppendSolid. The same
' point array serves all three plates, so every plate is recomputed and re-cut before its own
' AppendSolid call, and solids receive bottom flange, top flange, then web, in that order.
Namespace App.Geometry
Partial Friend Class SolidBuilder2

    ''' <summary>
    ''' Appends three solids for a section whose web is centred on the member axis. Flange boxes
    ''' span local width from -bb to bo, and a web tw wide, centred at width 0, fills the height
    ''' between the flanges. Local height runs from -hi (bottom face) to hy (top face), so total
    ''' depth is hi + hy. Note vecY is the first vector parameter and vecX the second.
    ''' </summary>
    Private Shared Sub CreateVerticalSectionSolids(ByVal member As GarroLor.FileFormat.GGGHAIxStructure, ByVal section As GarroLor.FileFormat.GGGSTAxStructure, ByVal startPt As GarroLor.CoordTool.Point3D, ByVal endPt As GarroLor.CoordTool.Point3D, ByVal vecY As GarroLor.CoordTool.Vector3D, ByVal vecX As GarroLor.CoordTool.Vector3D, ByVal vecZ As GarroLor.CoordTool.Vector3D, ByVal axisIndex As Integer, ByVal shapeType As Integer, ByVal cutFlags As Integer, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(), ByVal sideIndex As Integer)

        'C形鋼  Z形鋼
        Dim hy As Double
        ' Alongside hy (depth above the axis): hi is depth below the axis, bb and bo are flange
        ' reach to the negative and positive width side, tw is web thickness and tf flange
        ' thickness.
        Dim hi As Double
        Dim bb As Double
        Dim bo As Double
        Dim tw As Double
        Dim tf As Double

        ' Passed unchanged to every AppendSolid call. For a shapeType outside 1 to 5 it stays 0
        ' and so do all dimensions, so three zero-size boxes lying on the axis line are still
        ' appended.
        Dim index_shape As Integer

        Select Case shapeType
            ' Symmetric channel: hi = hy and bo = bb. For example HH = 200 and BB = 100 give
            ' height -100 to 100 and width -50 to 50.
            Case 1, 2, 3
                '"["
                hy = section.CShape.HH / 2.0
                hi = hy
                bb = section.CShape.BB / 2.0
                bo = bb
                tw = section.CShape.TW
                tf = section.CShape.TF
                index_shape = 2
            Case 4
                '"L"
                hy = section.CShape.HH / 2.0
                ' Top face stays at the CShape top and only the bottom grows. With CShape.HH = 200
                ' and LShape.HH = 250, hy = 100 and hi = 150, so the depth is 250, matching
                ' LShape.HH.
                hi = hy + (section.LShape.HH - section.CShape.HH)
                ' The flange width stays LShape.BB but is shifted by SUIHEIS.S toward positive
                ' width. With BB = 100 and S = 10, bb = 40 and bo = 60, so the span is -40 to 60.
                bb = section.LShape.BB / 2.0 - member.SUIHEIS.S
                bo = section.LShape.BB / 2.0 + member.SUIHEIS.S
                tw = section.LShape.TW
                tf = section.LShape.TF
                index_shape = 1

                ' For this shape type sideIndex 1 or 2 lifts the index from 1 to 3. Other
                ' sideIndex values keep 1 unless the override below applies.
                If sideIndex = 1 Then
                    index_shape = 3
                End If

                If sideIndex = 2 Then
                    index_shape = 3
                End If

                ' Chooses the RShape override: any nonzero DeLengS with TypeS "O", or a negative
                ' DeLengS with TypeS "L" or "D". VB's And evaluates both operands here, which is
                ' harmless since both are plain reads.
                Dim struct_cpla As Boolean = False
                If member.DeLengS <> 0.0 And section.TypeS = "O" Then
                    struct_cpla = True
                End If

                If member.DeLengS < 0.0 And section.TypeS = "L" Then
                    struct_cpla = True
                End If

                If member.DeLengS < 0.0 And section.TypeS = "D" Then
                    struct_cpla = True
                End If

                ' The override replaces every dimension chosen above with RShape values shifted by
                ' SUIHEIS.E. It forces index 3 whatever sideIndex was, so hy keeps the CShape top
                ' while the depth becomes RShape.HH.
                If struct_cpla Then
                    '"[板出し"
                    hy = section.CShape.HH / 2.0
                    hi = hy + (section.RShape.HH - section.CShape.HH)
                    bb = section.RShape.BB / 2.0 - member.SUIHEIS.E
                    bo = section.RShape.BB / 2.0 + member.SUIHEIS.E
                    tw = section.RShape.TW
                    tf = section.RShape.TF
                    index_shape = 3
                End If
            ' Same RShape dimensions as the override in case 4. Here the default index is 3, and
            ' sideIndex 1 or 3 drops it to 1, the reverse of case 4's mapping.
            Case 5
                '"[板出し"
                hy = section.CShape.HH / 2.0
                hi = hy + (section.RShape.HH - section.CShape.HH)
                bb = section.RShape.BB / 2.0 - member.SUIHEIS.E
                bo = section.RShape.BB / 2.0 + member.SUIHEIS.E
                tw = section.RShape.TW
                tf = section.RShape.TF
                index_shape = 3

                If sideIndex = 1 Then
                    index_shape = 1
                End If

                If sideIndex = 3 Then
                    index_shape = 1
                End If
        End Select

        ' Slot 0 is allocated but never filled. Slots 1–4 are one end face and 5–8 the other, in
        ' the same corner order, so slot k and slot k + 4 are matching corners.
        Dim pt(8) As GarroLor.CoordTool.Point3D
        For i2 As Integer = 0 To 8
            pt(i2) = New GarroLor.CoordTool.Point3D
        Next

        ' Bottom flange. Pass 0 writes the start face into slots 1–4, and pass 1 writes the end
        ' face into slots 5–8 through the etan1 * 4 offset.
        For etan1 As Integer = 0 To 1
            Dim dx As Double
            Dim dy As Double
            Dim dz As Double

            Select Case etan1
                Case 0
                    dx = startPt.x
                    dy = startPt.y
                    dz = startPt.z
                Case 1
                    dx = endPt.x
                    dy = endPt.y
                    dz = endPt.z
            End Select

            ' Corners go in the order (-bb, -hi), (bo, -hi), (bo, -hi + tf), (-bb, -hi + tf),
            ' width first and height second. axisIndex 0 places them with vecX and vecZ through
            ' TransformPointOffset; every other value uses vecY and vecZ through
            ' TransformPointReversed.
            If axisIndex = 0 Then
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb, -hi, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bo, -hi, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bo, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb, -hi, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bo, -hi, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bo, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            End If
        Next

        ' Bit 1 of cutFlags trims the start end and bit 2 the end end. Plane3D(1, 0, 0,
        ' -startPt.x) reads as x = startPt.x in the usual a·x + b·y + c·z + d = 0 form, and the
        ' trailing 0 or 1 marks which end the call is for. Only axisIndex 0 and 1 get any cut.
        If axisIndex = 0 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -startPt.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -endPt.x), 1)
            End If
        End If

        ' axisIndex 1 cuts with planes of constant y through the start and end points instead of
        ' constant x.
        If axisIndex = 1 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -startPt.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -endPt.y), 1)
            End If
        End If

        ' First solid: the bottom flange.
        GarroLor.CalcSub.AppendSolid(pt, solids, index_shape)

        ' Top flange: same width span as the bottom flange, height from hy - tf up to hy. All
        ' eight slots are overwritten, which is why the cuts must be repeated below.
        For etan1 As Integer = 0 To 1
            Dim dx As Double
            Dim dy As Double
            Dim dz As Double

            Select Case etan1
                Case 0
                    dx = startPt.x
                    dy = startPt.y
                    dz = startPt.z
                Case 1
                    dx = endPt.x
                    dy = endPt.y
                    dz = endPt.z
            End Select

            If axisIndex = 0 Then
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bo, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bo, hy, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb, hy, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bo, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bo, hy, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb, hy, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            End If
        Next

        ' Cut handling is identical for each plate, because the freshly computed points have not
        ' been projected yet.
        If axisIndex = 0 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -startPt.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -endPt.x), 1)
            End If
        End If

        If axisIndex = 1 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -startPt.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -endPt.y), 1)
            End If
        End If

        ' Second solid: the top flange.
        GarroLor.CalcSub.AppendSolid(pt, solids, index_shape)

        ' Web: width -tw/2 to tw/2, height between the inner flange faces, -hi + tf to hy - tf.
        ' With hi = hy = 100 and tf = 10 that is -90 to 90, so the web touches both flanges
        ' without overlapping them.
        For etan1 As Integer = 0 To 1
            Dim dx As Double
            Dim dy As Double
            Dim dz As Double

            Select Case etan1
                Case 0
                    dx = startPt.x
                    dy = startPt.y
                    dz = startPt.z
                Case 1
                    dx = endPt.x
                    dy = endPt.y
                    dz = endPt.z
            End Select

            If axisIndex = 0 Then
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -tw / 2.0, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, tw / 2.0, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, tw / 2.0, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -tw / 2.0, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -tw / 2.0, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, tw / 2.0, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, tw / 2.0, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -tw / 2.0, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            End If
        Next

        If axisIndex = 0 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -startPt.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -endPt.x), 1)
            End If
        End If

        If axisIndex = 1 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -startPt.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -endPt.y), 1)
            End If
        End If

        ' Third and last solid: the web.
        GarroLor.CalcSub.AppendSolid(pt, solids, index_shape)

    End Sub

    ''' <summary>
    ''' Appends the same three plates as the vertical variant, but the flanges are shifted so that
    ''' they start at the web and extend to one side chosen by SideHold. Local height spans -hi to
    ''' hy exactly as in the vertical variant.
    ''' </summary>
    Private Shared Sub CreateHorizontalSectionSolids(ByVal member As GarroLor.FileFormat.GGGHAIxStructure, ByVal section As GarroLor.FileFormat.GGGSTAxStructure, ByVal startPt As GarroLor.CoordTool.Point3D, ByVal endPt As GarroLor.CoordTool.Point3D, ByVal vecY As GarroLor.CoordTool.Vector3D, ByVal vecX As GarroLor.CoordTool.Vector3D, ByVal vecZ As GarroLor.CoordTool.Vector3D, ByVal axisIndex As Integer, ByVal shapeType As Integer, ByVal cutFlags As Integer, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(), ByVal sideIndex As Integer)

        'C形鋼  Z形鋼
        Dim hy As Double
        Dim hi As Double
        Dim bb As Double
        Dim bo As Double
        Dim tw As Double
        Dim tf As Double

        Dim index_shape As Integer

        ' Dimension and shape-index selection is a line-for-line copy of the vertical method, so a
        ' change to one must be made to both.
        Select Case shapeType
            Case 1, 2, 3
                '"["
                hy = section.CShape.HH / 2.0
                hi = hy
                bb = section.CShape.BB / 2.0
                bo = bb
                tw = section.CShape.TW
                tf = section.CShape.TF
                index_shape = 2
            Case 4
                '"L"
                hy = section.CShape.HH / 2.0
                hi = hy + (section.LShape.HH - section.CShape.HH)
                bb = section.LShape.BB / 2.0 - member.SUIHEIS.S
                bo = section.LShape.BB / 2.0 + member.SUIHEIS.S
                tw = section.LShape.TW
                tf = section.LShape.TF
                index_shape = 1

                If sideIndex = 1 Then
                    index_shape = 3
                End If

                If sideIndex = 2 Then
                    index_shape = 3
                End If

                Dim struct_cpla As Boolean = False
                If member.DeLengS <> 0.0 And section.TypeS = "O" Then
                    struct_cpla = True
                End If

                If member.DeLengS < 0.0 And section.TypeS = "L" Then
                    struct_cpla = True
                End If

                If member.DeLengS < 0.0 And section.TypeS = "D" Then
                    struct_cpla = True
                End If

                If struct_cpla Then
                    '"[板出し"
                    hy = section.CShape.HH / 2.0
                    hi = hy + (section.RShape.HH - section.CShape.HH)
                    bb = section.RShape.BB / 2.0 - member.SUIHEIS.E
                    bo = section.RShape.BB / 2.0 + member.SUIHEIS.E
                    tw = section.RShape.TW
                    tf = section.RShape.TF
                    index_shape = 3
                End If
            Case 5
                '"[板出し"
                hy = section.CShape.HH / 2.0
                hi = hy + (section.RShape.HH - section.CShape.HH)
                bb = section.RShape.BB / 2.0 - member.SUIHEIS.E
                bo = section.RShape.BB / 2.0 + member.SUIHEIS.E
                tw = section.RShape.TW
                tf = section.RShape.TF
                index_shape = 3

                If sideIndex = 1 Then
                    index_shape = 1
                End If

                If sideIndex = 3 Then
                    index_shape = 1
                End If
        End Select

        Dim bb0 As Double
        Dim bo0 As Double

        ' bb0 and bo0 shift the flanges so one edge lands on a web face. For a symmetric channel
        ' with BB = 100 and tw = 6, bb = bo = 50 and bb0 = bo0 = 47. When bb and bo differ, the
        ' shifted span is 2·bo wide (2·bb for "R") rather than bb + bo.
        bb0 = bb - tw / 2.0
        bo0 = bo - tw / 2.0

        ' "R" negates the shift, sending the flanges to negative width. A SideHold that is empty
        ' after SCLib4.RemoveSpaces zeroes it, leaving the flanges centred. Any other value keeps
        ' the positive shift.
        If member.SideHold = "R" Then
            bb0 = -bb0
            bo0 = -bo0
        Else
            If SCLib4.RemoveSpaces(member.SideHold) = "" Then
                bb0 = 0.0
                bo0 = 0.0
            End If
        End If

        Dim pt(8) As GarroLor.CoordTool.Point3D
        For i2 As Integer = 0 To 8
            pt(i2) = New GarroLor.CoordTool.Point3D
        Next

        For etan1 As Integer = 0 To 1

            Dim dx As Double
            Dim dy As Double
            Dim dz As Double

            Select Case etan1
                Case 0
                    dx = startPt.x
                    dy = startPt.y
                    dz = startPt.z
                Case 1
                    dx = endPt.x
                    dy = endPt.y
                    dz = endPt.z
            End Select

            If axisIndex = 0 Then
                ' Flange width runs from -bb + bb0 to bo + bo0. In the example above that is -3 to
                ' 97 for the positive shift, -97 to 3 for "R", and -50 to 50 when SideHold is
                ' blank.
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb + bb0, -hi, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bo + bo0, -hi, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bo + bo0, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb + bb0, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb + bb0, -hi, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bo + bo0, -hi, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bo + bo0, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb + bb0, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            End If
        Next

        If axisIndex = 0 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -startPt.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -endPt.x), 1)
            End If
        End If

        If axisIndex = 1 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -startPt.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -endPt.y), 1)
            End If
        End If

        GarroLor.CalcSub.AppendSolid(pt, solids, index_shape)

        ' Top flange: the same shifted width span, height from hy - tf to hy. The point array is
        ' fully rewritten before its cut and append.
        For etan1 As Integer = 0 To 1

            Dim dx As Double
            Dim dy As Double
            Dim dz As Double

            Select Case etan1
                Case 0
                    dx = startPt.x
                    dy = startPt.y
                    dz = startPt.z
                Case 1
                    dx = endPt.x
                    dy = endPt.y
                    dz = endPt.z
            End Select

            If axisIndex = 0 Then
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb + bb0, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bo + bo0, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bo + bo0, hy, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb + bb0, hy, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb + bb0, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bo + bo0, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bo + bo0, hy, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb + bb0, hy, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
            End If
        Next

        If axisIndex = 0 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -startPt.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -endPt.x), 1)
            End If
        End If

        If axisIndex = 1 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -startPt.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -endPt.y), 1)
            End If
        End If

        GarroLor.CalcSub.AppendSolid(pt, solids, index_shape)

        ' Web. Its width position depends on SideHold and is compared directly with "R" here,
        ' without RemoveSpaces.
        For etan1 As Integer = 0 To 1

            Dim dx As Double
            Dim dy As Double
            Dim dz As Double

            Select Case etan1
                Case 0
                    dx = startPt.x
                    dy = startPt.y
                    dz = startPt.z
                Case 1
                    dx = endPt.x
                    dy = endPt.y
                    dz = endPt.z
            End Select

            If axisIndex = 0 Then
                ' "R" branch: width from bb + bb0 - tw to bb + bb0. With bb0 = -(bb - tw/2) that
                ' is -tw/2 to tw/2, e.g. -3 to 3, so the web sits under the flange's positive edge
                ' at 3.
                If member.SideHold = "R" Then
                    GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bb + bb0, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bb + bb0 - tw, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bb + bb0 - tw, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, bb + bb0, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
                Else
                    ' Other SideHold values: width from -bb + bb0 to -bb + bb0 + tw. A positive
                    ' shift gives -tw/2 to tw/2 at the flange's negative edge. A blank SideHold
                    ' (bb0 = 0) gives -bb to -bb + tw, e.g. -50 to -44, the left edge of the
                    ' centred flanges.
                    GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb + bb0, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb + bb0 + tw, -hi + tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb + bb0 + tw, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointOffset(dx, dy, dz, -bb + bb0, hy - tf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
                End If
            Else
                If member.SideHold = "R" Then
                    GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bb + bb0, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bb + bb0 - tw, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bb + bb0 - tw, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, bb + bb0, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
                Else
                    GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb + bb0, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(1 + etan1 * 4).x, pt(1 + etan1 * 4).y, pt(1 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb + bb0 + tw, -hi + tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(2 + etan1 * 4).x, pt(2 + etan1 * 4).y, pt(2 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb + bb0 + tw, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(3 + etan1 * 4).x, pt(3 + etan1 * 4).y, pt(3 + etan1 * 4).z)
                    GarroLor.CalcSub.TransformPointReversed(dx, dy, dz, -bb + bb0, hy - tf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pt(4 + etan1 * 4).x, pt(4 + etan1 * 4).y, pt(4 + etan1 * 4).z)
                End If
            End If
        Next

        ' The same optional end cuts as for the flanges, applied to the recomputed web points.
        If axisIndex = 0 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -startPt.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(1, 0, 0, -endPt.x), 1)
            End If
        End If

        If axisIndex = 1 Then
            If (cutFlags And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -startPt.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pt, New GarroLor.CoordTool.Plane3D(0, 1, 0, -endPt.y), 1)
            End If
        End If

        ' Third and last solid: the web.
        GarroLor.CalcSub.AppendSolid(pt, solids, index_shape)

    End Sub

End Class
End Namespace
