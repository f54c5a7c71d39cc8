Imports GarroLor.FileFormat
Imports GarroLor.CoordTool
Namespace App.Geometry
Partial Friend Class SolidBuilder

    ''' <summary>
    ''' Builds an angle-shaped member as two rectangular prisms. The first is a strip P3 deep across
    ''' the full width P2 at the top of the section. The second is a strip P3 wide down the
    ''' negative-width edge beneath it. Both prisms use the same endpoints, directions and mode, and
    ''' are appended to solids in that order. solids is ByRef, so an array reassigned during the
    ''' call is seen by the caller.
    ''' </summary>
    Private Shared Sub BuildHalfWidthSolid(startPoint As Point3D, endPoint As Point3D, reverseDir As Vector3D, offsetDir As Vector3D, upDir As Vector3D, mode As Integer, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        ' KeiVec fills this triple from the start and end coordinates. It is computed once and
        ' passed as the vector of every end plane below, so all planes in this method share one
        ' orientation.
        Dim vecX As Double, vecY As Double, vecZ As Double
        KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ)
        ' Section sizes come from the shared BRACS.Shape fields, not from parameters, so those
        ' fields must hold the current member's values when this runs. Example: P1 = 100, P2 = 60,
        ' P3 = 5 gives halfHeight 50, halfWidth 30 and thickness 5. The two strips then span width
        ' -30..30 at height 45..50, and width -30..-25 at height -50..45.
        Dim halfHeight = GarroLor.FileFormat.BRACS.Shape.P1 / 2
        Dim halfWidth = GarroLor.FileFormat.BRACS.Shape.P2 / 2
        Dim thickness = GarroLor.FileFormat.BRACS.Shape.P3

        ' Nine slots are allocated, but the loops write only slots 1 to 8. Slots 1 to 4 hold the
        ' corners at the start point and slots 5 to 8 the matching corners at the end point, so
        ' slot k and slot k + 4 are the same section corner at opposite ends. Each slot gets its
        ' own Point3D before its x, y and z fields are passed as output arguments.
        Dim pts(8) As GarroLor.CoordTool.Point3D
        For idx As Integer = 0 To 8
            pts(idx) = New GarroLor.CoordTool.Point3D
        Next

        Dim baseX1 As Double, baseY1 As Double, baseZ1 As Double
        Dim side1 As Integer
        ' Pass 0 builds corners around startPoint and pass 1 around endPoint. The index 1 + side1
        ' * 4 maps pass 0 to slots 1..4 and pass 1 to slots 5..8, e.g. corner 3 goes to slot 3 and
        ' then slot 7.
        For side1 = 0 To 1
            Select Case side1
                Case 0
                    baseX1 = startPoint.x : baseY1 = startPoint.y : baseZ1 = startPoint.z
                Case 1
                    baseX1 = endPoint.x : baseY1 = endPoint.y : baseZ1 = endPoint.z
            End Select
            ' When mode is 0, every corner is placed with TransformPointOffset and offsetDir. Any
            ' other mode value uses TransformPointReversed and reverseDir, so only one of the two
            ' direction vectors is read per call. upDir goes to both routines. Each corner's first
            ' offset is a width-wise value and its second a height-wise value.
            If mode = 0 Then
                ' Corners run bottom-left, bottom-right, top-right, top-left in (width, height)
                ' offsets. Here they go from (-halfWidth, halfHeight - thickness) round to
                ' (-halfWidth, halfHeight). Every block in this file lists its corners in this
                ' same order.
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, -halfWidth, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side1 * 4).x, pts(1 + side1 * 4).y, pts(1 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, halfWidth, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side1 * 4).x, pts(2 + side1 * 4).y, pts(2 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, halfWidth, halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side1 * 4).x, pts(3 + side1 * 4).y, pts(3 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, -halfWidth, halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side1 * 4).x, pts(4 + side1 * 4).y, pts(4 + side1 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, -halfWidth, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side1 * 4).x, pts(1 + side1 * 4).y, pts(1 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, halfWidth, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side1 * 4).x, pts(2 + side1 * 4).y, pts(2 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, halfWidth, halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side1 * 4).x, pts(3 + side1 * 4).y, pts(3 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, -halfWidth, halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side1 * 4).x, pts(4 + side1 * 4).y, pts(4 + side1 * 4).z)
            End If
        Next

        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        ' The two ProjectPointsToPlane calls use planes through startPoint and endPoint, built
        ' with the same vecX, vecY, vecZ. Their final arguments, 0 and 1, match the two side
        ' passes above. Projection runs only after both passes have filled all eight slots, and
        ' before pts is handed to AppendSolid.
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)

        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)


        ' Second prism. The same pts array is refilled, so this block must rewrite all eight slots
        ' before the next projection and append. Otherwise, values left from the top strip would
        ' still be in pts.
        Dim baseX2 As Double, baseY2 As Double, baseZ2 As Double
        Dim side2 As Integer
        For side2 = 0 To 1
            Select Case side2
                Case 0
                    baseX2 = startPoint.x : baseY2 = startPoint.y : baseZ2 = startPoint.z
                Case 1
                    baseX2 = endPoint.x : baseY2 = endPoint.y : baseZ2 = endPoint.z
            End Select
            If mode = 0 Then
                ' Side strip: width offsets -halfWidth to -halfWidth + thickness, height offsets
                ' -halfHeight to halfHeight - thickness. It stops exactly where the top strip
                ' starts, so the two prisms meet along that line without overlapping. With the
                ' example sizes it covers width -30..-25 and height -50..45.
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, -halfWidth, -halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side2 * 4).x, pts(1 + side2 * 4).y, pts(1 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, -halfWidth + thickness, -halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side2 * 4).x, pts(2 + side2 * 4).y, pts(2 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, -halfWidth + thickness, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side2 * 4).x, pts(3 + side2 * 4).y, pts(3 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, -halfWidth, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side2 * 4).x, pts(4 + side2 * 4).y, pts(4 + side2 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, -halfWidth, -halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side2 * 4).x, pts(1 + side2 * 4).y, pts(1 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, -halfWidth + thickness, -halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side2 * 4).x, pts(2 + side2 * 4).y, pts(2 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, -halfWidth + thickness, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side2 * 4).x, pts(3 + side2 * 4).y, pts(3 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, -halfWidth, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side2 * 4).x, pts(4 + side2 * 4).y, pts(4 + side2 * 4).z)
            End If
        Next

        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        ' Same projection and append as for the top strip. This adds the method's second and last
        ' solid, so the order is top strip, then side strip.
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)

        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)

    End Sub

    ''' <summary>
    ''' Builds a tee-shaped member from four prisms that mirror each other about width offset 0. A
    ''' top strip and a web strip come first on the negative side, then the same pair on the
    ''' positive side. Each half uses the full P2 as its width, so the top spans 2 * P2 overall and
    ''' the two webs together are 2 * P3 thick. Four solids are appended to solids in block order.
    ''' </summary>
    Private Shared Sub BuildFullWidthSolid(startPoint As Point3D, endPoint As Point3D, reverseDir As Vector3D, offsetDir As Vector3D, upDir As Vector3D, mode As Integer, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        Dim vecX As Double, vecY As Double, vecZ As Double
        ' As in the half-width builder, this one KeiVec result serves as the vector of every end
        ' plane, for all four prisms.
        KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ)
        Dim halfHeight = GarroLor.FileFormat.BRACS.Shape.P1 / 2
        ' Unlike the half-width builder, P2 is not halved here. Example: P1 = 100, P2 = 60, P3 = 5
        ' gives a top from -60 to 60 at height 45..50, made of the pieces -60..0 and 0..60. The
        ' webs sit at -5..0 and 0..5, from height -50 to 45.
        Dim width = GarroLor.FileFormat.BRACS.Shape.P2
        Dim thickness = GarroLor.FileFormat.BRACS.Shape.P3

        'ｱｸｽﾗｲﾄの頂点の座標を求める
        Dim pts(8) As GarroLor.CoordTool.Point3D
        For idx As Integer = 0 To 8
            pts(idx) = New GarroLor.CoordTool.Point3D
        Next

        Dim baseX1 As Double, baseY1 As Double, baseZ1 As Double
        Dim side1 As Integer
        ' First prism: the negative-side top strip. Width offsets run from -width to 0 and height
        ' offsets from halfHeight - thickness to halfHeight. Corners follow the same bottom-left,
        ' bottom-right, top-right, top-left order as elsewhere.
        For side1 = 0 To 1
            Select Case side1
                Case 0
                    baseX1 = startPoint.x : baseY1 = startPoint.y : baseZ1 = startPoint.z
                Case 1
                    baseX1 = endPoint.x : baseY1 = endPoint.y : baseZ1 = endPoint.z
            End Select
            If mode = 0 Then
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, -width, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side1 * 4).x, pts(1 + side1 * 4).y, pts(1 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, 0, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side1 * 4).x, pts(2 + side1 * 4).y, pts(2 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, 0, halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side1 * 4).x, pts(3 + side1 * 4).y, pts(3 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, -width, halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side1 * 4).x, pts(4 + side1 * 4).y, pts(4 + side1 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, -width, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side1 * 4).x, pts(1 + side1 * 4).y, pts(1 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, 0, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side1 * 4).x, pts(2 + side1 * 4).y, pts(2 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, 0, halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side1 * 4).x, pts(3 + side1 * 4).y, pts(3 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, -width, halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side1 * 4).x, pts(4 + side1 * 4).y, pts(4 + side1 * 4).z)
            End If
        Next

        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        ' The start and end planes are rebuilt from startPoint, endPoint and the shared vector for
        ' each later prism, so all four solids end on the same pair of planes.
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)

        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)

        ' Second prism: the negative-side web, with width offsets -thickness to 0 and height
        ' offsets -halfHeight to halfHeight - thickness. Its top edge meets the underside of the
        ' first strip, and its right face sits at width offset 0.
        Dim baseX2 As Double, baseY2 As Double, baseZ2 As Double
        Dim side2 As Integer
        For side2 = 0 To 1
            Select Case side2
                Case 0
                    baseX2 = startPoint.x : baseY2 = startPoint.y : baseZ2 = startPoint.z
                Case 1
                    baseX2 = endPoint.x : baseY2 = endPoint.y : baseZ2 = endPoint.z
            End Select
            If mode = 0 Then
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, -thickness, -halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side2 * 4).x, pts(1 + side2 * 4).y, pts(1 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, 0, -halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side2 * 4).x, pts(2 + side2 * 4).y, pts(2 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, 0, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side2 * 4).x, pts(3 + side2 * 4).y, pts(3 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, -thickness, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side2 * 4).x, pts(4 + side2 * 4).y, pts(4 + side2 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, -thickness, -halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side2 * 4).x, pts(1 + side2 * 4).y, pts(1 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, 0, -halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side2 * 4).x, pts(2 + side2 * 4).y, pts(2 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, 0, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side2 * 4).x, pts(3 + side2 * 4).y, pts(3 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, -thickness, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side2 * 4).x, pts(4 + side2 * 4).y, pts(4 + side2 * 4).z)
            End If
        Next

        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)

        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)

        ' Third prism: the mirror of the first, with width offsets 0 to width in the same height
        ' band. It shares the edge at width 0 with the first strip, so the top is built as two
        ' abutting pieces rather than one.
        Dim baseX3 As Double, baseY3 As Double, baseZ3 As Double
        Dim side3 As Integer
        For side3 = 0 To 1
            Select Case side3
                Case 0
                    baseX3 = startPoint.x : baseY3 = startPoint.y : baseZ3 = startPoint.z
                Case 1
                    baseX3 = endPoint.x : baseY3 = endPoint.y : baseZ3 = endPoint.z
            End Select
            If mode = 0 Then
                GarroLor.CalcSub.TransformPointOffset(baseX3, baseY3, baseZ3, 0, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side3 * 4).x, pts(1 + side3 * 4).y, pts(1 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX3, baseY3, baseZ3, width, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side3 * 4).x, pts(2 + side3 * 4).y, pts(2 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX3, baseY3, baseZ3, width, halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side3 * 4).x, pts(3 + side3 * 4).y, pts(3 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX3, baseY3, baseZ3, 0, halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side3 * 4).x, pts(4 + side3 * 4).y, pts(4 + side3 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX3, baseY3, baseZ3, 0, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side3 * 4).x, pts(1 + side3 * 4).y, pts(1 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX3, baseY3, baseZ3, width, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side3 * 4).x, pts(2 + side3 * 4).y, pts(2 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX3, baseY3, baseZ3, width, halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side3 * 4).x, pts(3 + side3 * 4).y, pts(3 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX3, baseY3, baseZ3, 0, halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side3 * 4).x, pts(4 + side3 * 4).y, pts(4 + side3 * 4).z)
            End If
        Next

        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)

        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)

        ' Fourth prism: the mirror of the second, with width offsets 0 to thickness over the same
        ' height band. It completes a web of total thickness 2 * thickness centred on width offset
        ' 0.
        Dim baseX4 As Double, baseY4 As Double, baseZ4 As Double
        Dim side4 As Integer
        For side4 = 0 To 1
            Select Case side4
                Case 0
                    baseX4 = startPoint.x : baseY4 = startPoint.y : baseZ4 = startPoint.z
                Case 1
                    baseX4 = endPoint.x : baseY4 = endPoint.y : baseZ4 = endPoint.z
            End Select
            If mode = 0 Then
                GarroLor.CalcSub.TransformPointOffset(baseX4, baseY4, baseZ4, 0, -halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side4 * 4).x, pts(1 + side4 * 4).y, pts(1 + side4 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX4, baseY4, baseZ4, thickness, -halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side4 * 4).x, pts(2 + side4 * 4).y, pts(2 + side4 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX4, baseY4, baseZ4, thickness, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side4 * 4).x, pts(3 + side4 * 4).y, pts(3 + side4 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX4, baseY4, baseZ4, 0, halfHeight - thickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side4 * 4).x, pts(4 + side4 * 4).y, pts(4 + side4 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX4, baseY4, baseZ4, 0, -halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side4 * 4).x, pts(1 + side4 * 4).y, pts(1 + side4 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX4, baseY4, baseZ4, thickness, -halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side4 * 4).x, pts(2 + side4 * 4).y, pts(2 + side4 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX4, baseY4, baseZ4, thickness, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side4 * 4).x, pts(3 + side4 * 4).y, pts(3 + side4 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX4, baseY4, baseZ4, 0, halfHeight - thickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side4 * 4).x, pts(4 + side4 * 4).y, pts(4 + side4 * 4).z)
            End If
        Next
        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        ' Last projection and append, which adds the fourth solid of this method.
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)
        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)

    End Sub

    ''' <summary>
    ''' Builds an I-shaped member from three prisms. A bottom flange and a top flange each span the
    ''' full width P2 and are P4 deep. A web of thickness P3, centred on width offset 0, fills the
    ''' height between them. The solids are appended in the order bottom flange, top flange, web.
    ''' </summary>
    Private Shared Sub BuildChamferedSolid(startPoint As Point3D, endPoint As Point3D, reverseDir As Vector3D, offsetDir As Vector3D, upDir As Vector3D, mode As Integer, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        Dim vecX As Double, vecY As Double, vecZ As Double
        ' This single KeiVec result orients the end planes of all three prisms.
        KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ)
        Dim halfHeight = GarroLor.FileFormat.BRACS.Shape.P1 / 2
        Dim halfWidth = GarroLor.FileFormat.BRACS.Shape.P2 / 2
        ' Here P3 is the web thickness and P4 the flange depth, whereas the other two builders use
        ' P3 for both. Example: P1 = 200, P2 = 100, P3 = 6, P4 = 8 gives flanges at width -50..50,
        ' at heights -100..-92 and 92..100. The web sits at width -3..3 and height -92..92.
        Dim webThickness = GarroLor.FileFormat.BRACS.Shape.P3
        Dim flangeThickness = GarroLor.FileFormat.BRACS.Shape.P4
        Dim shapeP5 = GarroLor.FileFormat.BRACS.Shape.P5

        Dim pts(8) As GarroLor.CoordTool.Point3D
        For idx As Integer = 0 To 8
            pts(idx) = New GarroLor.CoordTool.Point3D
        Next

        Dim baseX1 As Double, baseY1 As Double, baseZ1 As Double
        Dim side1 As Integer
        ' First prism: the bottom flange. Width offsets run from -halfWidth to halfWidth and
        ' height offsets from -halfHeight to -halfHeight + flangeThickness. Corners follow the
        ' usual bottom-left, bottom-right, top-right, top-left order.
        For side1 = 0 To 1
            Select Case side1
                Case 0
                    baseX1 = startPoint.x : baseY1 = startPoint.y : baseZ1 = startPoint.z
                Case 1
                    baseX1 = endPoint.x : baseY1 = endPoint.y : baseZ1 = endPoint.z
            End Select
            If mode = 0 Then
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, -halfWidth, -halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side1 * 4).x, pts(1 + side1 * 4).y, pts(1 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, halfWidth, -halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side1 * 4).x, pts(2 + side1 * 4).y, pts(2 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, halfWidth, -halfHeight + flangeThickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side1 * 4).x, pts(3 + side1 * 4).y, pts(3 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX1, baseY1, baseZ1, -halfWidth, -halfHeight + flangeThickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side1 * 4).x, pts(4 + side1 * 4).y, pts(4 + side1 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, -halfWidth, -halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side1 * 4).x, pts(1 + side1 * 4).y, pts(1 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, halfWidth, -halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side1 * 4).x, pts(2 + side1 * 4).y, pts(2 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, halfWidth, -halfHeight + flangeThickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side1 * 4).x, pts(3 + side1 * 4).y, pts(3 + side1 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX1, baseY1, baseZ1, -halfWidth, -halfHeight + flangeThickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side1 * 4).x, pts(4 + side1 * 4).y, pts(4 + side1 * 4).z)
            End If
        Next

        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        ' As in the other blocks, both end projections must come after the two corner passes and
        ' before the append, because each receives the whole pts array.
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)

        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)

        ' Second prism: the top flange, the mirror of the first about height 0. It runs from
        ' halfHeight - flangeThickness to halfHeight across the same width.
        Dim baseX2 As Double, baseY2 As Double, baseZ2 As Double
        Dim side2 As Integer
        For side2 = 0 To 1
            Select Case side2
                Case 0
                    baseX2 = startPoint.x : baseY2 = startPoint.y : baseZ2 = startPoint.z
                Case 1
                    baseX2 = endPoint.x : baseY2 = endPoint.y : baseZ2 = endPoint.z
            End Select
            If mode = 0 Then
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, -halfWidth, halfHeight - flangeThickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side2 * 4).x, pts(1 + side2 * 4).y, pts(1 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, halfWidth, halfHeight - flangeThickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side2 * 4).x, pts(2 + side2 * 4).y, pts(2 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, halfWidth, halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side2 * 4).x, pts(3 + side2 * 4).y, pts(3 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX2, baseY2, baseZ2, -halfWidth, halfHeight, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side2 * 4).x, pts(4 + side2 * 4).y, pts(4 + side2 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, -halfWidth, halfHeight - flangeThickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side2 * 4).x, pts(1 + side2 * 4).y, pts(1 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, halfWidth, halfHeight - flangeThickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side2 * 4).x, pts(2 + side2 * 4).y, pts(2 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, halfWidth, halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side2 * 4).x, pts(3 + side2 * 4).y, pts(3 + side2 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX2, baseY2, baseZ2, -halfWidth, halfHeight, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side2 * 4).x, pts(4 + side2 * 4).y, pts(4 + side2 * 4).z)
            End If
        Next

        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)

        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)

        ' Third prism: the web. It runs from the top of the bottom flange to the underside of the
        ' top flange, so it touches both without overlapping them.
        Dim baseX3 As Double, baseY3 As Double, baseZ3 As Double
        Dim side3 As Integer
        For side3 = 0 To 1
            Select Case side3
                Case 0
                    baseX3 = startPoint.x : baseY3 = startPoint.y : baseZ3 = startPoint.z
                Case 1
                    baseX3 = endPoint.x : baseY3 = endPoint.y : baseZ3 = endPoint.z
            End Select
            If mode = 0 Then
                ' The web is centred by splitting webThickness evenly, from -webThickness / 2 to
                ' webThickness / 2; with webThickness 6 that is -3 to 3. Only its height limits
                ' depend on flangeThickness.
                GarroLor.CalcSub.TransformPointOffset(baseX3, baseY3, baseZ3, -webThickness / 2, -halfHeight + flangeThickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side3 * 4).x, pts(1 + side3 * 4).y, pts(1 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX3, baseY3, baseZ3, webThickness / 2, -halfHeight + flangeThickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side3 * 4).x, pts(2 + side3 * 4).y, pts(2 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX3, baseY3, baseZ3, webThickness / 2, halfHeight - flangeThickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side3 * 4).x, pts(3 + side3 * 4).y, pts(3 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointOffset(baseX3, baseY3, baseZ3, -webThickness / 2, halfHeight - flangeThickness, offsetDir.x, offsetDir.y, offsetDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side3 * 4).x, pts(4 + side3 * 4).y, pts(4 + side3 * 4).z)
            Else
                GarroLor.CalcSub.TransformPointReversed(baseX3, baseY3, baseZ3, -webThickness / 2, -halfHeight + flangeThickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(1 + side3 * 4).x, pts(1 + side3 * 4).y, pts(1 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX3, baseY3, baseZ3, webThickness / 2, -halfHeight + flangeThickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(2 + side3 * 4).x, pts(2 + side3 * 4).y, pts(2 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX3, baseY3, baseZ3, webThickness / 2, halfHeight - flangeThickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(3 + side3 * 4).x, pts(3 + side3 * 4).y, pts(3 + side3 * 4).z)
                GarroLor.CalcSub.TransformPointReversed(baseX3, baseY3, baseZ3, -webThickness / 2, halfHeight - flangeThickness, reverseDir.x, reverseDir.y, reverseDir.z, upDir.x, upDir.y, upDir.z, pts(4 + side3 * 4).x, pts(4 + side3 * 4).y, pts(4 + side3 * 4).z)
            End If
        Next

        '座標変換1
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vecX, vecY, vecZ), 0)
        ' Final projection and append, after which the method has added its three solids.
        GarroLor.CalcSub.ProjectPointsToPlane(pts, New GarroLor.CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vecX, vecY, vecZ), 1)

        'ポリゴンへ投げ込む
        GarroLor.CalcSub.AppendSolid(pts, solids, 0)

    End Sub

End Class
End Namespace
