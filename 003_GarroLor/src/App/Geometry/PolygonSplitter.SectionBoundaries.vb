' Converts between a stored polygon-solid structure and three parallel X/Y/Z Double tables, and
' derives outlines and offset values from those tables and the FileFormat settings. The tables
' share one layout: X row 0 column 0 holds a flag, and each later row is one solid whose X column
' 0 holds its point count (-1 meaning four points), whose Y and Z column 0 hold per-solid flags,
' and whose points fill columns 1 onward. ExtractPolygonPoints reads a stored polygon into that
' layout and FillPolygonSolids writes the layout back. BuildJointPoints calls
' BuildSectionBoundaries to collapse blocks of rows into outline rows and keeps the first or last
' one. ComputeIntersectionPoints expands a -1 row into eight plane crossings, and
' ResolveShapeOffset computes one offset from the settings. All methods are Shared and keep no
' state between calls.
Imports GarroLor

Namespace App.Geometry
Partial Friend Class PolygonSplitter

    '5/14追加
    '３D作図領域(PData)から鉄骨部座標を算出してarray構造体を作成
    '2019/4/19　追加
    Private Shared Sub FillPolygonSolids( _
                       ByRef SteelArray As FileFormat.Polygon3DArrayxStructure, _
                       ByVal XVal As Double(,), _
                       ByVal YVal As Double(,), _
                       ByVal ZVal As Double(,))
        'array構造体を作成
        Dim Kaz As Integer = 0
        ' Rebuilds SteelArray from tables laid out as ExtractPolygonPoints fills them, so the two
        ' methods form a round trip. SolidNum becomes the last row index of XVal. Solids gets
        ' SolidNum+1 slots because table row 0 carries no solid, and slot 0 gets an empty solid so
        ' that no slot is left Nothing. The column bound of all three tables must be at least the
        ' largest count in column 0, counting 4 for a -1 row, or the inner loop reads past the
        ' table.
        SteelArray.SolidNum = UBound(XVal, 1)
        ReDim SteelArray.Solids(SteelArray.SolidNum)
        SteelArray.Solids(0) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid

        For i As Integer = 1 To UBound(XVal, 1)
            ' A count of -1 still stores -1 in PointNum but allocates and reads four points. For
            ' example, a row whose column 0 is -1 yields Points(0..4), with points 1–4 taken from
            ' columns 1–4.
            If XVal(i, 0) = -1 Then
                Kaz = 4
            Else
                Kaz = CInt(XVal(i, 0))
            End If
            SteelArray.Solids(i) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
            ' Column 0 of the Y and Z tables carries flags rather than a point. Y column 0 goes
            ' straight to PointFlag, and any nonzero Z column 0 becomes True; ExtractPolygonPoints
            ' writes -1 there for True.
            SteelArray.Solids(i).PointFlag = YVal(i, 0)
            SteelArray.Solids(i).PointNot = IIf(ZVal(i, 0) = 0, False, True)
            SteelArray.Solids(i).PointNum = CInt(XVal(i, 0))
            ReDim SteelArray.Solids(i).Points(Kaz)
            For j As Integer = 0 To Kaz
                ' Points(0) is an empty placeholder, so point indices match table columns 1 to
                ' Kaz.
                If j = 0 Then
                    SteelArray.Solids(i).Points(j) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
                Else
                    SteelArray.Solids(i).Points(j) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint _
                               With {.x = XVal(i, j), .y = YVal(i, j), .z = ZVal(i, j)}
                End If
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Produces the point list for row KeyNo in three parallel arrays, with the count in ValData(0)
    ''' and the points from index 1; ValData2(0) and ValData3(0) stay 0. An ordinary row is copied
    ''' as is. A -1 row is read as two end points in columns 1 and 2, with an offset distance in Y
    ''' column 0. It is expanded into eight points: four corners built around each end are joined
    ''' into four lines, and each line is cut by a plane at Z1 (results 1–4) and by one at Z2
    ''' (results 5–8).
    ''' </summary>
    Private Shared Sub ComputeIntersectionPoints( _
                       ByVal KeyNo As Integer, _
                       ByVal XVal As Double(,), _
                       ByVal YVal As Double(,), _
                       ByVal ZVal As Double(,), _
                       ByVal Vx As Double, _
                       ByVal Vy As Double, _
                       ByVal Vz As Double, _
                       ByRef ValData As Double(), _
                       ByRef ValData2 As Double(), _
                       ByRef ValData3 As Double())

        Dim i As Integer = 0
        Dim Dist As Double
        Dim X1 As Double
        Dim Y1 As Double
        Dim Z1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim Z2 As Double
        Dim A1 As Double
        Dim B1 As Double
        Dim C1 As Double
        Dim D1 As Double
        Dim A2 As Double
        Dim B2 As Double
        Dim C2 As Double
        Dim D2 As Double
        Dim MoveX As Double
        Dim MoveY As Double
        Dim MoveZ As Double
        Dim RotX1 As Double
        Dim RotY1 As Double
        Dim RotZ1 As Double
        Dim RotX2 As Double
        Dim RotY2 As Double
        Dim RotZ2 As Double
        Dim DirX As Double
        Dim DirY As Double
        Dim DirZ As Double
        Dim SideX1 As Double
        Dim SideY1 As Double
        Dim SideZ1 As Double
        Dim SideX2 As Double
        Dim SideY2 As Double
        Dim SideZ2 As Double
        Dim TmpX As Double
        Dim TmpY As Double
        Dim TmpZ As Double
        Dim CornerX(8) As Double
        Dim CornerY(8) As Double
        Dim CornerZ(8) As Double

        ' Any count other than -1, including 0, takes this path. The caller's arrays are replaced
        ' by new ones sized to that count, so a count of 0 returns single-element arrays holding
        ' only ValData(0) = 0.
        If XVal(KeyNo, 0) <> -1 Then
            ReDim ValData(CInt(XVal(KeyNo, 0)))
            ReDim ValData2(CInt(XVal(KeyNo, 0)))
            ReDim ValData3(CInt(XVal(KeyNo, 0)))
            ValData(0) = XVal(KeyNo, 0)
            For i = 1 To CInt(XVal(KeyNo, 0))
                ValData(i) = XVal(KeyNo, i)
                ValData2(i) = YVal(KeyNo, i)
                ValData3(i) = ZVal(KeyNo, i)
            Next i
            Exit Sub
        End If

        ReDim ValData(8)
        ReDim ValData2(8)
        ReDim ValData3(8)
        ValData(0) = 8
        ' Dist comes from Y column 0, the slot FillPolygonSolids treats as PointFlag. It is used
        ' for every offset step below.
        Dist = YVal(KeyNo, 0)
        X1 = XVal(KeyNo, 1)
        Y1 = YVal(KeyNo, 1)
        Z1 = ZVal(KeyNo, 1)
        X2 = XVal(KeyNo, 2)
        Y2 = YVal(KeyNo, 2)
        Z2 = ZVal(KeyNo, 2)

        ' Each plane is built from three non-collinear points that share the end point's Z value,
        ' so A1..D1 and A2..D2 describe flat planes at Z1 and Z2. The fixed 1000 values only need
        ' to keep the three points apart.
        Call CoordTool.CalcMartinNewell(1000, 0, Z1, 0, 1000, Z1, 1000, 1000, Z1, A1, B1, C1, D1)
        Call CoordTool.CalcMartinNewell(1000, 0, Z2, 0, 1000, Z2, 1000, 1000, Z2, A2, B2, C2, D2)
        ' The reference points are built in a fixed order because each call uses earlier results.
        ' MoveX.. comes from the first end, the origin-to-(Vx,Vy,Vz) pair and Dist. RotX1.. and
        ' RotX2.. rotate it by 90 and -90 about the axis through the two ends. DirX.. comes from
        ' the first end along the end-to-end pair. SideX1.. and SideX2.. rotate DirX.. by ±90
        ' about the axis through RotX1.. and RotX2...
        Call CoordTool.CalcMove3D(X1, Y1, Z1, 0, 0, 0, Vx, Vy, Vz, Dist, MoveX, MoveY, MoveZ)
        Call CoordTool.AxisRotate(MoveX, MoveY, MoveZ, X1, Y1, Z1, X2, Y2, Z2, 90, RotX1, RotY1, RotZ1)
        Call CoordTool.AxisRotate(MoveX, MoveY, MoveZ, X1, Y1, Z1, X2, Y2, Z2, -90, RotX2, RotY2, RotZ2)
        Call CoordTool.CalcMove3D(X1, Y1, Z1, X1, Y1, Z1, X2, Y2, Z2, Dist, DirX, DirY, DirZ)
        Call CoordTool.AxisRotate(DirX, DirY, DirZ, RotX1, RotY1, RotZ1, RotX2, RotY2, RotZ2, 90, SideX1, SideY1, SideZ1)
        Call CoordTool.AxisRotate(DirX, DirY, DirZ, RotX1, RotY1, RotZ1, RotX2, RotY2, RotZ2, -90, SideX2, SideY2, SideZ2)

        ' Each corner takes two CalcMove3D steps of Dist: one with the Side pair and one with the
        ' Rot pair, each in forward or reversed order. Corners 1–4 start from the first end and
        ' use the four combinations: Side forward with Rot reversed, both forward, Side reversed
        ' with Rot forward, and both reversed. Corners 5–8 repeat these combinations from the
        ' second end, so corner k and corner k+4 share offsets and the line between them runs from
        ' end to end.
        Call CoordTool.CalcMove3D(X1, Y1, Z1, SideX1, SideY1, SideZ1, SideX2, SideY2, SideZ2, Dist, TmpX, TmpY, TmpZ)
        Call CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, RotX2, RotY2, RotZ2, RotX1, RotY1, RotZ1, Dist, CornerX(1), CornerY(1), CornerZ(1))
        Call CoordTool.CalcMove3D(X1, Y1, Z1, SideX1, SideY1, SideZ1, SideX2, SideY2, SideZ2, Dist, TmpX, TmpY, TmpZ)
        Call CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, RotX1, RotY1, RotZ1, RotX2, RotY2, RotZ2, Dist, CornerX(2), CornerY(2), CornerZ(2))
        Call CoordTool.CalcMove3D(X1, Y1, Z1, SideX2, SideY2, SideZ2, SideX1, SideY1, SideZ1, Dist, TmpX, TmpY, TmpZ)
        Call CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, RotX1, RotY1, RotZ1, RotX2, RotY2, RotZ2, Dist, CornerX(3), CornerY(3), CornerZ(3))
        Call CoordTool.CalcMove3D(X1, Y1, Z1, SideX2, SideY2, SideZ2, SideX1, SideY1, SideZ1, Dist, TmpX, TmpY, TmpZ)
        Call CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, RotX2, RotY2, RotZ2, RotX1, RotY1, RotZ1, Dist, CornerX(4), CornerY(4), CornerZ(4))
        Call CoordTool.CalcMove3D(X2, Y2, Z2, SideX1, SideY1, SideZ1, SideX2, SideY2, SideZ2, Dist, TmpX, TmpY, TmpZ)
        Call CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, RotX2, RotY2, RotZ2, RotX1, RotY1, RotZ1, Dist, CornerX(5), CornerY(5), CornerZ(5))
        Call CoordTool.CalcMove3D(X2, Y2, Z2, SideX1, SideY1, SideZ1, SideX2, SideY2, SideZ2, Dist, TmpX, TmpY, TmpZ)
        Call CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, RotX1, RotY1, RotZ1, RotX2, RotY2, RotZ2, Dist, CornerX(6), CornerY(6), CornerZ(6))
        Call CoordTool.CalcMove3D(X2, Y2, Z2, SideX2, SideY2, SideZ2, SideX1, SideY1, SideZ1, Dist, TmpX, TmpY, TmpZ)
        Call CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, RotX1, RotY1, RotZ1, RotX2, RotY2, RotZ2, Dist, CornerX(7), CornerY(7), CornerZ(7))
        Call CoordTool.CalcMove3D(X2, Y2, Z2, SideX2, SideY2, SideZ2, SideX1, SideY1, SideZ1, Dist, TmpX, TmpY, TmpZ)
        Call CoordTool.CalcMove3D(TmpX, TmpY, TmpZ, RotX2, RotY2, RotZ2, RotX1, RotY1, RotZ1, Dist, CornerX(8), CornerY(8), CornerZ(8))

        ' The corner pairs 1–5, 2–6, 3–7 and 4–8 are each cut by the Z1 plane into slots 1–4, and
        ' then by the Z2 plane into slots 5–8.
        Call CoordTool.CalcCrossLinePlane(CornerX(1), CornerY(1), CornerZ(1), CornerX(5), CornerY(5), CornerZ(5), A1, B1, C1, D1, ValData(1), ValData2(1), ValData3(1))
        Call CoordTool.CalcCrossLinePlane(CornerX(2), CornerY(2), CornerZ(2), CornerX(6), CornerY(6), CornerZ(6), A1, B1, C1, D1, ValData(2), ValData2(2), ValData3(2))
        Call CoordTool.CalcCrossLinePlane(CornerX(3), CornerY(3), CornerZ(3), CornerX(7), CornerY(7), CornerZ(7), A1, B1, C1, D1, ValData(3), ValData2(3), ValData3(3))
        Call CoordTool.CalcCrossLinePlane(CornerX(4), CornerY(4), CornerZ(4), CornerX(8), CornerY(8), CornerZ(8), A1, B1, C1, D1, ValData(4), ValData2(4), ValData3(4))
        Call CoordTool.CalcCrossLinePlane(CornerX(1), CornerY(1), CornerZ(1), CornerX(5), CornerY(5), CornerZ(5), A2, B2, C2, D2, ValData(5), ValData2(5), ValData3(5))
        Call CoordTool.CalcCrossLinePlane(CornerX(2), CornerY(2), CornerZ(2), CornerX(6), CornerY(6), CornerZ(6), A2, B2, C2, D2, ValData(6), ValData2(6), ValData3(6))
        Call CoordTool.CalcCrossLinePlane(CornerX(3), CornerY(3), CornerZ(3), CornerX(7), CornerY(7), CornerZ(7), A2, B2, C2, D2, ValData(7), ValData2(7), ValData3(7))
        Call CoordTool.CalcCrossLinePlane(CornerX(4), CornerY(4), CornerZ(4), CornerX(8), CornerY(8), CornerZ(8), A2, B2, C2, D2, ValData(8), ValData2(8), ValData3(8))
    End Sub

    ''' <summary>
    ''' Computes four half-size values from the T-prefixed settings when CalType is 2, and from the
    ''' B-prefixed ones otherwise, then writes one of them out according to Calkey. Calkey 2 sets
    ''' KeyB to PditY, 4 sets KeyB to PditEY, 1 sets PditZ to PditX and 3 sets PditZ to PditEX. Any
    ''' other Calkey leaves both ByRef arguments unchanged. The return value is always 0.
    ''' </summary>
    Private Shared Function ResolveShapeOffset( _
                             ByVal Calkey As Integer, _
                             ByVal CalType As Integer, _
                             ByRef KeyB As Double, _
                             ByRef PditZ As Double) As Integer

        Dim k As Integer = 0
        Dim PointGan As String = ""

        Dim KEI As FileFormat.CCCSTAxStructure.SCCSTAxSHAPE = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE
        Dim PmKEI As FileFormat.CCCSTAxStructure.SCCSTAxSHAPE = New FileFormat.CCCSTAxStructure.SCCSTAxSHAPE
        Dim PitV7 As Double = 0
        Dim PitV8 As Double = 0
        Dim CalX1 As String = ""

        If CalType = 2 Then

            PointGan = FileFormat.ColumnCoreSettings.TPat
            KEI = FileFormat.ColumnCoreSettings.TXShape
            PmKEI = FileFormat.ColumnCoreSettings.TYShape
            PitV7 = FileFormat.ColumnCoreHatch.OffsetRC.TX
            PitV8 = FileFormat.ColumnCoreHatch.OffsetRC.TY
        Else

            PointGan = FileFormat.ColumnCoreSettings.BPat
            KEI = FileFormat.ColumnCoreSettings.BXShape
            PmKEI = FileFormat.ColumnCoreSettings.BYShape
            PitV7 = FileFormat.ColumnCoreHatch.OffsetRC.BX
            PitV8 = FileFormat.ColumnCoreHatch.OffsetRC.BY
        End If
        ' The X shape is used when its KEI is non-empty. The Y shape is used only when the X one
        ' is empty, and when both are empty CalX1 stays empty.
        If KEI.KEI <> "" Then
            CalX1 = "X"
        ElseIf PmKEI.KEI <> "" Then
            CalX1 = "Y"
        End If
        Dim PditEY As Double = 0
        Dim PditEX As Double = 0
        Dim PditX As Double = 0
        Dim PditY As Double = 0

        Select Case PointGan
            Case "H"
                ' Worked example: KEI.HH = 400, KEI.BB = 200, PitV7 = 50 and PitV8 = 10 give PditX
                ' = 150, PditY = 250, PditEY = 110 and PditEX = 90; with Calkey 2, KeyB becomes
                ' 250. The Y branch swaps which half goes with which offset, pairing HH with PitV8
                ' and BB with PitV7. With CalX1 empty, all four values stay 0.
                If CalX1 = "X" Then
                    PditX = (KEI.HH / 2 - PitV7)
                    PditY = (KEI.HH / 2 + PitV7)
                    PditEY = (KEI.BB / 2 + PitV8)
                    PditEX = (KEI.BB / 2 - PitV8)
                ElseIf CalX1 = "Y" Then
                    PditEX = (PmKEI.HH / 2 - PitV8)
                    PditEY = (PmKEI.HH / 2 + PitV8)
                    PditX = (PmKEI.BB / 2 - PitV7)
                    PditY = (PmKEI.BB / 2 + PitV7)
                End If
            Case "B", "P"
                Dim HH1 As Double = 0 '座標計算用の値 H
                Dim BB1 As Double = 0 '座標計算用の値 B

                ' In the Y case HH and BB are crossed over, so the same four formulas serve both
                ' shapes. When CalX1 is empty both stay 0 and the results reduce to the bare
                ' offsets; for example, PitV7 = 50 gives PditX = -50 and PditY = 50.
                If CalX1 = "X" Then
                    BB1 = KEI.BB
                    HH1 = KEI.HH
                ElseIf CalX1 = "Y" Then
                    HH1 = PmKEI.BB
                    BB1 = PmKEI.HH
                End If

                PditX = HH1 / 2 - PitV7
                PditY = HH1 / 2 + PitV7
                PditEX = BB1 / 2 - PitV8
                PditEY = BB1 / 2 + PitV8
            Case "T"
                ' Both Selects run, and no offsets are applied. If both shapes have a matching
                ' KEI, the Y shape's values overwrite the X shape's values. An unmatched KEI
                ' leaves all four at 0.
                Select Case KEI.KEI
                    Case "H", "BH", "HY", "SH"
                        PditX = KEI.HH / 2
                        PditY = KEI.HH / 2
                        PditEY = KEI.BB / 2
                        PditEX = KEI.BB / 2
                End Select
                Select Case PmKEI.KEI
                    Case "H", "BH", "HY", "SH"
                        PditX = PmKEI.HH / 2
                        PditY = PmKEI.HH / 2
                        PditEY = PmKEI.BB / 2
                        PditEX = PmKEI.BB / 2
                End Select
            Case "C"
                '合成Ｃ型鋼の場合
                Dim CpChX1, CpChY1, CpChX2, CpChY2 As Double
                CpChX2 = KEI.HH / 2
                CpChY2 = KEI.HH / 2
                CpChX1 = KEI.BB / 2
                CpChY1 = KEI.BB / 2
                Dim PmvCchX1 As Double = PmKEI.HH / 2
                Dim PmvCchY1 As Double = PmKEI.HH / 2
                Dim PmvCchX2 As Double = PmKEI.BB / 2
                Dim pmvCchY2 As Double = PmKEI.BB / 2

                ' Each result takes the larger of two halves, comparing KEI's HH with PmKEI's BB,
                ' or KEI's BB with PmKEI's HH. For example, KEI.HH = 300 and PmKEI.BB = 250 give
                ' PditX = 150. When the two halves are equal, the PmKEI value is taken.
                If CpChX2 > PmvCchX2 Then
                    PditX = CpChX2
                Else
                    PditX = PmvCchX2
                End If
                If CpChY2 > pmvCchY2 Then
                    PditY = CpChY2
                Else
                    PditY = pmvCchY2
                End If

                If CpChX1 > PmvCchY1 Then
                    PditEY = CpChX1
                Else
                    PditEY = PmvCchY1
                End If
                If CpChY1 > PmvCchX1 Then
                    PditEX = CpChY1
                Else
                    PditEX = PmvCchX1
                End If
        End Select
        ' A pattern outside H, B, P, T and C leaves all four values at 0, so the selected output
        ' becomes 0.
        Select Case Calkey
            Case 2, 4
                If Calkey = 2 Then
                    KeyB = PditY
                Else
                    KeyB = PditEY
                End If
            Case 1, 3
                If Calkey = 1 Then
                    PditZ = PditX
                Else
                    PditZ = PditEX
                End If
        End Select

        Return k
    End Function

    ''' <summary>
    ''' Returns, in row 1 of JointX/Y/Z, a copy of one outline row built by BuildSectionBoundaries:
    ''' the first outline for KeyNo 0 and the last for KeyNo 1. When XVal(1,0) is 0, nothing is done
    ''' and the Joint arrays are left as passed. XVal must have at least one solid row, since that
    ''' cell is read first.
    ''' </summary>
    Private Shared Sub BuildJointPoints( _
                       ByVal XVal As Double(,), _
                       ByVal YVal As Double(,), _
                       ByVal ZVal As Double(,), _
                       ByRef JointX As Double(,), _
                       ByRef JointY As Double(,), _
                       ByRef JointZ As Double(,), _
                       ByVal KeyNo As Integer)

        If XVal(1, 0) <> 0 Then
            Dim SecX(0, 0) As Double
            Dim SecY(0, 0) As Double
            Dim SecZ(0, 0) As Double
            Call BuildSectionBoundaries(XVal, YVal, ZVal, SecX, SecY, SecZ)
            ' The Joint arrays are recreated with row 0 unused and columns 0–8, so the chosen
            ' outline may hold at most eight points.
            ReDim JointX(1, 8)
            ReDim JointY(1, 8)
            ReDim JointZ(1, 8)
            Dim Row As Integer = 0
            ' Any other KeyNo leaves Row at 0, a row BuildSectionBoundaries never writes, so only
            ' its zero column 0 is copied.
            Select Case KeyNo
                Case 0
                    Row = 1
                Case 1
                    Row = UBound(SecX, 1)
            End Select
            ' A -1 count copies the marker and four points. Otherwise column 0 gives the number of
            ' points to copy after it.
            If SecX(Row, 0) = -1 Then
                For Col As Integer = 0 To 4
                    JointX(1, Col) = SecX(Row, Col)
                    JointY(1, Col) = SecY(Row, Col)
                    JointZ(1, Col) = SecZ(Row, Col)
                Next Col
            Else
                For Col As Integer = 0 To CInt(SecX(Row, 0))
                    JointX(1, Col) = SecX(Row, Col)
                    JointY(1, Col) = SecY(Row, Col)
                    JointZ(1, Col) = SecZ(Row, Col)
                Next Col
            End If
            SecX = Nothing
            SecY = Nothing
            SecZ = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Collapses each block of consecutive solid rows into one outline row of OutX/Y/Z, starting at
    ''' row 1. The blocks are walked twice with the same rules. The first pass decides which of up
    ''' to three sections are present, how many rows each takes and the widest point count, so the
    ''' outputs can be sized; the second pass fills the rows. A table with no solid rows leaves the
    ''' outputs untouched.
    ''' </summary>
    Private Shared Sub BuildSectionBoundaries( _
                       ByVal XVal As Double(,), _
                       ByVal YVal As Double(,), _
                       ByVal ZVal As Double(,), _
                       ByRef OutX As Double(,), _
                       ByRef OutY As Double(,), _
                       ByRef OutZ As Double(,))

        Dim ColA As Integer
        Dim ColB As Integer
        Dim ColC As Integer
        Dim PlaneA As Double = 0
        Dim PlaneB As Double = 0
        Dim PlaneC As Double = 0
        Dim PlaneD As Double = 0
        Dim CrossX As Double = 0
        Dim CrossY As Double = 0
        Dim CrossZ As Double = 0
        Dim EdgeLen As Double = 0
        Dim CrossLen As Double = 0

        If UBound(XVal, 1) <> 0 Then
            Dim SectionRows(2) As Integer
            Dim SectionKind(2) As Integer
            Dim SolidCount As Integer = 0
            Dim MaxPoints As Integer = 0
            Dim RowOffset As Integer = 0
            Dim TotalRows As Integer = 0
            Dim RowNum As Integer = 0
            Dim PointNum As Integer = 0
            Dim Pattern As String = ""
            Dim Bracket As Double = 0
            Dim XShapeKei As String
            Dim YShapeKei As String
            Dim OutRow As Integer
            Dim SrcRow As Integer

            ' Section 0 always uses TPat. Section 1 is present only when Joint.Pos is nonzero and
            ' above ANKSB, and section 2 only when ANKSB is nonzero; both use BPat. A skipped
            ' section keeps 0 in SectionRows, which the second pass uses to skip it as well.
            For Section As Integer = 0 To 2
                Select Case Section
                    Case 0
                        Pattern = FileFormat.ColumnCoreSettings.TPat
                        SectionKind(Section) = 0
                    Case 1
                        Pattern = FileFormat.ColumnCoreSettings.BPat
                        SectionKind(Section) = 1
                        If FileFormat.ColumnCoreHatch.Joint.Pos = 0 Or FileFormat.ColumnCoreHatch.Joint.Pos <= FileFormat.BasePlateSettings.ANKSB Then
                            Continue For
                        End If
                    Case 2
                        Pattern = FileFormat.ColumnCoreSettings.BPat
                        SectionKind(Section) = 1
                        If FileFormat.BasePlateSettings.ANKSB = 0 Then
                            Continue For
                        End If
                End Select

                ' The number of rows per block depends on the pattern; an unmatched pattern keeps
                ' RowNum from the previous section, which is 0 before any. For example, TPat "T"
                ' with BPat "H" and both lower sections present gives blocks at rows 1–5, 6–8 and
                ' 9–11.
                Select Case Pattern
                    Case "H"
                        RowNum = 3
                    Case "B"
                        RowNum = 4
                    Case "P"
                        RowNum = 2
                    Case "T"
                        RowNum = 5
                    Case "C"
                        RowNum = 7
                End Select

                If Section = 1 And TotalRows + RowNum > UBound(XVal, 1) Then
                    Pattern = FileFormat.ColumnCoreSettings.BPat
                    SectionKind(Section) = 1
                    Select Case Pattern
                        Case "H"
                            RowNum = 3
                        Case "B"
                            RowNum = 4
                        Case "P"
                            RowNum = 2
                        Case "T"
                            RowNum = 5
                        Case "C"
                            RowNum = 7
                    End Select
                End If

                SectionRows(Section) = RowNum
                TotalRows += RowNum
                SolidCount += 1
                ' The point count is taken from the first row of the block, with -1 counted as
                ' four. The largest count sets the column bound of the outputs.
                PointNum = CInt(XVal(RowOffset + 1, 0))
                If PointNum = -1 Then
                    PointNum = 4
                End If
                If MaxPoints < PointNum Then
                    MaxPoints = PointNum
                End If
                RowOffset += SectionRows(Section)
            Next Section

            ' Row 0 of the outputs is never written, so outline rows run from 1 to SolidCount.
            ReDim OutX(SolidCount, MaxPoints)
            ReDim OutY(SolidCount, MaxPoints)
            ReDim OutZ(SolidCount, MaxPoints)
            XShapeKei = ""
            YShapeKei = ""
            OutRow = 0
            RowOffset = 0

            For Section As Integer = 0 To 2
                If SectionRows(Section) <> 0 Then
                    Dim Swapped As Integer
                    ' SectionKind, not the section index, picks the settings, so sections 1 and 2
                    ' both read the B-prefixed pattern and shapes.
                    If SectionKind(Section) = 0 Then
                        Pattern = FileFormat.ColumnCoreSettings.TPat
                        XShapeKei = FileFormat.ColumnCoreSettings.TXShape.KEI
                        YShapeKei = FileFormat.ColumnCoreSettings.TYShape.KEI
                    Else
                        Pattern = FileFormat.ColumnCoreSettings.BPat
                        XShapeKei = FileFormat.ColumnCoreSettings.BXShape.KEI
                        YShapeKei = FileFormat.ColumnCoreSettings.BYShape.KEI
                    End If
                    OutRow += 1
                    ' Column 0 of the outline keeps the point count of the block's first row.
                    OutX(OutRow, 0) = XVal(RowOffset + 1, 0)
                    Swapped = 0

                    Select Case Pattern
                        ' Columns 1, 2, 5 and 6 come from the block's first row, and columns 3, 4,
                        ' 7 and 8 from its second. The outputs therefore need at least eight
                        ' columns, which means the widest first-row count must be 8 or more.
                        Case "H", "B"
                            For Side As Integer = 0 To 1
                                For Col As Integer = 1 To 4
                                    If Col < 3 Then
                                        SrcRow = 1 + RowOffset
                                    Else
                                        SrcRow = 2 + RowOffset
                                    End If
                                    OutX(OutRow, Col + 4 * Side) = XVal(SrcRow, Col + 4 * Side)
                                    OutY(OutRow, Col + 4 * Side) = YVal(SrcRow, Col + 4 * Side)
                                    OutZ(OutRow, Col + 4 * Side) = ZVal(SrcRow, Col + 4 * Side)
                                Next Col
                            Next Side

                        ' A P block copies only its first row's marker and four points.
                        Case "P"
                            For Col As Integer = 0 To 4
                                OutX(OutRow, Col) = XVal(1 + RowOffset, Col)
                                OutY(OutRow, Col) = YVal(1 + RowOffset, Col)
                                OutZ(OutRow, Col) = ZVal(1 + RowOffset, Col)
                            Next Col

                        Case "T"
                            Swapped = 0
                            ' Swapped is set when the X shape's KEI is H, BH, HY or SH and FY of
                            ' TKbr or BKbr is negative. It is also set when the Y shape's KEI is
                            ' one of those and FX is negative.
                            Select Case XShapeKei
                                Case "H", "BH", "HY", "SH"
                                    If SectionKind(Section) = 0 Then
                                        Bracket = FileFormat.ColumnCoreSettings.TKbr.FY
                                    Else
                                        Bracket = FileFormat.ColumnCoreSettings.BKbr.FY
                                    End If
                                    If Bracket < 0 Then
                                        Swapped = 1
                                    End If
                            End Select
                            Select Case YShapeKei
                                Case "H", "BH", "HY", "SH"
                                    If SectionKind(Section) = 0 Then
                                        Bracket = FileFormat.ColumnCoreSettings.TKbr.FX
                                    Else
                                        Bracket = FileFormat.ColumnCoreSettings.BKbr.FX
                                    End If
                                    If Bracket < 0 Then
                                        Swapped = 1
                                    End If
                            End Select
                            ' The cutting plane comes from columns 3, 4 and 8 of the block's
                            ' fourth row. A T block therefore needs at least four rows, which its
                            ' RowNum of 5 provides.
                            Call CoordTool.CalcMartinNewell( _
                                    XVal(4 + RowOffset, 3), YVal(4 + RowOffset, 3), ZVal(4 + RowOffset, 3), _
                                    XVal(4 + RowOffset, 4), YVal(4 + RowOffset, 4), ZVal(4 + RowOffset, 4), _
                                    XVal(4 + RowOffset, 8), YVal(4 + RowOffset, 8), ZVal(4 + RowOffset, 8), _
                                    PlaneA, PlaneB, PlaneC, PlaneD)
                            Dim FromCol As Integer
                            Dim ToCol As Integer
                            For Side As Integer = 0 To 1
                                For Col As Integer = 1 To 4
                                    If Col < 3 Then
                                        SrcRow = 1 + RowOffset
                                    Else
                                        SrcRow = 2 + RowOffset
                                    End If
                                    OutX(OutRow, Col + 4 * Side) = XVal(SrcRow, Col + 4 * Side)
                                    OutY(OutRow, Col + 4 * Side) = YVal(SrcRow, Col + 4 * Side)
                                    OutZ(OutRow, Col + 4 * Side) = ZVal(SrcRow, Col + 4 * Side)
                                Next Col
                                ' For each side, edges 1–2 and 3–4 (5–6 and 7–8 on side 1) are cut
                                ' by that plane. Edge 1's crossing replaces its second end and
                                ' edge 3's crossing replaces its first end. When Swapped is 1,
                                ' SwapValue is applied to the two indices, so the opposite end is
                                ' replaced instead. Example: on side 0, edge 1 unswapped moves
                                ' column 2 onto the plane, while swapped it moves column 1; edge 3
                                ' swapped moves column 4. A -1 result leaves both ends as copied.
                                For Edge As Integer = 1 To 3 Step 2
                                    FromCol = Edge + 4 * Side
                                    ToCol = Edge + 1 + 4 * Side
                                    If Swapped = 1 Then
                                        Call CoordTool.SwapValue(FromCol, ToCol)
                                    End If
                                    If CoordTool.CalcCrossLinePlane( _
                                            OutX(OutRow, FromCol), OutY(OutRow, FromCol), OutZ(OutRow, FromCol), _
                                            OutX(OutRow, ToCol), OutY(OutRow, ToCol), OutZ(OutRow, ToCol), _
                                            PlaneA, PlaneB, PlaneC, PlaneD, _
                                            CrossX, CrossY, CrossZ) <> -1 Then
                                        Select Case Edge
                                            Case 1
                                                OutX(OutRow, ToCol) = CrossX
                                                OutY(OutRow, ToCol) = CrossY
                                                OutZ(OutRow, ToCol) = CrossZ
                                            Case 3
                                                OutX(OutRow, FromCol) = CrossX
                                                OutY(OutRow, FromCol) = CrossY
                                                OutZ(OutRow, FromCol) = CrossZ
                                        End Select
                                    End If
                                Next Edge
                            Next Side

                        Case "C"
                            ' Each face takes a plane through three points of one block row, plus
                            ' a source row with columns ColA, ColB and ColC. The face number is
                            ' also the output column, plus 4 for side 1, so a C block fills
                            ' columns 1–8.
                            For Face As Integer = 1 To 4
                                Select Case Face
                                    Case 1
                                        Call CoordTool.CalcMartinNewell( _
                                                XVal(2 + RowOffset, 3), YVal(2 + RowOffset, 3), ZVal(2 + RowOffset, 3), _
                                                XVal(2 + RowOffset, 4), YVal(2 + RowOffset, 4), ZVal(2 + RowOffset, 4), _
                                                XVal(2 + RowOffset, 8), YVal(2 + RowOffset, 8), ZVal(2 + RowOffset, 8), _
                                                PlaneA, PlaneB, PlaneC, PlaneD)
                                        SrcRow = 4 + RowOffset
                                        ColA = 2
                                        ColB = 1
                                        ColC = 4
                                    Case 2
                                        Call CoordTool.CalcMartinNewell( _
                                                XVal(4 + RowOffset, 1), YVal(4 + RowOffset, 1), ZVal(4 + RowOffset, 1), _
                                                XVal(4 + RowOffset, 2), YVal(4 + RowOffset, 2), ZVal(4 + RowOffset, 2), _
                                                XVal(4 + RowOffset, 6), YVal(4 + RowOffset, 6), ZVal(4 + RowOffset, 6), _
                                                PlaneA, PlaneB, PlaneC, PlaneD)
                                        SrcRow = 1 + RowOffset
                                        ColA = 2
                                        ColB = 1
                                        ColC = 4
                                    Case 3
                                        Call CoordTool.CalcMartinNewell( _
                                                XVal(1 + RowOffset, 1), YVal(1 + RowOffset, 1), ZVal(1 + RowOffset, 1), _
                                                XVal(1 + RowOffset, 2), YVal(1 + RowOffset, 2), ZVal(1 + RowOffset, 2), _
                                                XVal(1 + RowOffset, 6), YVal(1 + RowOffset, 6), ZVal(1 + RowOffset, 6), _
                                                PlaneA, PlaneB, PlaneC, PlaneD)
                                        SrcRow = 5 + RowOffset
                                        ColA = 4
                                        ColB = 3
                                        ColC = 2
                                    Case 4
                                        Call CoordTool.CalcMartinNewell( _
                                                XVal(5 + RowOffset, 3), YVal(5 + RowOffset, 3), ZVal(5 + RowOffset, 3), _
                                                XVal(5 + RowOffset, 4), YVal(5 + RowOffset, 4), ZVal(5 + RowOffset, 4), _
                                                XVal(5 + RowOffset, 8), YVal(5 + RowOffset, 8), ZVal(5 + RowOffset, 8), _
                                                PlaneA, PlaneB, PlaneC, PlaneD)
                                        SrcRow = 2 + RowOffset
                                        ColA = 4
                                        ColB = 3
                                        ColC = 2
                                End Select
                                ' If the crossing of the plane with the source edge from ColA to
                                ' ColB lies closer to ColA than the edge's length, the plane is
                                ' replaced by one through ColB, ColC and ColC+4 of the same row.
                                ' For example, on face 3 an edge 100 long between columns 4 and 3
                                ' of block row 5, cut 40 from column 4, switches to the plane
                                ' through columns 3, 2 and 6.
                                EdgeLen = Math.Sqrt((XVal(SrcRow, ColA) - XVal(SrcRow, ColB)) ^ 2 + _
                                                    (YVal(SrcRow, ColA) - YVal(SrcRow, ColB)) ^ 2 + _
                                                    (ZVal(SrcRow, ColA) - ZVal(SrcRow, ColB)) ^ 2)
                                If CoordTool.CalcCrossLinePlane( _
                                        XVal(SrcRow, ColA), YVal(SrcRow, ColA), ZVal(SrcRow, ColA), _
                                        XVal(SrcRow, ColB), YVal(SrcRow, ColB), ZVal(SrcRow, ColB), _
                                        PlaneA, PlaneB, PlaneC, PlaneD, _
                                        CrossX, CrossY, CrossZ) <> -1 Then
                                    CrossLen = Math.Sqrt((XVal(SrcRow, ColA) - CrossX) ^ 2 + _
                                                         (YVal(SrcRow, ColA) - CrossY) ^ 2 + _
                                                         (ZVal(SrcRow, ColA) - CrossZ) ^ 2)
                                    If EdgeLen > CrossLen Then
                                        Call CoordTool.CalcMartinNewell( _
                                                XVal(SrcRow, ColB), YVal(SrcRow, ColB), ZVal(SrcRow, ColB), _
                                                XVal(SrcRow, ColC), YVal(SrcRow, ColC), ZVal(SrcRow, ColC), _
                                                XVal(SrcRow, ColC + 4), YVal(SrcRow, ColC + 4), ZVal(SrcRow, ColC + 4), _
                                                PlaneA, PlaneB, PlaneC, PlaneD)
                                    End If
                                End If
                                ' Both sides cut edge ColA–ColB, shifted by 4 for side 1, with the
                                ' chosen plane. For face 3, side 1 cuts columns 8–7 of block row 5
                                ' and writes column 7. A -1 result leaves that output column at 0
                                ' from the ReDim.
                                For Side As Integer = 0 To 1
                                    If CoordTool.CalcCrossLinePlane( _
                                            XVal(SrcRow, ColA + 4 * Side), YVal(SrcRow, ColA + 4 * Side), ZVal(SrcRow, ColA + 4 * Side), _
                                            XVal(SrcRow, ColB + 4 * Side), YVal(SrcRow, ColB + 4 * Side), ZVal(SrcRow, ColB + 4 * Side), _
                                            PlaneA, PlaneB, PlaneC, PlaneD, _
                                            CrossX, CrossY, CrossZ) <> -1 Then
                                        OutX(OutRow, Face + 4 * Side) = CrossX
                                        OutY(OutRow, Face + 4 * Side) = CrossY
                                        OutZ(OutRow, Face + 4 * Side) = CrossZ
                                    End If
                                Next Side
                            Next Face
                    End Select
                    ' RowOffset advances only for present sections, matching the offsets used in
                    ' the first pass.
                    RowOffset += SectionRows(Section)
                End If
            Next Section
        End If
    End Sub

    ''' <summary>
    ''' Reads polygon Index from Poly3D.AllData into the table layout that FillPolygonSolids writes
    ''' back. The polygon is cloned before reading. The three ByRef tables are replaced by new ones
    ''' sized to the solid count and the largest point count. The return value is always 1.
    ''' </summary>
    Private Shared Function ExtractPolygonPoints( _
                             ByVal Index As Integer, _
                             ByRef XVal As Double(,), _
                             ByRef YVal As Double(,), _
                             ByRef ZVal As Double(,)) As Integer

        Dim Ret As Integer = 0
        Dim Poly As FileFormat.Polygon3DArrayxStructure = Poly3D.AllData.PolygonArray(Index).Clone()
        Dim SolidNum As Integer = Poly.SolidNum
        Dim MaxPoints As Integer = 0
        Dim SakuzuFlag As Integer = Poly.SakuzuFlag
        Dim PointNum As Integer

        ' A -1 count is sized as four points. The stored count itself, -1 included, is written to
        ' column 0 below.
        For SolidNo As Integer = 1 To SolidNum
            PointNum = Poly.Solids(SolidNo).PointNum
            If PointNum = -1 Then
                PointNum = 4
            End If
            If MaxPoints < PointNum Then
                MaxPoints = PointNum
            End If
        Next SolidNo

        ReDim XVal(SolidNum, MaxPoints)
        ReDim YVal(SolidNum, MaxPoints)
        ReDim ZVal(SolidNum, MaxPoints)
        Dim Count As Integer = 0
        ' Row 0 holds only SakuzuFlag, in X column 0; solids start at row 1.
        XVal(0, 0) = SakuzuFlag

        For SolidNo As Integer = 1 To SolidNum
            MaxPoints = Poly.Solids(SolidNo).PointNum
            If MaxPoints = -1 Then
                MaxPoints = 4
            End If
            If UBound(XVal, 2) < MaxPoints Then
                ReDim Preserve XVal(SolidNum, MaxPoints)
                ReDim Preserve YVal(SolidNum, MaxPoints)
                ReDim Preserve ZVal(SolidNum, MaxPoints)
            End If
            For PointNo As Integer = 0 To MaxPoints
                Count += 1
                If PointNo = 0 Then
                    XVal(SolidNo, PointNo) = Poly.Solids(SolidNo).PointNum
                    YVal(SolidNo, PointNo) = Poly.Solids(SolidNo).PointFlag
                    ' CDbl of a Boolean gives -1 for True and 0 for False, which FillPolygonSolids
                    ' maps back through its nonzero test.
                    ZVal(SolidNo, PointNo) = CDbl(Poly.Solids(SolidNo).PointNot)
                Else
                    ' Points(0) is not read. Each solid's Points array must reach its count, or 4
                    ' for a -1 count.
                    XVal(SolidNo, PointNo) = Poly.Solids(SolidNo).Points(PointNo).x
                    YVal(SolidNo, PointNo) = Poly.Solids(SolidNo).Points(PointNo).y
                    ZVal(SolidNo, PointNo) = Poly.Solids(SolidNo).Points(PointNo).z
                End If
            Next PointNo
        Next SolidNo

        Ret = 1
        Return Ret
    End Function
End Class
End Namespace
