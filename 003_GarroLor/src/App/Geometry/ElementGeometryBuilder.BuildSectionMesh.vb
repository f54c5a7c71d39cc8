' Builds one eight-vertex box for each wall opening record in the WebWallHatch.Open collection and
' writes the boxes into arrays the caller supplies. It first takes a width direction from P(0) to
' P(1), and a height direction from P(0) to a point derived from Vn and turned 90 degrees about
' that axis. For each of the four corners of the outlines P1 and P2, it then crosses an edge of
' one outline with an edge of the other in the frame given by Q0, which yields mixed anchor
' points. Each opening's Category and start-mode flags pick an anchor, two edge directions and
' start offsets. A Width by Height rectangle is laid out from that start and then shifted by ZU
' and by ZS in opposite directions along Vn, and NPGA returns how many records were written.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports System.Math

Namespace App.Geometry
Partial Friend Class ElementGeometryBuilder

    '-------------------------------------------------------------------------------
    Private Shared Sub BuildSectionMesh(ByVal Vn As GarroLor.CoordTool.Vector3D, ByVal ZU As Double, ByVal ZS As Double,
                          ByVal Q0(,) As Double, ByVal Q(,) As Double,
                          ByVal P() As GarroLor.CoordTool.Point3D,
                          ByVal P1() As GarroLor.CoordTool.Point3D,
                          ByVal P2() As GarroLor.CoordTool.Point3D,
                          ByRef NPGA As Integer,
                          ByRef PX(,) As Double, ByRef PY(,) As Double, ByRef Scc(,) As Double,
                          ByRef F() As String, ByRef KUBUN() As Integer, ByRef GUID() As String)
        ' PAF is scratch storage that is reused three times: first for the point 1000 along Vn
        ' from P(0), then for each corner crossing, and finally for the opening start after the
        ' move along QX.
        Dim PAF As New GarroLor.CoordTool.Point3D
        Dim P5, P0, P6, P7 As GarroLor.CoordTool.Point3D
        Dim P8() As GarroLor.CoordTool.Point3D
        Dim P9() As GarroLor.CoordTool.Point3D
        Dim P7A() As GarroLor.CoordTool.Point3D
        Dim P7B() As GarroLor.CoordTool.Point3D

        NPGA = 0
        ' P5 to P0, which is P(0) to P(1), is the direction each rectangle's width is laid along
        ' further down, so P must hold at least indices 0 and 1.
        P5 = New GarroLor.CoordTool.Point3D(P(0))
        P0 = New GarroLor.CoordTool.Point3D(P(1))

        P6 = New GarroLor.CoordTool.Point3D(P(0))
        P7 = New GarroLor.CoordTool.Point3D()

        ' P7 is this point 1000 along Vn from P(0), turned 90 degrees about the axis through P5
        ' and P0. The span from P6 to P7 then serves as the height direction for every rectangle.
        GarroLor.CoordTool.CalcMove3D(P6, Vn, 1000, PAF)

        GarroLor.CoordTool.AxisRotate(PAF, P5, P0, 90, P7)

        ' These arrays are sized 0 to 4, but only indices 1 to 4 are filled, to match the 1-based
        ' corners of P1 and P2, so both of those must hold indices 1 to 4.
        ReDim P8(4)
        ReDim P9(4)
        ReDim P7A(4)
        ReDim P7B(4)

        Dim I As Integer
        For I = 1 To 4
            Dim N3 As Integer
            ' N3 and N4 are the previous and next corners, wrapping around the four. For example,
            ' I=1 gives N3=4, N2=1 and N4=2, while I=4 gives N3=3, N2=4 and N4=1.
            N3 = I - 1
            If N3 = 0 Then N3 = 4
            Dim N2, N4 As Integer
            N2 = I
            N4 = I + 1
            If N4 = 5 Then N4 = 1

            Dim PC3, PC2, PC4, PC1 As GarroLor.CoordTool.Point3D
            PC3 = New GarroLor.CoordTool.Point3D()
            PC2 = New GarroLor.CoordTool.Point3D()
            PC4 = New GarroLor.CoordTool.Point3D()
            PC1 = New GarroLor.CoordTool.Point3D()
            Dim Q01, Q02, Q03, Q04 As GarroLor.CoordTool.Point3D
            Q01 = New GarroLor.CoordTool.Point3D()
            Q02 = New GarroLor.CoordTool.Point3D()
            Q03 = New GarroLor.CoordTool.Point3D()
            Q04 = New GarroLor.CoordTool.Point3D()

            ' P8 and P9 are copies of the P1 and P2 corners that the Select below reads. P7A(I)
            ' and P7B(I) start as the P2 corner and keep that value whenever the matching
            ' CalcCross returns -1.
            P8(I) = New GarroLor.CoordTool.Point3D(P1(I))
            P9(I) = New GarroLor.CoordTool.Point3D(P2(I))
            P7A(I) = New GarroLor.CoordTool.Point3D(P2(I))
            P7B(I) = New GarroLor.CoordTool.Point3D(P2(I))

            ' Traced per corner, this crosses line P1(4)-P1(1) with P2(1)-P2(2) for I=1, and
            ' P1(2)-P1(3) with P2(1)-P2(2) for I=2. It uses P1(2)-P1(3) with P2(3)-P2(4) for I=3,
            ' and P1(4)-P1(1) with P2(3)-P2(4) for I=4.
            If I = 1 Then
                PC3 = New GarroLor.CoordTool.Point3D(P1(N3))
                PC2 = New GarroLor.CoordTool.Point3D(P1(N2))
                PC4 = New GarroLor.CoordTool.Point3D(P2(N2))
                PC1 = New GarroLor.CoordTool.Point3D(P2(N4))
            ElseIf I = 2 Then
                PC3 = New GarroLor.CoordTool.Point3D(P1(N2))
                PC2 = New GarroLor.CoordTool.Point3D(P1(N4))
                PC4 = New GarroLor.CoordTool.Point3D(P2(N3))
                PC1 = New GarroLor.CoordTool.Point3D(P2(N2))
            ElseIf I = 3 Then
                PC3 = New GarroLor.CoordTool.Point3D(P1(N3))
                PC2 = New GarroLor.CoordTool.Point3D(P1(N2))
                PC4 = New GarroLor.CoordTool.Point3D(P2(N2))
                PC1 = New GarroLor.CoordTool.Point3D(P2(N4))
            ElseIf I = 4 Then
                PC3 = New GarroLor.CoordTool.Point3D(P1(N2))
                PC2 = New GarroLor.CoordTool.Point3D(P1(N4))
                PC4 = New GarroLor.CoordTool.Point3D(P2(N3))
                PC1 = New GarroLor.CoordTool.Point3D(P2(N2))
            Else
            End If
            ' All four points pass through Q0, and only the x and y of the results reach
            ' CalcCross, so the two lines are crossed in that two-dimensional frame.
            GarroLor.CoordTool.Observation(PC3, Q0, Q01)
            GarroLor.CoordTool.Observation(PC2, Q0, Q02)
            GarroLor.CoordTool.Observation(PC4, Q0, Q03)
            GarroLor.CoordTool.Observation(PC1, Q0, Q04)

            ' PAF is replaced before each CalcCross because only its x and y receive the crossing;
            ' its z is whatever a new Point3D carries when it goes through Q.
            PAF = New GarroLor.CoordTool.Point3D()
            If GarroLor.CoordTool.CalcCross(Q01.x, Q01.y,
                           Q02.x, Q02.y,
                           Q03.x, Q03.y,
                           Q04.x, Q04.y,
                           PAF.x, PAF.y) <> -1 Then
                ' The crossing goes through Q to give a 3D anchor, which the start modes use when
                ' exactly one of them is "F".
                GarroLor.CoordTool.Observation(PAF, Q, P7A(I))
            End If

            ' Here the roles of the outlines swap. Traced per corner, this crosses P2(4)-P2(1)
            ' with P1(1)-P1(2) for I=1, and P2(2)-P2(3) with P1(1)-P1(2) for I=2. It uses
            ' P2(2)-P2(3) with P1(3)-P1(4) for I=3, and P2(4)-P2(1) with P1(3)-P1(4) for I=4.
            If I = 1 Then
                PC3 = New GarroLor.CoordTool.Point3D(P2(N3))
                PC2 = New GarroLor.CoordTool.Point3D(P2(N2))
                PC4 = New GarroLor.CoordTool.Point3D(P1(N2))
                PC1 = New GarroLor.CoordTool.Point3D(P1(N4))
            ElseIf I = 2 Then
                PC3 = New GarroLor.CoordTool.Point3D(P2(N2))
                PC2 = New GarroLor.CoordTool.Point3D(P2(N4))
                PC4 = New GarroLor.CoordTool.Point3D(P1(N3))
                PC1 = New GarroLor.CoordTool.Point3D(P1(N2))
            ElseIf I = 3 Then
                PC3 = New GarroLor.CoordTool.Point3D(P2(N3))
                PC2 = New GarroLor.CoordTool.Point3D(P2(N2))
                PC4 = New GarroLor.CoordTool.Point3D(P1(N2))
                PC1 = New GarroLor.CoordTool.Point3D(P1(N4))
            ElseIf I = 4 Then
                PC3 = New GarroLor.CoordTool.Point3D(P2(N2))
                PC2 = New GarroLor.CoordTool.Point3D(P2(N4))
                PC4 = New GarroLor.CoordTool.Point3D(P1(N3))
                PC1 = New GarroLor.CoordTool.Point3D(P1(N2))
            Else
            End If
            GarroLor.CoordTool.Observation(PC3, Q0, Q01)
            GarroLor.CoordTool.Observation(PC2, Q0, Q02)
            GarroLor.CoordTool.Observation(PC4, Q0, Q03)
            GarroLor.CoordTool.Observation(PC1, Q0, Q04)

            PAF = New GarroLor.CoordTool.Point3D()
            If GarroLor.CoordTool.CalcCross(Q01.x, Q01.y,
                           Q02.x, Q02.y,
                           Q03.x, Q03.y,
                           Q04.x, Q04.y,
                           PAF.x, PAF.y) <> -1 Then
                ' If CalcCross returns -1, P7B(I) keeps the copy of P2(I) made at the top of this
                ' pass.
                GarroLor.CoordTool.Observation(PAF, Q, P7B(I))
            End If
        Next

        Dim I2 As Integer
        ' The loop starts at 1, so entry 0 is never read, and a Count of 1 or less leaves NPGA at
        ' 0. Every entry it visits adds exactly one record, whatever its Category.
        For I2 = 1 To GarroLor.FileFormat.WebWallHatch.Open.Count - 1

            ' These are rebuilt for each opening, so an anchor or direction from the previous
            ' opening cannot carry over into this one.
            Dim PAQ, DMA As GarroLor.CoordTool.Point3D
            Dim QX, QZ As GarroLor.CoordTool.Vector3D
            PAQ = New GarroLor.CoordTool.Point3D()
            QX = New GarroLor.CoordTool.Vector3D()
            QZ = New GarroLor.CoordTool.Vector3D()

            ' A mode of "F" makes that axis come from P9, the P2 outline, and any other value
            ' makes it come from P8, the P1 outline. The comparison is an exact string match.
            Dim KXIT, KYT As String
            KXIT = GarroLor.FileFormat.WebWallHatch.Open(I2).StartXMode
            KYT = GarroLor.FileFormat.WebWallHatch.Open(I2).StartYMode
            Dim NKTYP As Integer
            NKTYP = GarroLor.FileFormat.WebWallHatch.Open(I2).Category

            ' These are the offsets from the anchor along QX and QZ. The same variables are reused
            ' below to hold Width and Height.
            Dim DZAX, DZAZ As Double

            ' The tens digit picks the anchor corner and the unit digit picks the vertical rule.
            ' Tens 1 and 3 use corner 1 or 4, tens 2 uses corner 2 or 3. Unit 1 uses StartY, unit
            ' 2 uses corner 4 or 3 with StartY + Height, and unit 3 uses StartY - Height / 2.
            Select Case NKTYP
                ' Each case has four branches. Both modes "F" takes everything from P9, and
                ' neither takes everything from P8. "F" only on X uses the P7B anchor with QX from
                ' P9 and QZ from P8, while "F" only on Y uses P7A with QX from P8 and QZ from P9.
                Case 11
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(1))
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(2).x, P9(2).y, P9(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(4).x, P9(4).y, P9(4).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(1))
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(2).x, P9(2).y, P9(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(4).x, P8(4).y, P8(4).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(1))
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(2).x, P8(2).y, P8(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(4).x, P9(4).y, P9(4).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(1))
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(2).x, P8(2).y, P8(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(4).x, P8(4).y, P8(4).z, QZ.x, QZ.y, QZ.z)
                    End If
                    ' The tens digit also sets the horizontal rule: tens 1 uses StartX alone, tens
                    ' 2 adds Width, and tens 3 subtracts half of Width.
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY
                ' This case mirrors Case 11 at corner 4, with QX running from 4 to 3 and QZ from 4
                ' to 1. It uses the I=4 crossings P7B(4) and P7A(4).
                Case 12
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(4))
                        GarroLor.CoordTool.KeiVec(P9(4).x, P9(4).y, P9(4).z, P9(3).x, P9(3).y, P9(3).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(4).x, P9(4).y, P9(4).z, P9(1).x, P9(1).y, P9(1).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(4))
                        GarroLor.CoordTool.KeiVec(P9(4).x, P9(4).y, P9(4).z, P9(3).x, P9(3).y, P9(3).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(4).x, P8(4).y, P8(4).z, P8(1).x, P8(1).y, P8(1).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(4))
                        GarroLor.CoordTool.KeiVec(P8(4).x, P8(4).y, P8(4).z, P8(3).x, P8(3).y, P8(3).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(4).x, P9(4).y, P9(4).z, P9(1).x, P9(1).y, P9(1).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(4))
                        GarroLor.CoordTool.KeiVec(P8(4).x, P8(4).y, P8(4).z, P8(3).x, P8(3).y, P8(3).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(4).x, P8(4).y, P8(4).z, P8(1).x, P8(1).y, P8(1).z, QZ.x, QZ.y, QZ.z)
                    End If
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX
                    ' The anchor here is corner 4, and QX points from corner 4 to corner 3. For
                    ' example, StartY 500 with Height 2000 gives DZAZ 2500.
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY + GarroLor.FileFormat.WebWallHatch.Open(I2).Height
                ' This case uses the same anchor and vectors as Case 11; only DZAZ differs.
                Case 13
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(1))
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(2).x, P9(2).y, P9(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(4).x, P9(4).y, P9(4).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(1))
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(2).x, P9(2).y, P9(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(4).x, P8(4).y, P8(4).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(1))
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(2).x, P8(2).y, P8(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(4).x, P9(4).y, P9(4).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(1))
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(2).x, P8(2).y, P8(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(4).x, P8(4).y, P8(4).z, QZ.x, QZ.y, QZ.z)
                    End If
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX
                    ' The start is the opening's vertical middle. For example, StartY 1500 with
                    ' Height 1000 gives DZAZ 1000.
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY - GarroLor.FileFormat.WebWallHatch.Open(I2).Height / 2
                ' This case anchors at corner 2, with QX running from 2 to 1 and QZ from 2 to 3,
                ' and it uses the I=2 crossings.
                Case 21
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(2))
                        GarroLor.CoordTool.KeiVec(P9(2).x, P9(2).y, P9(2).z, P9(1).x, P9(1).y, P9(1).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(2).x, P9(2).y, P9(2).z, P9(3).x, P9(3).y, P9(3).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(2))
                        GarroLor.CoordTool.KeiVec(P9(2).x, P9(2).y, P9(2).z, P9(1).x, P9(1).y, P9(1).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(2).x, P8(2).y, P8(2).z, P8(3).x, P8(3).y, P8(3).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(2))
                        GarroLor.CoordTool.KeiVec(P8(2).x, P8(2).y, P8(2).z, P8(1).x, P8(1).y, P8(1).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(2).x, P9(2).y, P9(2).z, P9(3).x, P9(3).y, P9(3).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(2))
                        GarroLor.CoordTool.KeiVec(P8(2).x, P8(2).y, P8(2).z, P8(1).x, P8(1).y, P8(1).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(2).x, P8(2).y, P8(2).z, P8(3).x, P8(3).y, P8(3).z, QZ.x, QZ.y, QZ.z)
                    End If
                    ' QX runs from corner 2 back toward corner 1, so the offset includes the
                    ' width. For example, StartX 300 with Width 900 gives DZAX 1200.
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX + GarroLor.FileFormat.WebWallHatch.Open(I2).Width
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY
                ' This case anchors at corner 3, with QX running from 3 to 4 and QZ from 3 to 2,
                ' and it uses the I=3 crossings.
                Case 22
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(3))
                        GarroLor.CoordTool.KeiVec(P9(3).x, P9(3).y, P9(3).z, P9(4).x, P9(4).y, P9(4).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(3).x, P9(3).y, P9(3).z, P9(2).x, P9(2).y, P9(2).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(3))
                        GarroLor.CoordTool.KeiVec(P9(3).x, P9(3).y, P9(3).z, P9(4).x, P9(4).y, P9(4).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(3).x, P8(3).y, P8(3).z, P8(2).x, P8(2).y, P8(2).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(3))
                        GarroLor.CoordTool.KeiVec(P8(3).x, P8(3).y, P8(3).z, P8(4).x, P8(4).y, P8(4).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(3).x, P9(3).y, P9(3).z, P9(2).x, P9(2).y, P9(2).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(3))
                        GarroLor.CoordTool.KeiVec(P8(3).x, P8(3).y, P8(3).z, P8(4).x, P8(4).y, P8(4).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(3).x, P8(3).y, P8(3).z, P8(2).x, P8(2).y, P8(2).z, QZ.x, QZ.y, QZ.z)
                    End If
                    ' Both offsets add the opening's size here. For example, StartX 200 with Width
                    ' 600 gives DZAX 800, and StartY 100 with Height 1200 gives DZAZ 1300.
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX + GarroLor.FileFormat.WebWallHatch.Open(I2).Width
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY + GarroLor.FileFormat.WebWallHatch.Open(I2).Height
                ' This case shares the corner 2 anchor and vectors with Case 21 and halves the
                ' height instead. For example, StartY 900 with Height 600 gives DZAZ 600.
                Case 23
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(2))
                        GarroLor.CoordTool.KeiVec(P9(2).x, P9(2).y, P9(2).z, P9(1).x, P9(1).y, P9(1).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(2).x, P9(2).y, P9(2).z, P9(3).x, P9(3).y, P9(3).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(2))
                        GarroLor.CoordTool.KeiVec(P9(2).x, P9(2).y, P9(2).z, P9(1).x, P9(1).y, P9(1).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(2).x, P8(2).y, P8(2).z, P8(3).x, P8(3).y, P8(3).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(2))
                        GarroLor.CoordTool.KeiVec(P8(2).x, P8(2).y, P8(2).z, P8(1).x, P8(1).y, P8(1).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(2).x, P9(2).y, P9(2).z, P9(3).x, P9(3).y, P9(3).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(2))
                        GarroLor.CoordTool.KeiVec(P8(2).x, P8(2).y, P8(2).z, P8(1).x, P8(1).y, P8(1).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(2).x, P8(2).y, P8(2).z, P8(3).x, P8(3).y, P8(3).z, QZ.x, QZ.y, QZ.z)
                    End If
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX + GarroLor.FileFormat.WebWallHatch.Open(I2).Width
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY - GarroLor.FileFormat.WebWallHatch.Open(I2).Height / 2
                ' This case shares the corner 1 anchor and vectors with Cases 11 and 13.
                Case 31
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(1))
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(2).x, P9(2).y, P9(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(4).x, P9(4).y, P9(4).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(1))
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(2).x, P9(2).y, P9(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(4).x, P8(4).y, P8(4).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(1))
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(2).x, P8(2).y, P8(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(4).x, P9(4).y, P9(4).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(1))
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(2).x, P8(2).y, P8(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(4).x, P8(4).y, P8(4).z, QZ.x, QZ.y, QZ.z)
                    End If
                    ' The start is the opening's horizontal middle. For example, StartX 1000 with
                    ' Width 800 gives DZAX 600.
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX - GarroLor.FileFormat.WebWallHatch.Open(I2).Width / 2
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY
                ' This case shares the corner 4 anchor and vectors with Case 12. For example,
                ' StartX 400 with Width 300 gives DZAX 250.
                Case 32
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(4))
                        GarroLor.CoordTool.KeiVec(P9(4).x, P9(4).y, P9(4).z, P9(3).x, P9(3).y, P9(3).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(4).x, P9(4).y, P9(4).z, P9(1).x, P9(1).y, P9(1).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(4))
                        GarroLor.CoordTool.KeiVec(P9(4).x, P9(4).y, P9(4).z, P9(3).x, P9(3).y, P9(3).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(4).x, P8(4).y, P8(4).z, P8(1).x, P8(1).y, P8(1).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(4))
                        GarroLor.CoordTool.KeiVec(P8(4).x, P8(4).y, P8(4).z, P8(3).x, P8(3).y, P8(3).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(4).x, P9(4).y, P9(4).z, P9(1).x, P9(1).y, P9(1).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(4))
                        GarroLor.CoordTool.KeiVec(P8(4).x, P8(4).y, P8(4).z, P8(3).x, P8(3).y, P8(3).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(4).x, P8(4).y, P8(4).z, P8(1).x, P8(1).y, P8(1).z, QZ.x, QZ.y, QZ.z)
                    End If
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX - GarroLor.FileFormat.WebWallHatch.Open(I2).Width / 2
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY + GarroLor.FileFormat.WebWallHatch.Open(I2).Height
                ' Both offsets take half the size here. For example, StartX 700 with Width 400
                ' gives DZAX 500, and StartY 1200 with Height 800 gives DZAZ 800.
                Case 33
                    If KXIT = "F" And KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P9(1))
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(2).x, P9(2).y, P9(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(4).x, P9(4).y, P9(4).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KXIT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7B(1))
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(2).x, P9(2).y, P9(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(4).x, P8(4).y, P8(4).z, QZ.x, QZ.y, QZ.z)
                    ElseIf KYT = "F" Then
                        PAQ = New GarroLor.CoordTool.Point3D(P7A(1))
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(2).x, P8(2).y, P8(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P9(1).x, P9(1).y, P9(1).z, P9(4).x, P9(4).y, P9(4).z, QZ.x, QZ.y, QZ.z)
                    Else
                        PAQ = New GarroLor.CoordTool.Point3D(P8(1))
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(2).x, P8(2).y, P8(2).z, QX.x, QX.y, QX.z)
                        GarroLor.CoordTool.KeiVec(P8(1).x, P8(1).y, P8(1).z, P8(4).x, P8(4).y, P8(4).z, QZ.x, QZ.y, QZ.z)
                    End If
                    DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).StartX - GarroLor.FileFormat.WebWallHatch.Open(I2).Width / 2
                    DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).StartY - GarroLor.FileFormat.WebWallHatch.Open(I2).Height / 2
                ' Any other Category leaves PAQ, QX and QZ as the new objects built at the top of
                ' this pass, and a record is still written below.
                Case Else
            End Select

            ' The start is found in two moves: PAQ moves by DZAX along QX into PAF, and PAF then
            ' moves by DZAZ along QZ into DMA. For example, Case 11 with neither mode "F", StartX
            ' 300 and StartY 500 starts at P1(1), moves 300 toward P1(2), then moves 500 toward
            ' P1(4).
            PAF = New GarroLor.CoordTool.Point3D()
            DMA = New GarroLor.CoordTool.Point3D(PAQ)
            GarroLor.CoordTool.CalcMove3D(PAQ, QX, DZAX, PAF)
            GarroLor.CoordTool.CalcMove3D(PAF, QZ, DZAZ, DMA)

            ' Only indices 1 to 4 are used, and they line up with the vertex columns I5 and I5 + 4
            ' below.
            Dim NMM(4) As GarroLor.CoordTool.Point3D
            ' The rectangle's edges follow the P5-P0 and P6-P7 directions and not QX or QZ, so the
            ' anchor case only changes where the rectangle starts.
            DZAX = GarroLor.FileFormat.WebWallHatch.Open(I2).Width
            DZAZ = GarroLor.FileFormat.WebWallHatch.Open(I2).Height

            ' The corners run around the rectangle: NMM(2) is NMM(1) moved by Width, NMM(3) is
            ' NMM(2) moved by Height, and NMM(4) is NMM(1) moved by Height.
            NMM(1) = New GarroLor.CoordTool.Point3D(DMA)
            GarroLor.CoordTool.CalcMove3D(DMA, P5, P0, DZAX, NMM(2))
            GarroLor.CoordTool.CalcMove3D(NMM(2), P6, P7, DZAZ, NMM(3))
            GarroLor.CoordTool.CalcMove3D(NMM(1), P6, P7, DZAZ, NMM(4))
            ' NPGA is increased before the writes, so records sit at indices 1 to NPGA and index 0
            ' is left untouched. The caller's arrays must accept indices up to Open.Count - 1 and
            ' columns 0 to 8.
            NPGA = NPGA + 1
            F(NPGA) = GarroLor.FileFormat.WebWallHatch.Open(I2).Fugo
            KUBUN(NPGA) = GarroLor.FileFormat.WebWallHatch.Open(I2).GroupId
            GUID(NPGA) = GarroLor.FileFormat.WebWallHatch.Open(I2).GUID
            ' Column 0 of PX holds 8, which matches the vertex columns 1 to 8 written below.
            ' Column 0 of PY repeats the GroupId also stored in KUBUN.
            PX(NPGA, 0) = 8
            PY(NPGA, 0) = GarroLor.FileFormat.WebWallHatch.Open(I2).GroupId

            Dim I5 As Integer
            ' Columns I5 get each corner moved by ZU in the direction from the origin to Vn.
            ' Columns I5 + 4 get the same corner moved by ZS in the direction from Vn back to the
            ' origin, so corner 2, for example, lands in columns 2 and 6 on opposite faces.
            For I5 = 1 To 4
                GarroLor.CoordTool.CalcMove3D(NMM(I5).x, NMM(I5).y, NMM(I5).z, 0, 0, 0, Vn.x, Vn.y, Vn.z, ZU, PX(NPGA, I5), PY(NPGA, I5), Scc(NPGA, I5))
                GarroLor.CoordTool.CalcMove3D(NMM(I5).x, NMM(I5).y, NMM(I5).z, Vn.x, Vn.y, Vn.z, 0, 0, 0, ZS, PX(NPGA, I5 + 4), PY(NPGA, I5 + 4), Scc(NPGA, I5 + 4))
            Next I5
        Next I2
    End Sub

End Class
End Namespace
