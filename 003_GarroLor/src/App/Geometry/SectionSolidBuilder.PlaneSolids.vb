' Builds box solids for a girder run between two points, split into a center piece and optional
' left and right end pieces. The X routine and the Y routine follow the same steps with a
' different cross-section frame. Each reads GirderGroupSettings to decide which pieces exist,
' builds a local frame from the two points and lowers both points by half the center deck depth.
' For each piece it then writes eight corners, appends them to solids and tags the new entry with
' a piece code. The center piece is always built first, because each end piece copies a face from
' solids(1) so the pieces meet exactly. When any KobanHatch.Fks margin is positive, a second box
' grown outward by those margins goes to hatchSolids with the same code.
Option Strict Off
Option Explicit On

Imports GarroLor.CoordTool

Namespace App.Geometry
Partial Friend Class SectionSolidBuilder

    ''' <summary>
    ''' The cross section is laid out along VecR for width and VecU for depth, and end-piece faces
    ''' are flattened onto planes of constant x. Both arrays are ByRef so AppendSolid can grow them.
    ''' </summary>
    Private Shared Sub BuildXPlaneSolids(startPoint As Point3D, endPoint As Point3D, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(), ByRef hatchSolids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        'X direction
        Dim tempPN As Point3D = New Point3D
        ' Plane(1 to Kaisu) lists the pieces in build order: 1 center, 2 left end, 3 right end.
        ' Index 0 is never used, so three slots cover every case.
        Dim Plane(3) As Integer

        ' The center piece is always entry 1. Example: TypeRC "B", LeftLengthRc 2 and
        ' RightLengthRc 0 give Kaisu 2 and Plane(1..2) = 1, 2.
        Dim Kaisu As Integer = 1
        Plane(Kaisu) = 1

        ' With TypeRC "A" only the center piece is built, even when the end lengths are positive.
        ' Otherwise an end piece exists only when its length is above zero.
        If GarroLor.FileFormat.GirderGroupSettings.TypeRC <> "A" Then
            If GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc > 0 Then
                Kaisu += 1
                Plane(Kaisu) = 2
            End If
            If GarroLor.FileFormat.GirderGroupSettings.RightLengthRc > 0 Then
                Kaisu += 1
                Plane(Kaisu) = 3
            End If
        End If

        Dim VecDir As Vector3D = New Vector3D()
        Dim VecR As Vector3D = New Vector3D()
        Dim VecU As Vector3D = New Vector3D()

        ' Fills VecDir, VecR and VecU from the two points. Section corners below are offset along
        ' VecR and VecU.
        Call GarroLor.CalcSub.ComputeAxisFrame(startPoint, endPoint, VecDir, VecR, VecU)
        ' Lowers each axis point by half the center deck depth along VecU, writing back into
        ' startPoint and endPoint. Every later step, including the projection planes, uses the
        ' lowered points, and sections are measured as W above and W1 below this line.
        Call GarroLor.CalcSub.TransformPointOffset(startPoint.x, startPoint.y, startPoint.z, 0, -GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2, VecR.x, VecR.y, VecR.z, VecU.x, VecU.y, VecU.z, startPoint.x, startPoint.y, startPoint.z)
        Call GarroLor.CalcSub.TransformPointOffset(endPoint.x, endPoint.y, endPoint.z, 0, -GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2, VecR.x, VecR.y, VecR.z, VecU.x, VecU.y, VecU.z, endPoint.x, endPoint.y, endPoint.z)

        ' Corners use indices 1 to 8. Corners 1 to 4 are the face at tempP and 5 to 8 the face at
        ' tempPm, each face in the order (-L1,-W1), (L,-W1), (L,W), (-L1,W). Index 0 is allocated
        ' but never given a section corner.
        Dim Point(8) As Point3D
        For cnt As Integer = 0 To 8
            Point(cnt) = New Point3D()
        Next

        ' These are copies, so moving them leaves the axis points alone. Here they are made once
        ' and carried across passes, so an end piece starts from what earlier passes left in them.
        Dim tempP As Point3D = New Point3D(startPoint)
        Dim tempPm As Point3D = New Point3D(endPoint)

        ' One pass per piece in Plane order. Point is reused, and each pass overwrites it before
        ' AppendSolid takes its corners.
        For cnt As Integer = 1 To Kaisu
            Dim i As Integer = Plane(cnt)

            Dim L, L1, W, W1 As Double
            ' Samekata becomes the PointFlag of the appended solid: base 1 for left, 2 for center,
            ' 3 for right, plus GetConnectionCode.
            Dim Samekata As Integer

            Select Case i
                Case 1
                    ' The center piece is inset from each end by that end's RC length. Example: an
                    ' axis from x 0 to 10 with LeftLengthRc 2 and RightLengthRc 1.5 gives a center
                    ' from x 2 to 8.5. This inset also happens for TypeRC "A", where no end piece
                    ' fills the gap.
                    If GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc > 0 Then
                        Call CalcMove3D(startPoint, startPoint, endPoint, GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc, tempPN)
                        tempP = New Point3D(tempPN)
                    End If
                    If GarroLor.FileFormat.GirderGroupSettings.RightLengthRc > 0 Then
                        Call CalcMove3D(endPoint, endPoint, startPoint, GarroLor.FileFormat.GirderGroupSettings.RightLengthRc, tempPN)
                        tempPm = New Point3D(tempPN)
                    End If

                    ' The center section is symmetric: half the bottom width on each side and half
                    ' the deck depth above and below the lowered axis. Its top therefore sits at
                    ' the original axis height.
                    L = GarroLor.FileFormat.GirderGroupSettings.CenterBottomWidth / 2 : L1 = L
                    W = GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2 : W1 = W

                    Samekata = 2

                Case 2
                    ' The left piece runs from startPoint to the inset point still held in tempP
                    ' from the center pass.
                    tempPm.x = tempP.x
                    tempPm.y = tempP.y
                    tempPm.z = tempP.z

                    tempP.x = startPoint.x
                    tempP.y = startPoint.y
                    tempP.z = startPoint.z

                    L = GarroLor.FileFormat.GirderGroupSettings.LeftBottomWidth / 2 : L1 = GarroLor.FileFormat.GirderGroupSettings.LeftBottomWidth / 2
                    ' W keeps the top level with the center piece while W1 takes the rest of the
                    ' left depth downward. Example: CenterDeckDepth 0.8 and LeftDeckDepth 1.2 give
                    ' W 0.4 and W1 0.8, a box 1.2 deep whose top matches the center top at +0.4.
                    W = GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2 : W1 = GarroLor.FileFormat.GirderGroupSettings.LeftDeckDepth - W

                    Samekata = 1
                Case 3
                    ' The right piece starts from tempPm and runs to endPoint. Its start face is
                    ' set from the center solid further down.
                    tempP.x = tempPm.x
                    tempP.y = tempPm.y
                    tempP.z = tempPm.z

                    tempPm.x = endPoint.x
                    tempPm.y = endPoint.y
                    tempPm.z = endPoint.z

                    L = GarroLor.FileFormat.GirderGroupSettings.RightBottomWidth / 2 : L1 = GarroLor.FileFormat.GirderGroupSettings.RightBottomWidth / 2
                    ' Same top alignment as the left piece, with RightDeckDepth as the total
                    ' depth.
                    W = GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2 : W1 = GarroLor.FileFormat.GirderGroupSettings.RightDeckDepth - W

                    Samekata = 3
            End Select

            ' GetConnectionCode adds to the base code from the piece count and this pass's
            ' position in Plane.
            Samekata += GetConnectionCode(Kaisu, cnt, Plane)

            '室内面集計point
            For cnt1 As Integer = 0 To 1
                ' cnt1 0 fills corners 1 to 4 at tempP, and cnt1 1 fills corners 5 to 8 at tempPm.
                Dim tempx, tempy, tempz As Double

                Select Case cnt1
                    Case 0
                        tempx = tempP.x : tempy = tempP.y : tempz = tempP.z
                    Case 1
                        tempx = tempPm.x : tempy = tempPm.y : tempz = tempPm.z
                End Select

                ' Each call offsets the axis point by a width along VecR and a depth along VecU.
                ' L1 and W1 give the negative side, L and W the positive side.
                Call GarroLor.CalcSub.TransformPointOffset(tempx, tempy, tempz, -L1, -W1, VecR.x, VecR.y, VecR.z, VecU.x, VecU.y, VecU.z,
                        Point(1 + cnt1 * 4).x, Point(1 + cnt1 * 4).y, Point(1 + cnt1 * 4).z)
                Call GarroLor.CalcSub.TransformPointOffset(tempx, tempy, tempz, L, -W1, VecR.x, VecR.y, VecR.z, VecU.x, VecU.y, VecU.z,
                        Point(2 + cnt1 * 4).x, Point(2 + cnt1 * 4).y, Point(2 + cnt1 * 4).z)
                Call GarroLor.CalcSub.TransformPointOffset(tempx, tempy, tempz, L, W, VecR.x, VecR.y, VecR.z, VecU.x, VecU.y, VecU.z,
                        Point(3 + cnt1 * 4).x, Point(3 + cnt1 * 4).y, Point(3 + cnt1 * 4).z)
                Call GarroLor.CalcSub.TransformPointOffset(tempx, tempy, tempz, -L1, W, VecR.x, VecR.y, VecR.z, VecU.x, VecU.y, VecU.z,
                        Point(4 + cnt1 * 4).x, Point(4 + cnt1 * 4).y, Point(4 + cnt1 * 4).z)

            Next
            ' End pieces get their start face flattened onto the plane x = startPoint.x and their
            ' end face onto x = endPoint.x; with coefficients (1, 0, 0, -x) the plane is x equal
            ' to that value. The trailing 0 and 1 pair each call with one face. The center piece
            ' keeps its faces square to its axis.
            If i <> 1 Then
                Call GarroLor.CalcSub.ProjectPointsToPlane(Point, New Plane3D(1, 0, 0, -startPoint.x), 0)
                Call GarroLor.CalcSub.ProjectPointsToPlane(Point, New Plane3D(1, 0, 0, -endPoint.x), 1)
            End If
            ' For types starting with "D", the left piece's end face is placed LeftLengthRc from
            ' its start face along each edge. The right piece's start face is placed RightLengthRc
            ' back from its end face.
            If GarroLor.FileFormat.GirderGroupSettings.TypeRC.StartsWith("D") Then
                If i = 2 And GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc > 0 Then
                    For i1 As Integer = 5 To 8
                        Call CalcMove3D(Point(i1 - 4), Point(i1 - 4), Point(i1), GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc, tempPN)
                        Point(i1).x = tempPN.x : Point(i1).y = tempPN.y : Point(i1).z = tempPN.z
                    Next
                End If
                If i = 3 And GarroLor.FileFormat.GirderGroupSettings.RightLengthRc > 0 Then
                    For i1 As Integer = 5 To 8
                        Call CalcMove3D(Point(i1), Point(i1), Point(i1 - 4), GarroLor.FileFormat.GirderGroupSettings.RightLengthRc, tempPN)
                        Point(i1 - 4).x = tempPN.x : Point(i1 - 4).y = tempPN.y : Point(i1 - 4).z = tempPN.z
                    Next
                End If

            Else
                ' For other types, i - 1 chooses a center-solid face to copy: 1 (left piece) takes
                ' its end face, 2 (right piece) its start face.
                Select Case i - 1
                    Case 1
                        For i1 As Integer = 5 To 8
                            Point(i1).x = solids(1).Points(i1).x : Point(i1).y = solids(1).Points(i1).y : Point(i1).z = solids(1).Points(i1).z
                        Next
                    Case 2
                        For i1 As Integer = 1 To 4
                            Point(i1).x = solids(1).Points(i1).x : Point(i1).y = solids(1).Points(i1).y : Point(i1).z = solids(1).Points(i1).z
                        Next
                End Select
            End If
            ' Joins the end piece to the center: the left piece's end face becomes the center's
            ' start face, and the right piece's start face becomes the center's end face.
            ' Adjoining solids thus share four corners. This reads solids(1) as the center piece
            ' from the first pass, so solids must arrive with the center landing at index 1.
            If i = 2 Then
                For i1 As Integer = 5 To 8
                    Point(i1).x = solids(1).Points(i1 - 4).x : Point(i1).y = solids(1).Points(i1 - 4).y : Point(i1).z = solids(1).Points(i1 - 4).z
                Next
            ElseIf i = 3 Then
                For i1 As Integer = 5 To 8
                    Point(i1 - 4).x = solids(1).Points(i1).x : Point(i1 - 4).y = solids(1).Points(i1).y : Point(i1 - 4).z = solids(1).Points(i1).z
                Next
            End If

            ' Adds the eight corners as the new last entry of solids. The next lines rely on that
            ' by writing through UBound(solids).
            Call GarroLor.CalcSub.AppendSolid(Point, solids, 0)

            '3Dpolygon
            solids(UBound(solids)).PointNum = 8                           'Point数
            solids(UBound(solids)).PointFlag = Samekata

            ' A hatch box is built only when at least one of the four margins is positive. It
            ' starts from this piece's final corners.
            If (GarroLor.FileFormat.KobanHatch.Fks.LW > 0 Or GarroLor.FileFormat.KobanHatch.Fks.DW > 0 Or GarroLor.FileFormat.KobanHatch.Fks.RW > 0) Or GarroLor.FileFormat.KobanHatch.Fks.UW > 0 Then
                '3D 
                Dim PointKOBAH(8) As Point3D
                ' Parallel coordinate arrays hold the corners while each margin moves them.
                ' PointKOBAH receives the results at the end.
                Dim tmpXKOBAH(8), tmpYKOBAH(8), tmpZKOBAH(8) As Double

                For cntl As Integer = 0 To 8
                    PointKOBAH(cntl) = New Point3D(Point(cntl).x, Point(cntl).y, Point(cntl).z)
                    tmpXKOBAH(cntl) = Point(cntl).x
                    tmpYKOBAH(cntl) = Point(cntl).y
                    tmpZKOBAH(cntl) = Point(cntl).z
                Next
                Dim numLW As Double = GarroLor.FileFormat.KobanHatch.Fks.LW
                Dim numRW As Double = GarroLor.FileFormat.KobanHatch.Fks.RW
                ' Passes the left and right margins to JobData before the box is grown.
                Call GarroLor.JobData.SetKOBAHFks(numLW, numRW)

                Dim tmpKx1, tmpKy1, tmpKz1 As Double
                Dim tmpKx2, tmpKy2, tmpKz2 As Double
                Dim tmpKx3, tmpKy3, tmpKz3 As Double
                Dim tmpKx4, tmpKy4, tmpKz4 As Double
                Dim Gosu As Integer

                '横寸法
                If numLW > 0 Then
                    ' Left margin: corners 1 and 4 on both faces (the -L1 side) move numLW against
                    ' VecR. Example: a half width of 1.0 with LW 0.2 puts that side at -1.2.
                    For Gosu = 0 To 1
                        Call CalcMove3D(tmpXKOBAH(1 + Gosu * 4), tmpYKOBAH(1 + Gosu * 4), tmpZKOBAH(1 + Gosu * 4), 0, 0, 0, VecR.x, VecR.y, VecR.z, -numLW,
                                   tmpKx1, tmpKy1, tmpKz1)
                        tmpXKOBAH(1 + Gosu * 4) = tmpKx1 : tmpYKOBAH(1 + Gosu * 4) = tmpKy1 : tmpZKOBAH(1 + Gosu * 4) = tmpKz1
                        Call CalcMove3D(tmpXKOBAH(4 + Gosu * 4), tmpYKOBAH(4 + Gosu * 4), tmpZKOBAH(4 + Gosu * 4), 0, 0, 0, VecR.x, VecR.y, VecR.z, -numLW,
                                   tmpKx1, tmpKy1, tmpKz1)
                        tmpXKOBAH(4 + Gosu * 4) = tmpKx1 : tmpYKOBAH(4 + Gosu * 4) = tmpKy1 : tmpZKOBAH(4 + Gosu * 4) = tmpKz1
                    Next
                End If

                '幅寸法
                If GarroLor.FileFormat.KobanHatch.Fks.DW > 0 Then
                    ' Bottom margin: corners 1 and 2 on both faces (the -W1 side) move DW against
                    ' VecU.
                    For Gosu = 0 To 1
                        Call CalcMove3D(tmpXKOBAH(1 + Gosu * 4), tmpYKOBAH(1 + Gosu * 4), tmpZKOBAH(1 + Gosu * 4), 0, 0, 0, VecU.x, VecU.y, VecU.z, -GarroLor.FileFormat.KobanHatch.Fks.DW,
                                   tmpKx2, tmpKy2, tmpKz2)
                        tmpXKOBAH(1 + Gosu * 4) = tmpKx2 : tmpYKOBAH(1 + Gosu * 4) = tmpKy2 : tmpZKOBAH(1 + Gosu * 4) = tmpKz2
                        Call CalcMove3D(tmpXKOBAH(2 + Gosu * 4), tmpYKOBAH(2 + Gosu * 4), tmpZKOBAH(2 + Gosu * 4), 0, 0, 0, VecU.x, VecU.y, VecU.z, -GarroLor.FileFormat.KobanHatch.Fks.DW,
                                   tmpKx2, tmpKy2, tmpKz2)
                        tmpXKOBAH(2 + Gosu * 4) = tmpKx2 : tmpYKOBAH(2 + Gosu * 4) = tmpKy2 : tmpZKOBAH(2 + Gosu * 4) = tmpKz2
                    Next
                End If

                ' Right margin: corners 2 and 3 (the +L side) move numRW along VecR. A half width
                ' of 1.0 with RW 0.3 puts that side at +1.3.
                If numRW > 0 Then
                    For Gosu = 0 To 1
                        Call CalcMove3D(tmpXKOBAH(2 + Gosu * 4), tmpYKOBAH(2 + Gosu * 4), tmpZKOBAH(2 + Gosu * 4), 0, 0, 0, VecR.x, VecR.y, VecR.z, numRW,
                                   tmpKx3, tmpKy3, tmpKz3)
                        tmpXKOBAH(2 + Gosu * 4) = tmpKx3 : tmpYKOBAH(2 + Gosu * 4) = tmpKy3 : tmpZKOBAH(2 + Gosu * 4) = tmpKz3
                        Call CalcMove3D(tmpXKOBAH(3 + Gosu * 4), tmpYKOBAH(3 + Gosu * 4), tmpZKOBAH(3 + Gosu * 4), 0, 0, 0, VecR.x, VecR.y, VecR.z, numRW,
                                   tmpKx3, tmpKy3, tmpKz3)
                        tmpXKOBAH(3 + Gosu * 4) = tmpKx3 : tmpYKOBAH(3 + Gosu * 4) = tmpKy3 : tmpZKOBAH(3 + Gosu * 4) = tmpKz3
                    Next
                End If

                '高さ寸法
                If GarroLor.FileFormat.KobanHatch.Fks.UW > 0 Then
                    ' Top margin: corners 3 and 4 (the +W side) move UW along VecU. A corner on
                    ' two margined sides takes both moves; corner 1 with LW and DW set moves left
                    ' and down.
                    For Gosu = 0 To 1
                        Call CalcMove3D(tmpXKOBAH(3 + Gosu * 4), tmpYKOBAH(3 + Gosu * 4), tmpZKOBAH(3 + Gosu * 4), 0, 0, 0, VecU.x, VecU.y, VecU.z, GarroLor.FileFormat.KobanHatch.Fks.UW,
                                   tmpKx4, tmpKy4, tmpKz4)
                        tmpXKOBAH(3 + Gosu * 4) = tmpKx4 : tmpYKOBAH(3 + Gosu * 4) = tmpKy4 : tmpZKOBAH(3 + Gosu * 4) = tmpKz4
                        Call CalcMove3D(tmpXKOBAH(4 + Gosu * 4), tmpYKOBAH(4 + Gosu * 4), tmpZKOBAH(4 + Gosu * 4), 0, 0, 0, VecU.x, VecU.y, VecU.z, GarroLor.FileFormat.KobanHatch.Fks.UW,
                                   tmpKx4, tmpKy4, tmpKz4)
                        tmpXKOBAH(4 + Gosu * 4) = tmpKx4 : tmpYKOBAH(4 + Gosu * 4) = tmpKy4 : tmpZKOBAH(4 + Gosu * 4) = tmpKz4
                    Next
                End If

                ' Copies the moved corners back in order 1 to 8. kousa ends at 8 and becomes the
                ' hatch PointNum.
                Dim kousa As Integer = 0
                For cnt1KOBAH As Integer = 0 To 1
                    kousa += 1 : PointKOBAH(kousa).x = tmpXKOBAH(1 + cnt1KOBAH * 4) : PointKOBAH(kousa).y = tmpYKOBAH(1 + cnt1KOBAH * 4) : PointKOBAH(kousa).z = tmpZKOBAH(1 + cnt1KOBAH * 4)
                    kousa += 1 : PointKOBAH(kousa).x = tmpXKOBAH(2 + cnt1KOBAH * 4) : PointKOBAH(kousa).y = tmpYKOBAH(2 + cnt1KOBAH * 4) : PointKOBAH(kousa).z = tmpZKOBAH(2 + cnt1KOBAH * 4)
                    kousa += 1 : PointKOBAH(kousa).x = tmpXKOBAH(3 + cnt1KOBAH * 4) : PointKOBAH(kousa).y = tmpYKOBAH(3 + cnt1KOBAH * 4) : PointKOBAH(kousa).z = tmpZKOBAH(3 + cnt1KOBAH * 4)
                    kousa += 1 : PointKOBAH(kousa).x = tmpXKOBAH(4 + cnt1KOBAH * 4) : PointKOBAH(kousa).y = tmpYKOBAH(4 + cnt1KOBAH * 4) : PointKOBAH(kousa).z = tmpZKOBAH(4 + cnt1KOBAH * 4)
                Next
                ' The margins are the same on every pass, so either every piece adds a hatch box
                ' or none does. Each hatch box carries the same code as its solid.
                Call GarroLor.CalcSub.AppendSolid(PointKOBAH, hatchSolids, 0)

                '3Dpolygon
                hatchSolids(UBound(hatchSolids)).PointNum = kousa                           'Point数
                hatchSolids(UBound(hatchSolids)).PointFlag = Samekata
            End If

        Next

    End Sub

    ''' <summary>
    ''' Same piece plan, joining and hatch steps as the X routine, with three differences. The frame
    ''' comes from ComputeAlignedFrame. Section widths and the LW and RW margins run along VecDir
    ''' instead of VecR. End pieces are flattened onto planes of constant y.
    ''' </summary>
    Private Shared Sub BuildYPlaneSolids(startPoint As Point3D, endPoint As Point3D, ByRef solids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(), ByRef hatchSolids As GarroLor.FileFormat.Polygon3DArrayxStructure.Polygon3DSolid())
        'Y direction
        Dim tempPN As Point3D = New Point3D
        Dim Plane(3) As Integer

        Dim Kaisu As Integer = 1
        Plane(Kaisu) = 1

        If GarroLor.FileFormat.GirderGroupSettings.TypeRC <> "A" Then
            If GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc > 0 Then
                Kaisu += 1
                Plane(Kaisu) = 2
            End If
            If GarroLor.FileFormat.GirderGroupSettings.RightLengthRc > 0 Then
                Kaisu += 1
                Plane(Kaisu) = 3
            End If
        End If

        Dim VecDir As Vector3D = New Vector3D()
        Dim VecR As Vector3D = New Vector3D()
        Dim VecU As Vector3D = New Vector3D()

        Call GarroLor.CalcSub.ComputeAlignedFrame(startPoint, endPoint, VecDir, VecR, VecU)
        ' Lowers both axis points by half the center deck depth along VecU, as in the X routine.
        Call GarroLor.CalcSub.TransformPointReversed(startPoint.x, startPoint.y, startPoint.z, 0, -GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2, VecDir.x, VecDir.y, VecDir.z, VecU.x, VecU.y, VecU.z, startPoint.x, startPoint.y, startPoint.z)
        Call GarroLor.CalcSub.TransformPointReversed(endPoint.x, endPoint.y, endPoint.z, 0, -GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2, VecDir.x, VecDir.y, VecDir.z, VecU.x, VecU.y, VecU.z, endPoint.x, endPoint.y, endPoint.z)

        Dim Point(8) As Point3D
        For cnt As Integer = 0 To 8
            Point(cnt) = New Point3D()
        Next

        For cnt As Integer = 1 To Kaisu
            ' Unlike the X routine, tempP and tempPm are fresh copies of the axis points on every
            ' pass, so no piece starts from another pass's values.
            Dim tempP As Point3D = New Point3D(startPoint)
            Dim tempPm As Point3D = New Point3D(endPoint)

            Dim i As Integer = Plane(cnt)

            Dim L, L1, W, W1 As Double
            Dim Samekata As Integer

            Select Case i
                Case 1
                    ' The center is inset by the RC lengths exactly as in the X routine.
                    If GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc > 0 Then
                        Call CalcMove3D(startPoint, startPoint, endPoint, GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc, tempPN)
                        tempP = New Point3D(tempPN)
                    End If
                    If GarroLor.FileFormat.GirderGroupSettings.RightLengthRc > 0 Then
                        Call CalcMove3D(endPoint, endPoint, startPoint, GarroLor.FileFormat.GirderGroupSettings.RightLengthRc, tempPN)
                        tempPm = New Point3D(tempPN)
                    End If

                    L = GarroLor.FileFormat.GirderGroupSettings.CenterBottomWidth / 2 : L1 = L
                    W = GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2 : W1 = W

                    Samekata = 2

                Case 2
                    ' With fresh copies, tempPm equals startPoint here. The left piece's end face
                    ' is then set from the center solid's start face further down.
                    tempPm.x = tempP.x
                    tempPm.y = tempP.y
                    tempPm.z = tempP.z

                    tempP.x = startPoint.x
                    tempP.y = startPoint.y
                    tempP.z = startPoint.z

                    L = GarroLor.FileFormat.GirderGroupSettings.LeftBottomWidth / 2 : L1 = GarroLor.FileFormat.GirderGroupSettings.LeftBottomWidth / 2
                    ' Top stays level with the center piece, and W1 takes the rest of
                    ' LeftDeckDepth downward.
                    W = GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2 : W1 = GarroLor.FileFormat.GirderGroupSettings.LeftDeckDepth - W

                    Samekata = 1
                Case 3
                    ' tempP starts at endPoint here. The start face is then set from the center
                    ' solid's end face further down.
                    tempP.x = tempPm.x
                    tempP.y = tempPm.y
                    tempP.z = tempPm.z

                    tempPm.x = endPoint.x
                    tempPm.y = endPoint.y
                    tempPm.z = endPoint.z

                    L = GarroLor.FileFormat.GirderGroupSettings.RightBottomWidth / 2 : L1 = GarroLor.FileFormat.GirderGroupSettings.RightBottomWidth / 2
                    ' Top stays level with the center piece, and W1 takes the rest of
                    ' RightDeckDepth downward.
                    W = GarroLor.FileFormat.GirderGroupSettings.CenterDeckDepth / 2 : W1 = GarroLor.FileFormat.GirderGroupSettings.RightDeckDepth - W

                    Samekata = 3
            End Select

            ' Adds GetConnectionCode to the base code, as in the X routine.
            Samekata += GetConnectionCode(Kaisu, cnt, Plane)

            '室内面集計point
            For cnt1 As Integer = 0 To 1
                Dim tempx, tempy, tempz As Double

                Select Case cnt1
                    Case 0
                        tempx = tempP.x : tempy = tempP.y : tempz = tempP.z
                    Case 1
                        tempx = tempPm.x : tempy = tempPm.y : tempz = tempPm.z
                End Select

                ' TransformPointReversed lays width L1 or L along VecDir and depth W1 or W along
                ' VecU, in the same corner order as the X routine.
                Call GarroLor.CalcSub.TransformPointReversed(tempx, tempy, tempz, -L1, -W1, VecDir.x, VecDir.y, VecDir.z, VecU.x, VecU.y, VecU.z,
                        Point(1 + cnt1 * 4).x, Point(1 + cnt1 * 4).y, Point(1 + cnt1 * 4).z)
                Call GarroLor.CalcSub.TransformPointReversed(tempx, tempy, tempz, L, -W1, VecDir.x, VecDir.y, VecDir.z, VecU.x, VecU.y, VecU.z,
                        Point(2 + cnt1 * 4).x, Point(2 + cnt1 * 4).y, Point(2 + cnt1 * 4).z)
                Call GarroLor.CalcSub.TransformPointReversed(tempx, tempy, tempz, L, W, VecDir.x, VecDir.y, VecDir.z, VecU.x, VecU.y, VecU.z,
                        Point(3 + cnt1 * 4).x, Point(3 + cnt1 * 4).y, Point(3 + cnt1 * 4).z)
                Call GarroLor.CalcSub.TransformPointReversed(tempx, tempy, tempz, -L1, W, VecDir.x, VecDir.y, VecDir.z, VecU.x, VecU.y, VecU.z,
                        Point(4 + cnt1 * 4).x, Point(4 + cnt1 * 4).y, Point(4 + cnt1 * 4).z)

            Next
            ' End faces are flattened onto y = startPoint.y and y = endPoint.y, the Y counterpart
            ' of the x planes in the X routine.
            If i <> 1 Then
                Call GarroLor.CalcSub.ProjectPointsToPlane(Point, New Plane3D(0, 1, 0, -startPoint.y), 0)
                Call GarroLor.CalcSub.ProjectPointsToPlane(Point, New Plane3D(0, 1, 0, -endPoint.y), 1)
            End If
            ' Same D-type face placement along each edge as in the X routine.
            If GarroLor.FileFormat.GirderGroupSettings.TypeRC.StartsWith("D") Then
                If i = 2 And GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc > 0 Then
                    For i1 As Integer = 5 To 8
                        Call CalcMove3D(Point(i1 - 4), Point(i1 - 4), Point(i1), GarroLor.FileFormat.GirderGroupSettings.LeftLengthRc, tempPN)
                        Point(i1).x = tempPN.x : Point(i1).y = tempPN.y : Point(i1).z = tempPN.z
                    Next
                End If
                If i = 3 And GarroLor.FileFormat.GirderGroupSettings.RightLengthRc > 0 Then
                    For i1 As Integer = 5 To 8
                        Call CalcMove3D(Point(i1), Point(i1), Point(i1 - 4), GarroLor.FileFormat.GirderGroupSettings.RightLengthRc, tempPN)
                        Point(i1 - 4).x = tempPN.x : Point(i1 - 4).y = tempPN.y : Point(i1 - 4).z = tempPN.z
                    Next
                End If

            Else
                ' Same choice of center face by i - 1 for types other than D.
                Select Case i - 1
                    Case 1
                        For i1 As Integer = 5 To 8
                            Point(i1).x = solids(1).Points(i1).x : Point(i1).y = solids(1).Points(i1).y : Point(i1).z = solids(1).Points(i1).z
                        Next
                    Case 2
                        For i1 As Integer = 1 To 4
                            Point(i1).x = solids(1).Points(i1).x : Point(i1).y = solids(1).Points(i1).y : Point(i1).z = solids(1).Points(i1).z
                        Next
                End Select
            End If
            ' Joins each end piece to the center solid at solids(1) by copying the matching face,
            ' so solids(1) must be this call's center piece.
            If i = 2 Then
                For i1 As Integer = 5 To 8
                    Point(i1).x = solids(1).Points(i1 - 4).x : Point(i1).y = solids(1).Points(i1 - 4).y : Point(i1).z = solids(1).Points(i1 - 4).z
                Next
            ElseIf i = 3 Then
                For i1 As Integer = 5 To 8
                    Point(i1 - 4).x = solids(1).Points(i1).x : Point(i1 - 4).y = solids(1).Points(i1).y : Point(i1 - 4).z = solids(1).Points(i1).z
                Next
            End If

            ' Appends the eight corners as the last entry of solids, which the following lines
            ' address through UBound.
            Call GarroLor.CalcSub.AppendSolid(Point, solids, 0)

            '3Dpolygon
            solids(UBound(solids)).PointNum = 8                           'Point数
            solids(UBound(solids)).PointFlag = Samekata

            ' Builds the hatch box only when a margin is positive, starting from the final corners
            ' of this piece.
            If (GarroLor.FileFormat.KobanHatch.Fks.LW > 0 Or GarroLor.FileFormat.KobanHatch.Fks.DW > 0 Or GarroLor.FileFormat.KobanHatch.Fks.RW > 0) Or GarroLor.FileFormat.KobanHatch.Fks.UW > 0 Then
                '3D 
                Dim PointKOBAH(8) As Point3D
                Dim tmpXKOBAH(8), tmpYKOBAH(8), tmpZKOBAH(8) As Double

                For cntl As Integer = 0 To 8
                    PointKOBAH(cntl) = New Point3D(Point(cntl).x, Point(cntl).y, Point(cntl).z)
                    tmpXKOBAH(cntl) = Point(cntl).x
                    tmpYKOBAH(cntl) = Point(cntl).y
                    tmpZKOBAH(cntl) = Point(cntl).z
                Next
                Dim numLW As Double = GarroLor.FileFormat.KobanHatch.Fks.LW
                Dim numRW As Double = GarroLor.FileFormat.KobanHatch.Fks.RW
                ' Passes the left and right margins to JobData before the box is grown, as in the
                ' X routine.
                Call GarroLor.JobData.SetKOBAHFks(numLW, numRW)

                Dim tmpKx1, tmpKy1, tmpKz1 As Double
                Dim tmpKx2, tmpKy2, tmpKz2 As Double
                Dim tmpKx3, tmpKy3, tmpKz3 As Double
                Dim tmpKx4, tmpKy4, tmpKz4 As Double
                Dim Gosu As Integer

                '横寸法
                If numLW > 0 Then
                    ' Left and right margins move along VecDir here, the direction the width was
                    ' laid on. Bottom and top margins still use VecU.
                    For Gosu = 0 To 1
                        Call CalcMove3D(tmpXKOBAH(1 + Gosu * 4), tmpYKOBAH(1 + Gosu * 4), tmpZKOBAH(1 + Gosu * 4), 0, 0, 0, VecDir.x, VecDir.y, VecDir.z, -numLW,
                                   tmpKx1, tmpKy1, tmpKz1)
                        tmpXKOBAH(1 + Gosu * 4) = tmpKx1 : tmpYKOBAH(1 + Gosu * 4) = tmpKy1 : tmpZKOBAH(1 + Gosu * 4) = tmpKz1
                        Call CalcMove3D(tmpXKOBAH(4 + Gosu * 4), tmpYKOBAH(4 + Gosu * 4), tmpZKOBAH(4 + Gosu * 4), 0, 0, 0, VecDir.x, VecDir.y, VecDir.z, -numLW,
                                   tmpKx1, tmpKy1, tmpKz1)
                        tmpXKOBAH(4 + Gosu * 4) = tmpKx1 : tmpYKOBAH(4 + Gosu * 4) = tmpKy1 : tmpZKOBAH(4 + Gosu * 4) = tmpKz1
                    Next
                End If

                '幅寸法
                If GarroLor.FileFormat.KobanHatch.Fks.DW > 0 Then
                    For Gosu = 0 To 1
                        Call CalcMove3D(tmpXKOBAH(1 + Gosu * 4), tmpYKOBAH(1 + Gosu * 4), tmpZKOBAH(1 + Gosu * 4), 0, 0, 0, VecU.x, VecU.y, VecU.z, -GarroLor.FileFormat.KobanHatch.Fks.DW,
                                   tmpKx2, tmpKy2, tmpKz2)
                        tmpXKOBAH(1 + Gosu * 4) = tmpKx2 : tmpYKOBAH(1 + Gosu * 4) = tmpKy2 : tmpZKOBAH(1 + Gosu * 4) = tmpKz2
                        Call CalcMove3D(tmpXKOBAH(2 + Gosu * 4), tmpYKOBAH(2 + Gosu * 4), tmpZKOBAH(2 + Gosu * 4), 0, 0, 0, VecU.x, VecU.y, VecU.z, -GarroLor.FileFormat.KobanHatch.Fks.DW,
                                   tmpKx2, tmpKy2, tmpKz2)
                        tmpXKOBAH(2 + Gosu * 4) = tmpKx2 : tmpYKOBAH(2 + Gosu * 4) = tmpKy2 : tmpZKOBAH(2 + Gosu * 4) = tmpKz2
                    Next
                End If

                If numRW > 0 Then
                    For Gosu = 0 To 1
                        Call CalcMove3D(tmpXKOBAH(2 + Gosu * 4), tmpYKOBAH(2 + Gosu * 4), tmpZKOBAH(2 + Gosu * 4), 0, 0, 0, VecDir.x, VecDir.y, VecDir.z, numRW,
                                   tmpKx3, tmpKy3, tmpKz3)
                        tmpXKOBAH(2 + Gosu * 4) = tmpKx3 : tmpYKOBAH(2 + Gosu * 4) = tmpKy3 : tmpZKOBAH(2 + Gosu * 4) = tmpKz3
                        Call CalcMove3D(tmpXKOBAH(3 + Gosu * 4), tmpYKOBAH(3 + Gosu * 4), tmpZKOBAH(3 + Gosu * 4), 0, 0, 0, VecDir.x, VecDir.y, VecDir.z, numRW,
                                   tmpKx3, tmpKy3, tmpKz3)
                        tmpXKOBAH(3 + Gosu * 4) = tmpKx3 : tmpYKOBAH(3 + Gosu * 4) = tmpKy3 : tmpZKOBAH(3 + Gosu * 4) = tmpKz3
                    Next
                End If

                '高さ寸法
                If GarroLor.FileFormat.KobanHatch.Fks.UW > 0 Then
                    For Gosu = 0 To 1
                        Call CalcMove3D(tmpXKOBAH(3 + Gosu * 4), tmpYKOBAH(3 + Gosu * 4), tmpZKOBAH(3 + Gosu * 4), 0, 0, 0, VecU.x, VecU.y, VecU.z, GarroLor.FileFormat.KobanHatch.Fks.UW,
                                   tmpKx4, tmpKy4, tmpKz4)
                        tmpXKOBAH(3 + Gosu * 4) = tmpKx4 : tmpYKOBAH(3 + Gosu * 4) = tmpKy4 : tmpZKOBAH(3 + Gosu * 4) = tmpKz4
                        Call CalcMove3D(tmpXKOBAH(4 + Gosu * 4), tmpYKOBAH(4 + Gosu * 4), tmpZKOBAH(4 + Gosu * 4), 0, 0, 0, VecU.x, VecU.y, VecU.z, GarroLor.FileFormat.KobanHatch.Fks.UW,
                                   tmpKx4, tmpKy4, tmpKz4)
                        tmpXKOBAH(4 + Gosu * 4) = tmpKx4 : tmpYKOBAH(4 + Gosu * 4) = tmpKy4 : tmpZKOBAH(4 + Gosu * 4) = tmpKz4
                    Next
                End If

                ' Copies the moved corners back in order 1 to 8, leaving kousa at 8 for PointNum.
                Dim kousa As Integer = 0
                For cnt1KOBAH As Integer = 0 To 1
                    kousa += 1 : PointKOBAH(kousa).x = tmpXKOBAH(1 + cnt1KOBAH * 4) : PointKOBAH(kousa).y = tmpYKOBAH(1 + cnt1KOBAH * 4) : PointKOBAH(kousa).z = tmpZKOBAH(1 + cnt1KOBAH * 4)
                    kousa += 1 : PointKOBAH(kousa).x = tmpXKOBAH(2 + cnt1KOBAH * 4) : PointKOBAH(kousa).y = tmpYKOBAH(2 + cnt1KOBAH * 4) : PointKOBAH(kousa).z = tmpZKOBAH(2 + cnt1KOBAH * 4)
                    kousa += 1 : PointKOBAH(kousa).x = tmpXKOBAH(3 + cnt1KOBAH * 4) : PointKOBAH(kousa).y = tmpYKOBAH(3 + cnt1KOBAH * 4) : PointKOBAH(kousa).z = tmpZKOBAH(3 + cnt1KOBAH * 4)
                    kousa += 1 : PointKOBAH(kousa).x = tmpXKOBAH(4 + cnt1KOBAH * 4) : PointKOBAH(kousa).y = tmpYKOBAH(4 + cnt1KOBAH * 4) : PointKOBAH(kousa).z = tmpZKOBAH(4 + cnt1KOBAH * 4)
                Next
                ' One hatch entry per piece, appended in the same order as solids and flagged with
                ' the same code.
                Call GarroLor.CalcSub.AppendSolid(PointKOBAH, hatchSolids, 0)

                '3Dpolygon
                hatchSolids(UBound(hatchSolids)).PointNum = kousa                           'Point数
                hatchSolids(UBound(hatchSolids)).PointFlag = Samekata
            End If

        Next

    End Sub

End Class
End Namespace
