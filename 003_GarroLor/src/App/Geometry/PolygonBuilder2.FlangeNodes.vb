' Fills one row, chosen by Index, of the caller's node tables HX, HY and HZ for an anchoring
' plate. Every dimension is read from the shared GarroLor.FileFormat base-plate and column-core
' settings, not passed in as an argument. One routine builds eight outline vertices around a
' circular centre by intersecting tangent lines through points set out beyond the radius. Three
' routines take corner points of four-corner parts from PX/PY/PZ, offset five chosen corners by
' ANKE1 and may replace one vertex so the outline reaches a bolt edge point. One routine writes an
' anchor bolt axis. The caller must size the second table dimension for the slots each routine
' writes: 1 to 8, 1 to 5, or 0 to 4.
Namespace App.Geometry
Partial Friend Class PolygonBuilder2

#Region "定着板"

#Region "基本"

    '******************************************************************************
    '機能：定着版の節点データ位置算出
    '******************************************************************************
    Private Shared Sub ComputeCircularIntersections(CenterX As Double, CenterY As Double, CenterZ As Double, Radius As Double, Index As Integer,
                             ByRef HX As Double(,), ByRef HY As Double(,), ByRef HZ As Double(,))

        ' ANKE1 and ANKE2 are distances added to Radius, so each ring of set-out points lies that
        ' far beyond the circle of the given radius.
        Dim ANKE1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE1
        Dim ANKE2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE2
        Dim X1 As Double
        Dim Y1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim dev As Double
        Dim Hdev As Double()
        Dim Kdev As Double()
        Dim Hdev2 As Double()
        Dim Kdev2 As Double()

        ' Type 1 prepares two rings, at Radius+ANKE1 and Radius+ANKE2. Type 2 prepares a single
        ' ring at Radius+ANKE1+ANKE2. Both start points lie on the +X side of the centre at the
        ' same Y.
        Select Case CInt(GarroLor.FileFormat.BasePlateSettings.Type)
            Case 1
                X1 = CenterX + Radius + ANKE1
                Y1 = CenterY
                X2 = CenterX + Radius + ANKE2
                Y2 = CenterY
            ' Type 2 leaves X2/Y2 unset, which is consistent with only the Type 1 block further
            ' down reading them.
            Case 2
                X1 = CenterX + Radius + (ANKE1 + ANKE2)
                Y1 = CenterY
        End Select

        ' Upper bound 8 gives slots 0 to 8. Only 1 to 8 are used so the point numbers match the
        ' node numbers written to HX/HY/HZ.
        Hdev = New Double(8) {}
        Kdev = New Double(8) {}
        Hdev2 = New Double(8) {}
        Kdev2 = New Double(8) {}

        'No1-No8
        dev = Math.Sqrt((X1 - CenterX) * (X1 - CenterX) + (Y1 - CenterY) * (Y1 - CenterY))
        Dim Count = 8
        ' 360/8 = 45 degrees, converted to radians (about 0.7854), so the eight points are evenly
        ' spaced round the full circle.
        Dim Kaku = (360 / Count) * Math.PI / 180
        Dim SK As Double

        ' SK is passed by reference and receives the direction angle of the start point about the
        ' centre; every ring point is measured from it.
        GarroLor.CalcSub.ComputeDirectionAngle(SK, X1, Y1, CenterX, CenterY)
        Dim K = 0
        Do While (K < Count)
            Dim L As Double
            ' Point K+1 sits at angle SK + K*45°, so slot 1 is the start point itself and the
            ' slots run in increasing angle.
            L = SK + K * Kaku
            Hdev(K + 1) = CenterX + dev * Math.Cos(L)
            Kdev(K + 1) = CenterY + dev * Math.Sin(L)
            K = K + 1
        Loop

        ' Type 1 builds the second ring the same way, from the same start direction, so its slot k
        ' lies on the same ray as slot k of the first ring.
        If CInt(GarroLor.FileFormat.BasePlateSettings.Type) = 1 Then
            dev = Math.Sqrt((X2 - CenterX) * (X2 - CenterX) + (Y2 - CenterY) * (Y2 - CenterY))
            Count = 8
            Kaku = (360 / Count) * Math.PI / 180

            GarroLor.CalcSub.ComputeDirectionAngle(SK, X2, Y2, CenterX, CenterY)
            K = 0
            Do While (K < Count)
                Dim L As Double
                L = SK + K * Kaku
                Hdev2(K + 1) = CenterX + dev * Math.Cos(L)
                Kdev2(K + 1) = CenterY + dev * Math.Sin(L)
                K = K + 1
            Loop

            ' Slots 1, 3, 5 and 7 are overwritten with the ANKE2 ring, so the points alternate
            ' radius. Example: Radius 100, ANKE1 30, ANKE2 60 puts slots 1,3,5,7 at 160 and slots
            ' 2,4,6,8 at 130 from the centre.
            K = 1
            Do
                Hdev(K) = Hdev2(K)
                Kdev(K) = Kdev2(K)
                K = K + 2
            Loop While (K <= 8)
        End If

        Dim II = 1
        Dim JJ As Integer
        Dim Ma As Double
        Dim Mb As Double
        Dim Mc As Double
        Dim Md As Double
        Dim CC As Integer
        Dim HepX As Double
        Dim HepY As Double
        ' Each pass intersects the line through point II with the line through the next point JJ,
        ' and stores the crossing as outline vertex II.
        Do While (II <= 8)
            JJ = II + 1
            ' The eighth point pairs with the first, closing the outline.
            If JJ > 8 Then
                JJ = 1
            End If
            ' (Ma, Mb) is (dy, -dx) of the radius vector from the centre to point II. Adding it to
            ' the point gives a second point on the line perpendicular to that radius, i.e. the
            ' tangent direction there.
            Ma = Kdev(II) - CenterY
            Mb = (-1) * (Hdev(II) - CenterX)
            Mc = Kdev(JJ) - CenterY
            Md = (-1) * (Hdev(JJ) - CenterX)
            ' For a single ring (Type 2) with dev 150, neighbouring tangents 45° apart cross on
            ' the bisecting ray at 150/cos 22.5°, about 162.4 from the centre.
            CC = GarroLor.CoordTool.CalcCross(Hdev(II), Kdev(II), Hdev(II) + Ma, Kdev(II) + Mb,
                                             Hdev(JJ), Kdev(JJ), Hdev(JJ) + Mc, Kdev(JJ) + Md,
                                             HepX, HepY)
            ' A result of -1 writes nothing, so that vertex keeps whatever the caller's table
            ' already held.
            If CC = -1 Then
                '交点なし
            Else
                HX(Index, II) = HepX
                HY(Index, II) = HepY
                ' All eight vertices share CenterZ; the construction is planar at the centre's
                ' height.
                HZ(Index, II) = CenterZ
            End If
            II = II + 1
        Loop

    End Sub

    '******************************************************************************
    '機能：定着版の節点データ位置算出
    '******************************************************************************
    Private Shared Sub ComputeFlangeNodesA(PX As Double(,), PY As Double(,), PZ As Double(,), Index As Integer,
                             ByRef HX As Double(,), ByRef HY As Double(,), ByRef HZ As Double(,))

        'アンカボルト出寸法情報の取得
        Dim ANKE1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE1
        Dim ANKE2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE2
        Dim ANKL1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKL1
        Dim ANKL2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKL2
        ' The trimmed section code decides which corner tables are used: the H, BH, HY and SH
        ' codes get their own tables, and any other code falls through to the tables after the
        ' first ElseIf.
        Dim Kei As String = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BXShape.KEI)

        Dim Kno As Integer
        Dim Ps As Integer
        Dim P1 As Integer
        Dim P2 As Integer
        Dim Side As Integer
        Dim S1 As Integer
        Dim S2 As Integer
        Dim S3 As Integer
        Dim MX As Double
        Dim MY As Double
        Dim Len As Double
        Dim BX As Double
        Dim BY As Double
        Dim CrossX As Double
        Dim CrossY As Double
        Dim EX As Double
        Dim EY As Double
        Dim Len2 As Double

        ' Five nodes are produced. Each is a corner Ps of part Kno in PX/PY/PZ, moved by ANKE1
        ' along the part edges toward it from corners P1 and P2.
        Dim N As Integer = 1
        Do
            If Kei = "H" OrElse Kei = "BH" OrElse Kei = "HY" OrElse Kei = "SH" Then
                ' The signs of BKbr.FX and BKbr.FY pick one of four tables per shape group, so the
                ' five nodes come from different parts and corners depending on the quadrant.
                If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FX < 0 Then
                    If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FY < 0 Then
                        Select Case N
                            Case 1
                                Kno = 4
                                Ps = 3
                                P1 = 4
                                P2 = 2
                            Case 2
                                Kno = 4
                                Ps = 4
                                P1 = 3
                                P2 = 1
                            Case 3
                                Kno = 1
                                Ps = 2
                                P1 = 3
                                P2 = 1
                            Case 4
                                Kno = 2
                                Ps = 3
                                P1 = 2
                                P2 = 4
                            Case 5
                                Kno = 2
                                Ps = 4
                                P1 = 1
                                P2 = 3
                        End Select
                        ' Side, S1, S2 and S3 do not depend on N. They describe the final edge
                        ' adjustment: Side picks the direction along part 4's edge, and S1 to S3
                        ' are three node numbers in outline order.
                        Side = 4
                        S1 = 3
                        S2 = 2
                        S3 = 1
                    Else
                        Select Case N
                            Case 1
                                Kno = 2
                                Ps = 4
                                P1 = 1
                                P2 = 3
                            Case 2
                                Kno = 1
                                Ps = 1
                                P1 = 4
                                P2 = 2
                            Case 3
                                Kno = 4
                                Ps = 3
                                P1 = 4
                                P2 = 2
                            Case 4
                                Kno = 4
                                Ps = 4
                                P1 = 3
                                P2 = 1
                            Case 5
                                Kno = 2
                                Ps = 3
                                P1 = 2
                                P2 = 4
                        End Select
                        Side = 3
                        S1 = 2
                        S2 = 3
                        S3 = 4
                    End If
                ElseIf GarroLor.FileFormat.ColumnCoreSettings.BKbr.FY < 0 Then
                    Select Case N
                        Case 1
                            Kno = 4
                            Ps = 3
                            P1 = 4
                            P2 = 2
                        Case 2
                            Kno = 4
                            Ps = 4
                            P1 = 3
                            P2 = 1
                        Case 3
                            Kno = 1
                            Ps = 1
                            P1 = 4
                            P2 = 2
                        Case 4
                            Kno = 1
                            Ps = 2
                            P1 = 3
                            P2 = 1
                        Case 5
                            Kno = 2
                            Ps = 3
                            P1 = 2
                            P2 = 4
                    End Select
                    Side = 3
                    S1 = 5
                    S2 = 1
                    S3 = 2
                Else
                    Select Case N
                        Case 1
                            Kno = 2
                            Ps = 4
                            P1 = 1
                            P2 = 3
                        Case 2
                            Kno = 1
                            Ps = 1
                            P1 = 4
                            P2 = 2
                        Case 3
                            Kno = 1
                            Ps = 2
                            P1 = 3
                            P2 = 1
                        Case 4
                            Kno = 4
                            Ps = 3
                            P1 = 4
                            P2 = 2
                        Case 5
                            Kno = 4
                            Ps = 4
                            P1 = 3
                            P2 = 1
                    End Select
                    Side = 4
                    S1 = 1
                    S2 = 5
                    S3 = 4
                End If
            ElseIf GarroLor.FileFormat.ColumnCoreSettings.BKbr.FY < 0 Then
                If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FX < 0 Then
                    Select Case N
                        Case 1
                            Kno = 1
                            Ps = 1
                            P1 = 2
                            P2 = 4
                        Case 2
                            Kno = 1
                            Ps = 2
                            P1 = 1
                            P2 = 3
                        Case 3
                            Kno = 2
                            Ps = 3
                            P1 = 4
                            P2 = 2
                        Case 4
                            Kno = 4
                            Ps = 3
                            P1 = 2
                            P2 = 4
                        Case 5
                            Kno = 4
                            Ps = 4
                            P1 = 1
                            P2 = 3
                    End Select
                    Side = 3
                    S1 = 3
                    S2 = 4
                    S3 = 5
                Else
                    Select Case N
                        Case 1
                            Kno = 1
                            Ps = 1
                            P1 = 2
                            P2 = 4
                        Case 2
                            Kno = 1
                            Ps = 2
                            P1 = 1
                            P2 = 3
                        Case 3
                            Kno = 4
                            Ps = 3
                            P1 = 2
                            P2 = 4
                        Case 4
                            Kno = 4
                            Ps = 4
                            P1 = 1
                            P2 = 3
                        Case 5
                            Kno = 2
                            Ps = 4
                            P1 = 3
                            P2 = 1
                    End Select
                    Side = 4
                    S1 = 5
                    S2 = 4
                    S3 = 3
                End If
            ElseIf GarroLor.FileFormat.ColumnCoreSettings.BKbr.FX < 0 Then
                Select Case N
                    Case 1
                        Kno = 4
                        Ps = 4
                        P1 = 1
                        P2 = 3
                    Case 2
                        Kno = 1
                        Ps = 2
                        P1 = 1
                        P2 = 3
                    Case 3
                        Kno = 2
                        Ps = 3
                        P1 = 4
                        P2 = 2
                    Case 4
                        Kno = 2
                        Ps = 4
                        P1 = 3
                        P2 = 1
                    Case 5
                        Kno = 4
                        Ps = 3
                        P1 = 2
                        P2 = 4
                End Select
                Side = 4
                S1 = 2
                S2 = 1
                S3 = 5
            Else
                Select Case N
                    Case 1
                        Kno = 1
                        Ps = 1
                        P1 = 2
                        P2 = 4
                    Case 2
                        Kno = 4
                        Ps = 3
                        P1 = 2
                        P2 = 4
                    Case 3
                        Kno = 4
                        Ps = 4
                        P1 = 1
                        P2 = 3
                    Case 4
                        Kno = 2
                        Ps = 3
                        P1 = 4
                        P2 = 2
                    Case 5
                        Kno = 2
                        Ps = 4
                        P1 = 3
                        P2 = 1
                End Select
                Side = 3
                S1 = 1
                S2 = 2
                S3 = 3
            End If
            ' The node starts exactly at the chosen corner. The following moves read HX/HY(Index,
            ' N) as their start, so this copy must come first.
            HX(Index, N) = PX(Kno, Ps)
            HY(Index, N) = PY(Kno, Ps)
            ' Z is taken straight from the corner; only X and Y are shifted by the two moves.
            HZ(Index, N) = PZ(Kno, Ps)
            ' The first step moves the corner ANKE1 in the direction taken from P1 to Ps. The
            ' second moves that result ANKE1 in the direction from P2 to Ps and writes it back
            ' into the node, so the corner is shifted along both adjoining edges.
            GarroLor.CoordTool.CalcMove(HX(Index, N), HY(Index, N), PX(Kno, P1), PY(Kno, P1), PX(Kno, Ps), PY(Kno, Ps), ANKE1, MX, MY)
            GarroLor.CoordTool.CalcMove(MX, MY, PX(Kno, P2), PY(Kno, P2), PX(Kno, Ps), PY(Kno, Ps), ANKE1, HX(Index, N), HY(Index, N))
            N = N + 1
        Loop While (N <= 5)

        ' Len is the 3D length of part 4's edge from corner 4 to corner 3. Only half of it is
        ' used, as a distance along that edge in plan.
        Len = Math.Sqrt((PX(4, 4) - PX(4, 3)) ^ 2 + (PY(4, 4) - PY(4, 3)) ^ 2 + (PZ(4, 4) - PZ(4, 3)) ^ 2)
        ' Moving corner 4 toward corner 3 by Len/2 lands on the midpoint of that edge. With Len
        ' 200 the midpoint is 100 from corner 4.
        GarroLor.CoordTool.CalcMove(PX(4, 4), PY(4, 4), PX(4, 4), PY(4, 4), PX(4, 3), PY(4, 3), Len / 2, MX, MY)
        ' B is the edge midpoint stepped ANKL2 in the direction from corner 4 toward corner 1.
        GarroLor.CoordTool.CalcMove(MX, MY, PX(4, 4), PY(4, 4), PX(4, 1), PY(4, 1), ANKL2, BX, BY)
        ' E lies ANKL1+ANKE2 from B along the edge line, toward corner 3 when Side is 3 and toward
        ' corner 4 otherwise. This matches the side the S1 to S3 nodes were placed on.
        If Side = 3 Then
            GarroLor.CoordTool.CalcMove(BX, BY, PX(4, 4), PY(4, 4), PX(4, 3), PY(4, 3), ANKL1 + ANKE2, EX, EY)
        Else
            GarroLor.CoordTool.CalcMove(BX, BY, PX(4, 3), PY(4, 3), PX(4, 4), PY(4, 4), ANKL1 + ANKE2, EX, EY)
        End If
        ' Finds where the line B–E crosses the outline edge between nodes S1 and S2; the return
        ' value is not checked here.
        GarroLor.CoordTool.CalcCross(BX, BY, EX, EY, HX(Index, S1), HY(Index, S1), HX(Index, S2), HY(Index, S2), CrossX, CrossY)
        Dim Len1 As Double = Math.Sqrt((CrossX - BX) ^ 2 + (CrossY - BY) ^ 2)
        Len2 = Math.Sqrt((EX - BX) ^ 2 + (EY - BY) ^ 2)
        ' If that crossing is nearer to B than E is, the outline edge cuts short of E. Example:
        ' ANKL1 40 and ANKE2 30 put E 70 from B, and a crossing 50 from B triggers the change.
        If Len1 < Len2 Then
            ' Node S2 is replaced by the meeting point of the line from S1 through E and the line
            ' S2–S3. The outline then passes through E while keeping the direction of edge S2–S3.
            GarroLor.CoordTool.CalcCross(HX(Index, S1), HY(Index, S1), EX, EY, HX(Index, S2), HY(Index, S2), HX(Index, S3), HY(Index, S3), MX, MY)
            HX(Index, S2) = MX
            HY(Index, S2) = MY
        End If

    End Sub

    '******************************************************************************
    '機能：定着版の節点データ位置算出
    '******************************************************************************
    Private Shared Sub ComputeFlangeNodesB(PX As Double(,), PY As Double(,), PZ As Double(,), Index As Integer,
                             ByRef HX As Double(,), ByRef HY As Double(,), ByRef HZ As Double(,))

        'アンカボルト出寸法情報の取得
        Dim ANKE1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE1
        Dim ANKE2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE2
        Dim ANKL1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKL1
        ' The same five-node construction as ComputeFlangeNodesA, but without a section-shape
        ' test. Its corner tables draw on parts 1, 2 and 3.
        Dim ANKL2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKL2

        Dim Kno As Integer
        Dim Ps As Integer
        Dim P1 As Integer
        Dim P2 As Integer
        Dim Side As Integer
        Dim S1 As Integer
        Dim S2 As Integer
        Dim S3 As Integer
        Dim MX As Double
        Dim MY As Double
        Dim Len As Double
        Dim BX As Double
        Dim BY As Double
        Dim CrossX As Double
        Dim CrossY As Double
        Dim EX As Double
        Dim EY As Double
        Dim Len2 As Double

        Dim N As Integer = 1
        Do
            ' Only the signs of BKbr.FX and BKbr.FY choose the table: FX negative splits on FY,
            ' otherwise FY negative versus not.
            If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FX < 0 Then
                If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FY < 0 Then
                    Select Case N
                        Case 1
                            Kno = 3
                            Ps = 3
                            P1 = 4
                            P2 = 2
                        Case 2
                            Kno = 3
                            Ps = 4
                            P1 = 3
                            P2 = 1
                        Case 3
                            Kno = 2
                            Ps = 2
                            P1 = 3
                            P2 = 1
                        Case 4
                            Kno = 1
                            Ps = 3
                            P1 = 2
                            P2 = 4
                        Case 5
                            Kno = 1
                            Ps = 4
                            P1 = 1
                            P2 = 3
                    End Select
                    ' S1 to S3 name the three outline nodes used by the final adjustment against
                    ' part 3's edge, and Side sets which way along that edge E is placed.
                    Side = 3
                    S1 = 3
                    S2 = 4
                    S3 = 5
                Else
                    Select Case N
                        Case 1
                            Kno = 1
                            Ps = 4
                            P1 = 1
                            P2 = 3
                        Case 2
                            Kno = 2
                            Ps = 1
                            P1 = 4
                            P2 = 2
                        Case 3
                            Kno = 3
                            Ps = 3
                            P1 = 4
                            P2 = 2
                        Case 4
                            Kno = 3
                            Ps = 4
                            P1 = 3
                            P2 = 1
                        Case 5
                            Kno = 1
                            Ps = 3
                            P1 = 2
                            P2 = 4
                    End Select
                    Side = 4
                    S1 = 2
                    S2 = 1
                    S3 = 5
                End If
            ElseIf GarroLor.FileFormat.ColumnCoreSettings.BKbr.FY < 0 Then
                Select Case N
                    Case 1
                        Kno = 3
                        Ps = 3
                        P1 = 4
                        P2 = 2
                    Case 2
                        Kno = 3
                        Ps = 4
                        P1 = 3
                        P2 = 1
                    Case 3
                        Kno = 1
                        Ps = 3
                        P1 = 2
                        P2 = 4
                    Case 4
                        Kno = 1
                        Ps = 4
                        P1 = 1
                        P2 = 3
                    Case 5
                        Kno = 2
                        Ps = 1
                        P1 = 4
                        P2 = 2
                End Select
                Side = 4
                S1 = 5
                S2 = 4
                S3 = 3
            Else
                Select Case N
                    Case 1
                        Kno = 2
                        Ps = 2
                        P1 = 3
                        P2 = 1
                    Case 2
                        Kno = 1
                        Ps = 3
                        P1 = 2
                        P2 = 4
                    Case 3
                        Kno = 1
                        Ps = 4
                        P1 = 1
                        P2 = 3
                    Case 4
                        Kno = 3
                        Ps = 3
                        P1 = 4
                        P2 = 2
                    Case 5
                        Kno = 3
                        Ps = 4
                        P1 = 3
                        P2 = 1
                End Select
                Side = 3
                S1 = 1
                S2 = 2
                S3 = 3
            End If
            ' Node N starts at corner Ps of part Kno and keeps that corner's Z.
            HX(Index, N) = PX(Kno, Ps)
            HY(Index, N) = PY(Kno, Ps)
            HZ(Index, N) = PZ(Kno, Ps)
            ' The two ANKE1 moves must run in this order: the second starts from MX/MY produced by
            ' the first.
            GarroLor.CoordTool.CalcMove(HX(Index, N), HY(Index, N), PX(Kno, P1), PY(Kno, P1), PX(Kno, Ps), PY(Kno, Ps), ANKE1, MX, MY)
            GarroLor.CoordTool.CalcMove(MX, MY, PX(Kno, P2), PY(Kno, P2), PX(Kno, Ps), PY(Kno, Ps), ANKE1, HX(Index, N), HY(Index, N))
            N = N + 1
        Loop While (N <= 5)

        ' The final adjustment works on part 3 here. It uses the midpoint of its edge from corner
        ' 4 to corner 3, found from half the 3D edge length.
        Len = Math.Sqrt((PX(3, 4) - PX(3, 3)) ^ 2 + (PY(3, 4) - PY(3, 3)) ^ 2 + (PZ(3, 4) - PZ(3, 3)) ^ 2)
        GarroLor.CoordTool.CalcMove(PX(3, 4), PY(3, 4), PX(3, 4), PY(3, 4), PX(3, 3), PY(3, 3), Len / 2, MX, MY)
        ' B is that midpoint stepped ANKL2 toward corner 1 of part 3.
        GarroLor.CoordTool.CalcMove(MX, MY, PX(3, 4), PY(3, 4), PX(3, 1), PY(3, 1), ANKL2, BX, BY)
        ' E is ANKL1+ANKE2 further along part 3's edge, with Side choosing toward corner 3 or
        ' toward corner 4.
        If Side = 3 Then
            GarroLor.CoordTool.CalcMove(BX, BY, PX(3, 4), PY(3, 4), PX(3, 3), PY(3, 3), ANKL1 + ANKE2, EX, EY)
        Else
            GarroLor.CoordTool.CalcMove(BX, BY, PX(3, 3), PY(3, 3), PX(3, 4), PY(3, 4), ANKL1 + ANKE2, EX, EY)
        End If
        ' The crossing of B–E with outline edge S1–S2 decides whether node S2 must be moved.
        GarroLor.CoordTool.CalcCross(BX, BY, EX, EY, HX(Index, S1), HY(Index, S1), HX(Index, S2), HY(Index, S2), CrossX, CrossY)
        Dim Len1 As Double = Math.Sqrt((CrossX - BX) ^ 2 + (CrossY - BY) ^ 2)
        Len2 = Math.Sqrt((EX - BX) ^ 2 + (EY - BY) ^ 2)
        ' When the crossing falls short of E, node S2 moves to the meeting point of line S1–E with
        ' line S2–S3, so the outline reaches E.
        If Len1 < Len2 Then
            GarroLor.CoordTool.CalcCross(HX(Index, S1), HY(Index, S1), EX, EY, HX(Index, S2), HY(Index, S2), HX(Index, S3), HY(Index, S3), MX, MY)
            HX(Index, S2) = MX
            HY(Index, S2) = MY
        End If

    End Sub

    '******************************************************************************
    '機能：定着版の節点データ位置算出
    '******************************************************************************
    Private Shared Sub ComputeFlangeNodesC(PX As Double(,), PY As Double(,), PZ As Double(,), Index As Integer,
                             ByRef HX As Double(,), ByRef HY As Double(,), ByRef HZ As Double(,))

        'アンカボルト出寸法情報の取得
        Dim ANKE1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE1
        Dim ANKE2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKE2
        Dim ANKL1 As Double = GarroLor.FileFormat.BasePlateSettings.ANKL1
        ' The same construction again, with no section-shape test; these corner tables draw on
        ' parts 1, 3 and 4.
        Dim ANKL2 As Double = GarroLor.FileFormat.BasePlateSettings.ANKL2

        Dim Kno As Integer
        Dim Ps As Integer
        Dim P1 As Integer
        Dim P2 As Integer
        Dim Side As Integer
        Dim S1 As Integer
        Dim S2 As Integer
        Dim S3 As Integer
        Dim MX As Double
        Dim MY As Double
        Dim Len As Double
        Dim BX As Double
        Dim BY As Double
        Dim CrossX As Double
        Dim CrossY As Double
        Dim EX As Double
        Dim EY As Double
        Dim Len2 As Double

        Dim N As Integer = 1
        Do
            ' A negative FX splits on FY. Otherwise a negative FY and the remaining case each have
            ' a single table.
            If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FX < 0 Then
                If GarroLor.FileFormat.ColumnCoreSettings.BKbr.FY < 0 Then
                    Select Case N
                        Case 1
                            Kno = 3
                            Ps = 3
                            P1 = 4
                            P2 = 2
                        Case 2
                            Kno = 3
                            Ps = 4
                            P1 = 3
                            P2 = 1
                        Case 3
                            Kno = 4
                            Ps = 1
                            P1 = 2
                            P2 = 4
                        Case 4
                            Kno = 1
                            Ps = 3
                            P1 = 2
                            P2 = 4
                        Case 5
                            Kno = 1
                            Ps = 4
                            P1 = 1
                            P2 = 3
                    End Select
                    ' Side and S1 to S3 hold for all five nodes. They are applied once, after the
                    ' loop, to part 3's edge.
                    Side = 4
                    S1 = 3
                    S2 = 2
                    S3 = 1
                Else
                    Select Case N
                        Case 1
                            Kno = 1
                            Ps = 4
                            P1 = 1
                            P2 = 3
                        Case 2
                            Kno = 4
                            Ps = 2
                            P1 = 1
                            P2 = 3
                        Case 3
                            Kno = 3
                            Ps = 3
                            P1 = 4
                            P2 = 2
                        Case 4
                            Kno = 3
                            Ps = 4
                            P1 = 3
                            P2 = 1
                        Case 5
                            Kno = 1
                            Ps = 3
                            P1 = 2
                            P2 = 4
                    End Select
                    Side = 3
                    S1 = 2
                    S2 = 3
                    S3 = 4
                End If
            ElseIf GarroLor.FileFormat.ColumnCoreSettings.BKbr.FY < 0 Then
                Select Case N
                    Case 1
                        Kno = 3
                        Ps = 3
                        P1 = 4
                        P2 = 2
                    Case 2
                        Kno = 3
                        Ps = 4
                        P1 = 3
                        P2 = 1
                    Case 3
                        Kno = 1
                        Ps = 3
                        P1 = 2
                        P2 = 4
                    Case 4
                        Kno = 1
                        Ps = 4
                        P1 = 1
                        P2 = 3
                    Case 5
                        Kno = 4
                        Ps = 2
                        P1 = 1
                        P2 = 3
                End Select
                Side = 3
                S1 = 5
                S2 = 1
                S3 = 2
            Else
                Select Case N
                    Case 1
                        Kno = 4
                        Ps = 1
                        P1 = 2
                        P2 = 4
                    Case 2
                        Kno = 1
                        Ps = 3
                        P1 = 2
                        P2 = 4
                    Case 3
                        Kno = 1
                        Ps = 4
                        P1 = 1
                        P2 = 3
                    Case 4
                        Kno = 3
                        Ps = 3
                        P1 = 4
                        P2 = 2
                    Case 5
                        Kno = 3
                        Ps = 4
                        P1 = 3
                        P2 = 1
                End Select
                Side = 4
                S1 = 1
                S2 = 5
                S3 = 4
            End If
            ' Each node begins at its chosen corner; its Z stays at the corner's height.
            HX(Index, N) = PX(Kno, Ps)
            HY(Index, N) = PY(Kno, Ps)
            HZ(Index, N) = PZ(Kno, Ps)
            ' The corner is shifted ANKE1 along the P1-to-Ps direction, then ANKE1 along the
            ' P2-to-Ps direction.
            GarroLor.CoordTool.CalcMove(HX(Index, N), HY(Index, N), PX(Kno, P1), PY(Kno, P1), PX(Kno, Ps), PY(Kno, Ps), ANKE1, MX, MY)
            GarroLor.CoordTool.CalcMove(MX, MY, PX(Kno, P2), PY(Kno, P2), PX(Kno, Ps), PY(Kno, Ps), ANKE1, HX(Index, N), HY(Index, N))
            N = N + 1
        Loop While (N <= 5)

        ' Half of part 3's corner-4-to-corner-3 edge length places the midpoint from which B and E
        ' are set out.
        Len = Math.Sqrt((PX(3, 4) - PX(3, 3)) ^ 2 + (PY(3, 4) - PY(3, 3)) ^ 2 + (PZ(3, 4) - PZ(3, 3)) ^ 2)
        GarroLor.CoordTool.CalcMove(PX(3, 4), PY(3, 4), PX(3, 4), PY(3, 4), PX(3, 3), PY(3, 3), Len / 2, MX, MY)
        ' B lies ANKL2 from that midpoint toward part 3's corner 1; E lies ANKL1+ANKE2 from B
        ' along the edge.
        GarroLor.CoordTool.CalcMove(MX, MY, PX(3, 4), PY(3, 4), PX(3, 1), PY(3, 1), ANKL2, BX, BY)
        If Side = 3 Then
            GarroLor.CoordTool.CalcMove(BX, BY, PX(3, 4), PY(3, 4), PX(3, 3), PY(3, 3), ANKL1 + ANKE2, EX, EY)
        Else
            GarroLor.CoordTool.CalcMove(BX, BY, PX(3, 3), PY(3, 3), PX(3, 4), PY(3, 4), ANKL1 + ANKE2, EX, EY)
        End If
        ' Len1 and Len2 below compare how far the S1–S2 edge crossing and E lie from B.
        GarroLor.CoordTool.CalcCross(BX, BY, EX, EY, HX(Index, S1), HY(Index, S1), HX(Index, S2), HY(Index, S2), CrossX, CrossY)
        Dim Len1 As Double = Math.Sqrt((CrossX - BX) ^ 2 + (CrossY - BY) ^ 2)
        Len2 = Math.Sqrt((EX - BX) ^ 2 + (EY - BY) ^ 2)
        ' A crossing nearer than E triggers the change: node S2 becomes the meeting point of line
        ' S1–E with line S2–S3.
        If Len1 < Len2 Then
            GarroLor.CoordTool.CalcCross(HX(Index, S1), HY(Index, S1), EX, EY, HX(Index, S2), HY(Index, S2), HX(Index, S3), HY(Index, S3), MX, MY)
            HX(Index, S2) = MX
            HY(Index, S2) = MY
        End If

    End Sub

    '******************************************************************************
    '機能：定着版の節点データ位置算出
    '******************************************************************************
    Private Shared Sub ComputeAnchorRow(CenterX As Double, CenterY As Double, CenterZ As Double, Index As Integer,
                             ByRef HX As Double(,), ByRef HY As Double(,), ByRef HZ As Double(,))

        'アンカボルト寸法情報の取得
        Dim ANKDD As Double = GarroLor.FileFormat.BasePlateSettings.ANKDD
        ' ANKDD and ANKLL are read from the base-plate settings. ANKLL sets how far the bolt axis
        ' reaches below the centre.
        Dim ANKLL As Double = GarroLor.FileFormat.BasePlateSettings.ANKLL
        Dim X1 As Double
        Dim Y1 As Double
        Dim Z1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim Z2 As Double
        Dim UX As Double
        Dim UY As Double
        Dim UZ As Double
        Dim VX As Double
        Dim VY As Double
        Dim VZ As Double
        Dim WX As Double
        Dim WY As Double
        Dim WZ As Double

        ' When ANKDD is zero nothing is written, and the row keeps its previous contents.
        If ANKDD <> 0 Then
            ' Slot 0 marks the row: HX gets -1 and HY gets half of ANKDD. HZ slot 0 is left as it
            ' was.
            HX(Index, 0) = -1
            HY(Index, 0) = ANKDD / 2
            X1 = CenterX
            Y1 = CenterY
            ' The axis runs vertically through the centre, from ANKLL below CenterZ to 50 above
            ' it.
            Z1 = CenterZ - ANKLL
            X2 = CenterX
            Y2 = CenterY
            Z2 = CenterZ + 50
            ' ComputeOrthoFrame receives both axis end points and returns three vectors, U, V and
            ' W, by reference; only W is kept.
            GarroLor.CalcSub.ComputeOrthoFrame(X1, Y1, Z1, X2, Y2, Z2, UX, UY, UZ, VX, VY, VZ, WX, WY, WZ)
            ' Slots 1 and 2 hold the bottom and top end points of the axis.
            HX(Index, 1) = X1
            HY(Index, 1) = Y1
            HZ(Index, 1) = Z1
            HX(Index, 2) = X2
            HY(Index, 2) = Y2
            HZ(Index, 2) = Z2
            ' Slots 3 and 4 both receive the same W vector from the frame.
            HX(Index, 3) = WX
            HY(Index, 3) = WY
            HZ(Index, 3) = WZ
            HX(Index, 4) = WX
            HY(Index, 4) = WY
            HZ(Index, 4) = WZ
        End If

    End Sub

#End Region

#End Region

End Class
End Namespace
