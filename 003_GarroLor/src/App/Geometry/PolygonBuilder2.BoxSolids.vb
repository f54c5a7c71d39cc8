' Builds the steel solids of a column segment as 8-corner prisms. Each prism comes from a
' rectangle given in local x and y, placed through both the start point and the end point with the
' frame axes, so its corners 1-4 lie at the start and 5-8 at the end. The corners are then turned
' about the member by the given angles, optionally projected onto horizontal planes through the
' base points, and appended to the shared ByRef solids array. AppendSectionSolids reads the
' section pattern and shapes from the settings and chooses the builders. For pattern "C",
' AppendTrimmedSolid then splits one web where the other web crosses it, and finds both webs by
' their positions in the array.
Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat.Polygon3DArrayxStructure

Namespace App.Geometry
Partial Friend Class PolygonBuilder2

    ''' <summary>
    ''' Appends three prisms for an H section, in this order: the flange at negative y, the flange
    ''' at positive y, and the web between them. Example: depth 300, flangeWidth 150, webThickness
    ''' 10 and flangeThickness 12 give flanges at y -150..-138 and 138..150, both spanning x
    ''' -75..75, and a web at x -5..5, y -138..138. The order matters to AppendTrimmedSolid, which
    ''' takes the third solid of each call as that section's web.
    ''' </summary>
    Private Shared Sub BuildCutBoxSolids(ByVal solidType As Integer, ByVal depth As Double, ByVal flangeWidth As Double, ByVal webThickness As Double, ByVal flangeThickness As Double, ByVal rotation1 As Double, ByVal rotation2 As Double, ByVal clipFlags As Integer, ByVal basePoint1 As Point3D, ByVal basePoint2 As Point3D, ByVal axisX As Vector3D, ByVal axisY As Vector3D, ByVal axisZ As Vector3D, ByRef startPoint As Point3D, ByRef endPoint As Point3D, ByRef solids As Polygon3DSolid())
        ' One scratch array is reused for all three prisms. Slot 0 is never written after
        ' creation. Each pass overwrites slots 1-8 completely before AppendSolid reads them.
        Dim points(8) As Point3D
        Dim index As Integer
        For index = 0 To 8
            points(index) = New Point3D()
        Next

        ' Pass 0 places corners 1-4 through startPoint and pass 1 places corners 5-8 through
        ' endPoint, so corner k and corner k+4 are the same local point at the two ends.
        For index = 0 To 1
            Dim px As Double, py As Double, pz As Double
            Select Case index
                Case 0
                    px = startPoint.x
                    py = startPoint.y
                    pz = startPoint.z
                Case 1
                    px = endPoint.x
                    py = endPoint.y
                    pz = endPoint.z
            End Select
            ' The four corners go around the rectangle in a fixed order: (-x,-y), (+x,-y),
            ' (+x,+y), (-x,+y). AppendTrimmedSolid depends on this, because it treats 1-4 and 2-3
            ' as the edges that run along local y.
            CalcSub.TransformPointByRotations(px, py, pz, -flangeWidth / 2, -depth / 2, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, flangeWidth / 2, -depth / 2, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, flangeWidth / 2, -depth / 2 + flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, -flangeWidth / 2, -depth / 2 + flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index
        ' Both rotations are applied to every prism of the section. rotation1 carries the section
        ' angle and rotation2 the extra 0 or 90 degree turn, or that turn plus the side.
        CalcSub.RotatePointsAboutAxis(rotation1, startPoint, endPoint, points)
        CalcSub.RotatePointsAboutAxis(rotation2, startPoint, endPoint, points)
        ' clipFlags is a bit set. Bit 1 projects against the horizontal plane at basePoint1.z and
        ' bit 2 against basePoint2.z. For example, 3 And 1 = 1 and 3 And 2 = 2, so the value 3
        ' used by every caller in this file applies both projections. The last argument is 0 for
        ' the first plane and 1 for the second.
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        ' The same solidType is appended for every piece.
        CalcSub.AppendSolid(points, solids, solidType)

        For index = 0 To 1
            Dim qx As Double, qy As Double, qz As Double
            Select Case index
                Case 0
                    qx = startPoint.x
                    qy = startPoint.y
                    qz = startPoint.z
                Case 1
                    qx = endPoint.x
                    qy = endPoint.y
                    qz = endPoint.z
            End Select
            ' This is the flange at positive y. It mirrors the first one: y runs from depth/2 -
            ' flangeThickness to depth/2.
            CalcSub.TransformPointByRotations(qx, qy, qz, -flangeWidth / 2, depth / 2 - flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(qx, qy, qz, flangeWidth / 2, depth / 2 - flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(qx, qy, qz, flangeWidth / 2, depth / 2, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(qx, qy, qz, -flangeWidth / 2, depth / 2, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index
        CalcSub.RotatePointsAboutAxis(rotation1, startPoint, endPoint, points)
        CalcSub.RotatePointsAboutAxis(rotation2, startPoint, endPoint, points)
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        CalcSub.AppendSolid(points, solids, solidType)

        For index = 0 To 1
            Dim px As Double, py As Double, pz As Double
            Select Case index
                Case 0
                    px = startPoint.x
                    py = startPoint.y
                    pz = startPoint.z
                Case 1
                    px = endPoint.x
                    py = endPoint.y
                    pz = endPoint.z
            End Select
            ' The web fills the gap between the inner faces of the two flanges, so the three
            ' prisms touch without overlapping in local y.
            CalcSub.TransformPointByRotations(px, py, pz, -webThickness / 2, -depth / 2 + flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, webThickness / 2, -depth / 2 + flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, webThickness / 2, depth / 2 - flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, -webThickness / 2, depth / 2 - flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index
        CalcSub.RotatePointsAboutAxis(rotation1, startPoint, endPoint, points)
        CalcSub.RotatePointsAboutAxis(rotation2, startPoint, endPoint, points)
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        CalcSub.AppendSolid(points, solids, solidType)

    End Sub

    ''' <summary>
    ''' Appends four prisms for a box section: the plate at negative y, the plate at positive y,
    ''' then the left wall and the right wall between the plates. Unlike BuildCutBoxSolids it takes
    ''' a single rotation. Example: width 200, depth 300, plateThickness 20 and wallThickness 10
    ''' give plates at y -150..-130 and 130..150, and walls at x -100..-90 and 90..100, both
    ''' spanning y -130..130.
    ''' </summary>
    Private Shared Sub BuildClippedBoxSolids(ByVal solidType As Integer, ByVal width As Double, ByVal depth As Double, ByVal plateThickness As Double, ByVal wallThickness As Double, ByVal rotation As Double, ByVal clipFlags As Integer, ByVal basePoint1 As Point3D, ByVal basePoint2 As Point3D, ByVal axisX As Vector3D, ByVal axisY As Vector3D, ByVal axisZ As Vector3D, ByRef startPoint As Point3D, ByRef endPoint As Point3D, ByRef solids As Polygon3DSolid())
        Dim points(8) As Point3D

        Dim index As Integer
        For index = 0 To 8
            points(index) = New Point3D()
        Next

        For index = 0 To 1
            Dim px As Double, py As Double, pz As Double
            Select Case index
                Case 0
                    px = startPoint.x
                    py = startPoint.y
                    pz = startPoint.z
                Case 1
                    px = endPoint.x
                    py = endPoint.y
                    pz = endPoint.z
            End Select
            CalcSub.TransformPointByRotations(px, py, pz, -width / 2, -depth / 2, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, width / 2, -depth / 2, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, width / 2, -depth / 2 + plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, -width / 2, -depth / 2 + plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index
        ' A single rotation is applied here; the "B" caller passes its angle and turn already
        ' summed.
        CalcSub.RotatePointsAboutAxis(rotation, startPoint, endPoint, points)
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        CalcSub.AppendSolid(points, solids, solidType)

        For index = 0 To 1
            Dim qx As Double, qy As Double, qz As Double
            Select Case index
                Case 0
                    qx = startPoint.x
                    qy = startPoint.y
                    qz = startPoint.z
                Case 1
                    qx = endPoint.x
                    qy = endPoint.y
                    qz = endPoint.z
            End Select
            CalcSub.TransformPointByRotations(qx, qy, qz, -width / 2, depth / 2 - plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(qx, qy, qz, width / 2, depth / 2 - plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(qx, qy, qz, width / 2, depth / 2, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(qx, qy, qz, -width / 2, depth / 2, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index
        CalcSub.RotatePointsAboutAxis(rotation, startPoint, endPoint, points)
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        CalcSub.AppendSolid(points, solids, solidType)

        For index = 0 To 1
            Dim rx As Double, ry As Double, rz As Double
            Select Case index
                Case 0
                    rx = startPoint.x
                    ry = startPoint.y
                    rz = startPoint.z
                Case 1
                    rx = endPoint.x
                    ry = endPoint.y
                    rz = endPoint.z
            End Select
            ' The left wall sits inside the outer width, from -width/2 inward by wallThickness.
            ' Its y range stops at the inner faces of the plates.
            CalcSub.TransformPointByRotations(rx, ry, rz, -width / 2, -depth / 2 + plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(rx, ry, rz, -width / 2 + wallThickness, -depth / 2 + plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(rx, ry, rz, -width / 2 + wallThickness, depth / 2 - plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(rx, ry, rz, -width / 2, depth / 2 - plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index
        CalcSub.RotatePointsAboutAxis(rotation, startPoint, endPoint, points)
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        CalcSub.AppendSolid(points, solids, solidType)

        For index = 0 To 1
            Dim sx As Double, sy As Double, sz As Double
            Select Case index
                Case 0
                    sx = startPoint.x
                    sy = startPoint.y
                    sz = startPoint.z
                Case 1
                    sx = endPoint.x
                    sy = endPoint.y
                    sz = endPoint.z
            End Select
            ' The right wall mirrors the left one, running from width/2 - wallThickness to
            ' width/2.
            CalcSub.TransformPointByRotations(sx, sy, sz, width / 2 - wallThickness, -depth / 2 + plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(sx, sy, sz, width / 2, -depth / 2 + plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(sx, sy, sz, width / 2, depth / 2 - plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(sx, sy, sz, width / 2 - wallThickness, depth / 2 - plateThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index
        CalcSub.RotatePointsAboutAxis(rotation, startPoint, endPoint, points)
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        CalcSub.AppendSolid(points, solids, solidType)

    End Sub


    ''' <summary>
    ''' Appends two 4-point records that describe a section by its two end points instead of by
    ''' corners. They differ only in PointFlag, which holds half of size and half of size less
    ''' thickness. Example: size 300 and thickness 10 give 150 and 140.
    ''' </summary>
    Private Shared Sub AppendEndCapSolids(ByVal size As Double, ByVal thickness As Double, ByVal startPoint As Point3D, ByVal endPoint As Point3D, ByRef solids As Polygon3DSolid())

        ' UBound needs solids to be an allocated array. ReDim Preserve keeps the existing entries
        ' and adds two slots after the current last index.
        Dim lastIndex As Integer = UBound(solids)
        ReDim Preserve solids(lastIndex + 2)
        solids(lastIndex + 1) = New Polygon3DSolid(4)
        With solids(lastIndex + 1)
            .PointNum = -1
            ' PointNum is -1 here, while the prisms built by AppendTrimmedSolid get PointNum 8, so
            ' -1 marks this kind of record apart from the corner prisms.
            .PointFlag = size / 2
            .Points(1).x = startPoint.x
            .Points(1).y = startPoint.y
            .Points(1).z = startPoint.z
            .Points(2).x = endPoint.x
            .Points(2).y = endPoint.y
            .Points(2).z = endPoint.z
            ' Points 3 and 4 are both set to the vector (0, 0, 1) instead of to corners.
            .Points(3).x = 0
            .Points(3).y = 0
            .Points(3).z = 1
            .Points(4).x = 0
            .Points(4).y = 0
            .Points(4).z = 1
        End With

        solids(lastIndex + 2) = New Polygon3DSolid(4)
        With solids(lastIndex + 2)
            .PointNum = -1
            ' The second record repeats the end points with the value reduced by thickness.
            .PointFlag = size / 2 - thickness
            .Points(1).x = startPoint.x
            .Points(1).y = startPoint.y
            .Points(1).z = startPoint.z
            .Points(2).x = endPoint.x
            .Points(2).y = endPoint.y
            .Points(2).z = endPoint.z
            .Points(3).x = 0
            .Points(3).y = 0
            .Points(3).z = 1
            .Points(4).x = 0
            .Points(4).y = 0
            .Points(4).z = 1
        End With

    End Sub

    ''' <summary>
    ''' Appends two prisms for a T that stands off the local origin: a flange at the far end and a
    ''' stem reaching back toward the origin. Both prisms use rotation1 and rotation2. Example:
    ''' height 150, flangeThickness 12, webThickness 8 and webOffset 10 give a flange at y 138..150
    ''' and a stem at x -4..4, y 5..138.
    ''' </summary>
    Private Shared Sub BuildTrimmedBoxSolids(ByVal solidType As Integer, ByVal height As Double, ByVal flangeWidth As Double, ByVal webThickness As Double, ByVal flangeThickness As Double, ByVal webOffset As Double, ByVal rotation1 As Double, ByVal rotation2 As Double, ByVal clipFlags As Integer, ByVal basePoint1 As Point3D, ByVal basePoint2 As Point3D, ByVal axisX As Vector3D, ByVal axisY As Vector3D, ByVal axisZ As Vector3D, ByRef startPoint As Point3D, ByRef endPoint As Point3D, ByRef solids As Polygon3DSolid())
        Dim points(8) As Point3D
        Dim webBottom As Double

        Dim index As Integer
        For index = 0 To 8
            points(index) = New Point3D()
        Next

        For index = 0 To 1
            Dim px As Double, py As Double, pz As Double
            Select Case index
                Case 0
                    px = startPoint.x
                    py = startPoint.y
                    pz = startPoint.z
                Case 1
                    px = endPoint.x
                    py = endPoint.y
                    pz = endPoint.z
            End Select
            ' The flange occupies y from height - flangeThickness to height, with the full
            ' flangeWidth in x.
            CalcSub.TransformPointByRotations(px, py, pz, -flangeWidth / 2, height - flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, flangeWidth / 2, height - flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, flangeWidth / 2, height, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, -flangeWidth / 2, height, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index

        CalcSub.RotatePointsAboutAxis(rotation1, startPoint, endPoint, points)
        CalcSub.RotatePointsAboutAxis(rotation2, startPoint, endPoint, points)
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        CalcSub.AppendSolid(points, solids, solidType)

        ' A positive webOffset starts the stem at half that value instead of at y = 0. Callers
        ' pass the main part's web thickness here, so the stem begins at that web's face. Zero or
        ' a negative value keeps the stem starting on the axis.
        webBottom = 0
        If webOffset > 0 Then webBottom = webOffset / 2

        For index = 0 To 1
            Dim px As Double, py As Double, pz As Double
            Select Case index
                Case 0
                    px = startPoint.x
                    py = startPoint.y
                    pz = startPoint.z
                Case 1
                    px = endPoint.x
                    py = endPoint.y
                    pz = endPoint.z
            End Select
            ' The stem runs from webBottom up to the underside of the flange. If webBottom is at
            ' or above height - flangeThickness, the prism folds back on itself.
            CalcSub.TransformPointByRotations(px, py, pz, -webThickness / 2, webBottom, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(1 + index * 4).x, points(1 + index * 4).y, points(1 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, webThickness / 2, webBottom, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(2 + index * 4).x, points(2 + index * 4).y, points(2 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, webThickness / 2, height - flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(3 + index * 4).x, points(3 + index * 4).y, points(3 + index * 4).z)
            CalcSub.TransformPointByRotations(px, py, pz, -webThickness / 2, height - flangeThickness, axisX.x, axisX.y, axisX.z, axisY.x, axisY.y, axisY.z, points(4 + index * 4).x, points(4 + index * 4).y, points(4 + index * 4).z)
        Next index

        CalcSub.RotatePointsAboutAxis(rotation1, startPoint, endPoint, points)
        CalcSub.RotatePointsAboutAxis(rotation2, startPoint, endPoint, points)
        If (clipFlags And 1) = 1 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint1.z), 0)
        End If
        If (clipFlags And 2) = 2 Then
            CalcSub.ProjectPointsToPlane(points, New Plane3D(0, 0, 1, -basePoint2.z), 1)
        End If
        CalcSub.AppendSolid(points, solids, solidType)


    End Sub

    ''' <summary>
    ''' Splits the web of one crossing H section where the other web passes through it. The target
    ''' web is shortened to end at one face of the cutting web, and a new 8-point prism is appended
    ''' from the cutting web's other face to the target's original far end. baseIndex must be
    ''' UBound(solids) taken before the two BuildCutBoxSolids calls, so that baseIndex+3 and
    ''' baseIndex+6 are the third solid, the web, of each call.
    ''' </summary>
    Private Shared Sub AppendTrimmedSolid(ByVal baseIndex As Integer, ByRef solids As Polygon3DSolid())

        Dim planeIndex, targetIndex, corner1, corner4, corner2, corner3 As Integer
        Dim nx2, ny2, nz2, d2, nx1, ny1, nz1, d1, crossX, crossY, crossZ As Double


        ' With TOSI "X", the first web (baseIndex+3) cuts the second web (baseIndex+6). Any other
        ' value reverses the roles.
        If FileFormat.ColumnCoreSettings.TOSI = "X" Then
            planeIndex = baseIndex + 3
            targetIndex = baseIndex + 6
        Else
            planeIndex = baseIndex + 6
            targetIndex = baseIndex + 3
        End If
        ' These are the fixed corner numbers of the start-end rectangle. Adding 4 to any of them
        ' gives the matching corner at the end point.
        corner1 = 1
        corner4 = 4
        corner2 = 2
        corner3 = 3

        ' Plane 1 goes through corners 2, 3 and 7 of the cutting web, which is its face at
        ' positive local x, and returns its coefficients in nx1, ny1, nz1 and d1.
        CoordTool.CalcMartinNewell(solids(planeIndex).Points(corner2).x, solids(planeIndex).Points(corner2).y, solids(planeIndex).Points(corner2).z, solids(planeIndex).Points(corner3).x, solids(planeIndex).Points(corner3).y, solids(planeIndex).Points(corner3).z, solids(planeIndex).Points(corner3 + 4).x, solids(planeIndex).Points(corner3 + 4).y, solids(planeIndex).Points(corner3 + 4).z, nx1, ny1, nz1, d1)
        ' Plane 2 goes through corners 1, 4 and 8, the cutting web's face at negative local x.
        CoordTool.CalcMartinNewell(solids(planeIndex).Points(corner1).x, solids(planeIndex).Points(corner1).y, solids(planeIndex).Points(corner1).z, solids(planeIndex).Points(corner4).x, solids(planeIndex).Points(corner4).y, solids(planeIndex).Points(corner4).z, solids(planeIndex).Points(corner4 + 4).x, solids(planeIndex).Points(corner4 + 4).y, solids(planeIndex).Points(corner4 + 4).z, nx2, ny2, nz2, d2)
        ' The target is cut at plane 1 and the new solid starts at plane 2, the cutting solid's
        ' other face. The swap makes "Y" cut with the edge 1-4 face; other values keep the edge
        ' 2-3 face.
        If FileFormat.ColumnCoreSettings.TOSI = "Y" Then
            SwapValue(nx1, nx2)
            SwapValue(ny1, ny2)
            SwapValue(nz1, nz2)
            SwapValue(d1, d2)
        End If

        ' The new solid takes the next slot after the current end of the array. It is therefore
        ' the seventh solid after baseIndex, matching the count of 7 given for "C".
        Dim newIndex As Integer = UBound(solids) + 1
        Dim pointCount As Integer = 8
        ReDim Preserve solids(newIndex)
        solids(newIndex) = New Polygon3DSolid(pointCount)
        solids(newIndex).PointNum = pointCount
        ' The new piece inherits the target's PointFlag. Its PointNum of 8 marks it as a full
        ' corner prism.
        solids(newIndex).PointFlag = solids(targetIndex).PointFlag

        Dim half As Integer
        ' Half 0 works on the start-side corners 1-4 and half 1 on the end-side corners 5-8 with
        ' the same edges.
        For half = 0 To 1
            Dim offset As Integer
            offset = 4 * half
            ' Within each half, the new solid copies the target's corners 4 and 3 before the
            ' target's own corners are replaced further down. Reversing this order would hand the
            ' new solid the already-cut points, leaving it with zero length.
            solids(newIndex).Points(corner4 + offset).x = solids(targetIndex).Points(corner4 + offset).x
            solids(newIndex).Points(corner4 + offset).y = solids(targetIndex).Points(corner4 + offset).y
            solids(newIndex).Points(corner4 + offset).z = solids(targetIndex).Points(corner4 + offset).z
            solids(newIndex).Points(corner3 + offset).x = solids(targetIndex).Points(corner3 + offset).x
            solids(newIndex).Points(corner3 + offset).y = solids(targetIndex).Points(corner3 + offset).y
            solids(newIndex).Points(corner3 + offset).z = solids(targetIndex).Points(corner3 + offset).z
            ' Corners 1 and 2 of the new solid become the points where the target's edges 1-4 and
            ' 2-3 meet plane 2. When the call returns -1, that corner is not written here.
            If CoordTool.CalcCrossLinePlane(solids(targetIndex).Points(corner1 + offset).x, solids(targetIndex).Points(corner1 + offset).y, solids(targetIndex).Points(corner1 + offset).z, solids(targetIndex).Points(corner4 + offset).x, solids(targetIndex).Points(corner4 + offset).y, solids(targetIndex).Points(corner4 + offset).z, nx2, ny2, nz2, d2, crossX, crossY, crossZ) <> -1 Then
                solids(newIndex).Points(corner1 + offset).x = crossX
                solids(newIndex).Points(corner1 + offset).y = crossY
                solids(newIndex).Points(corner1 + offset).z = crossZ
            End If
            If CoordTool.CalcCrossLinePlane(solids(targetIndex).Points(corner2 + offset).x, solids(targetIndex).Points(corner2 + offset).y, solids(targetIndex).Points(corner2 + offset).z, solids(targetIndex).Points(corner3 + offset).x, solids(targetIndex).Points(corner3 + offset).y, solids(targetIndex).Points(corner3 + offset).z, nx2, ny2, nz2, d2, crossX, crossY, crossZ) <> -1 Then
                solids(newIndex).Points(corner2 + offset).x = crossX
                solids(newIndex).Points(corner2 + offset).y = crossY
                solids(newIndex).Points(corner2 + offset).z = crossZ
            End If
            ' The target keeps corners 1 and 2 and has corners 4 and 3 moved onto plane 1. If an
            ' intersection returns -1, that target corner keeps its original position.
            If CoordTool.CalcCrossLinePlane(solids(targetIndex).Points(corner1 + offset).x, solids(targetIndex).Points(corner1 + offset).y, solids(targetIndex).Points(corner1 + offset).z, solids(targetIndex).Points(corner4 + offset).x, solids(targetIndex).Points(corner4 + offset).y, solids(targetIndex).Points(corner4 + offset).z, nx1, ny1, nz1, d1, crossX, crossY, crossZ) <> -1 Then
                solids(targetIndex).Points(corner4 + offset).x = crossX
                solids(targetIndex).Points(corner4 + offset).y = crossY
                solids(targetIndex).Points(corner4 + offset).z = crossZ
            End If
            If CoordTool.CalcCrossLinePlane(solids(targetIndex).Points(corner2 + offset).x, solids(targetIndex).Points(corner2 + offset).y, solids(targetIndex).Points(corner2 + offset).z, solids(targetIndex).Points(corner3 + offset).x, solids(targetIndex).Points(corner3 + offset).y, solids(targetIndex).Points(corner3 + offset).z, nx1, ny1, nz1, d1, crossX, crossY, crossZ) <> -1 Then
                solids(targetIndex).Points(corner3 + offset).x = crossX
                solids(targetIndex).Points(corner3 + offset).y = crossY
                solids(targetIndex).Points(corner3 + offset).z = crossZ
            End If
        Next half

    End Sub


    ''' <summary>
    ''' Appends the steel solids of one column segment from startPoint to endPoint, with both ends
    ''' levelled. Segment 0 takes the top section (TPat and the T shapes), segments 1 and 2 the
    ''' bottom one (BPat and the B shapes). As for the base plate, a Y-direction shape is the
    ''' X-direction form turned a further 90 degrees. The T part of a T or L section stands on the
    ''' web of the H part, on the side the sign marks give, and the second T of LX and LY stands on
    ''' the web of the first. Solids per pattern match BuildCoordinateTable: H 3, B 4, P 2, T and L
    ''' 5, LX and LY 4, C 7. Any other pattern adds nothing.
    ''' </summary>
    Private Shared Sub AppendSectionSolids(ByVal segment As Integer, ByVal startPoint As Point3D, ByVal endPoint As Point3D,
                                           ByVal angleX As Double, ByVal widthX As Double, ByVal markX As String, ByVal valueX As Double,
                                           ByVal angleY As Double, ByVal widthY As Double, ByVal markY As String, ByVal valueY As Double,
                                           ByVal kind As String, ByRef solids() As Polygon3DSolid)
        ' Segment 0 reads the top pattern and shapes. Every other segment value, not only 1 and 2,
        ' reads the bottom ones.
        Dim pattern As String
        Dim shapeX As FileFormat.CCCSTAxStructure.SCCSTAxSHAPE
        Dim shapeY As FileFormat.CCCSTAxStructure.SCCSTAxSHAPE
        If segment = 0 Then
            pattern = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.TPat)
            shapeX = FileFormat.ColumnCoreSettings.TXShape
            shapeY = FileFormat.ColumnCoreSettings.TYShape
        Else
            pattern = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
            shapeX = FileFormat.ColumnCoreSettings.BXShape
            shapeY = FileFormat.ColumnCoreSettings.BYShape
        End If
        ' KEI is compared only after spaces are removed, so padded values still match "H", "BH"
        ' and the other tests below.
        Dim keiX As String = SCLib4.RemoveSpaces(shapeX.KEI)
        Dim keiY As String = SCLib4.RemoveSpaces(shapeY.KEI)

        Dim axisX As New Vector3D
        Dim axisY As New Vector3D
        Dim axisZ As New Vector3D
        ' The frame is derived once from the segment's end points and shared by every builder call
        ' below.
        CalcSub.ComputeOrthoFrame(startPoint, endPoint, axisX, axisY, axisZ)

        ' The main shape is the Y one when it is given (for T and L, when it is an H), else the X
        ' one; the other shape makes the attached part.
        Dim useY As Boolean
        ' For T and L, a Y shape counts as the main one only if its KEI contains "H". Any other
        ' pattern chooses Y whenever the Y KEI is non-empty.
        If pattern = "T" OrElse pattern = "L" Then
            useY = keiY.Contains("H")
        Else
            useY = (keiY <> "")
        End If
        ' LX and LY override that choice regardless of the shapes: LX always builds the X shape
        ' first and LY the Y shape.
        If pattern = "LX" Then useY = False
        If pattern = "LY" Then useY = True
        Dim main As FileFormat.CCCSTAxStructure.SCCSTAxSHAPE = If(useY, shapeY, shapeX)
        Dim other As FileFormat.CCCSTAxStructure.SCCSTAxSHAPE = If(useY, shapeX, shapeY)
        Dim angle As Double = If(useY, angleY, angleX)
        ' The Y shape's 90 degree turn is passed as a separate rotation to the H and T builders,
        ' and added to the angle for "B".
        Dim turn As Double = If(useY, 90, 0)
        ' "+" puts the attached part on the positive local x side of the main part, "-" on the
        ' negative one, the sides BuildCoordinateTable extends the outline to.
        Dim side As Double = If(markX = "-" OrElse markY = "-", 90, -90)
        ' An attached H-family shape gives half its height, a cut T its whole height.
        Dim otherKei As String = SCLib4.RemoveSpaces(other.KEI)
        ' Every other KEI keeps the full HH, so an attached part with a KEI such as "T" reaches
        ' its whole height from the axis.
        Dim otherHeight As Double = other.HH
        If otherKei = "H" OrElse otherKei = "BH" OrElse otherKei = "HY" OrElse otherKei = "SH" Then otherHeight = other.HH / 2

        Select Case pattern
            Case "H"
                ' clipFlags 3 with startPoint and endPoint as the base points levels both ends
                ' onto horizontal planes at the end points' heights.
                BuildCutBoxSolids(0, main.HH, main.BB, main.TW, main.TF, angle, turn, 3, startPoint, endPoint, axisX, axisY, axisZ, startPoint, endPoint, solids)
            Case "B"
                ' Width comes from BB and depth from HH. TF sets the plate thickness and TW the
                ' wall thickness.
                BuildClippedBoxSolids(0, main.BB, main.HH, main.TF, main.TW, angle + turn, 3, startPoint, endPoint, axisX, axisY, axisZ, startPoint, endPoint, solids)
            Case "P"
                ' "P" always uses the X shape, whatever useY chose. HH becomes the size and TW the
                ' thickness.
                AppendEndCapSolids(shapeX.HH, shapeX.TW, startPoint, endPoint, solids)
            Case "T", "L"
                BuildCutBoxSolids(0, main.HH, main.BB, main.TW, main.TF, angle, turn, 3, startPoint, endPoint, axisX, axisY, axisZ, startPoint, endPoint, solids)
                ' The attached T stands on the main web. webOffset main.TW starts its stem at the
                ' web face, and turn + side points it sideways. Example: with the X shape as main,
                ' a "+" mark gives rotation2 -90 and a "-" mark gives 90. With the Y shape as
                ' main, these become 0 and 180.
                BuildTrimmedBoxSolids(0, otherHeight, other.BB, other.TW, other.TF, main.TW, angle, turn + side, 3, startPoint, endPoint, axisX, axisY, axisZ, startPoint, endPoint, solids)
            Case "LX", "LY"
                ' The first part of LX or LY gets webOffset 0, so its stem starts on the axis.
                BuildTrimmedBoxSolids(0, main.HH, main.BB, main.TW, main.TF, 0, angle, turn, 3, startPoint, endPoint, axisX, axisY, axisZ, startPoint, endPoint, solids)
                ' Unlike "T" and "L", the second part here uses other.HH unhalved, whatever its
                ' KEI.
                BuildTrimmedBoxSolids(0, other.HH, other.BB, other.TW, other.TF, main.TW, angle, turn + side, 3, startPoint, endPoint, axisX, axisY, axisZ, startPoint, endPoint, solids)
            Case "C"
                ' Two crossing H sections; AppendTrimmedSolid then cuts one web at the other by
                ' TOSI.
                Dim baseIndex As Integer = UBound(solids)
                ' baseIndex is captured before either H is built, so AppendTrimmedSolid can find
                ' the webs at baseIndex+3 and baseIndex+6. The X shape is built with a turn of 0.
                BuildCutBoxSolids(0, shapeX.HH, shapeX.BB, shapeX.TW, shapeX.TF, angleX, 0, 3, startPoint, endPoint, axisX, axisY, axisZ, startPoint, endPoint, solids)
                ' The Y shape gets a turn of 90, so its web crosses the X web, as the trimming
                ' step needs.
                BuildCutBoxSolids(0, shapeY.HH, shapeY.BB, shapeY.TW, shapeY.TF, angleY, 90, 3, startPoint, endPoint, axisX, axisY, axisZ, startPoint, endPoint, solids)
                ' This call adds the seventh solid and shortens one of the two webs in place.
                AppendTrimmedSolid(baseIndex, solids)
        End Select
    End Sub

End Class
End Namespace
