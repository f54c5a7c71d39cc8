Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat.BRACS
Imports GarroLor.FileFormat
Imports GarroLor.FileFormat.Polygon3DArrayxStructure

Namespace App.Geometry
Partial Friend Class SolidBuilder

    ''' <summary>
    ''' ねばりエコビーム・門型ハイブリッドラーメンビーム（設計どおりの寸法）
    ''' </summary>
    Private Shared Sub BuildSymmetricMemberSolids(ByVal startPoint As Point3D, ByVal endPoint As Point3D, ByVal vecX As Vector3D, ByVal vecY As Vector3D, ByVal vecZ As Vector3D, ByVal dirFlag As Integer, ByRef solids() As Polygon3DSolid)

        ' Appends three solids to the solids array, each running from startPoint to endPoint. Two are strips of depth P4 at
        ' the ±P1/2 edges, spanning the full width P2. The third is a plate of thickness P3 set
        ' between them at the -P2/2 edge.
        Dim kk, kb, kj As Double

        ' kk, kb and kj are filled from the start and end coordinates and do not change
        ' afterwards, so every trimming plane below uses this same triple and differs only in the
        ' point it passes through.
        KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, kk, kb, kj)

        ' Halving P1 centres the depth on the member line, so the second offset runs from -B1 to
        ' B1; with P1 = 400 that is -200 to 200.
        Dim B1 As Double = FileFormat.BRACS.Shape.P1 / 2.0#
        Dim B2 As Double = FileFormat.BRACS.Shape.P2 / 2.0# '1線断面の場合を含めるため寸法を2で割る
        ' b_L (P3) sets only the plate's thickness along the first offset; b_R (P4) sets the
        ' strips' depth and, through -B1 + b_R and B1 - b_R, the plate's extent. Worked sizes
        ' below: P2 = 200 gives B2 = 100, P3 = 10, P4 = 20.
        Dim b_L As Double = FileFormat.BRACS.Shape.P3
        Dim b_R As Double = FileFormat.BRACS.Shape.P4

        ' Slots 1–4 hold the corners at startPoint and slots 5–8 those at endPoint. Slot 0 is created but never
        ' written in this method. Every pass rewrites all eight corner slots, so no earlier
        ' solid's points leak into the next.
        Dim t(8) As CoordTool.Point3D
        For i = 0 To 8
            t(i) = New CoordTool.Point3D
        Next

        ' hh, zz and uu hold the x, y and z of whichever end point the current pass handles, so
        ' one set of offset calls serves both ends.
        Dim hh As Double
        Dim zz As Double
        Dim uu As Double

        '梁端面
        For i = 0 To 1
            ' Pass 0 reads startPoint and writes slots 1–4; pass 1 reads endPoint and writes slots
            ' 5–8 through the i * 4 shift.
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            ' dirFlag = 0 places corners with the vecY/vecZ axes, and any other value uses vecX in place of
            ' vecY. Both branches must be given identical offsets, or the two orientations produce
            ' different shapes.
            If dirFlag = 0 Then
                ' Corners go round the rectangle in the same order at both ends, so slot n at startPoint
                ' lines up with slot n + 4 at endPoint. Changing the order at only one end would twist
                ' the solid.
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, -B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                ' With B2 = 100, B1 = 200 and P4 = 20, this solid's corners at each end are
                ' (-100,-200), (100,-200), (100,-180), (-100,-180) as (first, second) offset: a
                ' strip 200 wide and 20 deep.
                CalcSub.TransformPointOffset(hh, zz, uu, B2, -B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, B2, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                ' In this branch vecX supplies the first offset axis and vecY is not read at all;
                ' the offset values and slot order match the branch above call for call.
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, -B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, B2, -B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, B2, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            End If
        Next

       ' Each end's four corners are trimmed onto the plane through its own end point. The last
       ' argument follows the loop's end order: 0 for startPoint, 1 for endPoint. This must run after both ends
       ' are placed and before AppendSolid, or the solid keeps square-cut ends.
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)

        '外部補剛を含めた枠外寸
        CalcSub.AppendSolid(t, solids, 0)

        ' Second solid: the same strip at the opposite depth edge, second offset B1 - b_R to B1
        ' (180 to 200 with the sizes above). t still holds the first solid's trimmed corners here,
        ' and this loop overwrites slots 1–8 before they are used again.
        For i = 0 To 1
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            If dirFlag = 0 Then
                ' Corners keep the first solid's order of low/low, high/low, high/high, low/high
                ' in (first, second) offset. Slot n still matches slot n + 4, and both strips
                ' share one winding.
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, B2, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, B2, B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, B2, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, B2, B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            End If
        Next

       ' Trimming must be repeated for every solid, because the corners just placed are square to
       ' the axes again and the earlier projection no longer applies to them.
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)
       ' As with every AppendSolid call here, the last argument is 0; the appended solids differ
       ' only in the corners held in t.
       CalcSub.AppendSolid(t, solids, 0)

        '***** 外部補剛 *****
        For i = 0 To 1
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            ' Third solid: the plate between the strips. Its second offset runs from -B1 + b_R to
            ' B1 - b_R, exactly the strips' inner faces, so the pieces meet without overlap. With
            ' B1 = 200 and P4 = 20 that is -180 to 180, and 20 + 360 + 20 = 400 = P1.
            If dirFlag = 0 Then
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                ' The first offset runs from -B2 to -B2 + b_L, so the plate lies against the
                ' negative P2 edge; with B2 = 100 and P3 = 10 it spans -100 to -90. If 2 * P4 is
                ' larger than P1, -B1 + b_R passes B1 - b_R and the plate's corners cross over.
                CalcSub.TransformPointOffset(hh, zz, uu, -B2 + b_L, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, -B2 + b_L, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, -B2 + b_L, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, -B2 + b_L, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)

            End If
        Next

       ' The plate is trimmed with the same two planes as the strips, so its ends lie flush with
       ' theirs; after this the method adds nothing further to solids.
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)

        '外部補剛を含めた枠外寸
        CalcSub.AppendSolid(t, solids, 0)

    End Sub

    ''' <summary>
    ''' ねばりエコビーム・門型ハイブリッドラーメンビーム（設計どおりの寸法）
    ''' </summary>
    Private Shared Sub BuildAsymmetricMemberSolids(ByVal startPoint As Point3D, ByVal endPoint As Point3D, ByVal vecX As Vector3D, ByVal vecY As Vector3D, ByVal vecZ As Vector3D, ByVal dirFlag As Integer, ByRef solids() As Polygon3DSolid)

        ' Appends six solids to the solids array. The first three lie on the negative side of the
        ' first-coordinate zero line and the last three mirror them on the positive side. Each
        ' side holds two strips P2 wide and one middle plate P3 thick.
        Dim kk, kb, kj As Double

        ' Same end-plane triple as in the symmetric builder; all six solids below are trimmed with
        ' it.
        KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, kk, kb, kj)

        ' Halving P1 centres the depth as in the symmetric builder, so the strips again sit at
        ' ±B1; with P1 = 400 that is ±200.
        Dim B1 As Double = FileFormat.BRACS.Shape.P1 / 2.0#
        ' P2 is not halved here, because each side's strips run from the zero line out to ±P2.
        ' With P2 = 150 the strips reach -150 and 150, an overall width of 300, twice what the
        ' symmetric builder gives for the same P2.
        Dim B2 As Double = FileFormat.BRACS.Shape.P2
        Dim b_L As Double = FileFormat.BRACS.Shape.P3
        Dim b_R As Double = FileFormat.BRACS.Shape.P4

        ' Same nine-slot layout as the symmetric builder: slots 1–4 for startPoint and 5–8 for
        ' endPoint, with every slot rewritten before each AppendSolid.
        Dim t(8) As CoordTool.Point3D
        For i = 0 To 8
            t(i) = New CoordTool.Point3D
        Next

        Dim hh As Double
        Dim zz As Double
        Dim uu As Double

        '梁端面
        For i = 0 To 1
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            ' First solid: negative-side strip from -B2 to 0 across and -B1 to -B1 + b_R deep;
            ' with P4 = 20 that is -150..0 by -200..-180.
            If dirFlag = 0 Then
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, -B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                ' The inner edge is written as exactly 0, the same literal the positive-side
                ' solids use, so the two halves meet on the member line with no gap or overlap.
                CalcSub.TransformPointOffset(hh, zz, uu, 0, -B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, 0, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, -B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, -B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            End If
        Next

       ' Each of the six solids gets its own pair of trim calls between filling t and appending
       ' it; skipping a pair would leave that solid with square ends.
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)

        '外部補剛を含めた枠外寸
        CalcSub.AppendSolid(t, solids, 0)

        ' Second solid: negative-side strip at the opposite depth edge, second offset B1 - b_R to
        ' B1, which is 180..200 with the sizes above.
        For i = 0 To 1
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            If dirFlag = 0 Then
                ' Corners follow the same low/low, high/low, high/high, low/high order as the
                ' first solid, so slot n at startPoint still pairs with slot n + 4.
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, 0, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, 0, B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, -B2, B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, -B2, B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            End If
        Next

       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)
       CalcSub.AppendSolid(t, solids, 0)

        '***** 外部補剛 *****
        For i = 0 To 1
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            ' Third solid: negative-side plate filling the depth between the strips' inner faces,
            ' -B1 + b_R to B1 - b_R. With P3 = 8 it is -8..0 by -180..180.
            If dirFlag = 0 Then
                ' The first offset starts at -b_L rather than -B2, so this plate lies against the
                ' zero line, not the outer edge as the symmetric builder's plate does.
                CalcSub.TransformPointOffset(hh, zz, uu, -b_L, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, 0, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, 0, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, -b_L, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(hh, zz, uu, -b_L, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, -b_L, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)

            End If
        Next

       ' With the third solid appended the negative half is complete; the next three solids repeat
       ' it on the positive side in the same strip, strip, plate order.
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)

        '外部補剛を含めた枠外寸
        CalcSub.AppendSolid(t, solids, 0)

        For i = 0 To 1
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            ' Fourth solid: mirror of the first, first offset 0 to B2 (0..150) and depth band -B1
            ' to -B1 + b_R. The zero line is now the low first-offset edge, so it takes slots 1
            ' and 4 instead of 2 and 3.
            If dirFlag = 0 Then
                CalcSub.TransformPointOffset(hh, zz, uu, 0, -B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, B2, -B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, B2, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, 0, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(hh, zz, uu, 0, -B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, B2, -B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, B2, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            End If
        Next

       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)
       CalcSub.AppendSolid(t, solids, 0)

        For i = 0 To 1
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            ' Fifth solid: mirror of the second, 0..B2 across and B1 - b_R..B1 deep (180..200 with
            ' the sizes above), with the same corner order as every other solid here.
            If dirFlag = 0 Then
                CalcSub.TransformPointOffset(hh, zz, uu, 0, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, B2, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, B2, B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, 0, B1, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(hh, zz, uu, 0, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, B2, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, B2, B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, B1, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            End If
        Next

       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)
       CalcSub.AppendSolid(t, solids, 0)

        '***** 外部補剛 *****
        For i = 0 To 1
            Select Case i
                Case 0
                    hh = startPoint.x
                    zz = startPoint.y
                    uu = startPoint.z
                Case 1
                    hh = endPoint.x
                    zz = endPoint.y
                    uu = endPoint.z
            End Select

            ' Sixth solid: positive-side plate from 0 to b_L. Together with the third solid it
            ' forms a plate 2 * P3 thick centred on the zero line, 16 with P3 = 8, spanning the
            ' same -180..180 depth.
            If dirFlag = 0 Then
                CalcSub.TransformPointOffset(hh, zz, uu, 0, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, b_L, -B1 + b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, b_L, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointOffset(hh, zz, uu, 0, B1 - b_R, vecY.x, vecY.y, vecY.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)
            Else
                CalcSub.TransformPointReversed(hh, zz, uu, 0, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(1 + i * 4).x, t(1 + i * 4).y, t(1 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, b_L, -B1 + b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(2 + i * 4).x, t(2 + i * 4).y, t(2 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, b_L, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(3 + i * 4).x, t(3 + i * 4).y, t(3 + i * 4).z)
                CalcSub.TransformPointReversed(hh, zz, uu, 0, B1 - b_R, vecX.x, vecX.y, vecX.z, vecZ.x, vecZ.y, vecZ.z, t(4 + i * 4).x, t(4 + i * 4).y, t(4 + i * 4).z)

            End If
        Next

       ' Last trimming of the method. After the following AppendSolid the array has gained six
       ' solids: strip, strip and plate on the negative side, then the same three on the positive
       ' side.
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(startPoint.x, startPoint.y, startPoint.z, kk, kb, kj), 0)
       CalcSub.ProjectPointsToPlane(t, New CoordTool.Plane3D(endPoint.x, endPoint.y, endPoint.z, kk, kb, kj), 1)

        '外部補剛を含めた枠外寸
        CalcSub.AppendSolid(t, solids, 0)

    End Sub
End Class
End Namespace
