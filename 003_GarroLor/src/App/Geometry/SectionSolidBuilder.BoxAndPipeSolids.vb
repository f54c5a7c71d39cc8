Option Strict Off
Option Explicit On

Namespace App.Geometry
Partial Class SectionSolidBuilder
#Region "Member2끝단부지오메트리 설정"
    ''' <summary>
    ''' Builds four plates in this order: lower flange, upper flange, left web, right web. Each
    ''' plate goes to solids through AppendSolid. In pts, slots 1 to 4 form the start face and slots
    ''' 5 to 8 form the end face.
    ''' </summary>
    Private Shared Sub BuildShapeSolids(ByVal startPoint As GarroLor.CoordTool.Point3D, ByVal endPoint As GarroLor.CoordTool.Point3D, ByVal vecX As GarroLor.CoordTool.Vector3D, ByVal vecY As GarroLor.CoordTool.Vector3D, ByVal vecZ As GarroLor.CoordTool.Vector3D, ByVal direction As Integer, ByVal shapeType As Integer, ByVal cutEnds As Integer, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        ' The four half-sizes are offsets from the member axis point: topHalf and bottomHalf
        ' measure up and down, and leftHalf and rightHalf measure to each side. Keeping top and
        ' bottom separate lets one shape extend below the axis further than it extends above.
        Dim topHalf As Double
        Dim bottomHalf As Double
        Dim leftHalf As Double
        Dim rightHalf As Double
        Dim webThick As Double
        Dim flangeThick As Double
        ' solidFlag is handed unchanged to every AppendSolid call in this method, so all four
        ' plates of one member carry the same value: 2 for shapeType 1, 1 for shapeType 2 and 3
        ' for shapeType 3.
        Dim solidFlag As Integer
        ' A shapeType other than 1, 2 or 3 leaves every size at zero and solidFlag at 0. All
        ' plates then collapse onto the member axis points.
        Select Case shapeType
            ' shapeType 1 takes every size from CShape, so the section is symmetric. Example: HH
            ' 600 and BB 300 give topHalf and bottomHalf 300, and leftHalf and rightHalf 150.
            Case 1
                topHalf = GarroLor.FileFormat.GirderGroupSettings.CShape.HH / 2#
                bottomHalf = topHalf
                leftHalf = GarroLor.FileFormat.GirderGroupSettings.CShape.BB / 2#
                rightHalf = leftHalf
                webThick = GarroLor.FileFormat.GirderGroupSettings.CShape.TW
                flangeThick = GarroLor.FileFormat.GirderGroupSettings.CShape.TF
                solidFlag = 2
            Case 2
                topHalf = GarroLor.FileFormat.GirderGroupSettings.CShape.HH / 2#
                ' Deeper shapes keep the top flange level with the CShape top and extend downward
                ' only. Example: CShape.HH 600 and LShape.HH 700 give topHalf 300 and bottomHalf
                ' 300 + 100 = 400.
                bottomHalf = topHalf + (GarroLor.FileFormat.GirderGroupSettings.LShape.HH - GarroLor.FileFormat.GirderGroupSettings.CShape.HH)
                ' Width and both thicknesses come from LShape alone. Only the vertical placement
                ' mixes CShape and LShape values.
                leftHalf = GarroLor.FileFormat.GirderGroupSettings.LShape.BB / 2#
                rightHalf = GarroLor.FileFormat.GirderGroupSettings.LShape.BB / 2#
                webThick = GarroLor.FileFormat.GirderGroupSettings.LShape.TW
                flangeThick = GarroLor.FileFormat.GirderGroupSettings.LShape.TF
                solidFlag = 1
            Case 3
                topHalf = GarroLor.FileFormat.GirderGroupSettings.CShape.HH / 2#
                ' This follows the shapeType 2 rule with RShape. Example: CShape.HH 600 and
                ' RShape.HH 500 give bottomHalf 300 - 100 = 200, so the bottom rises toward the
                ' axis while the top stays at 300.
                bottomHalf = topHalf + (GarroLor.FileFormat.GirderGroupSettings.RShape.HH - GarroLor.FileFormat.GirderGroupSettings.CShape.HH)
                leftHalf = GarroLor.FileFormat.GirderGroupSettings.RShape.BB / 2#
                rightHalf = GarroLor.FileFormat.GirderGroupSettings.RShape.BB / 2#
                webThick = GarroLor.FileFormat.GirderGroupSettings.RShape.TW
                flangeThick = GarroLor.FileFormat.GirderGroupSettings.RShape.TF
                solidFlag = 3
        End Select

        ' Index 0 is never used; the plate corners use indices 1 to 8.
        Dim pts(8) As GarroLor.CoordTool.Point3D
        ' Every slot, including the unused index 0, gets its own Point3D before the transform
        ' calls write into the .x, .y and .z fields of slots 1 to 8.
        For u As Integer = 0 To 8
            pts(u) = New GarroLor.CoordTool.Point3D()
        Next

        '하부 플랜지의 사각형
        Dim x1 As Double
        Dim y1 As Double
        Dim z1 As Double
        ' Side 0 reads startPoint and writes slots 1 to 4. Side 1 reads endPoint and writes slots
        ' 5 to 8, because the slot is corner + side * 4. Example: side 1, corner 3 gives slot 7.
        For side As Integer = 0 To 1
            Select Case side
                Case 0
                    x1 = startPoint.x
                    y1 = startPoint.y
                    z1 = startPoint.z
                Case 1
                    x1 = endPoint.x
                    y1 = endPoint.y
                    z1 = endPoint.z
            End Select
            ' Direction 0 offsets the corners along vecY and vecZ through TransformPointOffset.
            ' Any other value uses vecX and vecZ through TransformPointReversed.
            If direction = 0 Then
                ' The first offset is across the width and the second is up the height. In order,
                ' the four corners are bottom-left, bottom-right, top-right and top-left of the
                ' flange. Example: halves 150, bottomHalf 300 and flangeThick 20 give a plate from
                ' -150 to 150 across and from -300 to -280 in height.
                GarroLor.CalcSub.TransformPointOffset(x1, y1, z1, -leftHalf, -bottomHalf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x1, y1, z1, rightHalf, -bottomHalf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x1, y1, z1, rightHalf, -bottomHalf + flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x1, y1, z1, -rightHalf, -bottomHalf + flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
            Else
                ' The offsets match the direction 0 branch, but vecX takes the place of vecY as
                ' the width axis, and the corners come from TransformPointReversed.
                GarroLor.CalcSub.TransformPointReversed(x1, y1, z1, -leftHalf, -bottomHalf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x1, y1, z1, rightHalf, -bottomHalf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x1, y1, z1, rightHalf, -bottomHalf + flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x1, y1, z1, -leftHalf, -bottomHalf + flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
            End If
        Next
        ' Cuts run only after both end faces are filled, because the projection works on the whole
        ' pts array. Bit 1 of cutEnds trims the start face to the plane x = startPoint.x, and bit
        ' 2 trims the end face to x = endPoint.x. The last argument is 0 with the start plane and
        ' 1 with the end plane.
        If direction = 0 Then
            ' cutEnds is read as two independent bits. A value of 0 trims nothing, 1 trims only
            ' the start face, 2 trims only the end face, and 3 trims both. The plane (1, 0, 0,
            ' -startPoint.x) holds every point whose x equals startPoint.x.
            If (cutEnds And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            End If
            If (cutEnds And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
            End If
        End If
        ' For direction 1 the cut planes are y = startPoint.y and y = endPoint.y instead. A
        ' direction other than 0 or 1 gets no cut at all, even when cutEnds has bits set.
        If direction = 1 Then
            If (cutEnds And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            End If
            If (cutEnds And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
            End If
        End If
        ' pts is reused for the next plate after this call, so AppendSolid has to take what it
        ' needs from the eight corners during the call. The next plate overwrites every slot.
        GarroLor.CalcSub.AppendSolid(pts, solids, solidFlag)

        '상부 플랜지의 사각형
        Dim x2 As Double
        Dim y2 As Double
        Dim z2 As Double
        ' Every plate rewrites all eight points before projecting, so trims from the previous
        ' plate never carry into this one.
        For side As Integer = 0 To 1
            Select Case side
                Case 0
                    x2 = startPoint.x
                    y2 = startPoint.y
                    z2 = startPoint.z
                Case 1
                    x2 = endPoint.x
                    y2 = endPoint.y
                    z2 = endPoint.z
            End Select
            ' The upper flange lies between topHalf - flangeThick and topHalf. Example: topHalf
            ' 300 and flangeThick 20 give 280 to 300. Because topHalf always comes from CShape,
            ' this plate stays in the same place for every shapeType. Only the lower flange moves
            ' when bottomHalf grows.
            If direction = 0 Then
                GarroLor.CalcSub.TransformPointOffset(x2, y2, z2, -leftHalf, topHalf - flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x2, y2, z2, rightHalf, topHalf - flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x2, y2, z2, rightHalf, topHalf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x2, y2, z2, -leftHalf, topHalf, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
            Else
                ' The reversed branch writes the same four corners in the same order: inner-left,
                ' inner-right, outer-right, outer-left.
                GarroLor.CalcSub.TransformPointReversed(x2, y2, z2, -leftHalf, topHalf - flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x2, y2, z2, rightHalf, topHalf - flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x2, y2, z2, rightHalf, topHalf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x2, y2, z2, -leftHalf, topHalf, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
            End If
        Next
        ' This cut block repeats the lower-flange rules exactly. The upper flange gets trimmed to
        ' the same start and end planes, so its faces line up with the lower flange's faces.
        If direction = 0 Then
            If (cutEnds And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            End If
            If (cutEnds And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
            End If
        End If
        If direction = 1 Then
            If (cutEnds And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            End If
            If (cutEnds And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
            End If
        End If
        ' The upper flange is the second solid this method appends, after the lower flange.
        GarroLor.CalcSub.AppendSolid(pts, solids, solidFlag)

        '좌측 웨브의 사각형
        Dim x3 As Double
        Dim y3 As Double
        Dim z3 As Double
        ' The left web is built with the same two-sided loop and slot layout as the flanges. Only
        ' the corner offsets differ.
        For side As Integer = 0 To 1
            Select Case side
                Case 0
                    x3 = startPoint.x
                    y3 = startPoint.y
                    z3 = startPoint.z
                Case 1
                    x3 = endPoint.x
                    y3 = endPoint.y
                    z3 = endPoint.z
            End Select
            If direction = 0 Then
                ' The webs fill the height between the flanges, from -bottomHalf + flangeThick to
                ' topHalf - flangeThick. Example: both halves 300 and flangeThick 20 give a web
                ' from -280 to 280.
                GarroLor.CalcSub.TransformPointOffset(x3, y3, z3, -leftHalf, -bottomHalf + flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                ' Across the width, the web runs from -leftHalf to -leftHalf + webThick. Example:
                ' leftHalf 150 and webThick 12 give -150 to -138. The web's outer face is
                ' therefore flush with the flange edge.
                GarroLor.CalcSub.TransformPointOffset(x3, y3, z3, -leftHalf + webThick, -bottomHalf + flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x3, y3, z3, -leftHalf + webThick, topHalf - flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x3, y3, z3, -leftHalf, topHalf - flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
            Else
                ' The reversed branch keeps the same height limits, between the two flanges, so
                ' the web meets the flanges without overlapping them.
                GarroLor.CalcSub.TransformPointReversed(x3, y3, z3, -leftHalf, -bottomHalf + flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x3, y3, z3, -leftHalf + webThick, -bottomHalf + flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x3, y3, z3, -leftHalf + webThick, topHalf - flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x3, y3, z3, -leftHalf, topHalf - flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
            End If
        Next
        ' The left web is trimmed with the same cutEnds bits and planes as the flanges. This keeps
        ' all four plates ending on a shared face.
        If direction = 0 Then
            If (cutEnds And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            End If
            If (cutEnds And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
            End If
        End If
        If direction = 1 Then
            If (cutEnds And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            End If
            If (cutEnds And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
            End If
        End If
        ' The left web is the third solid appended for this member.
        GarroLor.CalcSub.AppendSolid(pts, solids, solidFlag)

        '우측 웨브의 사각형
        Dim x4 As Double
        Dim y4 As Double
        Dim z4 As Double
        ' The right web repeats the left-web loop. It takes its width from rightHalf, not
        ' leftHalf.
        For side As Integer = 0 To 1
            Select Case side
                Case 0
                    x4 = startPoint.x
                    y4 = startPoint.y
                    z4 = startPoint.z
                Case 1
                    x4 = endPoint.x
                    y4 = endPoint.y
                    z4 = endPoint.z
            End Select
            If direction = 0 Then
                ' The right web lies inside the right edge, from rightHalf - webThick to
                ' rightHalf. It mirrors the left web, which runs from -leftHalf to -leftHalf +
                ' webThick.
                GarroLor.CalcSub.TransformPointOffset(x4, y4, z4, rightHalf - webThick, -bottomHalf + flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                ' Example: rightHalf 150 and webThick 12 put this web between 138 and 150,
                ' matching the left web's -150 to -138 on the other side.
                GarroLor.CalcSub.TransformPointOffset(x4, y4, z4, rightHalf, -bottomHalf + flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x4, y4, z4, rightHalf, topHalf - flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                GarroLor.CalcSub.TransformPointOffset(x4, y4, z4, rightHalf - webThick, topHalf - flangeThick, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
            Else
                ' The reversed branch uses the same right-web offsets, with vecX as the width
                ' axis.
                GarroLor.CalcSub.TransformPointReversed(x4, y4, z4, rightHalf - webThick, -bottomHalf + flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x4, y4, z4, rightHalf, -bottomHalf + flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x4, y4, z4, rightHalf, topHalf - flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                GarroLor.CalcSub.TransformPointReversed(x4, y4, z4, rightHalf - webThick, topHalf - flangeThick, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
            End If
        Next
        ' The same trimming rules apply, so the right web ends on the same planes as the other
        ' three plates.
        If direction = 0 Then
            If (cutEnds And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(1.0, 0.0, 0.0, -startPoint.x), 0)
            End If
            If (cutEnds And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(1.0, 0.0, 0.0, -endPoint.x), 1)
            End If
        End If
        If direction = 1 Then
            If (cutEnds And 1) = 1 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(0.0, 1.0, 0.0, -startPoint.y), 0)
            End If
            If (cutEnds And 2) = 2 Then
                GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(0.0, 1.0, 0.0, -endPoint.y), 1)
            End If
        End If
        ' After this fourth append, one call has added the lower flange, upper flange, left web
        ' and right web to solids, in that order.
        GarroLor.CalcSub.AppendSolid(pts, solids, solidFlag)
    End Sub

    ''' <summary>
    ''' Appends two reference entries along the member, each with PointNum -1 and an offset stored
    ''' in PointFlag. Points 1 and 2 hold the end points, and points 3 and 4 hold the direction
    ''' taken from KeiVec. solids must already be an array, because UBound fails on Nothing.
    ''' </summary>
    Private Shared Sub AppendEdgeSolids(ByVal startPoint As GarroLor.CoordTool.Point3D, ByVal endPoint As GarroLor.CoordTool.Point3D, ByVal direction As Integer, ByVal shapeType As Integer, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        Dim dirX As Double
        Dim dirY As Double
        Dim dirZ As Double
        Dim refX As Double
        Dim refY As Double
        Dim refZ As Double
        ' These presets give dir and ref a unit vector along X for direction 0 and along Y for any
        ' other direction, before KeiVec is handed dir.
        If direction = 0 Then
            dirX = 1.0
            dirY = 0.0
            dirZ = 0.0
            refX = 1.0
            refY = 0.0
            refZ = 0.0
        Else
            dirX = 0.0
            dirY = 1.0
            dirZ = 0.0
            refX = 0.0
            refY = 1.0
            refZ = 0.0
        End If
        '---------------------------------------------------------------------
        Call GarroLor.CoordTool.KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, dirX, dirY, dirZ)
        ' ref is overwritten with dir here, so the ref presets above never reach the output.
        ' Points(3) and Points(4) of both entries always hold the same vector.
        refX = dirX
        refY = dirY
        refZ = dirZ
        Dim halfHeight As Double
        Dim webThick As Double
        ' Unlike BuildShapeSolids, the height here is half of each shape's own HH, not one based
        ' on CShape. Other shapeType values leave both halfHeight and webThick at zero.
        Select Case shapeType
            Case 1
                halfHeight = GarroLor.FileFormat.GirderGroupSettings.CShape.HH / 2#
                webThick = GarroLor.FileFormat.GirderGroupSettings.CShape.TW
            Case 2
                halfHeight = GarroLor.FileFormat.GirderGroupSettings.LShape.HH / 2#
                webThick = GarroLor.FileFormat.GirderGroupSettings.LShape.TW
            Case 3
                halfHeight = GarroLor.FileFormat.GirderGroupSettings.RShape.HH / 2#
                webThick = GarroLor.FileFormat.GirderGroupSettings.RShape.TW
        End Select
        '-------------------------------------------------
        ' 웨브 외측
        ReDim Preserve solids(UBound(solids) + 1)
        ' PointNum -1 marks the entry, and PointFlag carries the offset, not a flag bit. Example:
        ' HH 600 gives PointFlag 300.
        solids(UBound(solids)) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = halfHeight}
        ' Points(1) and Points(2) hold positions: the member's start and end points, copied field
        ' by field.
        solids(UBound(solids)).Points(1).x = startPoint.x
        solids(UBound(solids)).Points(1).y = startPoint.y
        solids(UBound(solids)).Points(1).z = startPoint.z
        solids(UBound(solids)).Points(2).x = endPoint.x
        solids(UBound(solids)).Points(2).y = endPoint.y
        solids(UBound(solids)).Points(2).z = endPoint.z
        ' Points(3) holds a direction, not a position. It is the vector left in dir after KeiVec.
        solids(UBound(solids)).Points(3).x = dirX
        solids(UBound(solids)).Points(3).y = dirY
        solids(UBound(solids)).Points(3).z = dirZ
        solids(UBound(solids)).Points(4).x = refX
        solids(UBound(solids)).Points(4).y = refY
        solids(UBound(solids)).Points(4).z = refZ
        '---------------------------------------------------------------------
        ' 웨브 중앙
        ReDim Preserve solids(UBound(solids) + 1)
        ' The offset here is smaller than the first entry's by webThick. Example: HH 600 and TW 12
        ' give 300 - 12 = 288. A shapeType outside 1 to 3 gives 0 for both entries.
        solids(UBound(solids)) = New GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = halfHeight - webThick}
        ' The second entry repeats the first entry's end points and vectors. Only PointFlag tells
        ' the two entries apart.
        solids(UBound(solids)).Points(1).x = startPoint.x
        solids(UBound(solids)).Points(1).y = startPoint.y
        solids(UBound(solids)).Points(1).z = startPoint.z
        solids(UBound(solids)).Points(2).x = endPoint.x
        solids(UBound(solids)).Points(2).y = endPoint.y
        solids(UBound(solids)).Points(2).z = endPoint.z
        solids(UBound(solids)).Points(3).x = dirX
        solids(UBound(solids)).Points(3).y = dirY
        solids(UBound(solids)).Points(3).z = dirZ
        solids(UBound(solids)).Points(4).x = refX
        solids(UBound(solids)).Points(4).y = refY
        solids(UBound(solids)).Points(4).z = refZ
    End Sub
#End Region
End Class
End Namespace
