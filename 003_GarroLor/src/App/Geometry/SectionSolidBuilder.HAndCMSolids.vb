' Builds the 3D solids of a girder cross-section running from a start point to an end point: a
' bottom flange plate, a top flange plate and a web plate. The section size comes from
' GirderGroupSettings and depends on shapeKind. For each plate, four section corners are turned
' into world points at each end and stored in one shared nine-slot buffer. Those points may then
' be flattened onto a vertical cut plane through either end, and the buffer is handed to
' CalcSub.AppendSolid. The mirrored variant moves the flanges sideways so their edge lines up with
' the web, based on KobanHatch.OsaeS.
Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.FileFormat.Polygon3DArrayxStructure
Imports GarroLor.CoordTool
Namespace App.Geometry
Partial Class SectionSolidBuilder
    ''' <summary>
    ''' Appends three solids to solids, in a fixed order: bottom flange, then top flange, then web.
    ''' All three are centred on the member line. The planeType value picks the transform: 0 uses
    ''' mainAxis with TransformPointOffset and cuts on x planes. 1 uses altAxis with
    ''' TransformPointReversed and cuts on y planes. Any other value also uses altAxis but makes no
    ''' cut. In cutFlags, bit 1 cuts the start end and bit 2 cuts the end end.
    ''' </summary>
    Private Shared Sub BuildSectionSolids(ByVal startPt As Point3D,
                   ByVal endPt As Point3D,
                   ByVal altAxis As Vector3D,
                   ByVal mainAxis As Vector3D,
                   ByVal upAxis As Vector3D,
                   ByVal planeType As Integer,
                   ByVal shapeKind As Integer,
                   ByVal cutFlags As Integer,
                   ByRef solids() As Polygon3DSolid)
        ' hh1 is the distance from the member line up to the top face, and hh2 is the distance
        ' down to the bottom face. bb1 and bb2 are the half widths to the left and right, tw is
        ' the web thickness, tf is the flange thickness, and ap is the tag passed to AppendSolid.
        Dim hh1, hh2, bb1, bb2, tw, tf As Double
        Dim ap As Integer
        ' If shapeKind is outside 1 to 3, every dimension stays 0 and ap stays 0. In that case the
        ' three appended solids have no thickness.
        Select Case shapeKind
            Case 1
                hh1 = GirderGroupSettings.CShape.HH / 2
                hh2 = hh1
                bb1 = GirderGroupSettings.CShape.BB / 2
                bb2 = bb1
                tw = GirderGroupSettings.CShape.TW
                tf = GirderGroupSettings.CShape.TF
                ' The tag differs per shape kind: 2 for case 1, 1 for case 2 and 3 for case 3. It
                ' is passed unchanged to every AppendSolid call below.
                ap = 2
            Case 2
                ' The top stays at half the CShape height, and the extra height of LShape is added
                ' below. For example, with CShape.HH = 400 and LShape.HH = 500, hh1 = 200 and hh2
                ' = 300. The section then runs from -300 to +200, which is 500 tall, and its top
                ' is level with a CShape section.
                hh1 = GirderGroupSettings.CShape.HH / 2 : hh2 = hh1 + (GirderGroupSettings.LShape.HH - GirderGroupSettings.CShape.HH)
                bb1 = GirderGroupSettings.LShape.BB / 2
                bb2 = GirderGroupSettings.LShape.BB / 2
                tw = GirderGroupSettings.LShape.TW
                tf = GirderGroupSettings.LShape.TF
                ap = 1
            Case 3
                ' Same rule as case 2, using RShape's height, width and thicknesses.
                hh1 = GirderGroupSettings.CShape.HH / 2 : hh2 = hh1 + (GirderGroupSettings.RShape.HH - GirderGroupSettings.CShape.HH)
                bb1 = GirderGroupSettings.RShape.BB / 2
                bb2 = GirderGroupSettings.RShape.BB / 2
                tw = GirderGroupSettings.RShape.TW
                tf = GirderGroupSettings.RShape.TF
                ap = 3
        End Select
        ' Slot 0 is never filled by the loops. Slots 1 to 4 hold the start-end corners and slots 5
        ' to 8 hold the end-end corners, so the index is corner plus ends times 4. Each pass
        ' overwrites all eight used slots before the buffer is appended.
        Dim dw() As Point3D
        ReDim dw(8)
        Dim idx As Integer
        For idx = 0 To 8 : dw(idx) = New Point3D : Next
        Dim ends As Integer
        Dim qx, qy, qz As Double
        ' ends 0 takes its origin from startPt and ends 1 from endPt. The same four section
        ' offsets are used at both ends, so the plate keeps a constant section along the member.
        For ends = 0 To 1
            Select Case ends
                Case 0 : qx = startPt.x : qy = startPt.y : qz = startPt.z
                Case 1 : qx = endPt.x : qy = endPt.y : qz = endPt.z
            End Select
            ' The first offset is the across-width value and the second is the height value.
            ' Corners go 1 (left-bottom), 2 (right-bottom), 3 (right-top), 4 (left-top). This
            ' order is kept at both ends, so corner k at the start pairs with corner k+4 at the
            ' end.
            If planeType = 0 Then
                ' Bottom flange: it spans the full width from -bb1 to bb2, and in height from the
                ' bottom face -hh2 up by tf.
                CalcSub.TransformPointOffset(qx, qy, qz, -bb1, -hh2, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, bb2, -hh2, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, bb2, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, -bb1, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            Else
                CalcSub.TransformPointReversed(qx, qy, qz, -bb1, -hh2, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, bb2, -hh2, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, bb2, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, -bb1, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            End If
        Next
        ' In a·x+b·y+c·z+d form, coefficients (1,0,0,-startPt.x) describe the plane x = startPt.x,
        ' and the end plane is x = endPt.x. The last argument is 0 with the start plane and 1 with
        ' the end plane, which matches the ends index used to fill the buffer.
        If planeType = 0 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -startPt.x), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        ' planeType 1 cuts on the y planes through the end points instead. The two If blocks test
        ' different values, so at most one of them runs.
        If planeType = 1 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -startPt.y), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        ' Append must come after any projection, because the next pass reuses dw and overwrites
        ' its corners.
        CalcSub.AppendSolid(dw, solids, ap)
        ' Top flange: same width as the bottom flange, from hh1 - tf up to the top face hh1.
        For ends = 0 To 1
            Select Case ends
                Case 0 : qx = startPt.x : qy = startPt.y : qz = startPt.z
                Case 1 : qx = endPt.x : qy = endPt.y : qz = endPt.z
            End Select
            If planeType = 0 Then
                CalcSub.TransformPointOffset(qx, qy, qz, -bb1, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, bb2, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, bb2, hh1, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, -bb1, hh1, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            Else
                CalcSub.TransformPointReversed(qx, qy, qz, -bb1, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, bb2, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, bb2, hh1, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, -bb1, hh1, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            End If
        Next
        If planeType = 0 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -startPt.x), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If planeType = 1 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -startPt.y), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(dw, solids, ap)
        ' Web: centred on the member line, tw wide, filling the gap between the inner faces of the
        ' two flanges (-hh2 + tf up to hh1 - tf).
        For ends = 0 To 1
            Select Case ends
                Case 0 : qx = startPt.x : qy = startPt.y : qz = startPt.z
                Case 1 : qx = endPt.x : qy = endPt.y : qz = endPt.z
            End Select
            If planeType = 0 Then
                CalcSub.TransformPointOffset(qx, qy, qz, -tw / 2, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, tw / 2, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, tw / 2, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, -tw / 2, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            Else
                CalcSub.TransformPointReversed(qx, qy, qz, -tw / 2, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, tw / 2, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, tw / 2, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, -tw / 2, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            End If
        Next
        If planeType = 0 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -startPt.x), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If planeType = 1 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -startPt.y), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        ' The web is the third solid appended, after both flanges. The same tag ap goes with all
        ' three.
        CalcSub.AppendSolid(dw, solids, ap)
    End Sub
    ''' <summary>
    ''' Builds the same three plates as BuildSectionSolids, with the same planeType, cutFlags and
    ''' append order. The difference is that both flanges are moved sideways so the web sits at one
    ''' flange edge instead of the middle. The side is chosen by KobanHatch.OsaeS.
    ''' </summary>
    Private Shared Sub BuildMirroredSectionSolids(ByVal startPt As Point3D,
                   ByVal endPt As Point3D,
                   ByVal altAxis As Vector3D,
                   ByVal mainAxis As Vector3D,
                   ByVal upAxis As Vector3D,
                   ByVal planeType As Integer,
                   ByVal shapeKind As Integer,
                   ByVal cutFlags As Integer,
                   ByRef solids() As Polygon3DSolid)
        ' These are the same dimensions and tags per shapeKind as in BuildSectionSolids. For
        ' example, case 2 gives the bottom face at -hh2, lower than the top face by LShape.HH.
        Dim hh1, hh2, bb1, bb2, tw, tf As Double
        Dim ap As Integer
        Select Case shapeKind
            Case 1
                hh1 = GirderGroupSettings.CShape.HH / 2
                hh2 = hh1
                bb1 = GirderGroupSettings.CShape.BB / 2
                bb2 = bb1
                tw = GirderGroupSettings.CShape.TW
                tf = GirderGroupSettings.CShape.TF
                ap = 2
            Case 2
                hh1 = GirderGroupSettings.CShape.HH / 2 : hh2 = hh1 + (GirderGroupSettings.LShape.HH - GirderGroupSettings.CShape.HH)
                bb1 = GirderGroupSettings.LShape.BB / 2
                bb2 = GirderGroupSettings.LShape.BB / 2
                tw = GirderGroupSettings.LShape.TW
                tf = GirderGroupSettings.LShape.TF
                ap = 1
            Case 3
                hh1 = GirderGroupSettings.CShape.HH / 2 : hh2 = hh1 + (GirderGroupSettings.RShape.HH - GirderGroupSettings.CShape.HH)
                bb1 = GirderGroupSettings.RShape.BB / 2
                bb2 = GirderGroupSettings.RShape.BB / 2
                tw = GirderGroupSettings.RShape.TW
                tf = GirderGroupSettings.RShape.TF
                ap = 3
        End Select
        ' lr is added to the left flange edge and ud to the right one, so the flange keeps its
        ' width but moves sideways. For example, BB = 200 and tw = 10 give bb1 = bb2 = 100 and lr
        ' = ud = 95. The flange then runs from -5 to 195, so its left edge lines up with the web
        ' face at -tw/2.
        Dim lr, ud As Double
        lr = bb1 - tw / 2
        ud = bb2 - tw / 2
        ' The test for "R" is an exact match, while the blank test below ignores spaces. With "R",
        ' the same example runs from -195 to 5, so the flange's right edge lines up with the web
        ' face at +tw/2.
        If KobanHatch.OsaeS = "R" Then
            lr = -lr
            ud = -ud
        ElseIf SCLib4.RemoveSpaces(KobanHatch.OsaeS) = "" Then
            lr = 0 : ud = 0
        End If
        ' Same buffer layout as in BuildSectionSolids: slots 1 to 4 at startPt, slots 5 to 8 at
        ' endPt, and slot 0 unused.
        Dim dw() As Point3D
        ReDim dw(8)
        Dim idx As Integer
        For idx = 0 To 8 : dw(idx) = New Point3D : Next
        Dim ends As Integer
        Dim qx, qy, qz As Double
        ' Bottom flange: full width plus the sideways shift, spanning -hh2 up to -hh2 + tf.
        For ends = 0 To 1
            Select Case ends
                Case 0 : qx = startPt.x : qy = startPt.y : qz = startPt.z
                Case 1 : qx = endPt.x : qy = endPt.y : qz = endPt.z
            End Select
            If planeType = 0 Then
                CalcSub.TransformPointOffset(qx, qy, qz, -bb1 + lr, -hh2, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, bb2 + ud, -hh2, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, bb2 + ud, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, -bb1 + lr, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            Else
                CalcSub.TransformPointReversed(qx, qy, qz, -bb1 + lr, -hh2, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, bb2 + ud, -hh2, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, bb2 + ud, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, -bb1 + lr, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            End If
        Next
        ' The cut planes and the bit meanings of cutFlags match BuildSectionSolids.
        If planeType = 0 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -startPt.x), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If planeType = 1 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -startPt.y), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(dw, solids, ap)
        ' Top flange, shifted by the same lr and ud so both flanges move together and stay
        ' aligned.
        For ends = 0 To 1
            Select Case ends
                Case 0 : qx = startPt.x : qy = startPt.y : qz = startPt.z
                Case 1 : qx = endPt.x : qy = endPt.y : qz = endPt.z
            End Select
            If planeType = 0 Then
                CalcSub.TransformPointOffset(qx, qy, qz, -bb1 + lr, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, bb2 + ud, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, bb2 + ud, hh1, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointOffset(qx, qy, qz, -bb1 + lr, hh1, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            Else
                CalcSub.TransformPointReversed(qx, qy, qz, -bb1 + lr, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, bb2 + ud, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, bb2 + ud, hh1, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                CalcSub.TransformPointReversed(qx, qy, qz, -bb1 + lr, hh1, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
            End If
        Next
        If planeType = 0 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -startPt.x), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If planeType = 1 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -startPt.y), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        CalcSub.AppendSolid(dw, solids, ap)
        ' Web: instead of being centred on tw/2, it is placed from one shifted flange edge. It
        ' still spans between the inner flange faces, from -hh2 + tf to hh1 - tf.
        For ends = 0 To 1
            Select Case ends
                Case 0 : qx = startPt.x : qy = startPt.y : qz = startPt.z
                Case 1 : qx = endPt.x : qy = endPt.y : qz = endPt.z
            End Select
            If planeType = 0 Then
                If KobanHatch.OsaeS = "R" Then
                    ' In this branch corner 1 lies at the smaller offset, so the web corners run in
                    ' the same direction as the flange corners built in this method.
                    CalcSub.TransformPointOffset(qx, qy, qz, bb1 + lr - tw, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                    CalcSub.TransformPointOffset(qx, qy, qz, bb1 + lr, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                    CalcSub.TransformPointOffset(qx, qy, qz, bb1 + lr, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                    CalcSub.TransformPointOffset(qx, qy, qz, bb1 + lr - tw, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
                Else
                    ' The web starts at the shifted left flange edge and extends tw to the right.
                    ' With lr = 95, bb1 = 100 and tw = 10, that is -5 to 5, the same place as the
                    ' unshifted web.
                    CalcSub.TransformPointOffset(qx, qy, qz, -bb1 + lr, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                    CalcSub.TransformPointOffset(qx, qy, qz, -bb1 + lr + tw, -hh2 + tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                    CalcSub.TransformPointOffset(qx, qy, qz, -bb1 + lr + tw, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                    CalcSub.TransformPointOffset(qx, qy, qz, -bb1 + lr, hh1 - tf, mainAxis.x, mainAxis.y, mainAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
                End If
            Else
                ' This is the altAxis form of the same two web placements. It uses the same OsaeS
                ' test so the web follows the side chosen for lr.
                If KobanHatch.OsaeS = "R" Then
                    CalcSub.TransformPointReversed(qx, qy, qz, bb1 + lr - tw, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                    CalcSub.TransformPointReversed(qx, qy, qz, bb1 + lr, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                    CalcSub.TransformPointReversed(qx, qy, qz, bb1 + lr, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                    CalcSub.TransformPointReversed(qx, qy, qz, bb1 + lr - tw, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
                Else
                    CalcSub.TransformPointReversed(qx, qy, qz, -bb1 + lr, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(1 + ends * 4).x, dw(1 + ends * 4).y, dw(1 + ends * 4).z)
                    CalcSub.TransformPointReversed(qx, qy, qz, -bb1 + lr + tw, -hh2 + tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(2 + ends * 4).x, dw(2 + ends * 4).y, dw(2 + ends * 4).z)
                    CalcSub.TransformPointReversed(qx, qy, qz, -bb1 + lr + tw, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(3 + ends * 4).x, dw(3 + ends * 4).y, dw(3 + ends * 4).z)
                    CalcSub.TransformPointReversed(qx, qy, qz, -bb1 + lr, hh1 - tf, altAxis.x, altAxis.y, altAxis.z, upAxis.x, upAxis.y, upAxis.z, dw(4 + ends * 4).x, dw(4 + ends * 4).y, dw(4 + ends * 4).z)
                End If
            End If
        Next
        ' The flattening runs after the web corners are placed, so the web's ends lie on the same
        ' cut planes as the flanges' ends.
        If planeType = 0 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -startPt.x), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(1, 0, 0, -endPt.x), 1)
        End If
        If planeType = 1 Then
            If cutFlags And 1 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -startPt.y), 0)
            If cutFlags And 2 Then CalcSub.ProjectPointsToPlane(dw, New Plane3D(0, 1, 0, -endPt.y), 1)
        End If
        ' The web is appended last, with the same tag as the two flanges.
        CalcSub.AppendSolid(dw, solids, ap)
    End Sub
End Class
End Namespace
