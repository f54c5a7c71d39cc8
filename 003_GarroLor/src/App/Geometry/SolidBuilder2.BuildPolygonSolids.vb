' Builds the eight-corner box solids of one member along the axis from ptStart to ptEnd: a centre
' segment and, unless TypeRC is "A", a left and/or right end segment whose lengths come from the
' station data. Each segment's cross-section is a rectangle laid out along OutVec1 (width) and
' OutVec3 (depth) from CalcSub.ComputeAxisFrame and placed at two base points, which segments hand
' on to one another through lastPoint1 and lastPoint2. End segments of types not starting with "D"
' take their joining face from solids(1). Each box is appended to solids, and when any
' hai.Thickness value is positive, an outward-grown copy is appended to thickSolids with the same
' face flag.
Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.CoordTool

Namespace App.Geometry
Partial Friend Class SolidBuilder2

#Region "ｵﾒｶﾞｶｯﾄ・纏め出力部材計算"
    ''' <summary>
    ''' solids and thickSolids are grown in place through CalcSub.AppendSolid, and each new element
    ''' gets its PointNum and PointFlag set here. joinSide only matters for the end segments: 1 or 2
    ''' turns the left segment's flag to 3, and 1 or 3 turns the right segment's flag to 1.
    ''' </summary>
    Private Shared Sub BuildPolygonSolids(ByVal hai As GGGHAIxStructure, ByVal sta As GGGSTAxStructure, ByVal joinSide As Integer, ByVal ptStart As Point3D, ByVal ptEnd As Point3D,
                            ByRef solids() As Polygon3DArrayxStructure.Polygon3DSolid, ByRef thickSolids() As Polygon3DArrayxStructure.Polygon3DSolid)

        ' The four offsets of the current segment's rectangle from its base point: widthMinus
        ' toward negative OutVec1, widthPlus toward positive OutVec1, depthDown below along
        ' OutVec3 and depthUp above.
        Dim widthPlus As Double
        Dim widthMinus As Double
        Dim depthUp As Double
        Dim depthDown As Double
        Dim faceFlag As Integer
        Dim movedX As Double
        Dim movedY As Double
        Dim movedZ As Double

        Dim bfStCenter As New Point3D
        ' Slots 1 to segmentCount list the segments in build order: 1 centre, 2 left end, 3 right end.
        ' Later segments read lastPoint1 and lastPoint2 as earlier segments left them, so this
        ' order must be kept.
        Dim bfLLLCrossSec(3) As Integer
        Dim segmentCount As Integer = 1
        bfLLLCrossSec(segmentCount) = 1
        ' Type "A" keeps only the centre segment, even when end lengths are set, and Case 1 checks
        ' for "A" in the same way, so the centre then runs the full axis.
        If sta.TypeRC = "A" Then
        Else : If sta.LeftLengthRc > 0.0# Then
                segmentCount += 1
                bfLLLCrossSec(segmentCount) = 2
            End If

            If sta.RightLengthRc > 0.0# Then
                segmentCount += 1
                bfLLLCrossSec(segmentCount) = 3
            End If

        End If

        Dim OutVec2 As New Vector3D
        Dim OutVec1 As New Vector3D
        Dim OutVec3 As New Vector3D
        ' OutVec1 and OutVec3 serve as the width and depth directions for every corner and every
        ' thickness shift below. OutVec2 is not read again in this routine.
        CalcSub.ComputeAxisFrame(ptStart, ptEnd, OutVec2, OutVec1, OutVec3)

        ' Both axis ends drop by half the centre deck depth. The centre box spans from -depthDown
        ' to +depthUp around them, so its top lies on the original axis. For example, with
        ' CenterDeckDepth 400 the axis drops 200 and the box runs from -400 to 0.
        Call CalcSub.TransformPointOffset(ptStart.x, ptStart.y, ptStart.z, 0.0#, -sta.CenterDeckDepth / 2.0#, OutVec1.x, OutVec1.y, OutVec1.z, OutVec3.x, OutVec3.y, OutVec3.z, ptStart.x, ptStart.y, ptStart.z)
        Call CalcSub.TransformPointOffset(ptEnd.x, ptEnd.y, ptEnd.z, 0.0#, -sta.CenterDeckDepth / 2.0#, OutVec1.x, OutVec1.y, OutVec1.z, OutVec3.x, OutVec3.y, OutVec3.z, ptEnd.x, ptEnd.y, ptEnd.z)

        ' Index 0 is never set. Corners 1 to 4 lie at lastPoint1 and 5 to 8 at lastPoint2, each in
        ' the order bottom-minus, bottom-plus, top-plus, top-minus.
        Dim OutPutPoint(8) As Point3D
        For bf = 0 To 8
            OutPutPoint(bf) = New Point3D
        Next

        ' With no end lengths these stay at the lowered axis ends, so the centre box covers the
        ' whole member.
        Dim lastPoint1 As New Point3D(ptStart)
        Dim lastPoint2 As New Point3D(ptEnd)


        For secIdx = 1 To segmentCount
            Dim secType As Integer = bfLLLCrossSec(secIdx)
            Dim useRight As Boolean
            Select Case secType
                Case 1
                    If sta.TypeRC <> "A" And sta.LeftLengthRc > 0.0# Then
                        ' The centre's start is pulled in from ptStart by LeftLengthRc, which
                        ' leaves room for the left segment. The right side below works the same
                        ' way, measuring from ptEnd.
                        Call CalcMove3D(ptStart, ptStart, ptEnd, sta.LeftLengthRc, bfStCenter)
                        lastPoint1 = New Point3D(bfStCenter)
                    End If

                    If sta.TypeRC <> "A" And sta.RightLengthRc > 0.0# Then
                        Call CalcMove3D(ptEnd, ptEnd, ptStart, sta.RightLengthRc, bfStCenter)
                        lastPoint2 = New Point3D(bfStCenter)
                    End If

                    ' The centre box is symmetric about the axis. For example, CenterBottomWidth
                    ' 600 and CenterDeckDepth 400 give ±300 across and ±200 deep.
                    widthPlus = sta.CenterBottomWidth / 2.0#
                    widthMinus = widthPlus
                    depthUp = sta.CenterDeckDepth / 2.0#
                    depthDown = depthUp
                    faceFlag = 2
                    Exit Select
                Case 2
                    ' The left segment runs from ptStart to where the centre began. lastPoint2
                    ' must take lastPoint1's value before lastPoint1 is overwritten.
                    lastPoint2.x = lastPoint1.x
                    lastPoint2.y = lastPoint1.y
                    lastPoint2.z = lastPoint1.z
                    lastPoint1.x = ptStart.x
                    lastPoint1.y = ptStart.y
                    lastPoint1.z = ptStart.z
                    ' RcSlope.S shifts the box sideways while keeping its total width. For
                    ' example, width 500 and S 50 give +300 and -200.
                    widthPlus = sta.LeftBottomWidth / 2.0# + hai.RcSlope.S
                    widthMinus = sta.LeftBottomWidth / 2.0# - hai.RcSlope.S
                    depthUp = sta.CenterDeckDepth / 2.0#
                    ' The top stays level with the centre's top while the bottom drops to the left
                    ' deck depth. For example, centre 400 and left 600 give up 200 and down 400.
                    depthDown = sta.LeftDeckDepth - depthUp
                    faceFlag = 1
                    If joinSide = 1 Then
                        faceFlag = 3
                    End If

                    If joinSide = 2 Then
                        faceFlag = 3
                    End If

                    ' For type "O" with any nonzero DeLengRC, and for "L" or "D" with negative
                    ' DeLengRC, the left segment uses the right-side width, slope and depth, and
                    ' flag 3.
                    useRight = False
                    If hai.DeLengRC <> 0.0# And sta.TypeRC = "O" Then
                        useRight = True
                    End If

                    If hai.DeLengRC < 0.0# And sta.TypeRC = "L" Then
                        useRight = True
                    End If

                    If hai.DeLengRC < 0.0# And sta.TypeRC = "D" Then
                        useRight = True
                    End If

                    If useRight Then
                        widthPlus = sta.RightBottomWidth / 2.0# + hai.RcSlope.E
                        widthMinus = sta.RightBottomWidth / 2.0# - hai.RcSlope.E
                        depthUp = sta.CenterDeckDepth / 2.0#
                        depthDown = sta.RightDeckDepth - depthUp
                        faceFlag = 3
                    End If

                    Exit Select
                Case 3
                    ' The start comes from lastPoint2 as earlier cases left it. In both branches
                    ' below, this start face is replaced anyway: it is recomputed from the end
                    ' face for "D" types, or copied from solids(1) for the others.
                    lastPoint1.x = lastPoint2.x
                    lastPoint1.y = lastPoint2.y
                    lastPoint1.z = lastPoint2.z
                    lastPoint2.x = ptEnd.x
                    lastPoint2.y = ptEnd.y
                    lastPoint2.z = ptEnd.z
                    widthPlus = sta.RightBottomWidth / 2.0# + hai.RcSlope.E
                    widthMinus = sta.RightBottomWidth / 2.0# - hai.RcSlope.E
                    depthUp = sta.CenterDeckDepth / 2.0#
                    depthDown = sta.RightDeckDepth - depthUp
                    faceFlag = 3
                    If joinSide = 1 Then
                        faceFlag = 1
                    End If

                    If joinSide = 3 Then
                        faceFlag = 1
                    End If

                    Exit Select
            End Select

            ' GetFaceCode adds a code based on the segment's place in the build list and the sign
            ' of DeLengRC.
            faceFlag += GetFaceCode(segmentCount, secIdx, bfLLLCrossSec, hai.DeLengRC)
            ' Pass 0 fills corners 1 to 4 around lastPoint1, and pass 1 fills corners 5 to 8
            ' around lastPoint2.
            For bf = 0 To 1
                Dim baseX As Double
                Dim baseY As Double
                Dim baseZ As Double
                If bf = 0 Then
                    baseX = lastPoint1.x
                    baseY = lastPoint1.y
                    baseZ = lastPoint1.z
                ElseIf bf = 1 Then
                    baseX = lastPoint2.x
                    baseY = lastPoint2.y
                    baseZ = lastPoint2.z
                End If

                CalcSub.TransformPointOffset(baseX, baseY, baseZ, -widthMinus, -depthDown, OutVec1.x, OutVec1.y, OutVec1.z, OutVec3.x, OutVec3.y, OutVec3.z, OutPutPoint(1 + bf * 4).x, OutPutPoint(1 + bf * 4).y, OutPutPoint(1 + bf * 4).z)
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, widthPlus, -depthDown, OutVec1.x, OutVec1.y, OutVec1.z, OutVec3.x, OutVec3.y, OutVec3.z, OutPutPoint(2 + bf * 4).x, OutPutPoint(2 + bf * 4).y, OutPutPoint(2 + bf * 4).z)
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, widthPlus, depthUp, OutVec1.x, OutVec1.y, OutVec1.z, OutVec3.x, OutVec3.y, OutVec3.z, OutPutPoint(3 + bf * 4).x, OutPutPoint(3 + bf * 4).y, OutPutPoint(3 + bf * 4).z)
                CalcSub.TransformPointOffset(baseX, baseY, baseZ, -widthMinus, depthUp, OutVec1.x, OutVec1.y, OutVec1.z, OutVec3.x, OutVec3.y, OutVec3.z,
                           OutPutPoint(4 + bf * 4).x, OutPutPoint(4 + bf * 4).y, OutPutPoint(4 + bf * 4).z)

            Next

            ' When DeLengRC is negative and there is no right length, the left segment builds no
            ' box of its own. Its start face, corners 1 to 4, overwrites the start face of
            ' solids(1), which stretches that box out to ptStart with this cross-section.
            If bfLLLCrossSec(secIdx) = 2 And (hai.DeLengRC < 0.0# And sta.RightLengthRc = 0.0# Or hai.DeLengRC > 0.0# And sta.LeftLengthRc = 0.0#) Then
                If hai.DeLengRC < 0.0# And sta.RightLengthRc = 0.0# Then
                    For ptIdx = 1 To 4
                        solids(1).Points(ptIdx).x = OutPutPoint(ptIdx).x
                        solids(1).Points(ptIdx).y = OutPutPoint(ptIdx).y
                        solids(1).Points(ptIdx).z = OutPutPoint(ptIdx).z
                    Next

                End If

                If hai.DeLengRC > 0.0# And sta.LeftLengthRc = 0.0# Then
                    For ptIdx = 5 To 8
                        solids(1).Points(ptIdx).x = OutPutPoint(ptIdx).x
                        solids(1).Points(ptIdx).y = OutPutPoint(ptIdx).y
                        solids(1).Points(ptIdx).z = OutPutPoint(ptIdx).z
                    Next

                End If

                ' Return ends the whole routine, so this segment gets no box and no thickness
                ' copy.
                segmentCount = 1
                Return
            End If

            ' For "D" types, each end segment's length is measured along its own edges from its
            ' outer face. The left segment's corners 5 to 8 are moved from corners 1 to 4 by
            ' LeftLengthRc, and the right segment's corners 1 to 4 are moved from 5 to 8 by
            ' RightLengthRc.
            If sta.TypeRC.StartsWith("D") Then
                If bfLLLCrossSec(secIdx) = 2 And sta.LeftLengthRc > 0.0# Then
                    For bf = 5 To 8
                        Call CalcMove3D(OutPutPoint(bf - 4), OutPutPoint(bf - 4), OutPutPoint(bf), sta.LeftLengthRc, bfStCenter)
                        OutPutPoint(bf).x = bfStCenter.x
                        OutPutPoint(bf).y = bfStCenter.y
                        OutPutPoint(bf).z = bfStCenter.z
                    Next

                End If

                If bfLLLCrossSec(secIdx) = 3 And sta.RightLengthRc > 0.0# Then
                    For bf = 5 To 8
                        Call CalcMove3D(OutPutPoint(bf), OutPutPoint(bf), OutPutPoint(bf - 4), sta.RightLengthRc, bfStCenter)
                        OutPutPoint(bf - 4).x = bfStCenter.x
                        OutPutPoint(bf - 4).y = bfStCenter.y
                        OutPutPoint(bf - 4).z = bfStCenter.z
                    Next

                End If

            Else
                ' copyCase is 0 for the centre, which copies nothing. It is 1 for the left
                ' segment, whose inner face takes solids(1)'s start corners, and 2 for the right
                ' segment, whose inner face takes solids(1)'s end corners. The end boxes therefore
                ' meet the centre corner for corner, tapering from the centre's section to their
                ' own.
                Dim copyCase As Integer = bfLLLCrossSec(secIdx) - 1
                If copyCase = 1 Then
                    For bf = 5 To 8
                        OutPutPoint(bf).x = solids(1).Points(bf - 4).x
                        OutPutPoint(bf).y = solids(1).Points(bf - 4).y
                        OutPutPoint(bf).z = solids(1).Points(bf - 4).z
                    Next
                ElseIf copyCase = 2 Then
                    For bf = 1 To 4
                        OutPutPoint(bf).x = solids(1).Points(bf + 4).x
                        OutPutPoint(bf).y = solids(1).Points(bf + 4).y
                        OutPutPoint(bf).z = solids(1).Points(bf + 4).z
                    Next
                ElseIf copyCase = 3 Then

                    For bf = 5 To 8
                        OutPutPoint(bf).x = solids(1).Points(bf).x
                        OutPutPoint(bf).y = solids(1).Points(bf).y
                        OutPutPoint(bf).z = solids(1).Points(bf).z
                    Next

                ElseIf copyCase = 4 Then
                    For bf = 1 To 4
                        OutPutPoint(bf).x = solids(1).Points(bf).x
                        OutPutPoint(bf).y = solids(1).Points(bf).y
                        OutPutPoint(bf).z = solids(1).Points(bf).z
                    Next
                End If
            End If


            ' The new box becomes the last element of solids, and its point count and face flag
            ' are set on that element.
            CalcSub.AppendSolid(OutPutPoint, solids, 0.0#)
            solids(UBound(solids)).PointNum = 8
            solids(UBound(solids)).PointFlag = faceFlag

            ' The thickness copy is built from the box's final corners, after the "D" adjustment
            ' or the copy from solids(1) has been applied.
            If hai.Thickness.LW > 0.0# Or hai.Thickness.DW > 0.0# Or hai.Thickness.RW > 0.0# Or hai.Thickness.UW > 0.0# Then
                Dim offsetPoints(8) As Point3D
                Dim offX(8) As Double
                Dim offY(8) As Double
                Dim offZ(8) As Double
                For bf = 0 To 8
                    offsetPoints(bf) = New Point3D(OutPutPoint(bf).x, OutPutPoint(bf).y, OutPutPoint(bf).z)
                    offX(bf) = OutPutPoint(bf).x
                    offY(bf) = OutPutPoint(bf).y
                    offZ(bf) = OutPutPoint(bf).z
                Next

                Dim leftThick As Double = hai.Thickness.LW
                Dim rightThick As Double = hai.Thickness.RW
                ' The left and right checks below use these locals as they stand after
                ' JobData.SetGGHFks, while the down and up checks read hai.Thickness directly.
                JobData.SetGGHFks(leftThick, rightThick)
                If leftThick > 0.0# Then
                    For bf = 0 To 1
                        ' Left thickness moves the minus-side corners, 1 and 4 at both ends,
                        ' further out along -OutVec1.
                        CalcMove3D(offX(1 + bf * 4), offY(1 + bf * 4), offZ(1 + bf * 4), 0.0#, 0.0#, 0.0#, OutVec1.x, OutVec1.y, OutVec1.z, -leftThick, movedX, movedY, movedZ)
                        offX(1 + bf * 4) = movedX
                        offY(1 + bf * 4) = movedY
                        offZ(1 + bf * 4) = movedZ
                        CalcMove3D(offX(4 + bf * 4), offY(4 + bf * 4), offZ(4 + bf * 4), 0.0#, 0.0#, 0.0#, OutVec1.x, OutVec1.y, OutVec1.z, -leftThick, movedX, movedY, movedZ)
                        offX(4 + bf * 4) = movedX
                        offY(4 + bf * 4) = movedY
                        offZ(4 + bf * 4) = movedZ
                    Next

                End If

                If hai.Thickness.DW > 0.0# Then
                    For bf = 0 To 1
                        ' Down thickness moves the bottom corners, 1 and 2, further along
                        ' -OutVec3. The shifts build on one another, so corner 1 with LW 50 and DW
                        ' 30 ends up 50 out and 30 down.
                        CalcMove3D(offX(1 + bf * 4), offY(1 + bf * 4), offZ(1 + bf * 4), 0.0#, 0.0#, 0.0#, OutVec3.x, OutVec3.y, OutVec3.z, -hai.Thickness.DW, movedX, movedY, movedZ)
                        offX(1 + bf * 4) = movedX
                        offY(1 + bf * 4) = movedY
                        offZ(1 + bf * 4) = movedZ
                        CalcMove3D(offX(2 + bf * 4), offY(2 + bf * 4), offZ(2 + bf * 4), 0.0#, 0.0#, 0.0#, OutVec3.x, OutVec3.y, OutVec3.z, -hai.Thickness.DW, movedX, movedY, movedZ)
                        offX(2 + bf * 4) = movedX
                        offY(2 + bf * 4) = movedY
                        offZ(2 + bf * 4) = movedZ
                    Next

                End If

                If rightThick > 0.0# Then
                    For bf = 0 To 1
                        ' Right thickness moves the plus-side corners, 2 and 3, further out along
                        ' +OutVec1.
                        CalcMove3D(offX(2 + bf * 4), offY(2 + bf * 4), offZ(2 + bf * 4), 0.0#, 0.0#, 0.0#, OutVec1.x, OutVec1.y, OutVec1.z, rightThick, movedX, movedY, movedZ)
                        offX(2 + bf * 4) = movedX
                        offY(2 + bf * 4) = movedY
                        offZ(2 + bf * 4) = movedZ
                        CalcMove3D(offX(3 + bf * 4), offY(3 + bf * 4), offZ(3 + bf * 4), 0.0#, 0.0#, 0.0#, OutVec1.x, OutVec1.y, OutVec1.z, rightThick, movedX, movedY, movedZ)
                        offX(3 + bf * 4) = movedX
                        offY(3 + bf * 4) = movedY
                        offZ(3 + bf * 4) = movedZ
                    Next

                End If

                If hai.Thickness.UW > 0.0# Then
                    For bf = 0 To 1
                        ' Up thickness moves the top corners, 3 and 4, along +OutVec3, so each
                        ' corner collects the shifts of both faces it touches.
                        CalcMove3D(offX(3 + bf * 4), offY(3 + bf * 4), offZ(3 + bf * 4), 0.0#, 0.0#, 0.0#, OutVec3.x, OutVec3.y, OutVec3.z, hai.Thickness.UW, movedX, movedY, movedZ)
                        offX(3 + bf * 4) = movedX
                        offY(3 + bf * 4) = movedY
                        offZ(3 + bf * 4) = movedZ
                        CalcMove3D(offX(4 + bf * 4), offY(4 + bf * 4), offZ(4 + bf * 4), 0.0#, 0.0#, 0.0#, OutVec3.x, OutVec3.y, OutVec3.z, hai.Thickness.UW, movedX, movedY, movedZ)
                        offX(4 + bf * 4) = movedX
                        offY(4 + bf * 4) = movedY
                        offZ(4 + bf * 4) = movedZ
                    Next

                End If

                ' The shifted corners are repacked into offsetPoints 1 to 8 in the same order as
                ' OutPutPoint, so pointCount ends at 8.
                Dim pointCount As Integer = 0
                For sideIdx = 0 To 1
                    pointCount += 1
                    offsetPoints(pointCount).x = offX(1 + sideIdx * 4)
                    offsetPoints(pointCount).y = offY(1 + sideIdx * 4)
                    offsetPoints(pointCount).z = offZ(1 + sideIdx * 4)
                    pointCount += 1
                    offsetPoints(pointCount).x = offX(2 + sideIdx * 4)
                    offsetPoints(pointCount).y = offY(2 + sideIdx * 4)
                    offsetPoints(pointCount).z = offZ(2 + sideIdx * 4)
                    pointCount += 1
                    offsetPoints(pointCount).x = offX(3 + sideIdx * 4)
                    offsetPoints(pointCount).y = offY(3 + sideIdx * 4)
                    offsetPoints(pointCount).z = offZ(3 + sideIdx * 4)
                    pointCount += 1
                    offsetPoints(pointCount).x = offX(4 + sideIdx * 4)
                    offsetPoints(pointCount).y = offY(4 + sideIdx * 4)
                    offsetPoints(pointCount).z = offZ(4 + sideIdx * 4)
                Next

                ' The thickness box takes the same face flag as the box it was grown from.
                CalcSub.AppendSolid(offsetPoints, thickSolids, 0.0#)
                thickSolids(UBound(thickSolids)).PointNum = pointCount
                thickSolids(UBound(thickSolids)).PointFlag = faceFlag
            End If
        Next


    End Sub
#End Region

End Class
End Namespace
