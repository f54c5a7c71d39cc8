Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.CalcSub
Imports GarroLor.FileFormat.Polygon3DArrayxStructure

Namespace App.Geometry
    Partial Friend Class SolidBuilder
        ''' <summary>
        ''' Builds ten solids for the brace section and appends them to solids in this order: bottom
        ''' flange, top flange, web, bottom lip and top lip on the negative side of the first
        ''' offset, then the same five mirrored on the positive side. Together they form two lipped
        ''' C shapes set back to back, 2*P2 wide and P1 deep overall. The pieces share faces but
        ''' never overlap.
        ''' </summary>
        Private Shared Sub BuildSolidPolygons(ByVal startPt As Point3D, ByVal endPt As Point3D, ByVal reverseDir As Vector3D,
                                 ByVal offsetDir As Vector3D, ByVal upDir As Vector3D, ByVal mode As Integer, ByRef solids() As Polygon3DSolid)

            ' The three components are filled by the KeiVec call below and then read, unchanged,
            ' by all twenty Plane3D constructions in this method, two for each of the ten pieces.
            ' Every piece is therefore cut by the same pair of end planes.
            Dim kei_i As Double, kei_j As Double, kei_k As Double
            ' This direction from startPt to endPt orients both end planes for every piece, so it
            ' is computed once. If startPt equals endPt there is no direction between them for the
            ' planes.
            KeiVec(startPt.x, startPt.y, startPt.z, endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k)

            ' P1 is halved because the depth is centred on the member line. For example, P1 = 200
            ' gives p1w = 100, so the section spans -100 to 100 on the second offset. P2 is not
            ' halved because each half of the section spans 0 to P2 sideways from the centre.
            Dim p1w As Double = FileFormat.BRACS.Shape.P1 / 2
            ' p2w is the full flange width of one half. With P2 = 75 the negative flanges span -75
            ' to 0 and the positive ones 0 to 75 on the first offset, 150 in all.
            Dim p2w As Double = FileFormat.BRACS.Shape.P2
            ' p3w is read only by the four lip pieces. There it fixes the lip's free edge, P3 in
            ' from the outer face of its flange on the second offset.
            Dim p3w As Double = FileFormat.BRACS.Shape.P3
            ' p4w is the one plate thickness used everywhere: flanges are P4 thick on the second
            ' offset, while webs and lips are P4 thick on the first. With P4 = 10 each flange is
            ' 10 thick and each lip 10 wide.
            Dim p4w As Double = FileFormat.BRACS.Shape.P4

            ' There are nine slots. Index 0 is never written below. Slots 1 to 4 hold the corners
            ' at startPt and slots 5 to 8 hold them at endPt (index 1 + p*4), so slot k and slot
            ' k+4 are the same corner at the two ends.
            Dim pts(8) As Point3D
            ' Each slot, including the unused index 0, gets a Point3D here before any
            ' TransformPoint call writes into the x, y and z of slots 1 to 8.
            For kk As Integer = 0 To 8
                pts(kk) = New Point3D
            Next
            ' These are reassigned at the top of every pass, so a value never carries over from
            ' the previous end or piece.
            Dim px As Double, py As Double, pz As Double
            ' Bottom flange, negative side: first offset -P2 to 0, second offset -P1/2 to
            ' -P1/2+P4. Each block rewrites all eight slots before projecting, so no corner from
            ' the previous piece survives. A new piece must also set all eight.
            For p As Integer = 0 To 1

                ' p only takes 0 and 1, so one of the two branches always runs. px, py and pz then
                ' hold the end that matches the slots being written: p = 0 writes slots 1 to 4 and
                ' p = 1 writes slots 5 to 8.
                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    ' With p = 1 the far end's corners are built from the same offsets and
                    ' direction vectors as the near end's. The two ends differ only in the base
                    ' point.
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                ' Mode 0 uses offsetDir with TransformPointOffset. Any other value uses reverseDir
                ' with TransformPointReversed. The offsets are the same in both branches, so a
                ' change to a piece must be made in both branches.
                If mode = 0 Then
                    ' Corners go 1, 2, 3, 4 around the rectangle in the same turning order in
                    ' every piece. Keep that order when adding a piece so that it matches the
                    ' others.
                    TransformPointOffset(px, py, pz, -p2w, -p1w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    ' Corner 2 lies at first offset 0, the line where the two halves meet. With P1
                    ' = 200 it sits at second offset -100, directly below the negative web.
                    TransformPointOffset(px, py, pz, 0.0, -p1w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corner 3 is P4 above corner 2; with P1 = 200 and P4 = 10 it is at -90. The
                    ' negative web's lower corners and the bottom lip's lower corners start at
                    ' that same height, which is how these pieces share faces.
                    TransformPointOffset(px, py, pz, 0.0, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    ' Corner 4 closes the rectangle at the outer edge -P2. It is at the same
                    ' position as corner 1 of the bottom lip, so the flange and lip meet along
                    ' that edge.
                    TransformPointOffset(px, py, pz, -p2w, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    ' Here reverseDir takes the place that offsetDir has in the mode 0 call, while
                    ' upDir and the two offset amounts stay the same. The two branches can place
                    ' corners differently only through the direction vector and the callee.
                    TransformPointReversed(px, py, pz, -p2w, -p1w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, 0.0, -p1w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corner 3 in this branch also gets -P1/2+P4. If only the mode 0 value were
                    ' edited, the bottom flange's thickness would then depend on mode.
                    TransformPointReversed(px, py, pz, 0.0, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p2w, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ' The corners were set off from the end points themselves. Each end's set is then
            ' moved onto the plane through that end built from the kei components, so the end
            ' faces lie in the end planes. The 0 and 1 pair with the start and end planes, as
            ' slots 1 to 4 and 5 to 8 do.
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ' Both planes use the same kei components and differ only in the point they pass
            ' through, so the start and end faces of each piece share one orientation.
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' The same pts array is passed for all ten pieces and is overwritten by the next
            ' block.
            AppendSolid(pts, solids, 0.0)
            ' Top flange, negative side: this mirrors the bottom flange across the second offset
            ' 0, spanning P1/2-P4 to P1/2.
            For p As Integer = 0 To 1

                ' This start-then-end selection is the same in every piece. Only the offsets
                ' passed to the transform calls change from piece to piece.
                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                ' mode is tested inside the p loop but is never changed in this method. Both ends
                ' of a piece, and all ten pieces, therefore go through the same branch.
                If mode = 0 Then
                    ' Corner 1 of the top flange is at (-P2, P1/2-P4); with P1 = 200 and P4 = 10
                    ' that is (-P2, 90). The negative web's upper corners and the top lip's upper
                    ' corners sit at that same level.
                    TransformPointOffset(px, py, pz, -p2w, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointOffset(px, py, pz, 0.0, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corner 3 is at first offset 0 and second offset P1/2, the top of the
                    ' section. With P1 = 200 that is 100, exactly P1 above the bottom flange's
                    ' lowest corner at -100.
                    TransformPointOffset(px, py, pz, 0.0, p1w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, -p2w, p1w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    ' Each reversed call here carries the same second offset as its mode 0 twin.
                    ' With P1 = 200 and P4 = 10 both branches place this corner at 90.
                    TransformPointReversed(px, py, pz, -p2w, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, 0.0, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, 0.0, p1w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p2w, p1w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ' Projection runs only after both passes have set all eight slots for this piece. If
            ' it ran between the two passes, slots 5 to 8 would still hold the bottom flange's
            ' far-end corners.
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' After this call the top flange is the second of the ten solids this method appends.
            AppendSolid(pts, solids, 0.0)

            ' Web, negative side: first offset -P4 to 0, second offset -P1/2+P4 to P1/2-P4. It
            ' fits between the two flanges without overlapping them. With P1 = 200 and P4 = 10 it
            ' is 180 high. When P1 equals 2*P4 its height is zero.
            For p As Integer = 0 To 1

                ' Each piece restarts the start-then-end pass. Slots 1 to 4 therefore always hold
                ' start corners when ProjectPointsToPlane is called with 0.
                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                If mode = 0 Then
                    ' The web's lower edge lies at -P1/2+P4, on the bottom flange's upper face,
                    ' and covers only the strip from -P4 to 0 of it. With P4 = 10 that strip is 10
                    ' wide.
                    TransformPointOffset(px, py, pz, -p4w, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointOffset(px, py, pz, 0.0, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corner 3 at (0, P1/2-P4) lies on the top flange's lower face. It is at the
                    ' same position as the positive web's corner 4, so the two webs touch along
                    ' first offset 0.
                    TransformPointOffset(px, py, pz, 0.0, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, -p4w, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    TransformPointReversed(px, py, pz, -p4w, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, 0.0, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, 0.0, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p4w, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' Third solid appended. Its section is P4 by P1-2*P4, which is 10 by 180, an area of
            ' 1800, with the numbers above.
            AppendSolid(pts, solids, 0.0)

            ' Bottom lip, negative side: it sits at the outer edge, first offset -P2 to -P2+P4. It
            ' rises from the top of the bottom flange to -P1/2+P3, so its height is P3-P4. With P3
            ' = 30 and P4 = 10 it spans -90 to -70, 20 high. When P3 equals P4 its height is zero.
            For p As Integer = 0 To 1

                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                If mode = 0 Then
                    ' Corner 1 of the bottom lip sits exactly on the bottom flange's corner 4 at
                    ' (-P2, -P1/2+P4). The lip therefore rests on the outer part of the flange's
                    ' upper face, from -P2 to -P2+P4.
                    TransformPointOffset(px, py, pz, -p2w, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointOffset(px, py, pz, -p2w + p4w, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corner 3 reaches -P1/2+P3, the lip's free edge. The lip keeps the same
                    ' turning order as the other pieces only while P3 is at least P4; a smaller P3
                    ' puts corners 3 and 4 below corners 1 and 2.
                    TransformPointOffset(px, py, pz, -p2w + p4w, -p1w + p3w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, -p2w, -p1w + p3w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    TransformPointReversed(px, py, pz, -p2w, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p2w + p4w, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p2w + p4w, -p1w + p3w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p2w, -p1w + p3w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' Fourth solid appended. With P2 = 75 and P4 = 10 the lip spans -75 to -65 on the
            ' first offset, leaving 55 between its inner face and the web's outer face at -10.
            AppendSolid(pts, solids, 0.0)

            ' Top lip, negative side: this mirrors the bottom lip, hanging from P1/2-P4 down to
            ' P1/2-P3.
            For p As Integer = 0 To 1

                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                If mode = 0 Then
                    ' Corner 1 of the top lip is at (-P2, P1/2-P3); with P1 = 200 and P3 = 30 that
                    ' is (-P2, 70). Here the lower edge is the free edge, the reverse of the
                    ' bottom lip, whose free edge is its upper one.
                    TransformPointOffset(px, py, pz, -p2w, p1w - p3w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointOffset(px, py, pz, -p2w + p4w, p1w - p3w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corners 3 and 4 at P1/2-P4 lie on the top flange's lower face. Corner 4 is
                    ' at the same position as the top flange's corner 1, mirroring how the bottom
                    ' lip meets the bottom flange.
                    TransformPointOffset(px, py, pz, -p2w + p4w, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, -p2w, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    TransformPointReversed(px, py, pz, -p2w, p1w - p3w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p2w + p4w, p1w - p3w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p2w + p4w, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, -p2w, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' Fifth solid appended, which completes the negative C. Its web lies at the centre and
            ' its flanges and lips reach out to -P2.
            AppendSolid(pts, solids, 0.0)

            ' The positive side starts here. Its five pieces repeat the negative side with the
            ' first offset negated. The two webs meet at 0, so the centre is 2*P4 thick.
            For p As Integer = 0 To 1

                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                If mode = 0 Then
                    TransformPointOffset(px, py, pz, 0.0, -p1w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    ' Corner 2 is at (P2, -P1/2); with P2 = 75 and P1 = 200 that is (75, -100).
                    ' This mirrors the negative bottom flange's corner 1 at (-75, -100).
                    TransformPointOffset(px, py, pz, p2w, -p1w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointOffset(px, py, pz, p2w, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, 0.0, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    TransformPointReversed(px, py, pz, 0.0, -p1w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w, -p1w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, 0.0, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' Sixth solid appended. It shares its face at first offset 0 with the negative bottom
            ' flange, so together the two cover 2*P2 on the underside.
            AppendSolid(pts, solids, 0.0)

            ' Top flange, positive side: first offset 0 to P2, second offset P1/2-P4 to P1/2.
            For p As Integer = 0 To 1

                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                If mode = 0 Then
                    ' Corner 1 at (0, P1/2-P4) is at the same position as the negative top
                    ' flange's corner 2. The two top flanges therefore join at the centre line,
                    ' just as the bottom ones do.
                    TransformPointOffset(px, py, pz, 0.0, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointOffset(px, py, pz, p2w, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corner 3 at (P2, P1/2), which is (75, 100) with the numbers above, is the
                    ' top outer corner of the whole section.
                    TransformPointOffset(px, py, pz, p2w, p1w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, 0.0, p1w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    TransformPointReversed(px, py, pz, 0.0, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w, p1w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, 0.0, p1w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' Seventh solid appended, the positive top flange.
            AppendSolid(pts, solids, 0.0)

            ' Web, positive side: first offset 0 to P4, same height as the negative web.
            For p As Integer = 0 To 1

                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                If mode = 0 Then
                    ' Corners 1 and 4 at first offset 0 are at the same positions as the negative
                    ' web's corners 2 and 3. The two webs therefore share the whole face between
                    ' -P1/2+P4 and P1/2-P4.
                    TransformPointOffset(px, py, pz, 0.0, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointOffset(px, py, pz, p4w, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corner 3 at (P4, P1/2-P4) is (10, 90) with P4 = 10 and P1 = 200, where this
                    ' web meets the positive top flange's lower face.
                    TransformPointOffset(px, py, pz, p4w, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, 0.0, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    TransformPointReversed(px, py, pz, 0.0, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, p4w, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, p4w, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, 0.0, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' Eighth solid appended. The positive half now has both flanges and its web; only the
            ' two lips remain.
            AppendSolid(pts, solids, 0.0)

            ' Bottom lip, positive side: first offset P2-P4 to P2, second offset -P1/2+P4 to
            ' -P1/2+P3.
            For p As Integer = 0 To 1

                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                If mode = 0 Then
                    ' Corner 1 at (P2-P4, -P1/2+P4) is (65, -90) with P2 = 75, P1 = 200 and P4 =
                    ' 10. It sits on the positive bottom flange's upper face, next to that
                    ' flange's outer corner at (75, -90).
                    TransformPointOffset(px, py, pz, p2w - p4w, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointOffset(px, py, pz, p2w, -p1w + p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corner 3 at (P2, -P1/2+P3) is (75, -70) with P3 = 30. This is the lip's free
                    ' edge, so the lip is 20 high, as on the negative side.
                    TransformPointOffset(px, py, pz, p2w, -p1w + p3w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, p2w - p4w, -p1w + p3w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    TransformPointReversed(px, py, pz, p2w - p4w, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w, -p1w + p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w, -p1w + p3w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w - p4w, -p1w + p3w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' Ninth solid appended, the positive bottom lip.
            AppendSolid(pts, solids, 0.0)

            ' Top lip, positive side: first offset P2-P4 to P2, second offset P1/2-P3 to P1/2-P4.
            ' This is the last of the ten solids.
            For p As Integer = 0 To 1

                If p = 0 Then
                    px = startPt.x
                    py = startPt.y
                    pz = startPt.z
                ElseIf p = 1 Then
                    px = endPt.x
                    py = endPt.y
                    pz = endPt.z
                End If

                If mode = 0 Then
                    ' Corner 1 at (P2-P4, P1/2-P3) is (65, 70) with the numbers above. That is the
                    ' top lip's lower free edge, mirroring the positive bottom lip's corner 4 at
                    ' (65, -70) across second offset 0.
                    TransformPointOffset(px, py, pz, p2w - p4w, p1w - p3w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointOffset(px, py, pz, p2w, p1w - p3w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    ' Corners 3 and 4 at P1/2-P4 meet the positive top flange's lower face at 90.
                    ' Corner 3 is at the same position as that flange's corner 2, (P2, P1/2-P4).
                    TransformPointOffset(px, py, pz, p2w, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointOffset(px, py, pz, p2w - p4w, p1w - p4w,
                                    offsetDir.x, offsetDir.y, offsetDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                Else
                    TransformPointReversed(px, py, pz, p2w - p4w, p1w - p3w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(1 + p * 4).x, pts(1 + p * 4).y, pts(1 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w, p1w - p3w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(2 + p * 4).x, pts(2 + p * 4).y, pts(2 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(3 + p * 4).x, pts(3 + p * 4).y, pts(3 + p * 4).z)
                    TransformPointReversed(px, py, pz, p2w - p4w, p1w - p4w,
                                    reverseDir.x, reverseDir.y, reverseDir.z,
                                    upDir.x, upDir.y, upDir.z, pts(4 + p * 4).x, pts(4 + p * 4).y, pts(4 + p * 4).z)
                End If
            Next
            ' These are the same two planes used for every other piece, with the same points and
            ' components. All ten end faces at each end therefore lie in one plane, and the solids
            ' finish flush at both ends.
            ProjectPointsToPlane(pts, New Plane3D(startPt.x, startPt.y, startPt.z, kei_i, kei_j, kei_k), 0)
            ProjectPointsToPlane(pts, New Plane3D(endPt.x, endPt.y, endPt.z, kei_i, kei_j, kei_k), 1)
            ' This is the tenth and last AppendSolid call. Nothing follows it, so the caller
            ' receives the pieces in the order they were appended above.
            AppendSolid(pts, solids, 0.0)
        End Sub

    End Class
End Namespace
