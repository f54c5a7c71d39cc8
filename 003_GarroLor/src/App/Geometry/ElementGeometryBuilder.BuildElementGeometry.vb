' Builds one box-shaped element for each opening listed in CrossWallHatch.Open, placing it on a
' four-cornered wall whose corners come from two faces of points. A first pass crosses edges of
' the two faces in the 2D view given by viewMatrix and maps each crossing back through
' inverseMatrix, giving extra corner candidates p1a and p2b beside the plain face corners p1 and
' p2. A second pass reads each opening's Category to choose an anchor corner and two edge
' directions, offsets the anchor by the opening's start values, and spans a Width by Height
' rectangle along the u1–u2 and w1–w2 directions. Each rectangle is then pushed forward and back
' along direction to give eight points, which are written with the opening's symbol, group and
' GUID into the caller's arrays row by row.
Option Strict Off
Option Explicit On

Imports GarroLor.CoordTool
Imports GarroLor.FileFormat

Namespace App.Geometry
Partial Friend Class ElementGeometryBuilder


    ''' <summary>
    ''' firstFace and secondFace are read only at indexes 1 to 4, and axisPoints only at 0 and 1.
    ''' The output arrays are indexed directly and never resized, so the caller must size them for
    ''' every opening and give the coordinate arrays columns 0 to 8. On return, elementCount holds
    ''' the number of rows written.
    ''' </summary>
    Private Shared Sub BuildElementGeometry(direction As Vector3D, frontDistance As Double, backDistance As Double,
                        viewMatrix As Double(,), inverseMatrix As Double(,),
                        axisPoints As Point3D(), firstFace As Point3D(), secondFace As Point3D(),
                        ByRef elementCount As Integer, ByRef coordX As Double(,), ByRef coordY As Double(,), ByRef coordZ As Double(,),
                        ByRef symbols As String(), ByRef groupIds As Integer(), ByRef guids As String())

        Dim u0 As New Point3D
        Dim u1, u2 As New Point3D
        Dim w1, w2 As Point3D

        ' The count restarts at zero, so it reports only the rows written by this call, and row
        ' numbers start at 1.
        elementCount = 0
        ' u1 and w1 both start at axisPoints(0), so the width direction u1→u2 and the height
        ' direction w1→w2 share one start point.
        u1 = New Point3D(axisPoints(0))
        u2 = New Point3D(axisPoints(1))
        w1 = New Point3D(axisPoints(0))
        w2 = New Point3D

        ' u0 is axisPoints(0) moved 1000 along direction. AxisRotate then turns it 90.0 about the
        ' u1–u2 axis into w2, and w1→w2 becomes the direction later used for opening heights.
        CalcMove3D(w1, direction, 1000, u0)
        AxisRotate(u0, u1, u2, 90.0, w2)

        ' Each array is sized 0 to 4, but only indexes 1 to 4 are filled, matching the corner
        ' numbering of the faces.
        Dim p1(4) As Point3D
        Dim p2(4) As Point3D
        Dim p1a(4) As Point3D
        Dim p2b(4) As Point3D

        ' un and up are the previous and next corners, wrapping within 1 to 4. For u = 1 this
        ' gives un = 4 and up = 2, and for u = 4 it gives un = 3 and up = 1.
        For u As Integer = 1 To 4
            Dim un, um As Integer

            un = u - 1
            If un = 0 Then un = 4
            um = u
            Dim up = u + 1
            If up = 5 Then up = 1

            Dim ua, ub, uc, ud As New Point3D

            Dim va, vb, vc, vd As New Point3D
            Dim vs0, ve0 As New Point3D
            Dim vas, vbe, vds, vde As New Point3D
            p1(u) = New Point3D(firstFace(u))
            p2(u) = New Point3D(secondFace(u))
            ' p1a and p2b start as the second-face corner and keep that value when no crossing is
            ' found for this corner.
            p1a(u) = New Point3D(secondFace(u))
            p2b(u) = New Point3D(secondFace(u))
            ' Odd corners cross the first-face edge un→u with the second-face edge u→up, and even
            ' corners cross the first-face edge u→up with the second-face edge un→u. For u = 1
            ' that is first-face 4→1 against second-face 1→2, and for u = 2 it is first-face 2→3
            ' against second-face 1→2. Cases 1 and 3 are identical, as are cases 2 and 4.
            Select Case u
                Case 1
                    ua = New Point3D(firstFace(un))
                    ub = New Point3D(firstFace(um))
                    uc = New Point3D(secondFace(um))
                    ud = New Point3D(secondFace(up))
                Case 2
                    ua = New Point3D(firstFace(um))
                    ub = New Point3D(firstFace(up))
                    uc = New Point3D(secondFace(un))
                    ud = New Point3D(secondFace(um))
                Case 3
                    ua = New Point3D(firstFace(un))
                    ub = New Point3D(firstFace(um))
                    uc = New Point3D(secondFace(um))
                    ud = New Point3D(secondFace(up))
                Case 4
                    ua = New Point3D(firstFace(um))
                    ub = New Point3D(firstFace(up))
                    uc = New Point3D(secondFace(un))
                    ud = New Point3D(secondFace(um))
            End Select
            ' All four ends go into view coordinates first, so the crossing can be found from
            ' their x and y alone.
            Observation(ua, viewMatrix, vs0)
            Observation(ub, viewMatrix, ve0)
            Observation(uc, viewMatrix, vds)
            Observation(ud, viewMatrix, vde)

            Dim vp As New Point3D
            ' CalcCross intersects line vs0–ve0 with line vds–vde in x and y and writes the result
            ' into vp.x and vp.y. A return of -1 skips the update, leaving p1a(u) at its
            ' second-face default. Otherwise vp is taken back through inverseMatrix.
            If CalcCross(vs0.x, vs0.y, ve0.x, ve0.y, vds.x, vds.y, vde.x, vde.y, vp.x, vp.y) <> -1 Then
                Observation(vp, inverseMatrix, p1a(u))
            End If


            ' This pass mirrors the first with the faces swapped. For u = 1 it crosses second-face
            ' edge 4→1 with first-face edge 1→2, and the result lands in p2b(u).
            Select Case u
                Case 1
                    va = New Point3D(secondFace(un))
                    vb = New Point3D(secondFace(um))
                    vc = New Point3D(firstFace(um))
                    vd = New Point3D(firstFace(up))
                Case 2
                    va = New Point3D(secondFace(um))
                    vb = New Point3D(secondFace(up))
                    vc = New Point3D(firstFace(un))
                    vd = New Point3D(firstFace(um))
                Case 3
                    va = New Point3D(secondFace(un))
                    vb = New Point3D(secondFace(um))
                    vc = New Point3D(firstFace(um))
                    vd = New Point3D(firstFace(up))
                Case 4
                    va = New Point3D(secondFace(um))
                    vb = New Point3D(secondFace(up))
                    vc = New Point3D(firstFace(un))
                    vd = New Point3D(firstFace(um))
            End Select
            Observation(va, viewMatrix, vas)
            Observation(vb, viewMatrix, vbe)
            ' vds and vde still hold the first pass's values until these calls overwrite them, so
            ' they must run before the second CalcCross reads them.
            Observation(vc, viewMatrix, vds)
            Observation(vd, viewMatrix, vde)

            Dim vq As New Point3D
            If CalcCross(vas.x, vas.y, vbe.x, vbe.y, vds.x, vds.y, vde.x, vde.y, vq.x, vq.y) <> -1 Then
                Observation(vq, inverseMatrix, p2b(u))
            End If

        Next

        ' Openings are read from index 1 to Count - 1, so entry 0 is never used. With a Count of 0
        ' or 1 the loop is skipped and elementCount stays 0.
        For i1 As Integer = 1 To CrossWallHatch.Open.Count - 1
            Dim c0 As New Point3D
            Dim b0 As New Point3D
            Dim w3 As New Point3D

            '指定点の座標と方向余弦
            Dim vx, vy As New Vector3D

            Dim dX, dY As Double

            '材端条件が固定の場合は取り直して
            Dim kiten, xit, yit As String
            ' Both modes are overwritten with "F" just below, so within this loop each Category
            ' case takes its first branch. That branch anchors on a second-face corner from p2 and
            ' takes both directions from p2. The ElseIf branches would anchor on p2b or p1a and
            ' take one direction from the first-face corners p1.
            xit = CrossWallHatch.Open(i1).StartXMode
            yit = CrossWallHatch.Open(i1).StartYMode

            kiten = "F"

            xit = kiten

            yit = kiten
            ' The tens digit of Category picks the X anchor: 1 is StartX, 2 is StartX + Width,
            ' and 3 is StartX - Width / 2. The units digit picks Y the same way from StartY and
            ' Height. Any other value leaves w3 at its default point, vx and vy unset, and dX
            ' and dY at zero, yet a row is still written.
            Select Case CrossWallHatch.Open(i1).Category
                ' Case 11 anchors at corner 1, with KeiVec given corners 1 then 2 for vx and
                ' corners 1 then 4 for vy, so StartX and StartY are measured from corner 1.
                Case 11
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(1))
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(2).x, p2(2).y, p2(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(4).x, p2(4).y, p2(4).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(1))
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(2).x, p2(2).y, p2(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(4).x, p1(4).y, p1(4).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(1))
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(2).x, p1(2).y, p1(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(4).x, p2(4).y, p2(4).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(1))
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(2).x, p1(2).y, p1(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(4).x, p1(4).y, p1(4).z, vy.x, vy.y, vy.z)
                    End If
                    dX = CrossWallHatch.Open(i1).StartX
                    dY = CrossWallHatch.Open(i1).StartY
                ' Case 12 anchors at corner 4, with vx from corners 4 then 3 and vy from corners 4
                ' then 1, starting from the edge opposite case 11. With StartY 200 and Height
                ' 1000, dY is 1200 along that vy.
                Case 12
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(4))
                        KeiVec(p2(4).x, p2(4).y, p2(4).z, p2(3).x, p2(3).y, p2(3).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(4).x, p2(4).y, p2(4).z, p2(1).x, p2(1).y, p2(1).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(4))
                        KeiVec(p2(4).x, p2(4).y, p2(4).z, p2(3).x, p2(3).y, p2(3).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(4).x, p1(4).y, p1(4).z, p1(1).x, p1(1).y, p1(1).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(4))
                        KeiVec(p1(4).x, p1(4).y, p1(4).z, p1(3).x, p1(3).y, p1(3).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(4).x, p2(4).y, p2(4).z, p2(1).x, p2(1).y, p2(1).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(4))
                        KeiVec(p1(4).x, p1(4).y, p1(4).z, p1(3).x, p1(3).y, p1(3).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(4).x, p1(4).y, p1(4).z, p1(1).x, p1(1).y, p1(1).z, vy.x, vy.y, vy.z)
                    End If
                    dX = CrossWallHatch.Open(i1).StartX
                    dY = CrossWallHatch.Open(i1).StartY + CrossWallHatch.Open(i1).Height
                ' Case 13 keeps case 11's anchor and directions and changes only dY. With StartY
                ' 600 and Height 1000, dY is 100.
                Case 13
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(1))
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(2).x, p2(2).y, p2(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(4).x, p2(4).y, p2(4).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(1))
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(2).x, p2(2).y, p2(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(4).x, p1(4).y, p1(4).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(1))
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(2).x, p1(2).y, p1(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(4).x, p2(4).y, p2(4).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(1))
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(2).x, p1(2).y, p1(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(4).x, p1(4).y, p1(4).z, vy.x, vy.y, vy.z)
                    End If
                    dX = CrossWallHatch.Open(i1).StartX
                    dY = CrossWallHatch.Open(i1).StartY - CrossWallHatch.Open(i1).Height / 2.0
                ' A tens digit of 2 anchors at corner 2, with vx from corners 2 then 1, which
                ' reverses case 11's pairing along the same edge.
                Case 21
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(2))
                        KeiVec(p2(2).x, p2(2).y, p2(2).z, p2(1).x, p2(1).y, p2(1).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(2).x, p2(2).y, p2(2).z, p2(3).x, p2(3).y, p2(3).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(2))
                        KeiVec(p2(2).x, p2(2).y, p2(2).z, p2(1).x, p2(1).y, p2(1).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(2).x, p1(2).y, p1(2).z, p1(3).x, p1(3).y, p1(3).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(2))
                        KeiVec(p1(2).x, p1(2).y, p1(2).z, p1(1).x, p1(1).y, p1(1).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(2).x, p2(2).y, p2(2).z, p2(3).x, p2(3).y, p2(3).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(2))
                        KeiVec(p1(2).x, p1(2).y, p1(2).z, p1(1).x, p1(1).y, p1(1).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(2).x, p1(2).y, p1(2).z, p1(3).x, p1(3).y, p1(3).z, vy.x, vy.y, vy.z)
                    End If
                    ' For StartX = 100 and Width = 800, dX = 900.
                    dX = CrossWallHatch.Open(i1).StartX + CrossWallHatch.Open(i1).Width
                    dY = CrossWallHatch.Open(i1).StartY
                ' Case 22 anchors at corner 3, diagonal to corner 1, with vx from 3 then 4 and vy
                ' from 3 then 2. With StartX 100, Width 800, StartY 200 and Height 1000, dX is 900
                ' and dY is 1200.
                Case 22
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(3))
                        KeiVec(p2(3).x, p2(3).y, p2(3).z, p2(4).x, p2(4).y, p2(4).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(3).x, p2(3).y, p2(3).z, p2(2).x, p2(2).y, p2(2).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(3))
                        KeiVec(p2(3).x, p2(3).y, p2(3).z, p2(4).x, p2(4).y, p2(4).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(3).x, p1(3).y, p1(3).z, p1(2).x, p1(2).y, p1(2).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(3))
                        KeiVec(p1(3).x, p1(3).y, p1(3).z, p1(4).x, p1(4).y, p1(4).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(3).x, p2(3).y, p2(3).z, p2(2).x, p2(2).y, p2(2).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(3))
                        KeiVec(p1(3).x, p1(3).y, p1(3).z, p1(4).x, p1(4).y, p1(4).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(3).x, p1(3).y, p1(3).z, p1(2).x, p1(2).y, p1(2).z, vy.x, vy.y, vy.z)
                    End If
                    dX = CrossWallHatch.Open(i1).StartX + CrossWallHatch.Open(i1).Width
                    dY = CrossWallHatch.Open(i1).StartY + CrossWallHatch.Open(i1).Height
                ' Case 23 keeps case 21's anchor and directions and uses case 13's halved-height
                ' dY.
                Case 23
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(2))
                        KeiVec(p2(2).x, p2(2).y, p2(2).z, p2(1).x, p2(1).y, p2(1).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(2).x, p2(2).y, p2(2).z, p2(3).x, p2(3).y, p2(3).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(2))
                        KeiVec(p2(2).x, p2(2).y, p2(2).z, p2(1).x, p2(1).y, p2(1).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(2).x, p1(2).y, p1(2).z, p1(3).x, p1(3).y, p1(3).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(2))
                        KeiVec(p1(2).x, p1(2).y, p1(2).z, p1(1).x, p1(1).y, p1(1).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(2).x, p2(2).y, p2(2).z, p2(3).x, p2(3).y, p2(3).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(2))
                        KeiVec(p1(2).x, p1(2).y, p1(2).z, p1(1).x, p1(1).y, p1(1).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(2).x, p1(2).y, p1(2).z, p1(3).x, p1(3).y, p1(3).z, vy.x, vy.y, vy.z)
                    End If
                    dX = CrossWallHatch.Open(i1).StartX + CrossWallHatch.Open(i1).Width
                    dY = CrossWallHatch.Open(i1).StartY - CrossWallHatch.Open(i1).Height / 2.0
                ' A tens digit of 3 keeps case 11's anchor and directions and changes only dX.
                Case 31
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(1))
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(2).x, p2(2).y, p2(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(4).x, p2(4).y, p2(4).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(1))
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(2).x, p2(2).y, p2(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(4).x, p1(4).y, p1(4).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(1))
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(2).x, p1(2).y, p1(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(4).x, p2(4).y, p2(4).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(1))
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(2).x, p1(2).y, p1(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(4).x, p1(4).y, p1(4).z, vy.x, vy.y, vy.z)
                    End If
                    ' For StartX = 100 and Width = 800, dX = 100 - 400 = -300, which moves back
                    ' against vx.
                    dX = CrossWallHatch.Open(i1).StartX - CrossWallHatch.Open(i1).Width / 2.0
                    dY = CrossWallHatch.Open(i1).StartY
                ' Case 32 keeps case 12's anchor and directions and uses case 31's halved-width
                ' dX.
                Case 32
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(4))
                        KeiVec(p2(4).x, p2(4).y, p2(4).z, p2(3).x, p2(3).y, p2(3).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(4).x, p2(4).y, p2(4).z, p2(1).x, p2(1).y, p2(1).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(4))
                        KeiVec(p2(4).x, p2(4).y, p2(4).z, p2(3).x, p2(3).y, p2(3).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(4).x, p1(4).y, p1(4).z, p1(1).x, p1(1).y, p1(1).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(4))
                        KeiVec(p1(4).x, p1(4).y, p1(4).z, p1(3).x, p1(3).y, p1(3).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(4).x, p2(4).y, p2(4).z, p2(1).x, p2(1).y, p2(1).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(4))
                        KeiVec(p1(4).x, p1(4).y, p1(4).z, p1(3).x, p1(3).y, p1(3).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(4).x, p1(4).y, p1(4).z, p1(1).x, p1(1).y, p1(1).z, vy.x, vy.y, vy.z)
                    End If
                    dX = CrossWallHatch.Open(i1).StartX - CrossWallHatch.Open(i1).Width / 2.0
                    dY = CrossWallHatch.Open(i1).StartY + CrossWallHatch.Open(i1).Height
                ' Case 33 keeps case 11's anchor and applies both halved offsets. With StartX 100,
                ' Width 800, StartY 600 and Height 1000, dX is -300 and dY is 100.
                Case 33
                    If xit = "F" And yit = "F" Then
                        w3 = New Point3D(p2(1))
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(2).x, p2(2).y, p2(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(4).x, p2(4).y, p2(4).z, vy.x, vy.y, vy.z)
                    ElseIf xit = "F" Then
                        w3 = New Point3D(p2b(1))
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(2).x, p2(2).y, p2(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(4).x, p1(4).y, p1(4).z, vy.x, vy.y, vy.z)
                    ElseIf yit = "F" Then
                        w3 = New Point3D(p1a(1))
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(2).x, p1(2).y, p1(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p2(1).x, p2(1).y, p2(1).z, p2(4).x, p2(4).y, p2(4).z, vy.x, vy.y, vy.z)
                    Else
                        w3 = New Point3D(p1(1))
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(2).x, p1(2).y, p1(2).z, vx.x, vx.y, vx.z)
                        KeiVec(p1(1).x, p1(1).y, p1(1).z, p1(4).x, p1(4).y, p1(4).z, vy.x, vy.y, vy.z)
                    End If
                    dX = CrossWallHatch.Open(i1).StartX - CrossWallHatch.Open(i1).Width / 2.0
                    dY = CrossWallHatch.Open(i1).StartY - CrossWallHatch.Open(i1).Height / 2.0
            End Select
            ' The anchor w3 is moved along vx by dX into c0, then along vy by dY into b0, giving
            ' the opening's first corner. The second move replaces the copy of w3 placed in b0.
            c0 = New Point3D

            b0 = New Point3D(w3)
            CalcMove3D(w3, vx, dX, c0)
            CalcMove3D(c0, vy, dY, b0)

            ' The rectangle's sides follow u1→u2 for Width and w1→w2 for Height, not vx and vy. So
            ' Category changes only where corner 1 lands, never the rectangle's orientation.
            ' Corner 2 is corner 1 moved by Width, corner 3 is corner 2 moved by Height, and
            ' corner 4 is corner 1 moved by Height, so the corners run around the rectangle in
            ' order.
            Dim corners(4) As Point3D
            dX = CrossWallHatch.Open(i1).Width
            dY = CrossWallHatch.Open(i1).Height

            corners(1) = New Point3D(b0)
            CalcMove3D(b0, u1, u2, dX, corners(2))
            CalcMove3D(corners(2), w1, w2, dY, corners(3))
            CalcMove3D(corners(1), w1, w2, dY, corners(4))


            ' The count is raised before writing, so each opening read adds exactly one row,
            ' numbered from 1.
            elementCount = elementCount + 1
            symbols(elementCount) = CrossWallHatch.Open(i1).Fugo
            groupIds(elementCount) = CrossWallHatch.Open(i1).GroupId
            guids(elementCount) = CrossWallHatch.Open(i1).GUID
            ' Column 0 carries 8 in X and the group id in Y, ahead of the eight points in columns
            ' 1 to 8. Column 0 of coordZ is not written here.
            coordX(elementCount, 0) = 8
            coordY(elementCount, 0) = CrossWallHatch.Open(i1).GroupId
            For j1 As Integer = 1 To 4
                ' Each corner yields two points. Column j is the corner moved frontDistance along
                ' the vector from the origin to direction. Column j + 4 is the same corner moved
                ' backDistance along the vector from direction back to the origin, which is the
                ' opposite way. So columns j and j + 4 always pair matching corners on the two
                ' sides of the wall.
                CalcMove3D(corners(j1).x, corners(j1).y, corners(j1).z, 0, 0, 0, direction.x, direction.y, direction.z, frontDistance, coordX(elementCount, j1), coordY(elementCount, j1), coordZ(elementCount, j1))
                CalcMove3D(corners(j1).x, corners(j1).y, corners(j1).z, direction.x, direction.y, direction.z, 0, 0, 0, backDistance, coordX(elementCount, j1 + 4), coordY(elementCount, j1 + 4), coordZ(elementCount, j1 + 4))
            Next
        Next
    End Sub
End Class
End Namespace
