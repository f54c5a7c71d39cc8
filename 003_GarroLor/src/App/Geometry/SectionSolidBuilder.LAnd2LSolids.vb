' Builds rectangular plate solids that model a girder section swept straight from startPoint to
' endPoint, either as one plate with one web or as two plate halves with two webs. Each method
' picks its section sizes from FileFormat.GirderGroupSettings by shapeKind. For each plate it
' fills the shared corner array t for both ends and trims those ends against planes when the flags
' ask for it. It then hands t to CalcSub.AppendSolid, and the same array is refilled for the next
' plate. The order in each plate is always fill, then trim, then append.
Imports GarroLor

Namespace App.Geometry
Partial Friend Class SectionSolidBuilder

    ''' <summary>
    ''' Builds two solids for type shapeKind between startPoint and endPoint: a top plate BB wide centred on the line, and
    ''' one web of thickness TW hanging from its left edge. direction selects the transform and the trimming
    ''' planes, cutFlags holds the end-trim flags, and each solid is appended to solids.
    ''' </summary>
    Private Shared Sub BuildHalfWidthSectionSolids(ByVal startPoint As CoordTool.Point3D, ByVal endPoint As CoordTool.Point3D, ByVal frontVec As CoordTool.Vector3D, ByVal rightVec As CoordTool.Vector3D, ByVal upVec As CoordTool.Vector3D, ByVal direction As Integer, ByVal shapeKind As Integer, ByVal cutFlags As Integer, ByRef solids() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)

        Dim vnx As Double, vny As Double, vnz As Double

        ' KeiVec fills vnx, vny and vnz from the two end points. Nothing later in this method
        ' reads them.
        CoordTool.KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, vnx, vny, vnz)

        ' All section offsets are measured from the start and end points. YC is the height of the
        ' plate's top face. Z2 is how far the web reaches below the line. DD is the horizontal
        ' extent of the plate on each side. TWC serves as both the plate thickness and the web
        ' width.
        Dim YC As Double, Z2 As Double, DD As Double, TWC As Double, n1 As Integer

        ' Any shapeKind other than 1, 2 or 3 leaves every dimension and n1 at zero, so zero-size solids
        ' are still appended.
        Select Case shapeKind
            Case 1
                ' For example, with CShape HH = 600 this gives YC = 300 and Z2 = 300. The section
                ' then spans 300 above the line to 300 below it, a total depth of HH.
                YC = FileFormat.GirderGroupSettings.CShape.HH / 2
                Z2 = YC
                DD = FileFormat.GirderGroupSettings.CShape.BB / 2
                TWC = FileFormat.GirderGroupSettings.CShape.TW
                n1 = 2
            Case 2
                YC = FileFormat.GirderGroupSettings.CShape.HH / 2
                ' The plate top stays at the CShape level, and any extra LShape depth is added
                ' below. With CShape HH = 600 and LShape HH = 700, YC = 300 and Z2 = 300 + 100 =
                ' 400. The web bottom then sits 100 lower than in case 1.
                Z2 = YC + (FileFormat.GirderGroupSettings.LShape.HH - FileFormat.GirderGroupSettings.CShape.HH)
                DD = FileFormat.GirderGroupSettings.LShape.BB / 2
                TWC = FileFormat.GirderGroupSettings.LShape.TW
                n1 = 1
            Case 3
                YC = FileFormat.GirderGroupSettings.CShape.HH / 2
                ' This works the same as case 2, but it uses the RShape depth, width and
                ' thickness. n1 is passed unchanged to every AppendSolid call below, so all solids
                ' from one call share it.
                Z2 = YC + (FileFormat.GirderGroupSettings.RShape.HH - FileFormat.GirderGroupSettings.CShape.HH)
                DD = FileFormat.GirderGroupSettings.RShape.BB / 2
                TWC = FileFormat.GirderGroupSettings.RShape.TW
                n1 = 3
        End Select

        ' Only indices 1 to 8 are used: 1 to 4 are the section corners at startPoint and 5 to 8 the same
        ' corners at endPoint. Each plate keeps the same corner order at both ends, so every start vertex
        ' lines up with the vertex four places later.
        Dim t(8) As CoordTool.Point3D, i2 As Integer
        ' Each slot gets its own Point3D before the transform calls below write into its x, y and
        ' z fields.
        For i2 = 0 To 8
            t(i2) = New CoordTool.Point3D
        Next

        Dim n2 As Integer, xc As Double, yc1 As Double, zc As Double
        ' The pass with n2 = 0 works at startPoint and writes slots 1 to 4. The pass with n2 = 1
        ' works at endPoint and writes slots 5 to 8, because of the n2 * 4 offset in every index.
        For n2 = 0 To 1

            Select Case n2
                Case 0
                    xc = startPoint.x
                    yc1 = startPoint.y
                    zc = startPoint.z
                Case 1
                    xc = endPoint.x
                    yc1 = endPoint.y
                    zc = endPoint.z
            End Select

            ' direction = 0 places corners with TransformPointOffset along rightVec; any other direction uses
            ' TransformPointReversed along frontVec. Both use upVec. Only direction = 0 and direction = 1 get end trims, so
            ' any other non-zero direction builds the solids untrimmed.
            If direction = 0 Then
                ' Corners run bottom-left, bottom-right, top-right, top-left in section
                ' coordinates. With BB = 300, TW = 12 and HH = 600, the plate spans -150 to +150
                ' across and 288 to 300 up.
                Call CalcSub.TransformPointOffset(xc, yc1, zc, -DD, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(1 + n2 * 4).x, t(1 + n2 * 4).y, t(1 + n2 * 4).z)
                Call CalcSub.TransformPointOffset(xc, yc1, zc, DD, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(2 + n2 * 4).x, t(2 + n2 * 4).y, t(2 + n2 * 4).z)
                Call CalcSub.TransformPointOffset(xc, yc1, zc, DD, YC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(3 + n2 * 4).x, t(3 + n2 * 4).y, t(3 + n2 * 4).z)
                Call CalcSub.TransformPointOffset(xc, yc1, zc, -DD, YC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(4 + n2 * 4).x, t(4 + n2 * 4).y, t(4 + n2 * 4).z)
            Else
                ' These are the same four section offsets as the direction = 0 branch, so the
                ' corner order is the same. Only the transform and the axis vector change.
                Call CalcSub.TransformPointReversed(xc, yc1, zc, -DD, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(1 + n2 * 4).x, t(1 + n2 * 4).y, t(1 + n2 * 4).z)
                Call CalcSub.TransformPointReversed(xc, yc1, zc, DD, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(2 + n2 * 4).x, t(2 + n2 * 4).y, t(2 + n2 * 4).z)
                Call CalcSub.TransformPointReversed(xc, yc1, zc, DD, YC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(3 + n2 * 4).x, t(3 + n2 * 4).y, t(3 + n2 * 4).z)
                Call CalcSub.TransformPointReversed(xc, yc1, zc, -DD, YC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(4 + n2 * 4).x, t(4 + n2 * 4).y, t(4 + n2 * 4).z)
            End If

        Next

        ' Bit 1 of cutFlags trims the startPoint end and bit 2 the endPoint end, each with a vertical plane through that
        ' end point. That plane is x = const when direction is 0 and y = const when direction is 1. The plane
        ' through startPoint is paired with 0 and the one through endPoint with 1, matching the point groups.
        If direction = 0 Then

            ' The fourth plane value is the negated coordinate, so the plane is x = startPoint.x.
            ' For example, startPoint.x = 2500 gives 1·x − 2500 = 0. The last argument, 0, limits
            ' the projection to the startPoint corner group.
            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -startPoint.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -endPoint.x), 1)
            End If

        End If

        ' This is a separate If, not an ElseIf. Because direction cannot be 0 and 1 at once, at
        ' most one of the two trim blocks runs.
        If direction = 1 Then

            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -startPoint.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -endPoint.y), 1)
            End If

        End If

        ' The top plate is appended first. After this, t is reused, and the loop below rewrites
        ' all eight corners for the web.
        Call CalcSub.AppendSolid(t, solids, n1)

        Dim n3 As Integer, xc1 As Double, yc2 As Double, zc1 As Double
        ' Every slot from 1 to 8 is rewritten here. If a corner is added or removed, both end
        ' groups must still be filled, or values from the plate would remain in t.
        For n3 = 0 To 1

            Select Case n3
                Case 0
                    xc1 = startPoint.x
                    yc2 = startPoint.y
                    zc1 = startPoint.z
                Case 1
                    xc1 = endPoint.x
                    yc2 = endPoint.y
                    zc1 = endPoint.z
            End Select

            If direction = 0 Then
                ' The web spans -DD to -DD + TWC across and -Z2 up to YC - TWC, which is the
                ' plate's underside. With the numbers above that is -150 to -138 across and -300
                ' to 288 up, so the web meets the plate without overlapping it.
                Call CalcSub.TransformPointOffset(xc1, yc2, zc1, -DD, -Z2, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(1 + n3 * 4).x, t(1 + n3 * 4).y, t(1 + n3 * 4).z)
                Call CalcSub.TransformPointOffset(xc1, yc2, zc1, -DD + TWC, -Z2, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(2 + n3 * 4).x, t(2 + n3 * 4).y, t(2 + n3 * 4).z)
                Call CalcSub.TransformPointOffset(xc1, yc2, zc1, -DD + TWC, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(3 + n3 * 4).x, t(3 + n3 * 4).y, t(3 + n3 * 4).z)
                Call CalcSub.TransformPointOffset(xc1, yc2, zc1, -DD, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(4 + n3 * 4).x, t(4 + n3 * 4).y, t(4 + n3 * 4).z)
            Else
                Call CalcSub.TransformPointReversed(xc1, yc2, zc1, -DD, -Z2, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(1 + n3 * 4).x, t(1 + n3 * 4).y, t(1 + n3 * 4).z)
                Call CalcSub.TransformPointReversed(xc1, yc2, zc1, -DD + TWC, -Z2, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(2 + n3 * 4).x, t(2 + n3 * 4).y, t(2 + n3 * 4).z)
                Call CalcSub.TransformPointReversed(xc1, yc2, zc1, -DD + TWC, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(3 + n3 * 4).x, t(3 + n3 * 4).y, t(3 + n3 * 4).z)
                Call CalcSub.TransformPointReversed(xc1, yc2, zc1, -DD, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(4 + n3 * 4).x, t(4 + n3 * 4).y, t(4 + n3 * 4).z)
            End If

        Next

        ' The web gets the same cutFlags trims as the plate, so both solids end on the same
        ' planes.
        If direction = 0 Then

            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -startPoint.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -endPoint.x), 1)
            End If

        End If

        If direction = 1 Then

            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -startPoint.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -endPoint.y), 1)
            End If

        End If

        ' This appends the second and last solid, so each call adds two solids to solids.
        Call CalcSub.AppendSolid(t, solids, n1)

    End Sub

    ''' <summary>
    ''' Builds four solids for type shapeKind between startPoint and endPoint: two top-plate halves, each BB wide, meeting
    ''' at the centre line, and two webs of thickness TW placed back to back either side of it. With
    ''' BB = 300 and TW = 12 the top spans -300 to +300 and the webs -12 to +12.
    ''' </summary>
    Private Shared Sub BuildFullWidthSectionSolids(ByVal startPoint As CoordTool.Point3D, ByVal endPoint As CoordTool.Point3D, ByVal frontVec As CoordTool.Vector3D, ByVal rightVec As CoordTool.Vector3D, ByVal upVec As CoordTool.Vector3D, ByVal direction As Integer, ByVal shapeKind As Integer, ByVal cutFlags As Integer, ByRef solids() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)

        Dim vnx As Double, vny As Double, vnz As Double

        ' Here the vnx, vny and vnz result is used. It sets the end planes of the left web.
        CoordTool.KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, vnx, vny, vnz)

        Dim YC As Double, Z2 As Double, DD As Double, TWC As Double, n1 As Integer

        Select Case shapeKind
            Case 1
                YC = FileFormat.GirderGroupSettings.CShape.HH / 2
                Z2 = YC
                ' DD is the full BB here, not half of it as in the one-web method. Each of the two
                ' plate halves is therefore BB wide.
                DD = FileFormat.GirderGroupSettings.CShape.BB
                TWC = FileFormat.GirderGroupSettings.CShape.TW
                n1 = 2
            Case 2
                YC = FileFormat.GirderGroupSettings.CShape.HH / 2
                Z2 = YC + (FileFormat.GirderGroupSettings.LShape.HH - FileFormat.GirderGroupSettings.CShape.HH)
                DD = FileFormat.GirderGroupSettings.LShape.BB
                TWC = FileFormat.GirderGroupSettings.LShape.TW
                n1 = 1
            Case 3
                YC = FileFormat.GirderGroupSettings.CShape.HH / 2
                Z2 = YC + (FileFormat.GirderGroupSettings.RShape.HH - FileFormat.GirderGroupSettings.CShape.HH)
                DD = FileFormat.GirderGroupSettings.RShape.BB
                TWC = FileFormat.GirderGroupSettings.RShape.TW
                n1 = 3
        End Select

        Dim t(8) As CoordTool.Point3D, i2 As Integer
        For i2 = 0 To 8
            t(i2) = New CoordTool.Point3D
        Next

        Dim n2 As Integer, xc As Double, yc1 As Double, zc As Double
        For n2 = 0 To 1

            Select Case n2
                Case 0
                    xc = startPoint.x
                    yc1 = startPoint.y
                    zc = startPoint.z
                Case 1
                    xc = endPoint.x
                    yc1 = endPoint.y
                    zc = endPoint.z
            End Select

            If direction = 0 Then
                ' The left plate half runs from -DD to 0 across and from YC - TWC to YC up. Its
                ' inner edge lies on the centre line, where the right half starts.
                Call CalcSub.TransformPointOffset(xc, yc1, zc, -DD, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(1 + n2 * 4).x, t(1 + n2 * 4).y, t(1 + n2 * 4).z)
                Call CalcSub.TransformPointOffset(xc, yc1, zc, 0, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(2 + n2 * 4).x, t(2 + n2 * 4).y, t(2 + n2 * 4).z)
                Call CalcSub.TransformPointOffset(xc, yc1, zc, 0, YC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(3 + n2 * 4).x, t(3 + n2 * 4).y, t(3 + n2 * 4).z)
                Call CalcSub.TransformPointOffset(xc, yc1, zc, -DD, YC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(4 + n2 * 4).x, t(4 + n2 * 4).y, t(4 + n2 * 4).z)
            Else
                Call CalcSub.TransformPointReversed(xc, yc1, zc, -DD, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(1 + n2 * 4).x, t(1 + n2 * 4).y, t(1 + n2 * 4).z)
                Call CalcSub.TransformPointReversed(xc, yc1, zc, 0, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(2 + n2 * 4).x, t(2 + n2 * 4).y, t(2 + n2 * 4).z)
                Call CalcSub.TransformPointReversed(xc, yc1, zc, 0, YC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(3 + n2 * 4).x, t(3 + n2 * 4).y, t(3 + n2 * 4).z)
                Call CalcSub.TransformPointReversed(xc, yc1, zc, -DD, YC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(4 + n2 * 4).x, t(4 + n2 * 4).y, t(4 + n2 * 4).z)
            End If

        Next

        If direction = 0 Then

            If (cutFlags And 1) = 1 Then
                ' The same plane tests as in the one-web method are applied to each of the four
                ' plates in turn.
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -startPoint.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -endPoint.x), 1)
            End If

        End If

        If direction = 1 Then

            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -startPoint.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -endPoint.y), 1)
            End If

        End If

        ' Solids are appended in this order: left plate half, left web, right plate half, right
        ' web.
        Call CalcSub.AppendSolid(t, solids, n1)

        Dim n3 As Integer, xc1 As Double, yc2 As Double, zc1 As Double
        For n3 = 0 To 1

            Select Case n3
                Case 0
                    xc1 = startPoint.x
                    yc2 = startPoint.y
                    zc1 = startPoint.z
                Case 1
                    xc1 = endPoint.x
                    yc2 = endPoint.y
                    zc1 = endPoint.z
            End Select

            If direction = 0 Then
                ' The left web runs from -TWC to 0 across, so its right face lies on the centre
                ' line. It reaches from -Z2 up to the plate underside at YC - TWC. With HH = 600
                ' and TW = 12 that is -300 to 288.
                Call CalcSub.TransformPointOffset(xc1, yc2, zc1, -TWC, -Z2, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(1 + n3 * 4).x, t(1 + n3 * 4).y, t(1 + n3 * 4).z)
                Call CalcSub.TransformPointOffset(xc1, yc2, zc1, 0, -Z2, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(2 + n3 * 4).x, t(2 + n3 * 4).y, t(2 + n3 * 4).z)
                Call CalcSub.TransformPointOffset(xc1, yc2, zc1, 0, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(3 + n3 * 4).x, t(3 + n3 * 4).y, t(3 + n3 * 4).z)
                Call CalcSub.TransformPointOffset(xc1, yc2, zc1, -TWC, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(4 + n3 * 4).x, t(4 + n3 * 4).y, t(4 + n3 * 4).z)
            Else
                Call CalcSub.TransformPointReversed(xc1, yc2, zc1, -TWC, -Z2, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(1 + n3 * 4).x, t(1 + n3 * 4).y, t(1 + n3 * 4).z)
                Call CalcSub.TransformPointReversed(xc1, yc2, zc1, 0, -Z2, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(2 + n3 * 4).x, t(2 + n3 * 4).y, t(2 + n3 * 4).z)
                Call CalcSub.TransformPointReversed(xc1, yc2, zc1, 0, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(3 + n3 * 4).x, t(3 + n3 * 4).y, t(3 + n3 * 4).z)
                Call CalcSub.TransformPointReversed(xc1, yc2, zc1, -TWC, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(4 + n3 * 4).x, t(4 + n3 * 4).y, t(4 + n3 * 4).z)
            End If

        Next

        ' This web is always cut by the planes through startPoint and through endPoint with the normal from vnx,
        ' vny, vnz, whatever direction and cutFlags hold. The other three plates here are trimmed only by the cutFlags
        ' flags.
        Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, vnx, vny, vnz), 0)
        ' The plane through endPoint is paired with group 1, the corners at endPoint, just as the
        ' startPoint plane is paired with group 0.
        Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, vnx, vny, vnz), 1)
        ' This appends the left web. Its trims come only from the two planes above, so cutFlags
        ' and direction have no effect on it.
        Call CalcSub.AppendSolid(t, solids, n1)

        Dim n4 As Integer, xc2 As Double, yc3 As Double, zc2 As Double
        For n4 = 0 To 1

            Select Case n4
                Case 0
                    xc2 = startPoint.x
                    yc3 = startPoint.y
                    zc2 = startPoint.z
                Case 1
                    xc2 = endPoint.x
                    yc3 = endPoint.y
                    zc2 = endPoint.z
            End Select

            If direction = 0 Then
                ' The right plate half mirrors the left one from 0 to DD across, at the same
                ' height from YC - TWC to YC.
                Call CalcSub.TransformPointOffset(xc2, yc3, zc2, 0, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(1 + n4 * 4).x, t(1 + n4 * 4).y, t(1 + n4 * 4).z)
                Call CalcSub.TransformPointOffset(xc2, yc3, zc2, DD, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(2 + n4 * 4).x, t(2 + n4 * 4).y, t(2 + n4 * 4).z)
                Call CalcSub.TransformPointOffset(xc2, yc3, zc2, DD, YC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(3 + n4 * 4).x, t(3 + n4 * 4).y, t(3 + n4 * 4).z)
                Call CalcSub.TransformPointOffset(xc2, yc3, zc2, 0, YC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(4 + n4 * 4).x, t(4 + n4 * 4).y, t(4 + n4 * 4).z)
            Else
                Call CalcSub.TransformPointReversed(xc2, yc3, zc2, 0, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(1 + n4 * 4).x, t(1 + n4 * 4).y, t(1 + n4 * 4).z)
                Call CalcSub.TransformPointReversed(xc2, yc3, zc2, DD, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(2 + n4 * 4).x, t(2 + n4 * 4).y, t(2 + n4 * 4).z)
                Call CalcSub.TransformPointReversed(xc2, yc3, zc2, DD, YC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(3 + n4 * 4).x, t(3 + n4 * 4).y, t(3 + n4 * 4).z)
                Call CalcSub.TransformPointReversed(xc2, yc3, zc2, 0, YC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(4 + n4 * 4).x, t(4 + n4 * 4).y, t(4 + n4 * 4).z)
            End If

        Next

        If direction = 0 Then

            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -startPoint.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -endPoint.x), 1)
            End If

        End If

        If direction = 1 Then

            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -startPoint.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -endPoint.y), 1)
            End If

        End If

        ' This appends the right plate half, the third solid of this call.
        Call CalcSub.AppendSolid(t, solids, n1)

        Dim n5 As Integer, xc3 As Double, yc4 As Double, zc3 As Double
        For n5 = 0 To 1

            Select Case n5
                Case 0
                    xc3 = startPoint.x
                    yc4 = startPoint.y
                    zc3 = startPoint.z
                Case 1
                    xc3 = endPoint.x
                    yc4 = endPoint.y
                    zc3 = endPoint.z
            End Select

            If direction = 0 Then
                ' The right web mirrors the left one, running from 0 to TWC across. Unlike the
                ' left web, it is trimmed by the cutFlags planes below.
                Call CalcSub.TransformPointOffset(xc3, yc4, zc3, 0, -Z2, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(1 + n5 * 4).x, t(1 + n5 * 4).y, t(1 + n5 * 4).z)
                Call CalcSub.TransformPointOffset(xc3, yc4, zc3, TWC, -Z2, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(2 + n5 * 4).x, t(2 + n5 * 4).y, t(2 + n5 * 4).z)
                Call CalcSub.TransformPointOffset(xc3, yc4, zc3, TWC, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(3 + n5 * 4).x, t(3 + n5 * 4).y, t(3 + n5 * 4).z)
                Call CalcSub.TransformPointOffset(xc3, yc4, zc3, 0, YC - TWC, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, t(4 + n5 * 4).x, t(4 + n5 * 4).y, t(4 + n5 * 4).z)
            Else
                Call CalcSub.TransformPointReversed(xc3, yc4, zc3, 0, -Z2, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(1 + n5 * 4).x, t(1 + n5 * 4).y, t(1 + n5 * 4).z)
                Call CalcSub.TransformPointReversed(xc3, yc4, zc3, TWC, -Z2, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(2 + n5 * 4).x, t(2 + n5 * 4).y, t(2 + n5 * 4).z)
                Call CalcSub.TransformPointReversed(xc3, yc4, zc3, TWC, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(3 + n5 * 4).x, t(3 + n5 * 4).y, t(3 + n5 * 4).z)
                Call CalcSub.TransformPointReversed(xc3, yc4, zc3, 0, YC - TWC, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, t(4 + n5 * 4).x, t(4 + n5 * 4).y, t(4 + n5 * 4).z)
            End If

        Next

        If direction = 0 Then

            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -startPoint.x), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(1.0#, 0.0#, 0.0#, -endPoint.x), 1)
            End If

        End If

        If direction = 1 Then

            If (cutFlags And 1) = 1 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -startPoint.y), 0)
            End If

            If (cutFlags And 2) = 2 Then
                Call CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(0.0#, 1.0#, 0.0#, -endPoint.y), 1)
            End If

        End If

        ' This appends the fourth and last solid, so each call adds four solids to solids.
        Call CalcSub.AppendSolid(t, solids, n1)

    End Sub

End Class
End Namespace
