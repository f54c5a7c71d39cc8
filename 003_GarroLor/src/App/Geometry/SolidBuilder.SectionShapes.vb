' Builds prism solids for brace cross-sections, or appends marker entries that carry only the two
' end points and a size value. The four-corner routines work the same way each time. They fill a
' shared nine-slot Point3D array with one rectangle at each end, offset in a two-axis frame chosen
' by mode. They then pass both rings through ProjectPointsToPlane against planes at the two end
' points and hand the array to CalcSub.AppendSolid. Composite shapes repeat that cycle once per
' plate. Every routine reads its sizes from BRACS.Shape and grows the caller's solids array in
' place.
Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.CoordTool

Namespace App.Geometry
    Partial Friend Class SolidBuilder

#Region "６（共通）"
        'BRACS--BOX
        Private Shared Sub AddFlangedSection(ByVal startPt As Point3D, ByVal endPt As Point3D, ByVal dirVec As Vector3D, ByVal sideVec As Vector3D, ByVal normVec As Vector3D, _
         ByVal mode As Integer, ByRef solids() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)

            '平面座標の計算パラメータ
            Dim W21 As Double
            Dim W22 As Double
            Dim W23 As Double
            ' KeiVec receives both end points and writes three values into W21..W23. Those same
            ' values define both end planes below, so this call must come before any projection.
            KeiVec(startPt.x, startPt.y, startPt.z, endPt.x, endPt.y, endPt.z, W21, W22, W23)

            '作図オプションのセット
            Dim B As Double = BRACS.Shape.P1 / 2  'BD_FLAG (-/2にしてる)
            ' B and DD are half-sizes, so the offsets below run symmetrically about the axis. With
            ' P1 = 200 and P2 = 100, B = 100 and DD = 50, giving first-axis offsets of ±50 and
            ' second-axis offsets up to ±100.
            Dim DD As Double = BRACS.Shape.P2 / 2 'BS_FLAG (-/2にしてる)
            Dim Y As Double = BRACS.Shape.P3 'BT_FLAG
            ' A is a whole depth measured inward from the B edge. The first solid spans B - A to B
            ' on the second axis, so A is its thickness.
            Dim A As Double = BRACS.Shape.P4 'BXY_FLAG
            Dim K As Double = BRACS.Shape.P5

            ' Corners are indexed from 1: P(1)..P(4) hold the start ring and P(5)..P(8) the end
            ' ring, while P(0) is created but never filled by the loops below.
            Dim P(8) As Point3D
            For j As Integer = 0 To 8
                P(j) = New Point3D
            Next j

            ' The body runs once with the start point (j = 0) and once with the end point (j = 1).
            ' The expression 1 + j * 4 maps these to base slots 1 and 5, so the same four offsets
            ' produce matching corners at both ends.
            For j As Integer = 0 To 1
                Dim PX As Double
                Dim PY As Double
                Dim PZ As Double
                Select Case j
                    Case 0
                        PX = startPt.x
                        PY = startPt.y
                        PZ = startPt.z
                    Case 1
                        PX = endPt.x
                        PY = endPt.y
                        PZ = endPt.z
                End Select

                ' Mode 0 offsets along sideVec and normVec with TransformPointOffset. Any other
                ' mode value takes the second branch, which uses dirVec in place of sideVec and
                ' calls TransformPointReversed. The offsets passed are identical in both branches.
                If mode = 0 Then
                    ' First solid: first-axis offset from -DD to DD and second-axis offset from B
                    ' - A to B, listed in the order (-,low), (+,low), (+,high), (-,high). With B =
                    ' 100, DD = 50 and A = 12 this is a 100 by 12 rectangle running from 88 to
                    ' 100.
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, B - A, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, B - A, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, B - A, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, B - A, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                End If
            Next j
            '面１ /面２

            CalcSub.ProjectPointsToPlane(P, New Plane3D(startPt.x, startPt.y, startPt.z, W21, W22, W23), 0)
            ' Both rings go through ProjectPointsToPlane against planes built at startPt and endPt
            ' from the same W21..W23, the start plane with index 0 and the end plane with index 1.
            ' This must happen before AppendSolid reads P.
            CalcSub.ProjectPointsToPlane(P, New Plane3D(endPt.x, endPt.y, endPt.z, W21, W22, W23), 1)
            ' AppendSolid is called while P still holds this solid's corners. The next loop
            ' overwrites P(1)..P(8), so projection and append for one solid must finish before the
            ' next solid's corners are computed.
            CalcSub.AppendSolid(P, solids, 0)

            ' ''BOX--1--
            For j As Integer = 0 To 1
                ' The second pass reuses P and the same start and end points; only the offsets
                ' differ from the first pass.
                Dim PX As Double
                Dim PY As Double
                Dim PZ As Double
                Select Case j
                    Case 0
                        PX = startPt.x
                        PY = startPt.y
                        PZ = startPt.z
                    Case 1
                        PX = endPt.x
                        PY = endPt.y
                        PZ = endPt.z
                End Select

                If mode = 0 Then
                    ' Second solid: first-axis offset ±Y/2, centred on the axis, and second-axis
                    ' offset from -B + A to B - A. With B = 100, A = 12 and Y = 8 it spans -4 to 4
                    ' by -88 to 88, meeting the first solid's inner face at 88. On the negative
                    ' side it stops at -88 with no plate placed there.
                    CalcSub.TransformPointOffset(PX, PY, PZ, -Y / 2, -B + A, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, Y / 2, -B + A, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, Y / 2, B - A, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -Y / 2, B - A, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -Y / 2, -B + A, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, Y / 2, -B + A, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, Y / 2, B - A, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -Y / 2, B - A, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                End If
            Next j
            '面１ /面２

            CalcSub.ProjectPointsToPlane(P, New Plane3D(startPt.x, startPt.y, startPt.z, W21, W22, W23), 0)
            CalcSub.ProjectPointsToPlane(P, New Plane3D(endPt.x, endPt.y, endPt.z, W21, W22, W23), 1)
            ' This is the second of two AppendSolid calls in this routine: plate first, centred
            ' strip second.
            CalcSub.AppendSolid(P, solids, 0)

        End Sub
#End Region

#Region "７（共通）"
        'BRACS--ANGLE
        Private Shared Sub AddRectangularSection(ByVal startPt As Point3D, ByVal endPt As Point3D, ByVal dirVec As Vector3D, ByVal sideVec As Vector3D, ByVal normVec As Vector3D, _
         ByVal mode As Integer, ByRef solids() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)

            '平面座標の計算パラメータ
            Dim W21 As Double
            Dim W22 As Double
            Dim W23 As Double
            ' The end-plane parameters are built the same way as in the other four-corner
            ' routines, and both end planes below share W21..W23.
            KeiVec(startPt.x, startPt.y, startPt.z, endPt.x, endPt.y, endPt.z, W21, W22, W23)

            '作図オプションのセット
            Dim B As Double = BRACS.Shape.P1 / 2  'BD_FLAG
            ' The halving makes the rectangle P2 wide and P1 deep, centred on the member axis.
            Dim DD As Double = BRACS.Shape.P2 / 2 'BS_FLAG
            Dim Y As Double = BRACS.Shape.P3 'BT_FLAG
            Dim A As Double = BRACS.Shape.P4 'BXY_FLAG
            Dim K As Double = BRACS.Shape.P5

            Dim P(8) As Point3D
            For j As Integer = 0 To 8
                P(j) = New Point3D
            Next j

            ' This is the same start/end loop as above, filling slots 1–4 from startPt and 5–8
            ' from endPt.
            For j As Integer = 0 To 1
                Dim PX As Double
                Dim PY As Double
                Dim PZ As Double
                Select Case j
                    Case 0
                        PX = startPt.x
                        PY = startPt.y
                        PZ = startPt.z
                    Case 1
                        PX = endPt.x
                        PY = endPt.y
                        PZ = endPt.z
                End Select

                ' Mode 0 selects sideVec as the first axis; every other value selects dirVec with
                ' the reversed transform.
                If mode = 0 Then
                    ' One solid covers the full section: first-axis ±DD and second-axis ±B, in the
                    ' same corner order as the other routines. With P1 = 200 and P2 = 100 the
                    ' corners are (-50,-100), (50,-100), (50,100), (-50,100).
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, -B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, -B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, -B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, -B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                End If
            Next j
            '面１ /面２

            CalcSub.ProjectPointsToPlane(P, New Plane3D(startPt.x, startPt.y, startPt.z, W21, W22, W23), 0)
            CalcSub.ProjectPointsToPlane(P, New Plane3D(endPt.x, endPt.y, endPt.z, W21, W22, W23), 1)
            ' This is the only AppendSolid call here, so this section produces a single prism.
            CalcSub.AppendSolid(P, solids, 0)

        End Sub
#End Region

#Region "８（共通）"
        'BRACS--T
        Private Shared Sub AppendSingleSolid(ByVal startPt As Point3D, ByVal endPt As Point3D, ByVal shapeIndex As Integer, ByRef solids() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)

            Dim W21 As Double
            Dim W22 As Double
            Dim W23 As Double
            ' Here W21..W23 are not used for projection; they are stored directly as the third and
            ' fourth points of the new entry.
            KeiVec(startPt.x, startPt.y, startPt.z, endPt.x, endPt.y, endPt.z, W21, W22, W23)

            '作図オプションのセット
            Dim A As Double = BRACS.Shape.P1 / 2
            ' A is half of P1 and is forced to 1 when that half is zero or negative, so P1 = 60
            ' gives 30 while P1 = 0 or -4 gives 1.
            If A <= 0 Then A = 1
            ' UBound needs an allocated array, so the caller must pass solids already dimensioned.
            ' ReDim Preserve grows it by one and keeps existing entries, and the new last slot is
            ' the one filled below.
            ReDim Preserve solids(UBound(solids) + 1)

            ' The entry is constructed with the argument 4, and its Points are then addressed at
            ' indices 1 through 4.
            solids(UBound(solids)) = New Polygon3DArrayxStructure.Polygon3DSolid(4)
            ' PointNum receives -1 and PointFlag receives the size value A, so the size travels
            ' with the entry rather than as corner offsets.
            solids(UBound(solids)).PointNum = -1
            solids(UBound(solids)).PointFlag = A

            ' Points(1) and Points(2) carry the member's start and end coordinates unchanged, with
            ' no offset or projection applied.
            solids(UBound(solids)).Points(1).x = startPt.x
            solids(UBound(solids)).Points(1).y = startPt.y
            solids(UBound(solids)).Points(1).z = startPt.z

            solids(UBound(solids)).Points(2).x = endPt.x
            solids(UBound(solids)).Points(2).y = endPt.y
            solids(UBound(solids)).Points(2).z = endPt.z

            ' Points(3) and Points(4) both receive the same KeiVec result, so the entry holds the
            ' two end points plus that triple twice.
            solids(UBound(solids)).Points(3).x = W21
            solids(UBound(solids)).Points(3).y = W22
            solids(UBound(solids)).Points(3).z = W23

            solids(UBound(solids)).Points(4).x = W21
            solids(UBound(solids)).Points(4).y = W22
            solids(UBound(solids)).Points(4).z = W23

        End Sub
#End Region

#Region "９（共通）"
        'BRACS--H
        Private Shared Sub AppendDoubleSolid(ByVal startPt As Point3D, ByVal endPt As Point3D, ByVal shapeIndex As Integer, ByRef solids() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)

            Dim W21 As Double
            Dim W22 As Double
            Dim W23 As Double
            ' This is the same KeiVec call as in AppendSingleSolid, and its result is written into
            ' both entries created below.
            KeiVec(startPt.x, startPt.y, startPt.z, endPt.x, endPt.y, endPt.z, W21, W22, W23)

            '作図オプションのセット
            Dim A As Double = BRACS.Shape.P1 / 2
            ' A follows the same half-of-P1 rule, with a floor of 1.
            If A <= 0 Then A = 1
            ' B is taken whole, not halved, and is also forced to 1 when zero or negative. It is
            ' subtracted from A for the second entry.
            Dim B As Double = BRACS.Shape.P2
            If B <= 0 Then B = 1
            ' Growing by one here and again before the second entry leaves solids two slots
            ' longer. Each ReDim Preserve requires solids to be allocated already.
            ReDim Preserve solids(UBound(solids) + 1)

            solids(UBound(solids)) = New Polygon3DArrayxStructure.Polygon3DSolid(4)
            solids(UBound(solids)).PointNum = -1
            ' The first entry has the same layout as AppendSingleSolid's: PointNum -1, PointFlag
            ' A, start point, end point, then the KeiVec triple twice.
            solids(UBound(solids)).PointFlag = A

            solids(UBound(solids)).Points(1).x = startPt.x
            solids(UBound(solids)).Points(1).y = startPt.y
            solids(UBound(solids)).Points(1).z = startPt.z

            solids(UBound(solids)).Points(2).x = endPt.x
            solids(UBound(solids)).Points(2).y = endPt.y
            solids(UBound(solids)).Points(2).z = endPt.z

            solids(UBound(solids)).Points(3).x = W21
            solids(UBound(solids)).Points(3).y = W22
            solids(UBound(solids)).Points(3).z = W23

            solids(UBound(solids)).Points(4).x = W21
            solids(UBound(solids)).Points(4).y = W22
            solids(UBound(solids)).Points(4).z = W23

            '１/２
            ReDim Preserve solids(UBound(solids) + 1)

            ' The second entry repeats the first entry's four points and differs only in
            ' PointFlag.
            solids(UBound(solids)) = New Polygon3DArrayxStructure.Polygon3DSolid(4)
            solids(UBound(solids)).PointNum = -1
            ' PointFlag here is A - B with no floor applied. P1 = 100 and P2 = 10 give flags 50
            ' and 40. P1 = P2 = 0 give A = 1 and B = 1, so the second flag is 0. P1 = 20 and P2 =
            ' 15 give 10 and -5.
            solids(UBound(solids)).PointFlag = A - B

            solids(UBound(solids)).Points(1).x = startPt.x
            solids(UBound(solids)).Points(1).y = startPt.y
            solids(UBound(solids)).Points(1).z = startPt.z

            solids(UBound(solids)).Points(2).x = endPt.x
            solids(UBound(solids)).Points(2).y = endPt.y
            solids(UBound(solids)).Points(2).z = endPt.z

            solids(UBound(solids)).Points(3).x = W21
            solids(UBound(solids)).Points(3).y = W22
            solids(UBound(solids)).Points(3).z = W23

            ' Points(3) and Points(4) again both hold the KeiVec triple, matching the first entry.
            solids(UBound(solids)).Points(4).x = W21
            solids(UBound(solids)).Points(4).y = W22
            solids(UBound(solids)).Points(4).z = W23
        End Sub
#End Region

#Region "１０（共通）"
        'BRACS--Z
        Private Shared Sub AddOffsetRingSection(ByVal startPt As Point3D, ByVal endPt As Point3D, ByVal dirVec As Vector3D, ByVal sideVec As Vector3D, ByVal normVec As Vector3D, _
       ByVal mode As Integer, ByRef solids() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid)

            '平面座標の計算パラメータ
            Dim W21 As Double
            Dim W22 As Double
            Dim W23 As Double
            ' The KeiVec result defines both end planes for all four solids built below.
            KeiVec(startPt.x, startPt.y, startPt.z, endPt.x, endPt.y, endPt.z, W21, W22, W23)

            '作図オプションのセット
            Dim B As Double = BRACS.Shape.P1 / 2  'BD_FLAG
            ' B and DD are half-sizes and Y is a whole wall thickness; four plates of thickness Y
            ' are laid along the section's edges. Example used below: P1 = 200, P2 = 100 and P3 =
            ' 6 give B = 100, DD = 50 and Y = 6.
            Dim DD As Double = BRACS.Shape.P2 / 2 'BS_FLAG
            Dim Y As Double = BRACS.Shape.P3 'BT_FLAG

            ' P is shared by all four plates and refilled before each append, with slots 1–4 for
            ' startPt and 5–8 for endPt.
            Dim P(8) As Point3D
            For j As Integer = 0 To 8
                P(j) = New Point3D
            Next j

            For j As Integer = 0 To 1
                Dim PX As Double
                Dim PY As Double
                Dim PZ As Double
                Select Case j
                    Case 0
                        PX = startPt.x
                        PY = startPt.y
                        PZ = startPt.z
                    Case 1
                        PX = endPt.x
                        PY = endPt.y
                        PZ = endPt.z
                End Select

                If mode = 0 Then
                    ' First plate: full width ±DD and second-axis offset from -B to -B + Y, i.e.
                    ' -100 to -94 in the example.
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, -B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, -B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, -B + Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, -B + Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, -B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, -B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, -B + Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, -B + Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                End If
            Next j
            '面１ /面２

            CalcSub.ProjectPointsToPlane(P, New Plane3D(startPt.x, startPt.y, startPt.z, W21, W22, W23), 0)
            CalcSub.ProjectPointsToPlane(P, New Plane3D(endPt.x, endPt.y, endPt.z, W21, W22, W23), 1)
            ' Each plate is projected and appended before the next loop overwrites P.
            CalcSub.AppendSolid(P, solids, 0)

            ''１個目

            For j As Integer = 0 To 1
                Dim PX As Double
                Dim PY As Double
                Dim PZ As Double
                Select Case j
                    Case 0
                        PX = startPt.x
                        PY = startPt.y
                        PZ = startPt.z
                    Case 1
                        PX = endPt.x
                        PY = endPt.y
                        PZ = endPt.z
                End Select

                If mode = 0 Then
                    ' The second plate mirrors the first: full width ±DD and second-axis offset
                    ' from B - Y to B, i.e. 94 to 100.
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, B - Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, B - Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, B, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, B - Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, B - Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, B, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                End If
            Next j
            '面１ /面２

            CalcSub.ProjectPointsToPlane(P, New Plane3D(startPt.x, startPt.y, startPt.z, W21, W22, W23), 0)
            CalcSub.ProjectPointsToPlane(P, New Plane3D(endPt.x, endPt.y, endPt.z, W21, W22, W23), 1)
            CalcSub.AppendSolid(P, solids, 0)

            '２個目

            For j As Integer = 0 To 1
                Dim PX As Double
                Dim PY As Double
                Dim PZ As Double
                Select Case j
                    Case 0
                        PX = startPt.x
                        PY = startPt.y
                        PZ = startPt.z
                    Case 1
                        PX = endPt.x
                        PY = endPt.y
                        PZ = endPt.z
                End Select

                If mode = 0 Then
                    ' Third plate: first-axis offset from -DD to -DD + Y and second-axis offset
                    ' from -B + Y to B - Y. It fills the side between the first two plates without
                    ' overlapping them; in the example it spans -50 to -44 by -94 to 94.
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, -B + Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD + Y, -B + Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD + Y, B - Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, -DD, B - Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, -B + Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD + Y, -B + Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD + Y, B - Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, -DD, B - Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                End If
            Next j
            '面１ /面２

            CalcSub.ProjectPointsToPlane(P, New Plane3D(startPt.x, startPt.y, startPt.z, W21, W22, W23), 0)
            CalcSub.ProjectPointsToPlane(P, New Plane3D(endPt.x, endPt.y, endPt.z, W21, W22, W23), 1)
            CalcSub.AppendSolid(P, solids, 0)
            '３個目

            For j As Integer = 0 To 1
                Dim PX As Double
                Dim PY As Double
                Dim PZ As Double
                Select Case j
                    Case 0
                        PX = startPt.x
                        PY = startPt.y
                        PZ = startPt.z
                    Case 1
                        PX = endPt.x
                        PY = endPt.y
                        PZ = endPt.z
                End Select

                If mode = 0 Then
                    ' The fourth plate mirrors the third on the other side, with first-axis offset
                    ' from DD - Y to DD, i.e. 44 to 50. The four plates enclose a hollow rectangle
                    ' of inner size (2·DD - 2Y) by (2·B - 2Y), which is 88 by 188 in the example.
                    ' When 2Y exceeds P2 the two side plates' ranges cross, and when 2Y exceeds P1
                    ' the first two plates' ranges cross.
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD - Y, -B + Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, -B + Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD, B - Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointOffset(PX, PY, PZ, DD - Y, B - Y, _
                       sideVec.x, sideVec.y, sideVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                Else
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD - Y, -B + Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(1 + j * 4).x, P(1 + j * 4).y, P(1 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, -B + Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(2 + j * 4).x, P(2 + j * 4).y, P(2 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD, B - Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(3 + j * 4).x, P(3 + j * 4).y, P(3 + j * 4).z)
                    CalcSub.TransformPointReversed(PX, PY, PZ, DD - Y, B - Y, _
                       dirVec.x, dirVec.y, dirVec.z, normVec.x, normVec.y, normVec.z, _
                     P(4 + j * 4).x, P(4 + j * 4).y, P(4 + j * 4).z)
                End If
            Next j
            '面１ /面２

            CalcSub.ProjectPointsToPlane(P, New Plane3D(startPt.x, startPt.y, startPt.z, W21, W22, W23), 0)
            CalcSub.ProjectPointsToPlane(P, New Plane3D(endPt.x, endPt.y, endPt.z, W21, W22, W23), 1)
            ' This is the last of four AppendSolid calls here, in the order -B edge plate, +B edge
            ' plate, -DD side plate, +DD side plate.
            CalcSub.AppendSolid(P, solids, 0)

        End Sub
#End Region

    End Class
End Namespace
