' Builds a column base plate as a 3D solid and, when an anchor bolt diameter is set, a vertical
' section entry for each anchor bolt, all read from the shared column and base-plate settings. A
' rotation angle is chosen first from the column pattern and section keys. Next the plate outline
' is laid out around an offset centre as a bottom ring of vertices plus a copy raised by the plate
' thickness, then rotated. Bolt centres are then placed by a per-type pattern, rotated about the
' same vertical axis, extended into vertical segments and written to skt.
Option Strict Off
Option Explicit On
Imports GarroLor


Namespace App.Geometry
Partial Friend Class PolygonBuilder2

#Region "ボルト、ナット、座金の描画サブルーチン"

    '-----------------------------------------------------------------------
    '       プレートの描画（アンカーボルト鉛直断面も描画）
    '-----------------------------------------------------------------------
    Private Shared Sub BuildPlateSolids(
                                 ByVal bcx As Double, ByVal bcy As Double, ByVal bct As Double,
                                 ByRef plt() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid,
                                 ByRef skt() As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid,
                                 ByVal drawFlags() As Boolean, ByVal refLines() As CoordTool.Line3D)

        ' PLzPt starts at zero and is raised once, so exactly one plate solid (index 1) is ever
        ' built; Pointfailoe is only the vertex loop counter.
        Dim PLpt, PLzPt, Pointfailoe As Integer
        Dim PpX, PpY, PpZ As Double
        Dim PP1vx, PP1vy, PP1vz As Double
        Dim PP2vx, PP2vy, PP2vz As Double
        Dim PP3vx, PP3vy, PP3vz As Double
        ' The plate centre is the column centre shifted by the plate eccentricities, and PlCz is
        ' the plate bottom, so the top face lands on bct: with bct = 0 and TT = 25 the plate spans
        ' z = -25 to 0.
        Dim PlCx As Double = bcx + FileFormat.ColumnBasePlateSettings.Plate.ex
        Dim PlCy As Double = bcy + FileFormat.ColumnBasePlateSettings.Plate.ey
        Dim PlCz As Double = bct - FileFormat.ColumnBasePlateSettings.Plate.TT
        Dim BPat As String = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
        Dim BxKei As String = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BXShape.KEI)
        Dim BxH As Double = FileFormat.ColumnCoreSettings.BXShape.HH
        Dim BxB As Double = FileFormat.ColumnCoreSettings.BXShape.BB
        Dim BxTw As Double = FileFormat.ColumnCoreSettings.BXShape.TW
        Dim BxTf As Double = FileFormat.ColumnCoreSettings.BXShape.TF
        Dim ByKei As String = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BYShape.KEI)
        Dim ByH As Double = FileFormat.ColumnCoreSettings.BYShape.HH
        Dim ByB As Double = FileFormat.ColumnCoreSettings.BYShape.BB
        Dim ByTw As Double = FileFormat.ColumnCoreSettings.BYShape.TW
        Dim ByTf As Double = FileFormat.ColumnCoreSettings.BYShape.TF
        ' RotAng stays 0 when no case below matches, and both the plate and bolt rotation steps
        ' are then skipped.
        Dim RotAng As Double = 0
        ' プレートの寸法
        Dim XPlBx, yPlBy, XPldlx, YPldly As Double
        Dim TT As Double
        Dim BoltNum As Integer
        Dim PLx(,), PLy(,), PLz(,) As Double
        Dim BoltX(,), BoltY(,), BoltZ(,) As Double
        Dim BoltDia, BoltLen, BoltTop, Ex1, Ex2, Ex3, Ey1, Ey2, Ey3 As Double
        Dim BoltNo As Integer
        Dim BoltCx(), BoltCy() As Double
        Dim P1x, P1y, P1z, P2x, P2y, P2z As Double

        ' 柱の向きから回転角を求める
        Select Case BPat
            ' Both tests run in turn, so when the X and Y section keys are both non-empty the Y
            ' branch wins and the angle is the Y value plus 90.
            Case "H"
                If BxKei <> "" Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.X
                End If
                If ByKei <> "" Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.Y + 90
                End If
            Case "B"
                If BxKei <> "" Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.X
                End If
                If ByKei <> "" Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.Y + 90
                End If
            ' The P pattern takes the X angle with no section check.
            Case "P"
                RotAng = FileFormat.ColumnCoreHatch.AngleS.X
            Case "T"
                ' For T and L only keys containing "H" count, not merely non-empty ones, and Y
                ' again overrides X when both match.
                If BxKei.Contains("H") Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.X
                End If
                If ByKei.Contains("H") Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.Y + 90
                End If
            Case "L"
                If BxKei.Contains("H") Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.X
                End If
                If ByKei.Contains("H") Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.Y + 90
                End If
            Case "LX"
                RotAng = FileFormat.ColumnCoreHatch.AngleS.X
            Case "LY"
                RotAng = FileFormat.ColumnCoreHatch.AngleS.Y + 90
            Case "C"
                ' TOSI is compared without removing spaces; any value other than exactly "X" or
                ' "Y" leaves RotAng at 0.
                If FileFormat.ColumnCoreSettings.TOSI = "X" Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.X
                End If
                If FileFormat.ColumnCoreSettings.TOSI = "Y" Then
                    RotAng = FileFormat.ColumnCoreHatch.AngleS.Y + 90
                End If
        End Select

        ' プレート定義
        XPlBx = FileFormat.ColumnBasePlateSettings.Plate.Bx '  ---- プレート幅 ----
        yPlBy = FileFormat.ColumnBasePlateSettings.Plate.By
        XPldlx = FileFormat.ColumnBasePlateSettings.Plate.dx
        YPldly = FileFormat.ColumnBasePlateSettings.Plate.dy
        TT = FileFormat.ColumnBasePlateSettings.Plate.TT
        ' Eight vertices give a plain box (4 bottom + 4 top); only when both chamfers dx and dy
        ' are positive does the outline become an octagon with 16 vertices, and a single positive
        ' chamfer is ignored.
        PLpt = 8
        If XPldlx > 0 And YPldly > 0 Then
            PLpt = 16
        End If
        ' Row 0 is never filled and row 1 holds the single plate; column 0 is reserved for the
        ' count so vertices run from 1 to PLpt.
        ReDim PLx(1, PLpt)
        ReDim PLy(1, PLpt)
        ReDim PLz(1, PLpt)
        PLzPt += 1
        ' The count kept in column 0 is not copied into plt, which is copied from columns 1 to
        ' PLpt only.
        PLx(PLzPt, 0) = PLpt
        If XPldlx > 0 And YPldly > 0 Then
            ' The octagon is walked counterclockwise seen from +z, starting on the left edge just
            ' above the lower-left chamfer: for Bx = By = 400, dx = dy = 50 and centre (0,0),
            ' points 1 to 4 are (-200,-150), (-150,-200), (150,-200), (200,-150).
            PLx(PLzPt, 1) = PlCx - XPlBx / 2
            PLy(PLzPt, 1) = PlCy - yPlBy / 2 + YPldly
            PLz(PLzPt, 1) = PlCz
            PLx(PLzPt, 2) = PlCx - XPlBx / 2 + XPldlx
            PLy(PLzPt, 2) = PlCy - yPlBy / 2
            PLz(PLzPt, 2) = PlCz
            PLx(PLzPt, 3) = PlCx + XPlBx / 2 - XPldlx
            PLy(PLzPt, 3) = PlCy - yPlBy / 2
            PLz(PLzPt, 3) = PlCz
            PLx(PLzPt, 4) = PlCx + XPlBx / 2
            PLy(PLzPt, 4) = PlCy - yPlBy / 2 + YPldly
            PLz(PLzPt, 4) = PlCz
            PLx(PLzPt, 5) = PlCx + XPlBx / 2
            PLy(PLzPt, 5) = PlCy + yPlBy / 2 - YPldly
            PLz(PLzPt, 5) = PlCz
            PLx(PLzPt, 6) = PlCx + XPlBx / 2 - XPldlx
            PLy(PLzPt, 6) = PlCy + yPlBy / 2
            PLz(PLzPt, 6) = PlCz
            PLx(PLzPt, 7) = PlCx - XPlBx / 2 + XPldlx
            PLy(PLzPt, 7) = PlCy + yPlBy / 2
            PLz(PLzPt, 7) = PlCz
            PLx(PLzPt, 8) = PlCx - XPlBx / 2
            PLy(PLzPt, 8) = PlCy + yPlBy / 2 - YPldly
            PLz(PLzPt, 8) = PlCz
            ' The top ring repeats the bottom ring in the same order raised by TT, so vertex k and
            ' vertex k+8 always form a vertical edge.
            PLx(PLzPt, 9) = PLx(PLzPt, 1)
            PLy(PLzPt, 9) = PLy(PLzPt, 1)
            PLz(PLzPt, 9) = PLz(PLzPt, 1) + TT
            PLx(PLzPt, 10) = PLx(PLzPt, 2)
            PLy(PLzPt, 10) = PLy(PLzPt, 2)
            PLz(PLzPt, 10) = PLz(PLzPt, 2) + TT
            PLx(PLzPt, 11) = PLx(PLzPt, 3)
            PLy(PLzPt, 11) = PLy(PLzPt, 3)
            PLz(PLzPt, 11) = PLz(PLzPt, 3) + TT
            PLx(PLzPt, 12) = PLx(PLzPt, 4)
            PLy(PLzPt, 12) = PLy(PLzPt, 4)
            PLz(PLzPt, 12) = PLz(PLzPt, 4) + TT
            PLx(PLzPt, 13) = PLx(PLzPt, 5)
            PLy(PLzPt, 13) = PLy(PLzPt, 5)
            PLz(PLzPt, 13) = PLz(PLzPt, 5) + TT
            PLx(PLzPt, 14) = PLx(PLzPt, 6)
            PLy(PLzPt, 14) = PLy(PLzPt, 6)
            PLz(PLzPt, 14) = PLz(PLzPt, 6) + TT
            PLx(PLzPt, 15) = PLx(PLzPt, 7)
            PLy(PLzPt, 15) = PLy(PLzPt, 7)
            PLz(PLzPt, 15) = PLz(PLzPt, 7) + TT
            PLx(PLzPt, 16) = PLx(PLzPt, 8)
            PLy(PLzPt, 16) = PLy(PLzPt, 8)
            PLz(PLzPt, 16) = PLz(PLzPt, 8) + TT
        Else
            ' Without chamfers the rectangle corners go counterclockwise from the lower-left
            ' corner (-Bx/2,-By/2) relative to the plate centre.
            PLx(PLzPt, 1) = PlCx - XPlBx / 2
            PLy(PLzPt, 1) = PlCy - yPlBy / 2
            PLz(PLzPt, 1) = PlCz
            PLx(PLzPt, 2) = PlCx + XPlBx / 2
            PLy(PLzPt, 2) = PlCy - yPlBy / 2
            PLz(PLzPt, 2) = PlCz
            PLx(PLzPt, 3) = PlCx + XPlBx / 2
            PLy(PLzPt, 3) = PlCy + yPlBy / 2
            PLz(PLzPt, 3) = PlCz
            PLx(PLzPt, 4) = PlCx - XPlBx / 2
            PLy(PLzPt, 4) = PlCy + yPlBy / 2
            PLz(PLzPt, 4) = PlCz
            ' Vertices 5 to 8 are the top face, each directly above vertex k-4.
            PLx(PLzPt, 5) = PLx(PLzPt, 1)
            PLy(PLzPt, 5) = PLy(PLzPt, 1)
            PLz(PLzPt, 5) = PLz(PLzPt, 1) + TT
            PLx(PLzPt, 6) = PLx(PLzPt, 2)
            PLy(PLzPt, 6) = PLy(PLzPt, 2)
            PLz(PLzPt, 6) = PLz(PLzPt, 2) + TT
            PLx(PLzPt, 7) = PLx(PLzPt, 3)
            PLy(PLzPt, 7) = PLy(PLzPt, 3)
            PLz(PLzPt, 7) = PLz(PLzPt, 3) + TT
            PLx(PLzPt, 8) = PLx(PLzPt, 4)
            PLy(PLzPt, 8) = PLy(PLzPt, 4)
            PLz(PLzPt, 8) = PLz(PLzPt, 4) + TT
        End If

        ' The axis passes through the column centre (bcx,bcy), not the plate centre, so an
        ' eccentric plate swings around the column as it turns.
        If RotAng <> 0 Then
            For Pointfailoe = 1 To PLpt
                ' The two axis points differ only in z, which makes the rotation axis vertical;
                ' each rotated vertex is written back in place through PpX, PpY and PpZ.
                CoordTool.AxisRotate(PLx(PLzPt, Pointfailoe), PLy(PLzPt, Pointfailoe), PLz(PLzPt, Pointfailoe), bcx, bcy, 0, bcx, bcy, 1000, RotAng, PpX, PpY, PpZ)
                PLx(PLzPt, Pointfailoe) = PpX
                PLy(PLzPt, Pointfailoe) = PpY
                PLz(PLzPt, Pointfailoe) = PpZ
            Next Pointfailoe
        End If

        ' PLzPt is 1 here, so plt is resized to two entries, slot 0 left unset and slot 1 filled;
        ' ReDim drops whatever the caller passed in.
        If PLzPt > 0 Then
            ReDim plt(PLzPt)
            For PLzPt1 As Integer = 1 To PLzPt
                ' The solid's PointNum matches its vertex count, 8 or 16, and Points is indexed
                ' from 1 to PLpt.
                plt(PLzPt1) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(PLpt) With {.PointNum = PLpt}
                For PointNo As Integer = 1 To PLpt
                    plt(PLzPt1).Points(PointNo).x = PLx(PLzPt1, PointNo)
                    plt(PLzPt1).Points(PointNo).y = PLy(PLzPt1, PointNo)
                    plt(PLzPt1).Points(PointNo).z = PLz(PLzPt1, PointNo)
                Next PointNo
            Next PLzPt1
        End If

        ' アンカーボルト定義
        BoltDia = Val(Mid(FileFormat.ColumnBasePlateSettings.Bolt.AB, 2))
        BoltLen = FileFormat.ColumnBasePlateSettings.Bolt.LL
        BoltTop = FileFormat.ColumnBasePlateSettings.Bolt.LT
        Ex1 = FileFormat.ColumnBasePlateSettings.Bolt.ex1
        Ex2 = FileFormat.ColumnBasePlateSettings.Bolt.ex2
        Ex3 = FileFormat.ColumnBasePlateSettings.Bolt.ex3
        Ey1 = FileFormat.ColumnBasePlateSettings.Bolt.ey1
        Ey2 = FileFormat.ColumnBasePlateSettings.Bolt.ey2
        Ey3 = FileFormat.ColumnBasePlateSettings.Bolt.ey3
        ' When the diameter is not positive, skt is never reassigned and the caller's array comes
        ' back untouched.
        If BoltDia > 0 Then
            BoltNum = 0
            ' ボルト本数
            Select Case SCLib4.RemoveSpaces(FileFormat.ColumnBasePlateSettings.Plate.Type)
                Case "B1", "P1", "H1"
                    BoltNum = 4
                Case "B2", "P2"
                    BoltNum = 8
                Case "B3"
                    BoltNum = 12
                Case "B4", "P3"
                    BoltNum = 12
                Case "B5", "H4", "P4"
                    BoltNum = 8
                Case "B6", "P5", "H6"
                    BoltNum = 12
                Case "B7", "P6"
                    BoltNum = 16
                Case "H2"
                    BoltNum = 6
                Case "H3"
                    BoltNum = 6
                Case "H5"
                    BoltNum = 8
                Case "B8"
                    BoltNum = 4
            End Select
            ' Row 0 of each bolt array is unused; column 0 holds per-bolt flags and columns 1 to 4
            ' the section points.
            ReDim BoltX(BoltNum, 4)
            ReDim BoltY(BoltNum, 4)
            ReDim BoltZ(BoltNum, 4)
            ReDim BoltCx(BoltNum)
            ReDim BoltCy(BoltNum)
            ' ボルト位置
            Select Case SCLib4.RemoveSpaces(FileFormat.ColumnBasePlateSettings.Plate.Type)
                ' One bolt sits inset by Ex1 and Ey1 from each corner, listed counterclockwise
                ' from lower-left.
                Case "B1", "P1", "H1"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                ' Each corner holds two bolts, one inset (Ex1,Ey2) and one inset (Ex2,Ey1),
                ' ordered counterclockwise around the plate: with Bx = 400, Ex1 = 50, Ex2 = 120
                ' and centre 0, bolts 1 and 2 sit at x = -150 and x = -80.
                Case "B2", "P2"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 7
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 8
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                ' Each corner holds three bolts pairing inset Ex1 with Ey3, Ex2 with Ey2 and Ex3
                ' with Ey1, again counterclockwise from lower-left.
                Case "B3"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey3
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex3
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex3
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey3
                    BoltNo = 7
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey3
                    BoltNo = 8
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 9
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex3
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 10
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex3
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 11
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 12
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey3
                ' Twelve bolts line the edges: the bottom and top rows use Ex2 at the ends plus
                ' the centre line, and the side columns use Ey2 at the ends plus the centre line,
                ' so no bolt uses the Ex1 and Ey1 insets together.
                Case "B4", "P3"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 7
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 8
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 9
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 10
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 11
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 12
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                ' Eight bolts sit at the four inset corners and the four edge midpoints,
                ' counterclockwise from lower-left.
                Case "B5", "H4", "P4"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 7
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 8
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy
                ' Twelve bolts: four inset corners, an extra bolt at Ex2 next to each corner on
                ' the bottom and top rows, and one at Ey2 next to each corner on the side columns.
                Case "B6", "P5", "H6"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 7
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 8
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 9
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 10
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 11
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 12
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                ' Sixteen bolts: five across each of the bottom and top rows (Ex1, Ex2, centre,
                ' -Ex2, -Ex1) and three more up each side (Ey2, centre, -Ey2).
                Case "B7", "P6"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 7
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 8
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 9
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 10
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 11
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 12
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex2
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 13
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 14
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 15
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 16
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                ' Six bolts in two rows of three, along the bottom and top edges, with none at
                ' mid-height.
                Case "H2"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                ' Six bolts in two columns of three, up the right edge and then down the left
                ' edge.
                Case "H3"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                ' Eight bolts in two columns of four using Ey1 and Ey2 insets, up the right edge
                ' and then down the left edge.
                Case "H5"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 5
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
                    BoltNo = 6
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey2
                    BoltNo = 7
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey2
                    BoltNo = 8
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                ' Four bolts at the edge midpoints, listed left, right, bottom, top.
                Case "B8"
                    BoltNo = 1
                    BoltCx(BoltNo) = PlCx - XPlBx / 2 + Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 2
                    BoltCx(BoltNo) = PlCx + XPlBx / 2 - Ex1
                    BoltCy(BoltNo) = PlCy
                    BoltNo = 3
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy - yPlBy / 2 + Ey1
                    BoltNo = 4
                    BoltCx(BoltNo) = PlCx
                    BoltCy(BoltNo) = PlCy + yPlBy / 2 - Ey1
            End Select

            ' Bolts turn about the same vertical axis through (bcx,bcy) as the plate, so they stay
            ' in place relative to it; only x and y are kept, since z is set from PlCz below.
            If RotAng <> 0 Then
                For BoltIdx As Integer = 1 To BoltNum
                    CoordTool.AxisRotate(BoltCx(BoltIdx), BoltCy(BoltIdx), PlCz, bcx, bcy, 0, bcx, bcy, 1000, RotAng, PpX, PpY, PpZ)
                    BoltCx(BoltIdx) = PpX
                    BoltCy(BoltIdx) = PpY
                Next BoltIdx
            End If

            ' ボルト鉛直断面
            For BoltIdx As Integer = 1 To BoltNum
                ' Column 0 carries flags: the x slot is fixed at -1 and the y slot holds the bolt
                ' radius, which later becomes the section's PointFlag.
                BoltX(BoltIdx, 0) = -1
                BoltY(BoltIdx, 0) = BoltDia / 2
                P1x = BoltCx(BoltIdx)
                P1y = BoltCy(BoltIdx)
                ' Each bolt runs from BoltLen + BoltTop below the plate bottom up to BoltTop above
                ' it: with PlCz = -25, LL = 500 and LT = 100 the segment spans z = -625 to 75.
                P1z = PlCz - BoltLen - BoltTop
                P2x = BoltCx(BoltIdx)
                P2y = BoltCy(BoltIdx)
                P2z = PlCz + BoltTop
                ' The frame is built from the bolt's two end points; of the three vectors it
                ' returns, only the third one is stored.
                CalcSub.ComputeOrthoFrame(P1x, P1y, P1z, P2x, P2y, P2z, PP1vx, PP1vy, PP1vz, PP2vx, PP2vy, PP2vz, PP3vx, PP3vy, PP3vz)
                BoltX(BoltIdx, 1) = P1x
                BoltY(BoltIdx, 1) = P1y
                BoltZ(BoltIdx, 1) = P1z
                BoltX(BoltIdx, 2) = P2x
                BoltY(BoltIdx, 2) = P2y
                BoltZ(BoltIdx, 2) = P2z
                ' Points 3 and 4 both receive the same third frame vector, so every bolt entry has
                ' exactly four points.
                BoltX(BoltIdx, 3) = PP3vx
                BoltY(BoltIdx, 3) = PP3vy
                BoltZ(BoltIdx, 3) = PP3vz
                BoltX(BoltIdx, 4) = PP3vx
                BoltY(BoltIdx, 4) = PP3vy
                BoltZ(BoltIdx, 4) = PP3vz
            Next BoltIdx

            ' Unlike the plate, each bolt entry has PointNum set to -1 and carries the radius in
            ' PointFlag; its points 1 and 2 are the segment ends.
            If BoltNum > 0 Then
                ' ReDim replaces the caller's skt array; slot 0 is left unset and slots 1 to
                ' BoltNum are filled in the same order as the pattern above.
                ReDim skt(BoltNum)
                For PlzPt2 As Integer = 1 To BoltNum
                    skt(PlzPt2) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = BoltY(PlzPt2, 0)}
                    For FailoeminusOne As Integer = 1 To 4
                        skt(PlzPt2).Points(FailoeminusOne).x = BoltX(PlzPt2, FailoeminusOne)
                        skt(PlzPt2).Points(FailoeminusOne).y = BoltY(PlzPt2, FailoeminusOne)
                        skt(PlzPt2).Points(FailoeminusOne).z = BoltZ(PlzPt2, FailoeminusOne)
                    Next FailoeminusOne
                Next PlzPt2
            End If
        End If

    End Sub

#End Region

End Class
End Namespace
