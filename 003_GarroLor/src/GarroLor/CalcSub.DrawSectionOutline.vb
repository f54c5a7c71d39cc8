' Turns solid members into 2D line and circle entities on an ArrangeDrawItem, projected onto the
' plane normal to the X, Y or Z axis, and fetches group records from the Poly3D.CalcData arrays by
' group id. SetCylinderBox builds eight corner points that DrawSectionOutline reads as Pt3(1..8)
' when it draws an end-on circle. DrawSectionOutline picks one of three drawings from the angle
' between the member axis and the view axis. DrawSolidEdges draws a solid whose points form two
' equal rings. Each Get function overwrites a shared FileFormat structure and returns it, so two
' calls of the same function share one result slot.
Option Strict OFF
Option Explicit On
Imports GarroLor.DataBase.FileOperate
Imports SCLib4.FileFormat
Imports SCLib4.NxStructure
Imports SCLib4.Poly3D
Imports SCLib4.XlsFile

Namespace GarroLor
Partial Public Class CalcSub

#Region "関数 SetCylinderBox()"

    '　関数名    ： SetCylinderBox()
    '　機能      ： 円筒を包む四角い柱の座標を作成
    '　引き数    ： Sp--------Static 円筒の原点(Point3D)
    '　           ： Ep--------Static 円筒の先端(Point3D)
    '　           ： Radius-------Static 円筒の半径(Double)
    '　           ： Angle--------Static 円筒の法線角度(Double)
    '               Pt()-------Ref    包絡ボックス(Point3D)
    Public Shared Sub SetCylinderBox(ByVal Sp As CoordTool.Point3D, ByVal Ep As CoordTool.Point3D,
                                     ByVal Radius As Double, ByVal Angle As Double, ByRef Pt() As CoordTool.Point3D)

        ' ReDim makes indices 0 to 8. Slot 0 stays Nothing, 1 to 4 hold the start square and 5 to
        ' 8 the end square, so callers must index from 1.
        ReDim Pt(8)

        ' The square has side 2*Radius and lies in the plane z = Sp.z, aligned to X and Y whatever
        ' the Sp to Ep direction is. For Sp = (0,0,0) and Radius = 5 the corners run (-5,-5),
        ' (5,-5), (5,5), (-5,5).
        Pt(1) = New CoordTool.Point3D(Sp.x - Radius, Sp.y - Radius, Sp.z)
        Pt(2) = New CoordTool.Point3D(Sp.x + Radius, Sp.y - Radius, Sp.z)
        Pt(3) = New CoordTool.Point3D(Sp.x + Radius, Sp.y + Radius, Sp.z)
        Pt(4) = New CoordTool.Point3D(Sp.x - Radius, Sp.y + Radius, Sp.z)

        ' The same corner order is used around Ep, so corner k and corner k+4 lie at the same
        ' offset from their centres.
        Pt(5) = New CoordTool.Point3D(Ep.x - Radius, Ep.y - Radius, Ep.z)
        Pt(6) = New CoordTool.Point3D(Ep.x + Radius, Ep.y - Radius, Ep.z)
        Pt(7) = New CoordTool.Point3D(Ep.x + Radius, Ep.y + Radius, Ep.z)
        Pt(8) = New CoordTool.Point3D(Ep.x - Radius, Ep.y + Radius, Ep.z)

        ' Each corner goes to CoordTool.AxisRotate with the Sp to Ep line as the axis and Angle as
        ' the angle. Pta starts as a copy of the corner.
        For I As Integer = 1 To 8
            Dim Pta As New CoordTool.Point3D(Pt(I))
            Call CoordTool.AxisRotate(Pt(I), Sp, Ep, Angle, Pta)
        Next I

    End Sub

#End Region

#Region "関数 DrawSectionOutline()"
    ''' <summary>
    ''' SD.Points(1) and (2) are the member's end centres, (3) and (4) are read as the start and end
    ''' face normals, and SD.PointFlag is used as the radius or half-width. Pt3 must carry the eight
    ''' box corners when the axis lies along the view axis.
    ''' </summary>
    Friend Shared Sub DrawSectionOutline(ByVal CenterAXIS As String, ByVal Pl As CoordTool.Plane3D, ByVal DrType As Integer,
                                                ByVal SD As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid,
                                               ByVal Pt3() As CoordTool.Point3D,
                                               ByRef Ad As Poly3D.PolyDataArrangeDraw.ArrangeDrawItem,
                                               Optional ByVal Is5001 As Boolean = False)
        ' The view axis is a unit vector. For any CenterAXIS other than "X", "Y" or "Z" it stays
        ' zero, so DD1, DD3 and DD4 are all zero and the rectangle branch runs with no projection
        ' assigned.
        Dim AX As Double = 0.0#
        Dim AY As Double = 0.0#
        Dim AZ As Double = 0.0#

        Select Case CenterAXIS
            Case "Z"
                AX = 0
                AY = 0
                AZ = 1
            Case "Y"
                AX = 0
                AY = 1
                AZ = 0
            Case "X"
                AX = 1
                AY = 0
                AZ = 0
        End Select

        ' The member axis runs from the start centre to the end centre.
        Dim Ux As Double = SD.Points(2).x - SD.Points(1).x
        Dim Uy As Double = SD.Points(2).y - SD.Points(1).y
        Dim Uz As Double = SD.Points(2).z - SD.Points(1).z

        Dim Um As Double = System.Math.Sqrt(Ux * Ux + Uy * Uy + Uz * Uz)
        ' An axis shorter than 1e-6 cannot be normalised, so nothing is drawn.
        If Not (Um < 0.000001) Then
            Ux /= Um : Uy /= Um : Uz /= Um

            ' DD1 is the cosine between the member axis and the view axis. An axis along Z viewed
            ' on "Z" gives 1, and an axis along X viewed on "Z" gives 0.
            Dim DD1 As Double = AX * Ux + AY * Uy + AZ * Uz

            ' Points(3) is used as a direction, not a position. A1 later builds the plane through
            ' Points(1) with this normal, which makes it the start face.
            Dim Vx3 As Double = SD.Points(3).x
            Dim Vy3 As Double = SD.Points(3).y
            Dim Vz3 As Double = SD.Points(3).z
            Dim Vm3 As Double = System.Math.Sqrt(Vx3 * Vx3 + Vy3 * Vy3 + Vz3 * Vz3)
            Vx3 /= Vm3
            Vy3 /= Vm3
            Vz3 /= Vm3
            Dim DD3 As Double = AX * Vx3 + AY * Vy3 + AZ * Vz3


            ' Points(4) is handled the same way and becomes the normal of the end-face plane
            ' through Points(2).
            Dim Vx4 As Double = SD.Points(4).x
            Dim Vy4 As Double = SD.Points(4).y
            Dim Vz4 As Double = SD.Points(4).z
            Dim Vm4 As Double = System.Math.Sqrt(Vx4 * Vx4 + Vy4 * Vy4 + Vz4 * Vz4)
            Vx4 /= Vm4
            Vy4 /= Vm4
            Vz4 /= Vm4
            Dim DD4 As Double = AX * Vx4 + AY * Vy4 + AZ * Vz4

            ' Abs accepts an axis pointing either way along the view axis. The member is then seen
            ' end-on and drawn as a circle.
            If System.Math.Abs(System.Math.Abs(DD1) - 1.0#) < 0.000001 Then


                Dim Dr_FLAG As Double = SD.PointFlag
                '送りだし
                Dim Tron_CP As New CoordTool.Point3D
                ' The end nearer to Pl is kept. The comparison is strict, so on a tie Points(1)
                ' and corners 1 to 4 win.
                Dim LL As Double = Double.MaxValue
                Dim AA1, AA2, AA3, AA4 As Integer
                For ZZ As Integer = 1 To 2
                    Dim SPa As New CoordTool.Point3D
                    If ZZ = 1 Then SPa = New CoordTool.Point3D(SD.Points(1).x, SD.Points(1).y, SD.Points(1).z)
                    If ZZ = 2 Then SPa = New CoordTool.Point3D(SD.Points(2).x, SD.Points(2).y, SD.Points(2).z)
                    Dim PA1, PA2, PA3, PA4 As Integer
                    Select Case ZZ
                        Case 1
                            ' Corners 1 to 4 belong to the start end and 5 to 8 to the end end,
                            ' matching the layout SetCylinderBox writes.
                            PA1 = 1 : PA2 = 2 : PA3 = 3 : PA4 = 4
                        Case 2
                            PA1 = 5 : PA2 = 6 : PA3 = 7 : PA4 = 8
                    End Select

                    ' Abs makes the side of Pl irrelevant, so only nearness counts.
                    Dim Lxx As Double = System.Math.Abs(CoordTool.PlanePointDist(Pl, SPa))
                    If LL > Lxx Then
                        LL = Lxx
                        Tron_CP = New CoordTool.Point3D(SPa)
                        AA1 = PA1 : AA2 = PA2 : AA3 = PA3 : AA4 = PA4
                    End If
                Next

                Dim PX As Double = 0
                Dim PY As Double = 0
                ' The same projection is used throughout: "Z" keeps (x,y), "X" keeps (y,z) and "Y"
                ' keeps (x,z).
                Select Case CenterAXIS
                    Case "Z"
                        PX = Tron_CP.x : PY = Tron_CP.y
                        Call Ad.AddCircle(Dr_FLAG, PX, PY, Pt3(AA1).x, Pt3(AA1).y, Pt3(AA2).x, Pt3(AA2).y, Pt3(AA3).x, Pt3(AA3).y, Pt3(AA4).x, Pt3(AA4).y)
                    Case "X"
                        PX = Tron_CP.y : PY = Tron_CP.z
                        Call Ad.AddCircle(Dr_FLAG, PX, PY, Pt3(AA1).y, Pt3(AA1).z, Pt3(AA2).y, Pt3(AA2).z, Pt3(AA3).y, Pt3(AA3).z, Pt3(AA4).y, Pt3(AA4).z)
                    Case "Y"
                        PX = Tron_CP.x : PY = Tron_CP.z
                        Call Ad.AddCircle(Dr_FLAG, PX, PY, Pt3(AA1).x, Pt3(AA1).z, Pt3(AA2).x, Pt3(AA2).z, Pt3(AA3).x, Pt3(AA3).z, Pt3(AA4).x, Pt3(AA4).z)
                End Select
                ' Adds a centre cross with arms of Dr_FLAG/10. For Dr_FLAG = 50 the horizontal
                ' line runs from PX-5 to PX+5.
                If DrType = 2052 And Is5001 = True Then
                    Call Ad.AddLine(PX - Dr_FLAG / 10, PY, PX + Dr_FLAG / 10, PY)
                    Call Ad.AddLine(PX, PY - Dr_FLAG / 10, PX, PY + Dr_FLAG / 10)
                End If

                ' Returning here stops the side-view branches below from also drawing.
                Exit Sub
            End If

            ' The axis and both face normals all lie across the view axis, so the member is seen
            ' from the side and each end face projects to a line.
            If System.Math.Abs(DD1) < 0.000001 And System.Math.Abs(DD3) < 0.000001 And System.Math.Abs(DD4) < 0.000001 Then

                Dim Dr_FLAG As Double = SD.PointFlag
                Dim CX As Double = 0
                Dim CY As Double = 0
                Dim CNX1 As Double = 0
                Dim CNY1 As Double = 0
                Dim Px1 As Double = 0
                Dim Py1 As Double = 0
                Dim CNX2 As Double = 0
                Dim CNY2 As Double = 0

                Select Case CenterAXIS
                    Case "Z"
                        CX = SD.Points(1).x
                        CY = SD.Points(1).y
                        ' (Vy3, -Vx3) turns the projected normal by 90 degrees to give the
                        ' direction of the start face's trace line. A normal of (1,0) gives
                        ' (0,-1).
                        CNX1 = Vy3 : CNY1 = -Vx3
                        Px1 = SD.Points(2).x
                        Py1 = SD.Points(2).y
                        CNX2 = Vy4 : CNY2 = -Vx4
                    Case "Y"
                        CX = SD.Points(1).x
                        CY = SD.Points(1).z
                        CNX1 = Vz3 : CNY1 = -Vx3
                        Px1 = SD.Points(2).x
                        Py1 = SD.Points(2).z
                        CNX2 = Vz4 : CNY2 = -Vx4
                    Case "X"
                        CX = SD.Points(1).y
                        CY = SD.Points(1).z
                        CNX1 = Vz3 : CNY1 = -Vy3
                        Px1 = SD.Points(2).y
                        Py1 = SD.Points(2).z
                        CNX2 = Vz4 : CNY2 = -Vy4
                End Select

                Dim CC(3, 1) As Double
                ' (Cux, Cuy) is the projected axis turned 90 degrees. An axis from (0,0) to (10,0)
                ' gives (0,10).
                Dim Cux As Double = -(Py1 - CY)
                Dim Cuy As Double = Px1 - CX

                Dim CXP As Double
                Dim CYP As Double
                Dim CRX As Double
                Dim CRY As Double
                ' With DrType 2052, CalcMove receives the distance Dr_FLAG*2*JIKUS for the start
                ' point and Dr_FLAG*SANKAKUD for CC(1). For Dr_FLAG = 10 these are 60 and 3. The
                ' corners in this branch are not trimmed to the end faces.
                If DrType = 2052 Then
                    Dim JIKUS As Double = 3
                    Dim SANKAKUD As Double = 0.3
                    Call CoordTool.CalcMove(Px1, Py1, Px1, Py1, CX, CY, Dr_FLAG * 2 * JIKUS, CXP, CYP)
                    CX = CXP : CY = CYP
                    Call CoordTool.CalcMove(CX, CY, 0, 0, Cux, Cuy, Dr_FLAG, CC(0, 0), CC(0, 1))
                    Call CoordTool.CalcMove(CX, CY, 0, 0, Cux, Cuy, -Dr_FLAG, CXP, CYP)
                    Call CoordTool.CalcMove(CXP, CYP, CX, CY, Px1, Py1, Dr_FLAG * SANKAKUD, CC(1, 0), CC(1, 1))
                    Call CoordTool.CalcMove(Px1, Py1, 0, 0, Cux, Cuy, -Dr_FLAG, CC(2, 0), CC(2, 1))
                    Call CoordTool.CalcMove(Px1, Py1, 0, 0, Cux, Cuy, Dr_FLAG, CC(3, 0), CC(3, 1))

                Else
                    ' CalcMove receives the direction (Cux, Cuy) and the distance plus or minus
                    ' Dr_FLAG at each end. CC(0) and CC(1) come from the start, CC(2) and CC(3)
                    ' from the end, so 0-3 and 1-2 are the long sides.
                    Call CoordTool.CalcMove(CX, CY, 0, 0, Cux, Cuy, Dr_FLAG, CC(0, 0), CC(0, 1))
                    Call CoordTool.CalcMove(CX, CY, 0, 0, Cux, Cuy, -Dr_FLAG, CC(1, 0), CC(1, 1))
                    Call CoordTool.CalcMove(Px1, Py1, 0, 0, Cux, Cuy, -Dr_FLAG, CC(2, 0), CC(2, 1))
                    Call CoordTool.CalcMove(Px1, Py1, 0, 0, Cux, Cuy, Dr_FLAG, CC(3, 0), CC(3, 1))

                    ' CalcCross meets each long side with an end-face trace, which moves the
                    ' corners onto slanted end faces. The second call uses the updated CC(0),
                    ' which still lies on the same side line.
                    Call CoordTool.CalcCross(CC(0, 0), CC(0, 1), CC(3, 0), CC(3, 1), CX, CY, CX + CNX1, CY + CNY1, CRX, CRY)
                    CC(0, 0) = CRX : CC(0, 1) = CRY
                    Call CoordTool.CalcCross(CC(0, 0), CC(0, 1), CC(3, 0), CC(3, 1), Px1, Py1, Px1 + CNX2, Py1 + CNY2, CRX, CRY)
                    CC(3, 0) = CRX : CC(3, 1) = CRY
                    Call CoordTool.CalcCross(CC(1, 0), CC(1, 1), CC(2, 0), CC(2, 1), CX, CY, CX + CNX1, CY + CNY1, CRX, CRY)
                    CC(1, 0) = CRX : CC(1, 1) = CRY
                    Call CoordTool.CalcCross(CC(1, 0), CC(1, 1), CC(2, 0), CC(2, 1), Px1, Py1, Px1 + CNX2, Py1 + CNY2, CRX, CRY)
                    CC(2, 0) = CRX : CC(2, 1) = CRY
                End If
                ' KK2 wraps to 0 so the outline closes: 0-1, 1-2, 2-3, 3-0.
                For KK As Integer = 0 To 3
                    Dim KK2 As Integer = KK + 1 : If KK = 3 Then KK2 = 0
                    Call Ad.AddLine(CC(KK, 0), CC(KK, 1), CC(KK2, 0), CC(KK2, 1))
                Next KK

                Exit Sub
            End If

            ' This is the oblique case. Each end is sampled as JPP points around a circle of
            ' radius PointFlag.
            Dim JPP As Integer = 16
            Dim CYL_R As Double = SD.PointFlag
            '円柱の張り出し
            Dim CCUx As Double = Ux : Dim CCUy As Double = Uy : Dim CCUz As Double = Uz
            ' YAX = view axis × member axis, which is perpendicular to both. XAX is then
            ' recomputed as member axis × YAX. The two directions span the plane across the member
            ' axis.
            Dim XAXx As Double = AX : Dim XAXy As Double = AY : Dim XAXz As Double = AZ
            Dim YAXx As Double = XAXy * CCUz - XAXz * CCUy
            Dim YAXy As Double = XAXz * CCUx - XAXx * CCUz
            Dim YAXz As Double = XAXx * CCUy - XAXy * CCUx
            XAXx = CCUy * YAXz - CCUz * YAXy
            XAXy = CCUz * YAXx - CCUx * YAXz
            XAXz = CCUx * YAXy - CCUy * YAXx
            ' Row 0 holds the start ring and row 1 the end ring. Every slot is created before the
            ' loop writes its coordinates.
            Dim PPP(1, JPP - 1) As CoordTool.Point3D
            For CPI As Integer = 0 To 1
                For CPj As Integer = 0 To JPP - 1
                    PPP(CPI, CPj) = New CoordTool.Point3D
                Next
            Next

            Dim CPX, CPY, CPZ As Double
            ' The angle is 2π(j-0.5)/JPP, a half step off the axes. j = 0 gives -11.25 degrees and
            ' j = 4 gives 78.75 degrees. The cosine part runs along YAX and the sine part along
            ' XAX.
            For CPI As Integer = 1 To 2
                For CPj As Integer = 0 To JPP - 1
                    Call CoordTool.CalcMove3D(SD.Points(CPI).x, SD.Points(CPI).y, SD.Points(CPI).z, 0, 0, 0,
                                                     YAXx, YAXy, YAXz, CYL_R * Math.Cos((2 * (CPj - 0.5) / JPP) * Math.PI),
                                                     CPX, CPY, CPZ)

                    Call CoordTool.CalcMove3D(CPX, CPY, CPZ, 0, 0, 0,
                                                     XAXx, XAXy, XAXz, CYL_R * Math.Sin((2 * (CPj - 0.5) / JPP) * Math.PI),
                                                     PPP(CPI - 1, CPj).x, PPP(CPI - 1, CPj).y, PPP(CPI - 1, CPj).z)

                Next
            Next

            ' A1 = -(n·P1), so n·p + A1 = 0 holds at Points(1). A2 does the same at Points(2).
            Dim A1 As Double = -(SD.Points(1).x * Vx3 +
                                   SD.Points(1).y * Vy3 +
                                   SD.Points(1).z * Vz3)
            Dim A2 As Double = -(SD.Points(2).x * Vx4 +
                                   SD.Points(2).y * Vy4 +
                                   SD.Points(2).z * Vz4)

            Dim QX1, QY1, QZ1, QX2, QY2, QZ2 As Double
            ' Each generator line PPP(0,k)-PPP(1,k) is cut by both face planes. The rings
            ' therefore sit on the possibly slanted end faces instead of square cross-sections.
            For CPK As Integer = 0 To JPP - 1
                Call CoordTool.CalcCrossLinePlane(PPP(0, CPK).x, PPP(0, CPK).y, PPP(0, CPK).z,
                                                         PPP(1, CPK).x, PPP(1, CPK).y, PPP(1, CPK).z,
                                                         Vx3, Vy3, Vz3, A1, QX1, QY1, QZ1)
                Call CoordTool.CalcCrossLinePlane(PPP(0, CPK).x, PPP(0, CPK).y, PPP(0, CPK).z,
                                                         PPP(1, CPK).x, PPP(1, CPK).y, PPP(1, CPK).z,
                                                         Vx4, Vy4, Vz4, A2, QX2, QY2, QZ2)

                PPP(0, CPK).x = QX1 : PPP(0, CPK).y = QY1 : PPP(0, CPK).z = QZ1
                PPP(1, CPK).x = QX2 : PPP(1, CPK).y = QY2 : PPP(1, CPK).z = QZ2
            Next

            Dim DD_NM As Double = Double.MaxValue
            Dim DD_MX As Double = Double.MinValue
            ' The plane through each end centre with normal YAX contains the member axis and the
            ' view axis. Distance from it measures sideways spread in the drawing, so the nearest
            ' and farthest ring points mark the outline sides.
            Dim DD_DNM As Double = -(SD.Points(1).x * YAXx + SD.Points(1).y * YAXy + SD.Points(1).z * YAXz)
            Dim DD_UNM As Double = Double.MaxValue
            Dim DD_UMX As Double = Double.MinValue
            Dim DD_UDNM As Double = -(SD.Points(2).x * YAXx + SD.Points(2).y * YAXy + SD.Points(2).z * YAXz)

            Dim P1x As Double = 0 : Dim P1y As Double = 0
            Dim P2x As Double = 0 : Dim P2y As Double = 0
            Dim PAx1 As Double = 0 : Dim PAy1 As Double = 0
            Dim PDx1 As Double = 0 : Dim PDy1 As Double = 0
            Dim PAx2 As Double = 0 : Dim PAy2 As Double = 0
            Dim PDx2 As Double = 0 : Dim PDy2 As Double = 0
            For L1 As Integer = 0 To 1
                For L2 As Integer = 0 To JPP - 1
                    ' L4 wraps 15 back to 0, so each ring closes.
                    Dim L3 As Integer = L2 : Dim L4 As Integer = L3 + 1 : If L4 = JPP Then L4 = 0
                    Select Case CenterAXIS
                        Case "Z"
                            P1x = PPP(L1, L3).x : P1y = PPP(L1, L3).y
                            P2x = PPP(L1, L4).x : P2y = PPP(L1, L4).y
                        Case "X"
                            P1x = PPP(L1, L3).y : P1y = PPP(L1, L3).z
                            P2x = PPP(L1, L4).y : P2y = PPP(L1, L4).z
                        Case "Y"
                            P1x = PPP(L1, L3).x : P1y = PPP(L1, L3).z
                            P2x = PPP(L1, L4).x : P2y = PPP(L1, L4).z
                    End Select
                    ' Both limits start at Double.MaxValue and Double.MinValue, so the first point
                    ' sets both. The comparisons are strict, so a tie keeps the earlier point.
                    Select Case L1
                        Case 0
                            Dim DX As Double = CoordTool.PlanePointDist(YAXx, YAXy, YAXz, DD_DNM, PPP(L1, L3).x, PPP(L1, L3).y, PPP(L1, L3).z)
                            If DD_NM > DX Then DD_NM = DX : PAx1 = P1x : PAy1 = P1y
                            If DD_MX < DX Then DD_MX = DX : PDx1 = P1x : PDy1 = P1y
                        Case 1
                            Dim DY As Double = CoordTool.PlanePointDist(YAXx, YAXy, YAXz, DD_UDNM, PPP(L1, L3).x, PPP(L1, L3).y, PPP(L1, L3).z)
                            If DD_UNM > DY Then DD_UNM = DY : PAx2 = P1x : PAy2 = P1y
                            If DD_UMX < DY Then DD_UMX = DY : PDx2 = P1x : PDy2 = P1y
                    End Select
                    ' Every ring segment is drawn, giving JPP lines per end.
                    Call Ad.AddLine(P1x, P1y, P2x, P2y)
                Next L2
            Next

            ' The extreme points of the two rings are joined to form the two outline sides.
            P1x = PAx1 : P1y = PAy1
            P2x = PAx2 : P2y = PAy2
            Call Ad.AddLine(P1x, P1y, P2x, P2y)
            P1x = PDx1 : P1y = PDy1
            P2x = PDx2 : P2y = PDy2
            Call Ad.AddLine(P1x, P1y, P2x, P2y)
        End If

    End Sub

    ''' <summary>
    ''' SD.Points(1..PNUM) and (PNUM+1..2*PNUM) are read as two rings of equal size. The method
    ''' draws each ring closed plus the edges joining point K to point K+PNUM.
    ''' </summary>
    Friend Shared Sub DrawSolidEdges(ByVal CenterAXIS As String, ByVal SD As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid,
                                               ByVal Ad As Poly3D.PolyDataArrangeDraw.ArrangeDrawItem)

        Dim PX1, PY1, PX2, PY2 As Double
        ' CInt rounds halves to even, so PointNum 7 gives 4 and PointNum 5 gives 2.
        Dim PNUM As Integer = CInt(SD.PointNum / 2)

        Select Case CenterAXIS
            Case "Z"
                ' K2 wraps to 1 so the first ring closes.
                For K As Integer = 1 To PNUM
                    Dim K2 As Integer = K + 1
                    If K2 > PNUM Then K2 = 1

                    ' Exact comparison skips segments whose projected ends coincide, such as an
                    ' edge running along the view axis.
                    If SD.Points(K).x <> SD.Points(K2).x Or SD.Points(K).y <> SD.Points(K2).y Then
                        PX1 = SD.Points(K).x : PY1 = SD.Points(K).y
                        PX2 = SD.Points(K2).x : PY2 = SD.Points(K2).y
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K
                ' These are the edges joining each point to its matching point in the second ring.
                For K As Integer = 1 To PNUM
                    Dim K2 As Integer = K + PNUM
                    If SD.Points(K).x <> SD.Points(K2).x Or SD.Points(K).y <> SD.Points(K2).y Then
                        PX1 = SD.Points(K).x : PY1 = SD.Points(K).y
                        PX2 = SD.Points(K2).x : PY2 = SD.Points(K2).y
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K
                ' K2 wraps to PNUM+1 so the second ring closes.
                For K As Integer = PNUM + 1 To PNUM * 2
                    Dim K2 As Integer = K + 1
                    If K2 > PNUM * 2 Then K2 = PNUM + 1

                    If SD.Points(K).x <> SD.Points(K2).x Or SD.Points(K).y <> SD.Points(K2).y Then
                        PX1 = SD.Points(K).x : PY1 = SD.Points(K).y
                        PX2 = SD.Points(K2).x : PY2 = SD.Points(K2).y
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K

            ' The "X" view uses (y,z) with the same three loops.
            Case "X"
                For K As Integer = 1 To PNUM
                    Dim K2 As Integer = K + 1
                    If K2 > PNUM Then K2 = 1

                    If SD.Points(K).y <> SD.Points(K2).y Or SD.Points(K).z <> SD.Points(K2).z Then
                        PX1 = SD.Points(K).y : PY1 = SD.Points(K).z
                        PX2 = SD.Points(K2).y : PY2 = SD.Points(K2).z
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K
                For K As Integer = 1 To PNUM
                    Dim K2 As Integer = K + PNUM
                    If SD.Points(K).y <> SD.Points(K2).y Or SD.Points(K).z <> SD.Points(K2).z Then
                        PX1 = SD.Points(K).y : PY1 = SD.Points(K).z
                        PX2 = SD.Points(K2).y : PY2 = SD.Points(K2).z
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K
                For K As Integer = PNUM + 1 To PNUM * 2
                    Dim K2 As Integer = K + 1
                    If K2 > PNUM * 2 Then K2 = PNUM + 1

                    If SD.Points(K).y <> SD.Points(K2).y Or SD.Points(K).z <> SD.Points(K2).z Then
                        PX1 = SD.Points(K).y : PY1 = SD.Points(K).z
                        PX2 = SD.Points(K2).y : PY2 = SD.Points(K2).z
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K
            ' The "Y" view uses (x,z). Any other CenterAXIS draws nothing.
            Case "Y"
                For K As Integer = 1 To PNUM
                    Dim K2 As Integer = K + 1
                    If K2 > PNUM Then K2 = 1

                    If SD.Points(K).x <> SD.Points(K2).x Or SD.Points(K).z <> SD.Points(K2).z Then
                        PX1 = SD.Points(K).x : PY1 = SD.Points(K).z
                        PX2 = SD.Points(K2).x : PY2 = SD.Points(K2).z
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K
                For K As Integer = 1 To PNUM
                    Dim K2 As Integer = K + PNUM
                    If SD.Points(K).x <> SD.Points(K2).x Or SD.Points(K).z <> SD.Points(K2).z Then
                        PX1 = SD.Points(K).x : PY1 = SD.Points(K).z
                        PX2 = SD.Points(K2).x : PY2 = SD.Points(K2).z
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K
                For K As Integer = PNUM + 1 To PNUM * 2
                    Dim K2 As Integer = K + 1
                    If K2 > PNUM * 2 Then K2 = PNUM + 1

                    If SD.Points(K).x <> SD.Points(K2).x Or SD.Points(K).z <> SD.Points(K2).z Then
                        PX1 = SD.Points(K).x : PY1 = SD.Points(K).z
                        PX2 = SD.Points(K2).x : PY2 = SD.Points(K2).z
                        Call Ad.AddLine(PX1, PY1, PX2, PY2)
                    End If
                Next K
        End Select

    End Sub



#End Region


#Region "パーツフレーム(point)、FILEからレコード読込して返すGet側-----------------------------------------------"

    '--------------------------
    '外部参照レコードの読込
    '--------------------------
    Friend Shared Function GetCChaiByGid(ByVal GID As Integer) As FileFormat.CCCHAIxStructure
        'レコードをグローバル構造体に持ってくる   
        FileFormat.ColumnCoreHatch = New FileFormat.CCCHAIxStructure
        ' The shared structure is reset first, so a miss returns an empty new structure. The scan
        ' starts at 1, so index 0 is never checked, and the first matching GroupId wins.
        For I As Integer = 1 To UBound(Poly3D.CalcData.CChai)
            If Poly3D.CalcData.CChai(I).GroupId = GID Then
                FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(Poly3D.CalcData.CChai(I))
                Exit For
            End If
        Next I

        GetCChaiByGid = FileFormat.ColumnCoreHatch
    End Function
    Friend Shared Function GetPPTHaiByGid(ByVal GID As Integer) As FileFormat.PPTHAIxStructure
        'レコードをグローバル構造体に持ってくる   
        FileFormat.PilePlanHatch = New FileFormat.PPTHAIxStructure
        ' Works like GetCChaiByGid but matches the GID field and fills FileFormat.PilePlanHatch.
        For I As Integer = 1 To UBound(Poly3D.CalcData.PPhai)
            If Poly3D.CalcData.PPhai(I).GID = GID Then
                FileFormat.PilePlanHatch = SetDataClass.SetPPPhai(Poly3D.CalcData.PPhai(I))
                Exit For
            End If
        Next I

        GetPPTHaiByGid = FileFormat.PilePlanHatch
    End Function

    Friend Shared Function GetGGGHaiByGid(ByVal GID As Integer) As FileFormat.GGGHAIxStructure
        'レコードをグローバル構造体に持ってくる   
        FileFormat.GirderGroupHatch = New FileFormat.GGGHAIxStructure
        ' Matches GroupId. The result stays in FileFormat.GirderGroupHatch after the call returns.
        For I As Integer = 1 To UBound(Poly3D.CalcData.GGhai)
            If Poly3D.CalcData.GGhai(I).GroupId = GID Then
                FileFormat.GirderGroupHatch = SetDataClass.SetGGGhai(Poly3D.CalcData.GGhai(I))

                Exit For
            End If
        Next I

        GetGGGHaiByGid = FileFormat.GirderGroupHatch
    End Function

    Friend Shared Function GetKOBAhaiByGid(ByVal GID As Integer) As FileFormat.KOBTHAIxStructure
        'レコードをグローバル構造体に持ってくる
        FileFormat.KobanHatch = New FileFormat.KOBTHAIxStructure
        ' Matches GID. A miss leaves an empty KOBTHAIxStructure in FileFormat.KobanHatch.
        For I As Integer = 1 To UBound(Poly3D.CalcData.KOBAhai)
            If Poly3D.CalcData.KOBAhai(I).GID = GID Then
                FileFormat.KobanHatch = SetDataClass.SetKOBAhai(Poly3D.CalcData.KOBAhai(I))
                Exit For
            End If
        Next I

        GetKOBAhaiByGid = FileFormat.KobanHatch
    End Function

    Friend Shared Function GetBRAThaiByGid(ByVal GID As Integer) As FileFormat.BRATHAIxStructure
        'レコードをグローバル構造体に持ってくる
        FileFormat.BRATH = New FileFormat.BRATHAIxStructure
        ' Matches GID. The first hit from index 1 up is copied into FileFormat.BRATH.
        For I As Integer = 1 To UBound(Poly3D.CalcData.BRAThai)
            If Poly3D.CalcData.BRAThai(I).GID = GID Then
                FileFormat.BRATH = SetDataClass.SetBRAThai(Poly3D.CalcData.BRAThai(I))
                Exit For
            End If
        Next I

        GetBRAThaiByGid = FileFormat.BRATH
    End Function

    ''' <summary>
    ''' Kind 2002 searches FFhai by GID and kind 2402 searches GGhai by GroupId. Any other kind
    ''' returns False without a search.
    ''' </summary>
    Private Shared Function ContainsGidForKind(ByVal Kind As Integer, ByVal GID As Integer) As Boolean
        Dim Found As Boolean = False
        Select Case Kind
            Case 2002
                For I As Integer = 1 To UBound(Poly3D.CalcData.FFhai)
                    If Poly3D.CalcData.FFhai(I).GID = GID Then
                        Found = True
                        Exit For
                    End If
                Next I
            Case 2402
                For I As Integer = 1 To UBound(Poly3D.CalcData.GGhai)
                    If Poly3D.CalcData.GGhai(I).GroupId = GID Then
                        Found = True
                        Exit For
                    End If
                Next I
        End Select

        Return Found
    End Function

#End Region

End Class
End Namespace
