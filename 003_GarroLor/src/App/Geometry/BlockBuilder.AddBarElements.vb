Option Strict Off

Imports System.Data.SQLite
Imports SCLib4
Imports GarroLor

Namespace App.Geometry
    Partial Module BlockBuilder

        ''' <summary>
        ''' Adds the bar pieces of record I2 of JobCls to the caller's lists. Hoops, panels, ties
        ''' and straight bars go to Joint with h as its last used index. Main and extra bars go to
        ''' Jyoto and JyotoZai with E as their shared last index. All three lists are 1-based and
        ''' grown one slot at a time, and h and E return advanced. blcode 1 and 4 take the column
        ''' path with base ID 0 or 400; blcode 2 and 3 take the other path with base ID 100 or 300;
        ''' any other blcode adds nothing. IDs are the base plus 0 for hoops and panels, 1 for main
        ''' bars, 2 for extra bars, 4 for straight bars, 5 for spirals, and 6 for point codes 8 and
        ''' 9 or intermediate ties. mode only matters for blcode 2 and 3.
        ''' </summary>
        Private Sub AddBarElements(ByVal JobCls As BarRecord, ByVal I2 As Integer, ByRef E As Integer, ByRef Jyoto As BarElement(), ByRef JyotoZai As BarGroup(), ByRef h As Integer, ByRef Joint As BarElement(), ByRef BZ As BarExtent(,,), Optional ByVal mode As Integer = 0)
            Dim I3 As Integer
            Dim cellX, cellY As Integer
            Dim cellZ As Integer
            Dim lineAxis As Integer
            ' Each call handles the one detail record that JobCls.Rec gives for slot I2, and every
            ' DetailArray read below goes through I3. Pieces are appended after whatever h and E
            ' point at on entry, so the caller's lists keep their earlier contents and the indices
            ' move forward only.
            I3 = JobCls.Rec(I2)
            cellX = 0
            cellY = 0
            cellZ = 0
            lineAxis = 0
            ' STX, STY and STZ give the grid cell cellX, cellY, cellZ that is stamped on every piece and
            ' selects the BZ cell.
            Dim blcode As Integer = JobData.DetailArray(I3).BzType
            ' cellX, cellY and cellZ are read once and never change during the call. Every Joint,
            ' Jyoto and JyotoZai entry added below carries this same grid cell, and every main bar
            ' writes the same BZ cell. cellZ is also compared with 1 and with JobData.Nspz to pick
            ' the first and last panel levels.
            cellZ = JobData.DetailArray(I3).STZ
            cellX = JobData.DetailArray(I3).StartX
            cellY = JobData.DetailArray(I3).StartY

            ' pn comes from JobCls rather than from slot I2, so every record handled with the same
            ' JobCls gets the same lineAxis. Both axis tests take Abs, so the direction of travel
            ' does not matter: a line from (3000, 0) back to (0, 0) also gives 0.
            Dim pn As Integer = JobCls.PolyRec
            ' lineAxis is 0 when the polygon line runs along X, 1 along Y and 2 otherwise, within 0.00001
            ' on the unit vector: (0, 0) to (3000, 0) gives 0. A zero-length line divides 0 by 0,
            ' fails both tests and stays 2. Only the blcode 2 and 3 path uses lineAxis; the column path
            ' writes 0.
            lineAxis = 2
            Dim vx As Double = JobData.PolygonArray(pn).SinEx - JobData.PolygonArray(pn).SinSx
            Dim vy As Double = JobData.PolygonArray(pn).SinEy - JobData.PolygonArray(pn).SinSy
            ' lpd is the plan length of the polygon line, because only x and y are read. A line
            ' from (0, 0) to (0, 2500) gives vx 0 and vy 1, so lineAxis is 1. A line from (0, 0)
            ' to (2000, 2000) gives about 0.707 on both, passes neither test and stays 2.
            Dim lpd As Double = Math.Sqrt(vx ^ 2 + vy ^ 2)
            vx = vx / lpd
            vy = vy / lpd
            If (Math.Abs(Math.Abs(vx) - 1) < 0.00001 And Math.Abs(vy) < 0.00001) Then
                lineAxis = 0
            ElseIf (Math.Abs(Math.Abs(vy) - 1) < 0.00001 And Math.Abs(vx) < 0.00001) Then
                lineAxis = 1
            End If

            ' TR1 to TR3 and TRR1 to TRR3 receive the two edge cuts for the Typ 1 straight bar on
            ' the girder path. para holds the current hoop axis length or zone length and is
            ' rewritten by every hoop set in either path.
            Dim TR1 As Double = 0
            Dim TR2 As Double = 0
            Dim TR3 As Double = 0
            Dim TRR1 As Double = 0
            Dim TRR2 As Double = 0
            Dim TRR3 As Double = 0
            Dim para As Double = 0
            ' BRNPID, BZTOPG and BZLID start at 0. A record that matches no hatch entry keeps
            ' HaiIndex 0 on all its pieces, and a record whose sections are never split keeps
            ' BZLID 0, so nothing extra is appended to Joint at the end of the column case.
            Dim BRNPID As Integer = 0
            Dim BZTOPG As Integer = 0
            Dim BZLID As Integer = 0
            ' Slot 0 is a placeholder. Slots 1 to BZLID are appended to Joint after the main bars.
            Dim ColTenPark(0) As BarElement
            ColTenPark(0) = New BarElement
            ' cx1, cy1, dx1 and cx2, cy2, dx2 are the x, y and z of the two ends of the piece
            ' being drawn. Every CalcCrossLinePlane, CalcMove3D and AppendBlock call in both paths
            ' uses them as scratch, so each piece overwrites the last. The straight-bar and
            ' diameter 10 sections reset all six to a line from the origin before they use them.
            Dim cx1 As Double = 0
            Dim cy1 As Double = 0
            Dim dx1 As Double = 0
            Dim cx2 As Double = 0
            Dim cy2 As Double = 0
            Dim dx2 As Double = 0
            Dim ex1 As Double = 0
            Dim ex2 As Double = 0
            ' Each Case loads the settings record for slot I2 into FileFormat before it builds any
            ' piece: ColumnCoreSettings on the column path, GirderGroupSettings on the other.
            ' Every Fugo, pitch, count and diameter read later comes from there, so these lookups
            ' must stay ahead of the drawing code.
            Select Case blcode
                Case 1, 4 '1199/05/14 ラグスクリュー追加によりSelectを追加
                    If (blcode = 1) Then
                        BRNPID = 0
                        ' Lookup by GID. If nothing matches, BZTOPG stays 0 and the hatch keeps
                        ' the value assigned earlier, while the settings are still loaded from
                        ' Staind.
                        If (JobCls.Layers(I2) = "FCCHAI") Then '柱情報取得
                            ' J2 starts at 1, so entry 0 of FChai is never matched, and Exit For
                            ' keeps the first entry whose GID equals the HaiRec of slot I2.
                            ' BZTOPG, the matched index, is written as HaiIndex on every piece of
                            ' this record. Within this method only BZTOPG is used; the hatch
                            ' itself is kept in FileFormat.
                            For J2 = 1 To UBound(JobData.FChai)
                                If JobData.FChai(J2).GID = JobCls.HaiRec(I2) Then '該当する柱
                                    BZTOPG = J2
                                    FileFormat.FoundationCoreHatch = JobData.FChai(BZTOPG)
                                    Exit For
                                End If
                            Next
                            '柱スタートデータ取得
                            FileFormat.ColumnCoreSettings = JobData.FCCSTA(JobCls.Staind(I2))
                        Else
                            ' Core hatches are matched on GroupId rather than GID. The search is
                            ' otherwise the same: first match from index 1. The settings record
                            ' then comes from CCCSTA instead of FCCSTA, and both are indexed by
                            ' the Staind of slot I2.
                            For J2 = 1 To UBound(JobData.CChai)
                                If JobData.CChai(J2).GroupId = JobCls.HaiRec(I2) Then '該当する柱
                                    BZTOPG = J2
                                    FileFormat.ColumnCoreHatch = JobData.CChai(BZTOPG)
                                    Exit For
                                End If
                            Next
                            '柱スタートデータ取得
                            FileFormat.ColumnCoreSettings = JobData.CCCSTA(JobCls.Staind(I2))
                        End If
                    ElseIf (blcode = 4) Then
                        ' Piles also fill ColumnCoreSettings (from PPPSTA), so the code below
                        ' reads the same fields for both blcode values.
                        BRNPID = 400
                        ' Pile hatches are matched on GID in PPhai, and PilePlanHatch is set only
                        ' on a match. As in the other two searches, BZTOPG stays 0 when nothing
                        ' matches.
                        For J2 = 1 To UBound(JobData.PPhai)
                            If JobData.PPhai(J2).GID = JobCls.HaiRec(I2) Then '該当する柱
                                BZTOPG = J2
                                FileFormat.PilePlanHatch = JobData.PPhai(BZTOPG)
                                Exit For
                            End If
                        Next
                        '柱スタートデータ取得
                        FileFormat.ColumnCoreSettings = JobData.PPPSTA(JobCls.Staind(I2))
                    End If

                    ' ZumaX1 to ZumaZ2 are declared outside the hoop loop. After that loop they
                    ' hold the axis of the last hoop set that passed the pitch test, and the main
                    ' bar loop writes that axis into BZ when flg is set. A set skipped for a small
                    ' pitch leaves them untouched.
                    Dim ZumaX1 As Double = 0
                    Dim ZumaY1 As Double = 0
                    Dim ZumaZ1 As Double = 0
                    Dim ZumaX2 As Double = 0
                    Dim ZumaY2 As Double = 0
                    Dim ZumaZ2 As Double = 0
                    ' flg starts False once per call. It becomes True at the first hoop set whose
                    ' pitch passes the test, and nothing sets it back. One such set is therefore
                    ' enough for every main bar of the record to take the hoop axis.
                    Dim flg As Boolean = False
                    ' Pbx to Pmz are the two ends of the panel axis. For circular panels they are
                    ' Points 1 and 3; for rectangular panels they are the centres of the first and
                    ' second halves of Points. Each panel set rewrites them.
                    Dim Pbx As Double = 0
                    Dim Pby As Double = 0
                    Dim Pbz As Double = 0
                    Dim Pmx As Double = 0
                    Dim Pmy As Double = 0
                    Dim Pmz As Double = 0

                    ' Each hoop set I4 is drawn independently, with its own pitch, axis and
                    ' stations. Sets share only the settings, the running h, and the flg, Zuma,
                    ' ex1, ex2, BZLID and ColTenPark state declared above. A record with HoopStpN
                    ' 0 goes straight to its panels and main bars.
                    If JobData.DetailArray(I3).HoopStpN > 0 Then
                        For I4 = 1 To JobData.DetailArray(I3).HoopStpN
                            ' SFG is taken from ColumnCoreSettings, not from the set. All hoop and
                            ' panel sets of one record are therefore either all circular or all
                            ' rectangular.
                            Dim SFG As Boolean = False
                            ' KEIJYO "0" selects the circular section (SFG); any other value
                            ' selects the four-sided section built from Points 1 to 8.
                            If (FileFormat.ColumnCoreSettings.KEIJYO = "0") Then
                                SFG = True
                            End If
                            Dim CNT As Integer = 0
                            Dim POsX1 As Double = 0
                            Dim Ft As Integer = 0
                            Dim LnX1 As Double = JobData.DetailArray(I3).HoopStps(I4).Pitch
                            Dim Lptx As Double = 0
                            Dim Lpbx As Double = 0
                            ' Pitches under 10 in magnitude skip the whole set. This also keeps a
                            ' zero pitch out of the Do While below, which would never end.
                            If Not (Math.Abs(LnX1) < 10) Then
                                Dim i1 As Integer
                                Dim pax, pay, paz As Double
                                Dim Bxx, Byy, Bzz As Double
                                Dim Tr11, Tr12, Tr13 As Double
                                Dim Qax, Qay, Qaz As Double
                                Dim Pvax, Pvay, Pvaz As Double

                                ' For a circular section, Points 1 and 3 are the two ends of the
                                ' hoop axis, and only the x values of Points 2 and 4 are read.
                                ' Lptx is the radial offset used at the Points 1 end and Lpbx the
                                ' one at the Points 3 end, so unequal values give a tapered cage.
                                ' Index 0 of Points is never read.
                                If SFG = True Then
                                    i1 = 0
                                    i1 = 1
                                    ZumaX1 = JobData.DetailArray(I3).HoopStps(I4).Points(i1).x
                                    ZumaY1 = JobData.DetailArray(I3).HoopStps(I4).Points(i1).y
                                    ZumaZ1 = JobData.DetailArray(I3).HoopStps(I4).Points(i1).z
                                    i1 = 3
                                    ZumaX2 = JobData.DetailArray(I3).HoopStps(I4).Points(i1).x
                                    ZumaY2 = JobData.DetailArray(I3).HoopStps(I4).Points(i1).y
                                    ZumaZ2 = JobData.DetailArray(I3).HoopStps(I4).Points(i1).z
                                    i1 = 2
                                    Lptx = JobData.DetailArray(I3).HoopStps(I4).Points(i1).x
                                    i1 = 4
                                    Lpbx = JobData.DetailArray(I3).HoopStps(I4).Points(i1).x
                                Else
                                    ' CNT is half of the upper bound, stored as Integer. Eight
                                    ' points give CNT 4, so Points 1 to 4 average to the
                                    ' first-half centre and 5 to 8 to the second-half centre.
                                    CNT = UBound(JobData.DetailArray(I3).HoopStps(I4).Points) / 2
                                    ZumaX1 = 0
                                    ZumaY1 = 0
                                    ZumaZ1 = 0
                                    For i1 = 1 To CNT
                                        ZumaX1 = ZumaX1 + JobData.DetailArray(I3).HoopStps(I4).Points(i1).x
                                        ZumaY1 = ZumaY1 + JobData.DetailArray(I3).HoopStps(I4).Points(i1).y
                                        ZumaZ1 = ZumaZ1 + JobData.DetailArray(I3).HoopStps(I4).Points(i1).z
                                    Next
                                    ' Suppose the first four corners lie at z 0 and Points 5 to 8
                                    ' at z 3000. ZumaZ1 averages to 0, ZumaZ2 to 3000, and the
                                    ' axis runs through the centres of the two rectangles even
                                    ' when they are not centred on the origin.
                                    ZumaX1 = ZumaX1 / CNT
                                    ZumaY1 = ZumaY1 / CNT
                                    ZumaZ1 = ZumaZ1 / CNT
                                    ZumaX2 = 0
                                    ZumaY2 = 0
                                    ZumaZ2 = 0
                                    For i1 = CNT + 1 To UBound(JobData.DetailArray(I3).HoopStps(I4).Points)
                                        ZumaX2 = ZumaX2 + JobData.DetailArray(I3).HoopStps(I4).Points(i1).x
                                        ZumaY2 = ZumaY2 + JobData.DetailArray(I3).HoopStps(I4).Points(i1).y
                                        ZumaZ2 = ZumaZ2 + JobData.DetailArray(I3).HoopStps(I4).Points(i1).z
                                    Next
                                    ZumaX2 = ZumaX2 / CNT
                                    ZumaY2 = ZumaY2 / CNT
                                    ZumaZ2 = ZumaZ2 / CNT
                                End If
                                ' flg makes BZ take this hoop axis instead of a main bar's ends.
                                ' It is set even when the axis turns out shorter than 50.
                                flg = True
                                para = Math.Sqrt((ZumaX2 - ZumaX1) * (ZumaX2 - ZumaX1) + (ZumaY2 - ZumaY1) * (ZumaY2 - ZumaY1) + (ZumaZ2 - ZumaZ1) * (ZumaZ2 - ZumaZ1))
                                ' POsX1 keeps the axis length for the straight-bar count below.
                                POsX1 = para
                                ' Axes shorter than 50 get Ft = -1, so the station loop runs zero
                                ' times and the Ft > 1 straight bars are skipped. Otherwise Ft is
                                ' the smallest count with Ft × pitch ≥ para: para 3050 and pitch
                                ' 100 give Ft 31, i.e. 32 stations about 98.4 apart.
                                If para < 50 Then
                                    Ft = -1
                                Else
                                    Ft = 1
                                    Do While (para > (LnX1 * Ft))
                                        Ft = Ft + 1
                                    Loop
                                End If

                                'キー1(ＸＹ)
                                pax = ZumaX2 - ZumaX1
                                ' pa is the unnormalised axis from Zuma1 to Zuma2. It serves as
                                ' the normal of every station plane, so each ring is cut square to
                                ' the axis whatever its tilt.
                                pay = ZumaY2 - ZumaY1
                                paz = ZumaZ2 - ZumaZ1
                                Bxx = 0
                                Byy = 0
                                Bzz = 0
                                Tr11 = 0
                                Tr12 = 0
                                Tr13 = 0
                                Qax = 0
                                Qay = 0
                                Qaz = 0
                                Pvax = 0
                                Pvay = 0
                                Pvaz = 0
                                ' Builds a radial reference vector. B starts as -Y, Tr = B × pa,
                                ' then B = pa × Tr, which is perpendicular to the axis. A vertical
                                ' axis pa = (0, 0, h) gives (0, -h², 0). An axis parallel to Y
                                ' makes Tr and B zero, so circular sections need an axis not along
                                ' Y.
                                If SFG = True Then
                                    Bxx = 0
                                    Byy = -1
                                    Bzz = 0
                                    Tr11 = Byy * paz - Bzz * pay
                                    Tr12 = Bzz * pax - Bxx * paz
                                    Tr13 = Bxx * pay - Byy * pax
                                    Bxx = pay * Tr13 - paz * Tr12
                                    Byy = paz * Tr11 - pax * Tr13
                                    Bzz = pax * Tr12 - pay * Tr11
                                    '軸回転
                                    CoordTool.CalcMove3D(ZumaX1, ZumaY1, ZumaZ1, 0, 0, 0, Bxx, Byy, Bzz, Lptx, Qax, Qay, Qaz)
                                    CoordTool.CalcMove3D(ZumaX2, ZumaY2, ZumaZ2, 0, 0, 0, Bxx, Byy, Bzz, Lpbx, Pvax, Pvay, Pvaz)
                                End If

                                '移動
                                For i1 = 0 To Ft
                                    '1199/02/09 中間外周(Index=0)の時のスペシャーが点数に応じてかえる
                                    If i1 = 0 Or i1 = Ft Or JobData.DetailArray(I3).HoopStps(I4).SpFlag = 0 Then
                                        h = h + 1
                                        ReDim Preserve Joint(h)
                                        Joint(h) = New BarElement
                                        Joint(h).ID = BRNPID
                                        Joint(h).TkeiMark = JobData.DetailArray(I3).HoopStps(I4).TekMark
                                        Joint(h).TypeName = JobData.DetailArray(I3).HoopStps(I4).Kei
                                        Joint(h).Nblock = 0
                                        Joint(h).BarMat = ""
                                        Joint(h).Layer = JobCls.Layers(I2)
                                        Joint(h).HaiIndex = BZTOPG
                                        Joint(h).LayerX = cellX
                                        Joint(h).LayerY = cellY
                                        Joint(h).LayerZ = cellZ
                                        Joint(h).LayerHeight = 0
                                    End If
                                    Dim HHB As Integer = 0
                                    Dim MvX As Double = 0
                                    Dim MvY As Double = 0
                                    Dim MvZ As Double = 0
                                    Dim RVX As Double = 0
                                    Dim QPx0 As Double = 0
                                    Dim QPy0 As Double = 0
                                    Dim QPz0 As Double = 0
                                    Dim QPx1 As Double = 0
                                    Dim QPy1 As Double = 0
                                    Dim QPz1 As Double = 0
                                    Dim PX0 As Double = 0
                                    Dim PY0 As Double = 0
                                    Dim PZ0 As Double = 0
                                    Dim PX1 As Double = 0
                                    Dim PY1 As Double = 0
                                    Dim PZ1 As Double = 0

                                    ' HHB bit 1 draws a closed ring at this station; bit 2 draws
                                    ' one spiral turn from this station to the next. SpFlag 0
                                    ' draws rings only.
                                    If JobData.DetailArray(I3).HoopStps(I4).SpFlag = 0 Then
                                        HHB = 1 ' -> Shippo
                                    Else
                                        HHB = 0
                                        ' With SpFlag non-zero, station 0 gets HHB 3 (a ring and
                                        ' the first turn), interior stations get 2 (a turn only)
                                        ' and station Ft gets 1 (a ring only). Ft turns therefore
                                        ' join the two end rings.
                                        If i1 = 0 Or i1 = Ft Then HHB = HHB Or 1     '(2)わく材(ShipPhost)
                                        If i1 <> Ft Then HHB = HHB Or 2              '(1)わく材
                                    End If

                                    '相対移動量計算
                                    CoordTool.CalcMove3D(ZumaX1, ZumaY1, ZumaZ1, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, para * i1 / Ft, MvX, MvY, MvZ)
                                    ' Station plane in the form a·x + b·y + c·z + RVX = 0, with
                                    ' normal pa, through the station point. For pa = (0, 0, 3000)
                                    ' and a station at z = 1500, RVX is -4,500,000, which is the
                                    ' plane z = 1500.
                                    RVX = -(MvX * pax + MvY * pay + MvZ * paz)
                                    Dim RR As Double
                                    If (HHB And 1) > 0 Then
                                        If SFG = True Then
                                            ' 32 chords of 11.25 degrees each. Chord I5 runs from
                                            ' (I5 - 1) × 11.25 to I5 × 11.25, so the last one
                                            ' closes at 360.
                                            For I5 = 1 To 32
                                                RR = 360 * (I5 - 1) / 32
                                                ' Rotating both Qax and Pvax by RR about the
                                                ' Zuma1-Zuma2 axis gives the generator at that
                                                ' angle. Cutting it with the station plane gives one
                                                ' point of the ring. The two ends of the generator
                                                ' can sit at different offsets, so the ring radius
                                                ' changes linearly from Lptx at station 0 to Lpbx at
                                                ' station Ft.
                                                CoordTool.AxisRotate(Qax, Qay, Qaz, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, RR, QPx0, QPy0, QPz0)
                                                CoordTool.AxisRotate(Pvax, Pvay, Pvaz, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, RR, QPx1, QPy1, QPz1)
                                                CoordTool.CalcCrossLinePlane(QPx0, QPy0, QPz0, QPx1, QPy1, QPz1, pax, pay, paz, RVX, cx1, cy1, dx1)
                                                RR = 360 * (I5 - 0) / 32
                                                CoordTool.AxisRotate(Qax, Qay, Qaz, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, RR, PX0, PY0, PZ0)
                                                CoordTool.AxisRotate(Pvax, Pvay, Pvaz, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, RR, PX1, PY1, PZ1)
                                                CoordTool.CalcCrossLinePlane(PX0, PY0, PZ0, PX1, PY1, PZ1, pax, pay, paz, RVX, cx2, cy2, dx2)
                                                ' Column pieces get axis code 0, zero node steps and
                                                ' zero span ends. Only the blcode 2 and 3 path
                                                ' passes lineAxis, TSKR1, TSKR2 and the clipped zone
                                                ' ends to AppendBlock.
                                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.ColumnCoreSettings.Fugo, cellX, cellY, cellZ, 0, SFG, 0, 0, 0, 0, 0, 0)
                                            Next
                                        Else
                                            Dim pi As Integer = 0
                                            ' Points 1 to 4 pair with Points 5 to 8 as edge lines
                                            ' of the prism. pi wraps 4 back to 1, giving edges
                                            ' 1-2, 2-3, 3-4 and 4-1, so Points must reach index 8.
                                            For I5 = 1 To 4
                                                pi = I5 + 1
                                                If pi > 4 Then
                                                    pi = 1
                                                End If
                                                ' Each corner is where the edge line from Points(I5)
                                                ' to Points(I5 + 4) meets the station plane, so
                                                ' rings follow a section that widens or narrows
                                                ' along the set. Edge I5 ends at the corner cut from
                                                ' edge pi, and that is what closes the rectangle.
                                                CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(I5).x, JobData.DetailArray(I3).HoopStps(I4).Points(I5).y, JobData.DetailArray(I3).HoopStps(I4).Points(I5).z, JobData.DetailArray(I3).HoopStps(I4).Points(I5 + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(I5 + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(I5 + 4).z, pax, pay, paz, RVX, cx1, cy1, dx1)
                                                CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(pi).x, JobData.DetailArray(I3).HoopStps(I4).Points(pi).y, JobData.DetailArray(I3).HoopStps(I4).Points(pi).z, JobData.DetailArray(I3).HoopStps(I4).Points(pi + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(pi + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(pi + 4).z, pax, pay, paz, RVX, cx2, cy2, dx2)
                                                If (I5 = 1) Then
                                                    ' ex1 and ex2 keep the lengths of edges 1-2 and 2-3
                                                    ' for the straight bars added when a side has
                                                    ' exactly two bars. They are declared outside the
                                                    ' Select, so they hold the last rectangular section
                                                    ' drawn in this call and are 0 if only circular
                                                    ' sections were drawn.
                                                    ex1 = Math.Sqrt(Math.Pow(cx1 - cx2, 2) + Math.Pow(cy1 - cy2, 2) + Math.Pow(dx1 - dx2, 2))
                                                ElseIf (I5 = 2) Then
                                                    ex2 = Math.Sqrt(Math.Pow(cx1 - cx2, 2) + Math.Pow(cy1 - cy2, 2) + Math.Pow(dx1 - dx2, 2))
                                                End If
                                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.ColumnCoreSettings.Fugo, cellX, cellY, cellZ, 0, SFG, 0, 0, 0, 0, 0, 0)
                                            Next
                                            ' With more than two bars on either side, the element
                                            ' just drawn goes to SplitBlockIntoPanels with
                                            ' ColTenPark and BZLID. The resulting entries reach
                                            ' Joint only at the end of this case.
                                            If FileFormat.ColumnCoreSettings.BHOOP.XNUM > 2 Or FileFormat.ColumnCoreSettings.BHOOP.YNUM > 2 Then
                                                SplitBlockIntoPanels(BRNPID, h, Joint, BZLID, ColTenPark, 0, 0, "")
                                            End If
                                        End If
                                    End If
                                    If (HHB And 2) > 0 Then
                                        ' Only station 0 opens the spiral element, with ID BRNPID
                                        ' + 5. With SpFlag non-zero, stations 1 to Ft - 1 open no
                                        ' element of their own, so their turns go onto this one.
                                        If i1 = 0 Then
                                            h = h + 1
                                            ReDim Preserve Joint(h)
                                            Joint(h) = New BarElement
                                            Joint(h).ID = BRNPID + 5
                                            Joint(h).TkeiMark = JobData.DetailArray(I3).HoopStps(I4).TekMark
                                            Joint(h).TypeName = JobData.DetailArray(I3).HoopStps(I4).Kei
                                            Joint(h).Nblock = 0
                                            Joint(h).BarMat = ""
                                            Joint(h).Layer = JobCls.Layers(I2)
                                            Joint(h).HaiIndex = BZTOPG
                                            Joint(h).LayerX = cellX
                                            Joint(h).LayerY = cellY
                                            Joint(h).LayerZ = cellZ
                                            Joint(h).LayerHeight = 0
                                        End If
                                        If SFG = True Then
                                            ' RVX enters this loop as the station plane set above.
                                            ' Each chord replaces it with its own end plane, so
                                            ' after 32 chords RVX is the plane of station i1 + 1,
                                            ' which that station recomputes when it starts.
                                            For I5 = 1 To 32
                                                RR = 360 * (I5 - 1) / 32
                                                CoordTool.AxisRotate(Qax, Qay, Qaz, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, RR, QPx0, QPy0, QPz0)
                                                CoordTool.AxisRotate(Pvax, Pvay, Pvaz, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, RR, QPx1, QPy1, QPz1)
                                                CoordTool.CalcCrossLinePlane(QPx0, QPy0, QPz0, QPx1, QPy1, QPz1, pax, pay, paz, RVX, cx1, cy1, dx1)
                                                ' Each chord start is cut on the previous RVX and
                                                ' its end on a plane advanced by 1/32 of the station
                                                ' spacing. Consecutive chords therefore join, and
                                                ' one turn climbs exactly one station spacing.
                                                CoordTool.CalcMove3D(ZumaX1, ZumaY1, ZumaZ1, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, para * (i1 + I5 / 32) / Ft, MvX, MvY, MvZ)
                                                RVX = -(MvX * pax + MvY * pay + MvZ * paz)
                                                RR = 360 * (I5 - 0) / 32
                                                CoordTool.AxisRotate(Qax, Qay, Qaz, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, RR, PX0, PY0, PZ0)
                                                CoordTool.AxisRotate(Pvax, Pvay, Pvaz, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, RR, PX1, PY1, PZ1)
                                                CoordTool.CalcCrossLinePlane(PX0, PY0, PZ0, PX1, PY1, PZ1, pax, pay, paz, RVX, cx2, cy2, dx2)
                                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.ColumnCoreSettings.Fugo, cellX, cellY, cellZ, 0, SFG, 0, 0, 0, 0, 0, 0)
                                            Next
                                        Else
                                            Dim pi As Integer = 0
                                            For I5 = 1 To 4
                                                pi = I5 + 1
                                                If pi > 4 Then
                                                    pi = 1
                                                End If
                                                CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(I5).x, JobData.DetailArray(I3).HoopStps(I4).Points(I5).y, JobData.DetailArray(I3).HoopStps(I4).Points(I5).z, JobData.DetailArray(I3).HoopStps(I4).Points(I5 + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(I5 + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(I5 + 4).z, pax, pay, paz, RVX, cx1, cy1, dx1)
                                                ' Same spiral on the rectangle: each edge advances
                                                ' the plane by a quarter of the station spacing, and
                                                ' its start is cut on the previous plane.
                                                CoordTool.CalcMove3D(ZumaX1, ZumaY1, ZumaZ1, ZumaX1, ZumaY1, ZumaZ1, ZumaX2, ZumaY2, ZumaZ2, para * (i1 + I5 / 4) / Ft, MvX, MvY, MvZ)
                                                RVX = -(MvX * pax + MvY * pay + MvZ * paz)
                                                CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(pi).x, JobData.DetailArray(I3).HoopStps(I4).Points(pi).y, JobData.DetailArray(I3).HoopStps(I4).Points(pi).z, JobData.DetailArray(I3).HoopStps(I4).Points(pi + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(pi + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(pi + 4).z, pax, pay, paz, RVX, cx2, cy2, dx2)
                                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.ColumnCoreSettings.Fugo, cellX, cellY, cellZ, 0, SFG, 0, 0, 0, 0, 0, 0)
                                            Next
                                            If FileFormat.ColumnCoreSettings.BHOOP.XNUM > 2 Or FileFormat.ColumnCoreSettings.BHOOP.YNUM > 2 Then
                                                SplitBlockIntoPanels(BRNPID, h, Joint, BZLID, ColTenPark, 0, 0, "")
                                            End If
                                        End If
                                    End If
                                Next
                                ' Only when a side has exactly two bars and there are at least two
                                ' pitches. BHABA pitch and diameter fall back to THABA when zero
                                ' or empty.
                                If Ft > 1 And (FileFormat.ColumnCoreSettings.BHOOP.XNUM = 2 Or FileFormat.ColumnCoreSettings.BHOOP.YNUM = 2) Then
                                    Dim PITCHZUMA As Double = FileFormat.ColumnCoreSettings.BHABA.PIT
                                    If PITCHZUMA = 0 Then
                                        PITCHZUMA = FileFormat.ColumnCoreSettings.THABA.PIT
                                    End If
                                    Dim SKEI As String = FileFormat.ColumnCoreSettings.BHABA.KEI
                                    If (SKEI = "") Then
                                        SKEI = FileFormat.ColumnCoreSettings.THABA.KEI
                                    End If
                                    ' A bar count needs both a positive pitch and a diameter code.
                                    ' If either is still missing after the THABA fallback, this
                                    ' set adds no straight bars.
                                    If PITCHZUMA > 0 And SKEI <> "" Then
                                        ' Fix(x + 0.5) rounds half up for positive values. POsX1
                                        ' 3000 with PITCHZUMA 200 gives 15 bars, and 3100 gives 16
                                        ' (15.5 rounded up).
                                        Dim sif As Integer = CInt(Fix(POsX1 / PITCHZUMA + 0.5))
                                        ' XNUM 2 uses ex1, the length of edge 1-2; YNUM 2 uses
                                        ' ex2, the length of edge 2-3. When both are 2, both loops
                                        ' run: POsX1 3000 with pitch 200 gives 15 bars of each
                                        ' length, 30 in all. That count is added again for every
                                        ' hoop set that reaches this point.
                                        If FileFormat.ColumnCoreSettings.BHOOP.XNUM = 2 Then
                                            For I5 = 1 To sif
                                                h = h + 1
                                                ReDim Preserve Joint(h)
                                                Joint(h) = New BarElement
                                                ' These bars take ID BRNPID + 4 and the fixed mark
                                                ' "D", whatever TekMark the hoop set carries. Their
                                                ' diameter comes from the settings rather than from
                                                ' the set.
                                                Joint(h).ID = BRNPID + 4
                                                Joint(h).TkeiMark = "D"
                                                ' Mid(..., 2) drops the first character of the
                                                ' diameter code. Each bar is a line from the origin
                                                ' along x of length ex1, not at a model position.
                                                Joint(h).TypeName = Mid(SKEI, 2)
                                                Joint(h).Nblock = 0
                                                Joint(h).BarMat = ""
                                                Joint(h).Layer = JobCls.Layers(I2)
                                                Joint(h).HaiIndex = BZTOPG
                                                Joint(h).LayerX = cellX
                                                Joint(h).LayerY = cellY
                                                Joint(h).LayerZ = cellZ
                                                Joint(h).LayerHeight = 0
                                                cx1 = 0
                                                cx2 = ex1
                                                cy1 = 0
                                                cy2 = 0
                                                dx1 = 0
                                                dx2 = 0
                                                ' SFG is passed as False here, even when the section
                                                ' is circular.
                                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.ColumnCoreSettings.Fugo, cellX, cellY, cellZ, 0, False, 0, 0, 0, 0, 0, 0)
                                            Next
                                        End If
                                        If FileFormat.ColumnCoreSettings.BHOOP.YNUM = 2 Then
                                            For I5 = 1 To sif
                                                h = h + 1
                                                ReDim Preserve Joint(h)
                                                Joint(h) = New BarElement
                                                Joint(h).ID = BRNPID + 4
                                                Joint(h).TkeiMark = "D"
                                                Joint(h).TypeName = Mid(SKEI, 2)
                                                Joint(h).Nblock = 0
                                                Joint(h).BarMat = ""
                                                Joint(h).Layer = JobCls.Layers(I2)
                                                Joint(h).HaiIndex = BZTOPG
                                                Joint(h).LayerX = cellX
                                                Joint(h).LayerY = cellY
                                                Joint(h).LayerZ = cellZ
                                                Joint(h).LayerHeight = 0
                                                cx1 = 0
                                                cx2 = ex2
                                                cy1 = 0
                                                cy2 = 0
                                                dx1 = 0
                                                dx2 = 0
                                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.ColumnCoreSettings.Fugo, cellX, cellY, cellZ, 0, False, 0, 0, 0, 0, 0, 0)
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Panel sets repeat the hoop construction with their own points and pitch.
                    ' They draw one closed section at each interior station only and never a
                    ' spiral. The same pitch filter applies, so a set with a pitch under 10 adds
                    ' nothing.
                    If JobData.DetailArray(I3).PanelN > 0 Then
                        For I4 = 1 To JobData.DetailArray(I3).PanelN
                            Dim SFG As Boolean = False
                            If (FileFormat.ColumnCoreSettings.KEIJYO = "0") Then
                                SFG = True
                            End If
                            Dim CNT As Integer = 0
                            Dim Ft As Integer = 0
                            Dim LnX1 As Double = JobData.DetailArray(I3).Panels(I4).Pitch
                            Dim Lptx As Double = 0
                            Dim Lpbx As Double = 0
                            Dim LL1 As Double = 0
                            If Not (Math.Abs(LnX1) < 10) Then
                                Dim i1 As Integer
                                Dim Fax, Fay, Faz As Double
                                Dim Bxx, Byy, Bzz As Double
                                Dim Tr11, Tr12, Tr13 As Double
                                Dim Qax, Qay, Qaz As Double
                                Dim Pvax, Pvay, Pvaz As Double
                                ' Circular panels take their axis from Points 1 and 3 and their
                                ' radii from Points 2 and 4, like the hoops; LL1 is the true axis
                                ' length.
                                If SFG = True Then
                                    i1 = 0
                                    i1 = 1
                                    Pbx = JobData.DetailArray(I3).Panels(I4).Points(i1).x
                                    Pby = JobData.DetailArray(I3).Panels(I4).Points(i1).y
                                    Pbz = JobData.DetailArray(I3).Panels(I4).Points(i1).z
                                    i1 = 3
                                    Pmx = JobData.DetailArray(I3).Panels(I4).Points(i1).x
                                    Pmy = JobData.DetailArray(I3).Panels(I4).Points(i1).y
                                    Pmz = JobData.DetailArray(I3).Panels(I4).Points(i1).z
                                    i1 = 2
                                    Lptx = JobData.DetailArray(I3).Panels(I4).Points(i1).x
                                    i1 = 4
                                    Lpbx = JobData.DetailArray(I3).Panels(I4).Points(i1).x
                                    LL1 = Math.Sqrt((Pmx - Pbx) * (Pmx - Pbx) + (Pmy - Pby) * (Pmy - Pby) + (Pmz - Pbz) * (Pmz - Pbz))
                                Else
                                    Pbx = 0
                                    Pby = 0
                                    Pbz = 0
                                    ' Rectangular panels average their two halves exactly as the
                                    ' hoops do. Points must again hold the corners as two groups
                                    ' of four for the edge loop below, which reads indices up to
                                    ' 8.
                                    CNT = UBound(JobData.DetailArray(I3).Panels(I4).Points) / 2
                                    For i1 = 1 To CNT
                                        Pbx = Pbx + JobData.DetailArray(I3).Panels(I4).Points(i1).x
                                        Pby = Pby + JobData.DetailArray(I3).Panels(I4).Points(i1).y
                                        Pbz = Pbz + JobData.DetailArray(I3).Panels(I4).Points(i1).z
                                    Next
                                    Pbx = Pbx / CNT
                                    Pby = Pby / CNT
                                    Pbz = Pbz / CNT
                                    Pmx = 0
                                    Pmy = 0
                                    Pmz = 0
                                    For i1 = CNT + 1 To UBound(JobData.DetailArray(I3).Panels(I4).Points)
                                        Pmx = Pmx + JobData.DetailArray(I3).Panels(I4).Points(i1).x
                                        Pmy = Pmy + JobData.DetailArray(I3).Panels(I4).Points(i1).y
                                        Pmz = Pmz + JobData.DetailArray(I3).Panels(I4).Points(i1).z
                                    Next
                                    Pmx = Pmx / CNT
                                    Pmy = Pmy / CNT
                                    Pmz = Pmz / CNT
                                    ' Rectangular panels use only the z difference of the two
                                    ' centres as their height. Their station planes are horizontal
                                    ' because Fa is (0, 0, 1).
                                    LL1 = Pmz - Pbz
                                End If

                                ' Ft is the smallest count with Ft × pitch ≥ LL1, and at least 1.
                                If LL1 < LnX1 Then
                                    Ft = 1
                                Else
                                    Ft = 1
                                    Do While (LL1 > (LnX1 * Ft))
                                        Ft = Ft + 1
                                    Loop
                                End If
                                Fax = 0
                                Fay = 0
                                Faz = 0
                                Bxx = 0
                                Byy = 0
                                Bzz = 0
                                Tr11 = 0
                                Tr12 = 0
                                Tr13 = 0
                                Qax = 0
                                Qay = 0
                                Qaz = 0
                                Pvax = 0
                                Pvay = 0
                                Pvaz = 0
                                If SFG = True Then
                                    Fax = Pmx - Pbx
                                    Fay = Pmy - Pby
                                    Faz = Pmz - Pbz
                                Else
                                    Fax = 0
                                    Fay = 0
                                    Faz = 1
                                End If
                                'キー1(ＸＹ)
                                If SFG = True Then
                                    Bxx = 0
                                    Byy = -1
                                    Bzz = 0
                                    Tr11 = Byy * Faz - Bzz * Fay
                                    Tr12 = Bzz * Fax - Bxx * Faz
                                    Tr13 = Bxx * Fay - Byy * Fax
                                    Bxx = Fay * Tr13 - Faz * Tr12
                                    Byy = Faz * Tr11 - Fax * Tr13
                                    Bzz = Fax * Tr12 - Fay * Tr11
                                    '軸回転
                                    CoordTool.CalcMove3D(Pbx, Pby, Pbz, 0, 0, 0, Bxx, Byy, Bzz, Lptx, Qax, Qay, Qaz)
                                    CoordTool.CalcMove3D(Pmx, Pmy, Pmz, 0, 0, 0, Bxx, Byy, Bzz, Lpbx, Pvax, Pvay, Pvaz)
                                End If
                                '移動
                                Dim PSFT As Integer = 0
                                ' PSFT 2 marks the first panel at grid level 1, and PSFT 1 the
                                ' last panel at level Nspz; all others are 0. Only PSFT 2 queries
                                ' FindJobEntry with RV 1; all others use RV 0.
                                If (cellZ = 1 And I4 = 1) Then
                                    PSFT = 2
                                ElseIf (cellZ = JobData.Nspz And I4 = JobData.DetailArray(I3).PanelN) Then
                                    PSFT = 1
                                End If

                                ' TenTOP, TenBOT and BL are passed to FindJobEntry. Only TenTOP is
                                ' read afterwards: it is split into the mark CTM and the diameter
                                ' CTK, which every panel element of this set carries.
                                Dim TenTOP As String = ""
                                Dim TenBOT As String = ""
                                Dim BL As Double = 0
                                Dim TL As String = FileFormat.ColumnCoreSettings.BHOOP.KEI
                                Dim pnT As String = ""
                                Dim pnK As String = ""
                                Dim pnM As String = ""
                                ' pnT and pnK are the set's own mark and diameter, used whenever
                                ' FindJobEntry reports no entry. pnM is the set's own material; it
                                ' decides BarMat and is also handed to the split.
                                pnT = JobData.DetailArray(I3).Panels(I4).TekMark
                                pnK = JobData.DetailArray(I3).Panels(I4).Kei
                                pnM = JobData.DetailArray(I3).Panels(I4).Mate
                                Dim CTM As String = ""
                                Dim CTK As String = ""

                                If (PSFT = 2) Then '天端
                                    Dim RV As Integer = 1
                                    ' When FindJobEntry finds nothing, the panel keeps its own
                                    ' mark and diameter; otherwise both come from splitting
                                    ' TenTOP.
                                    If FindJobEntry(cellZ, FileFormat.ColumnCoreSettings.Fugo, TenTOP, TenBOT, BL, RV) = False Then
                                        CTM = pnT
                                        CTK = pnK
                                    Else
                                        CTM = SplitLeadingText(TenTOP, CTK)
                                    End If
                                Else    '底辺
                                    Dim RV As Integer = 0
                                    If FindJobEntry(cellZ, FileFormat.ColumnCoreSettings.Fugo, TenTOP, TenBOT, BL, RV) = False Then
                                        CTM = pnT
                                        CTK = pnK
                                    Else
                                        CTM = SplitLeadingText(TenTOP, CTK)
                                    End If
                                End If
                                Dim QP1x As Double = 0
                                Dim QP1y As Double = 0
                                Dim QP1z As Double = 0
                                Dim RVX As Double = 0
                                Dim QP2X As Double = 0
                                Dim QP2y As Double = 0
                                Dim QP2z As Double = 0
                                Dim QP3x As Double = 0
                                Dim QP3y As Double = 0
                                Dim QP3z As Double = 0
                                Dim PnX0 As Double = 0
                                Dim PnY0 As Double = 0
                                Dim PnZ0 As Double = 0
                                Dim PnX1 As Double = 0
                                Dim PnY1 As Double = 0
                                Dim PnZ1 As Double = 0
                                ' Only interior stations get a panel. LL1 600 with pitch 150 gives
                                ' Ft 4 and panels at 150, 300 and 450; Ft 1 gives none.
                                For i1 = 1 To Ft - 1
                                    ' Unlike hoops, every interior panel station opens its own
                                    ' element with ID BRNPID. Ft 4 therefore gives three panel
                                    ' elements per set. Each carries CTM and CTK, which are the
                                    ' set's own mark and diameter only when FindJobEntry failed.
                                    h = h + 1
                                    ReDim Preserve Joint(h)
                                    Joint(h) = New BarElement
                                    Joint(h).ID = BRNPID
                                    Joint(h).TkeiMark = CTM
                                    Joint(h).TypeName = CTK
                                    Joint(h).Nblock = 0
                                    ' An explicit panel material wins. Without one, the SiguHoop
                                    ' material is used only when the mark is "D".
                                    If (pnM = "") Then
                                        If (CTM = "D") Then
                                            ' SiguHoop comes from the job-wide BuildSettings, so
                                            ' every panel with mark "D" and no material of its own
                                            ' gets the same material.
                                            Joint(h).BarMat = JobData.BuildSettings.Rebar.SiguHoop.Mate
                                        Else
                                            Joint(h).BarMat = ""
                                        End If
                                    Else
                                        Joint(h).BarMat = pnM
                                    End If
                                    Joint(h).Layer = JobCls.Layers(I2)
                                    Joint(h).HaiIndex = BZTOPG
                                    Joint(h).LayerX = cellX
                                    Joint(h).LayerY = cellY
                                    Joint(h).LayerZ = cellZ
                                    Joint(h).LayerHeight = 0
                                    '相対移動量計算
                                    CoordTool.CalcMove3D(Pbx, Pby, Pbz, 0, 0, 0, Fax, Fay, Faz, LL1 * i1 / Ft, QP1x, QP1y, QP1z)
                                    RVX = -(QP1x * Fax + QP1y * Fay + QP1z * Faz)

                                    If SFG = True Then
                                        Dim RR As Double = 11.25
                                        For I5 = 1 To 32
                                            RR = (360 * (I5 - 1)) / 32
                                            ' Rotation is about the Pb-Pm axis, as for hoops. All
                                            ' 32 chords are cut on the same station plane, so
                                            ' every circular panel is a closed ring rather than a
                                            ' turn.
                                            CoordTool.AxisRotate(Qax, Qay, Qaz, Pbx, Pby, Pbz, Pmx, Pmy, Pmz, RR, QP2X, QP2y, QP2z)
                                            CoordTool.AxisRotate(Pvax, Pvay, Pvaz, Pbx, Pby, Pbz, Pmx, Pmy, Pmz, RR, QP3x, QP3y, QP3z)
                                            CoordTool.CalcCrossLinePlane(QP2X, QP2y, QP2z, QP3x, QP3y, QP3z, Fax, Fay, Faz, RVX, cx1, cy1, dx1)
                                            RR = (360 * (I5 - 0)) / 32
                                            CoordTool.AxisRotate(Qax, Qay, Qaz, Pbx, Pby, Pbz, Pmx, Pmy, Pmz, RR, PnX0, PnY0, PnZ0)
                                            CoordTool.AxisRotate(Pvax, Pvay, Pvaz, Pbx, Pby, Pbz, Pmx, Pmy, Pmz, RR, PnX1, PnY1, PnZ1)
                                            CoordTool.CalcCrossLinePlane(PnX0, PnY0, PnZ0, PnX1, PnY1, PnZ1, Fax, Fay, Faz, RVX, cx2, cy2, dx2)
                                            AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.ColumnCoreSettings.Fugo, cellX, cellY, cellZ, 0, SFG, 0, 0, 0, 0, 0, 0)
                                        Next
                                    Else
                                        Dim pi As Integer = 0
                                        Dim ZumaX01, ZumaY01 As Integer
                                        For I5 = 1 To 4
                                            pi = I5 + 1
                                            If pi > 4 Then
                                                pi = 1
                                            End If
                                            ' The four corners come from cutting edges Points(I5)
                                            ' to Points(I5 + 4) with the horizontal station plane.
                                            ' The panel therefore follows a sloping or tapering
                                            ' section at each height.
                                            CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).Panels(I4).Points(I5).x, JobData.DetailArray(I3).Panels(I4).Points(I5).y, JobData.DetailArray(I3).Panels(I4).Points(I5).z, JobData.DetailArray(I3).Panels(I4).Points(I5 + 4).x, JobData.DetailArray(I3).Panels(I4).Points(I5 + 4).y, JobData.DetailArray(I3).Panels(I4).Points(I5 + 4).z, Fax, Fay, Faz, RVX, cx1, cy1, dx1)
                                            CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).Panels(I4).Points(pi).x, JobData.DetailArray(I3).Panels(I4).Points(pi).y, JobData.DetailArray(I3).Panels(I4).Points(pi).z, JobData.DetailArray(I3).Panels(I4).Points(pi + 4).x, JobData.DetailArray(I3).Panels(I4).Points(pi + 4).y, JobData.DetailArray(I3).Panels(I4).Points(pi + 4).z, Fax, Fay, Faz, RVX, cx2, cy2, dx2)
                                            AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.ColumnCoreSettings.Fugo, cellX, cellY, cellZ, 0, SFG, 0, 0, 0, 0, 0, 0)
                                        Next
                                        ZumaX01 = 0
                                        ZumaY01 = 0
                                        ' Typ packs the tie counts as X × 100 + Y, so Typ 304
                                        ' gives 3 and 4. Typ 0 or below means no split.
                                        If JobData.DetailArray(I3).Panels(I4).Type > 0 Then
                                            ' Integer division gives the hundreds, and the
                                            ' remainder is the Y count. Typ 205 gives 2 and 5, and
                                            ' that passes the test below because Y is over 2.
                                            ZumaX01 = JobData.DetailArray(I3).Panels(I4).Type \ 100
                                            ZumaY01 = JobData.DetailArray(I3).Panels(I4).Type - ZumaX01 * 100
                                        End If
                                        If ZumaX01 > 2 Or ZumaY01 > 2 Then
                                            ' Panels pass their own material pnM to the split,
                                            ' while hoops pass an empty one.
                                            SplitBlockIntoPanels(BRNPID, h, Joint, BZLID, ColTenPark, ZumaX01, ZumaY01, pnM)
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                    Dim RUPC As Integer = BRNPID + 1
                    ' With ShukinN 0 no iteration runs, and then BZ is not written for this record
                    ' at all. Each main bar adds exactly one Jyoto and one JyotoZai entry, so E
                    ' rises by ShukinN.
                    For I4 = 1 To JobData.DetailArray(I3).ShukinN
                        RUPC = BRNPID + 1

                        ' RUPC is reset for every bar so that a +6 from point code 8 or 9 does not
                        ' carry over to the next bar. MainPointNot 108 gives code 8 and ID BRNPID
                        ' + 6.
                        Dim PTNOT As Integer = JobData.DetailArray(I3).Shukins(I4).MainPointNot
                        If PTNOT Mod 100 = 8 Then
                            RUPC = BRNPID + 6
                        ElseIf PTNOT Mod 100 = 9 Then
                            RUPC = BRNPID + 6
                        End If
                        ' Jyoto and JyotoZai grow together and share index E. Their per-block
                        ' arrays are 1-based with slot 0 unused.
                        E = E + 1
                        ReDim Preserve Jyoto(E)
                        Jyoto(E) = New BarElement
                        Jyoto(E).ID = RUPC
                        Jyoto(E).TkeiMark = "D"
                        Jyoto(E).TypeName = JobData.DetailArray(I3).Shukins(I4).Kei
                        Jyoto(E).Nblock = 1
                        Jyoto(E).BarMat = ""
                        Jyoto(E).Layer = JobCls.Layers(I2)
                        Jyoto(E).HaiIndex = BZTOPG
                        Jyoto(E).LayerX = cellX
                        Jyoto(E).LayerY = cellY
                        Jyoto(E).LayerZ = cellZ
                        Jyoto(E).LayerHeight = 0

                        ' Each per-block array is sized to index 1 for one block, and only slot 1
                        ' is filled. MidPoints(1) is left as a new point with no coordinates set.
                        Jyoto(E).StartPoints = New CoordTool.Point3D(1) {}
                        Jyoto(E).EndPoints = New CoordTool.Point3D(1) {}
                        Jyoto(E).MidPoints = New CoordTool.Point3D(1) {}
                        Jyoto(E).StartPoints(1) = New CoordTool.Point3D
                        Jyoto(E).StartPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).x
                        Jyoto(E).StartPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).y
                        Jyoto(E).StartPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).z
                        Jyoto(E).EndPoints(1) = New CoordTool.Point3D
                        ' The column bar runs from point 1 straight to point MainPointNum; any
                        ' points in between are not used.
                        Jyoto(E).EndPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(JobData.DetailArray(I3).Shukins(I4).MainPointNum).x
                        Jyoto(E).EndPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(JobData.DetailArray(I3).Shukins(I4).MainPointNum).y
                        Jyoto(E).EndPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(JobData.DetailArray(I3).Shukins(I4).MainPointNum).z
                        Jyoto(E).MidPoints(1) = New CoordTool.Point3D

                        Jyoto(E).Vertex = New CoordTool.Point3D
                        ' Vertex is filled from the chosen start and end by ComputeUnitDirection.
                        ' On the column path the ends are never swapped afterwards, so it is
                        ' computed only once.
                        ComputeUnitDirection(Jyoto(E).StartPoints(1).x, Jyoto(E).StartPoints(1).y, Jyoto(E).StartPoints(1).z, Jyoto(E).EndPoints(1).x, Jyoto(E).EndPoints(1).y, Jyoto(E).EndPoints(1).z, Jyoto(E).Vertex.x, Jyoto(E).Vertex.y, Jyoto(E).Vertex.z)

                        Jyoto(E).Fugo = New String(1) {}
                        Jyoto(E).Angles = New Double(1) {}
                        Jyoto(E).TORIX = New Integer(1) {}
                        Jyoto(E).TORIY = New Integer(1) {}
                        Jyoto(E).ToriZ = New Integer(1) {}
                        Jyoto(E).Torio = New Integer(1) {}
                        Jyoto(E).End1 = New Integer(1) {}
                        Jyoto(E).End2 = New Integer(1) {}
                        ' Fugo comes from the ColumnCoreSettings loaded for this record. The block
                        ' is stamped with the same grid cell as the record's Joint pieces.
                        Jyoto(E).Fugo(1) = FileFormat.ColumnCoreSettings.Fugo
                        Jyoto(E).Angles(1) = 0
                        Jyoto(E).TORIX(1) = cellX
                        Jyoto(E).TORIY(1) = cellY
                        Jyoto(E).ToriZ(1) = cellZ
                        Jyoto(E).Torio(1) = 0
                        Jyoto(E).End1(1) = 0
                        Jyoto(E).End2(1) = 0
                        ' JyotoZai(E) is created right after Jyoto(E), so both lists end at the
                        ' same E. Code that adds to one list must add to the other to keep that
                        ' pairing.
                        ReDim Preserve JyotoZai(E)
                        JyotoZai(E) = New BarGroup
                        ' JyotoZai always carries the bare BRNPID, even when Jyoto got +1 or +6.
                        JyotoZai(E).ID = BRNPID
                        JyotoZai(E).Nblock = 1
                        ReDim Preserve JyotoZai(E).StartPoints(1)
                        ReDim Preserve JyotoZai(E).EndPoints(1)
                        JyotoZai(E).StartPoints(1) = New CoordTool.Point3D
                        JyotoZai(E).StartPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).x
                        JyotoZai(E).StartPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).y
                        JyotoZai(E).StartPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).z
                        JyotoZai(E).EndPoints(1) = New CoordTool.Point3D
                        JyotoZai(E).EndPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(JobData.DetailArray(I3).Shukins(I4).MainPointNum).x
                        JyotoZai(E).EndPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(JobData.DetailArray(I3).Shukins(I4).MainPointNum).y
                        JyotoZai(E).EndPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(JobData.DetailArray(I3).Shukins(I4).MainPointNum).z
                        ReDim Preserve JyotoZai(E).ToriZ(1)
                        ' STZ is the value cellZ was read from, so this equals Jyoto(E).ToriZ(1).
                        JyotoZai(E).ToriZ(1) = JobData.DetailArray(I3).STZ
                        ' TX, TY and TZ equal cellX, cellY and cellZ. BZ must therefore already
                        ' hold that cell when a record with main bars arrives.
                        Dim TX As Integer = Jyoto(E).TORIX(1) '柱または梁ブロックにおける連結座標
                        Dim TY As Integer = Jyoto(E).TORIY(1) '柱または梁ブロックにおける連結座標
                        Dim TZ As Integer = Jyoto(E).ToriZ(1) '柱または梁ブロックにおける連結座標
                        ' Every main bar of the block writes the same cell BZ(cellX, cellY, cellZ). If any
                        ' hoop set had a pitch of 10 or more, the cell gets the axis ends of the
                        ' last such set; otherwise the ends of the last main bar win.
                        If flg = True Then
                            BZ(TX, TY, TZ).Start.x = ZumaX1
                            BZ(TX, TY, TZ).Start.y = ZumaY1
                            BZ(TX, TY, TZ).Start.z = ZumaZ1
                            BZ(TX, TY, TZ).[End].x = ZumaX2
                            BZ(TX, TY, TZ).[End].y = ZumaY2
                            BZ(TX, TY, TZ).[End].z = ZumaZ2
                        Else
                            BZ(TX, TY, TZ).Start.x = JyotoZai(E).StartPoints(1).x
                            BZ(TX, TY, TZ).Start.y = JyotoZai(E).StartPoints(1).y
                            BZ(TX, TY, TZ).Start.z = JyotoZai(E).StartPoints(1).z
                            BZ(TX, TY, TZ).[End].x = JyotoZai(E).EndPoints(1).x
                            BZ(TX, TY, TZ).[End].y = JyotoZai(E).EndPoints(1).y
                            BZ(TX, TY, TZ).[End].z = JyotoZai(E).EndPoints(1).z
                        End If

                        ' BuildBlockSegments runs once per main bar. It is called with E pointing
                        ' at the entry just added, after that bar's BZ cell has been written.
                        BuildBlockSegments(blcode, JobCls, I3, I4, E, Jyoto, JyotoZai)
                    Next
                    ' Split pieces from every hoop and panel set of this block are appended here
                    ' in one run, after the main bars, and h moves past them. BZLID must equal the
                    ' number of filled ColTenPark slots.
                    ReDim Preserve Joint(h + BZLID)
                    ' If no split happened, BZLID is 0: the ReDim keeps Joint at h and this loop
                    ' runs no times.
                    For I5 = 1 To BZLID
                        Joint(h + I5) = ColTenPark(I5).Clone
                    Next
                    h = h + BZLID
                Case 2, 3
                    If (blcode = 2) Then
                        ' Girder records use base ID 100 and are matched in GGhai on GroupId,
                        ' first match from index 1. BZTOPG stays 0 when nothing matches.
                        BRNPID = 100
                        For J2 = 1 To UBound(JobData.GGhai)
                            If JobData.GGhai(J2).GroupId = JobCls.HaiRec(I2) Then
                                BZTOPG = J2
                                FileFormat.GirderGroupHatch = JobData.GGhai(BZTOPG)
                                Exit For
                            End If
                        Next
                        ' Only records whose state suits mode continue: mode 0 keeps GGGSTA and
                        ' CGGSTA, mode 1 keeps FGGSTA and CFGSTA. A skipped record still leaves
                        ' GirderGroupHatch and GirderGroupSettings overwritten. A state not listed
                        ' runs in both modes with the settings left from before.
                        Select Case JobCls.States(I2)
                            Case "GGGSTA"
                                FileFormat.GirderGroupSettings = JobData.GGGSTA(JobCls.Staind(I2))
                                If mode = 1 Then
                                    ' Exit Sub here returns before any piece is built. h, E,
                                    ' Joint, Jyoto and JyotoZai come back unchanged for a record
                                    ' that the mode filters out.
                                    Exit Sub
                                End If
                            Case "CGGSTA"
                                FileFormat.GirderGroupSettings = JobData.CGGSTA(JobCls.Staind(I2))
                                If mode = 1 Then
                                    Exit Sub
                                End If
                            Case "FGGSTA"
                                FileFormat.GirderGroupSettings = JobData.FGGSTA(JobCls.Staind(I2))
                                If mode = 0 Then
                                    Exit Sub
                                End If
                            Case "CFGSTA"
                                FileFormat.GirderGroupSettings = JobData.CFGSTA(JobCls.Staind(I2))
                                If mode = 0 Then
                                    Exit Sub
                                End If
                        End Select
                    ElseIf (blcode = 3) Then
                        ' Records with blcode 3 use base ID 300 and are matched in KOBAhai on GID.
                        ' That gives IDs 300 for hoops, 301 for main bars, 302 for extra bars and
                        ' 304 to 306 for the other pieces.
                        BRNPID = 300
                        For J2 = 1 To UBound(JobData.KOBAhai)
                            If JobData.KOBAhai(J2).GID = JobCls.HaiRec(I2) Then
                                BZTOPG = J2
                                FileFormat.KobanHatch = JobData.KOBAhai(BZTOPG)
                                Exit For
                            End If
                        Next
                        ' Same filter for blcode 3 with its own states.
                        Select Case JobCls.States(I2)
                            Case "BBBSTA"
                                FileFormat.GirderGroupSettings = JobData.BBBSTA(JobCls.Staind(I2))
                                If mode = 1 Then
                                    Exit Sub
                                End If
                            Case "CBBSTA"
                                FileFormat.GirderGroupSettings = JobData.CBBSTA(JobCls.Staind(I2))
                                If mode = 1 Then
                                    Exit Sub
                                End If
                            Case "FBBSTA"
                                FileFormat.GirderGroupSettings = JobData.FBBSTA(JobCls.Staind(I2))
                                If mode = 0 Then
                                    Exit Sub
                                End If
                            Case "CFBSTA"
                                FileFormat.GirderGroupSettings = JobData.CFBSTA(JobCls.Staind(I2))
                                If mode = 0 Then
                                    Exit Sub
                                End If
                        End Select
                    End If

                    ' After the hoop loop, StX1 to EdZ1 hold the zone of the last set. Within a
                    ' set, their x and y go to every AppendBlock that draws a ring, bar or spiral
                    ' piece.
                    Dim StX1 As Double = 0
                    Dim StY1 As Double = 0
                    Dim StZ1 As Double = 0
                    Dim EdX1 As Double = 0
                    Dim EdY1 As Double = 0
                    Dim EdZ1 As Double = 0
                    Dim TSKR1 As Integer = 0
                    Dim TSKR2 As Integer = 0

                    If (blcode = 2) Then
                        ' TSKR1 and TSKR2 are the VID1 and VID2 steps from start node to end node.
                        ' They are passed to AppendBlock for every section cut at a station.
                        TSKR1 = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID).VerticalLinkId1 - JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID).VerticalLinkId1
                        TSKR2 = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID).VerticalLinkId2 - JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID).VerticalLinkId2
                    Else
                        ' For blcode 3, the same node steps are taken from KobanHatch. Both
                        ' hatches hold whatever the searches above left, so a record with no
                        ' matching entry uses the nodes of a hatch set earlier.
                        TSKR1 = JobData.KeiNode(FileFormat.KobanHatch.ENodeID).VerticalLinkId1 - JobData.KeiNode(FileFormat.KobanHatch.SNodeID).VerticalLinkId1
                        TSKR2 = JobData.KeiNode(FileFormat.KobanHatch.ENodeID).VerticalLinkId2 - JobData.KeiNode(FileFormat.KobanHatch.SNodeID).VerticalLinkId2
                    End If

                    ' A record with no hoop sets skips the rings, ties and diameter 10 bars. It
                    ' still adds its main bars and any extra bars below.
                    If JobData.DetailArray(I3).HoopStpN > 0 Then
                        ' HoopCnt only decides whether boundary stations are trimmed at all.
                        ' HoopFL1, each set's Num, selects which set is trimmed and how.
                        Dim HoopCnt As Integer = JobData.DetailArray(I3).HoopStpN
                        Dim HoopFL1 As Integer = 0
                        ' ZS3 and HoopLL are declared outside the set loop and build up over all
                        ' sets of the record. They are read once, after that loop, to add the
                        ' diameter 10 bars.
                        Dim ZS3 As Double = 0
                        Dim HoopLL As Double = 0
                        For I4 = 1 To JobData.DetailArray(I3).HoopStpN
                            HoopFL1 = JobData.DetailArray(I3).HoopStps(I4).Num
                            Dim CNT As Integer = 0
                            Dim Ft As Integer = 0
                            Dim KoutenKei As Integer = 0
                            Dim LnX1 As Double = JobData.DetailArray(I3).HoopStps(I4).Pitch
                            ' With eight Points, CNT is 4, so aa averages Points 1 and 2 and ba
                            ' averages Points 5 and 6. These are one edge of the first half and
                            ' the matching edge of the second.
                            CNT = UBound(JobData.DetailArray(I3).HoopStps(I4).Points) / 2 '前半頂点数(1個の場合1) 1998/01/16
                            Dim aax As Double = 0
                            Dim aay As Double = 0
                            Dim aaz As Double = 0
                            Dim KabaT0, KabaT1, DZua As Double
                            ' aa is the midpoint of Points 1 and 2, and ba the midpoint of Points
                            ' CNT + 1 and CNT + 2. Planes through them, perpendicular to the
                            ' member axis, clip StPos-EdPos to this set's zone, and para is the
                            ' clipped length.
                            For I5 = 1 To 2
                                aax = aax + JobData.DetailArray(I3).HoopStps(I4).Points(I5).x
                                aay = aay + JobData.DetailArray(I3).HoopStps(I4).Points(I5).y
                                aaz = aaz + JobData.DetailArray(I3).HoopStps(I4).Points(I5).z
                            Next
                            aax = aax / 2
                            aay = aay / 2
                            aaz = aaz / 2
                            Dim bax As Double = 0
                            Dim bay As Double = 0
                            Dim baz As Double = 0
                            For I5 = CNT + 1 To CNT + 2
                                bax = bax + JobData.DetailArray(I3).HoopStps(I4).Points(I5).x
                                bay = bay + JobData.DetailArray(I3).HoopStps(I4).Points(I5).y
                                baz = baz + JobData.DetailArray(I3).HoopStps(I4).Points(I5).z
                            Next
                            bax = bax / 2
                            bay = bay / 2
                            baz = baz / 2
                            ' StX1 to EdZ1 are reset from StPos and EdPos for every set, so each
                            ' set clips the full member axis rather than the previous zone.
                            StX1 = JobData.DetailArray(I3).StPos.X
                            StY1 = JobData.DetailArray(I3).StPos.Y
                            StZ1 = JobData.DetailArray(I3).StPos.Z
                            EdX1 = JobData.DetailArray(I3).EdPos.X
                            EdY1 = JobData.DetailArray(I3).EdPos.Y
                            EdZ1 = JobData.DetailArray(I3).EdPos.Z
                            ' AX01, BX01 and CX01 form the unnormalised member direction from
                            ' StPos to EdPos. The same vector is the normal of aa's plane, ba's
                            ' plane and every station plane of the set, so all sections are cut
                            ' square to the member.
                            Dim AX01 As Double = EdX1 - StX1
                            Dim BX01 As Double = EdY1 - StY1
                            Dim CX01 As Double = EdZ1 - StZ1
                            Dim DX01 As Double = 0
                            Dim RVX As Double = 0
                            Dim PX1 As Double = 0
                            Dim PY1 As Double = 0
                            Dim PZ1 As Double = 0
                            Dim PX2 As Double = 0
                            Dim PY2 As Double = 0
                            Dim PZ2 As Double = 0

                            ' The plane form uses the unnormalised member direction as normal. An
                            ' axis (1000, 0, 0) with aa.x = 200 gives DX01 = -200,000, the plane x
                            ' = 200.
                            DX01 = -(AX01 * aax + BX01 * aay + CX01 * aaz)
                            RVX = -(AX01 * bax + BX01 * bay + CX01 * baz)
                            ' PX1 is where the member axis meets the plane through aa, and PX2
                            ' where it meets the plane through ba. Both planes share the member
                            ' direction as normal, so only the positions of aa and ba along the
                            ' axis matter, not their offset from it.
                            CoordTool.CalcCrossLinePlane(StX1, StY1, StZ1, EdX1, EdY1, EdZ1, AX01, BX01, CX01, DX01, PX1, PY1, PZ1)
                            CoordTool.CalcCrossLinePlane(StX1, StY1, StZ1, EdX1, EdY1, EdZ1, AX01, BX01, CX01, RVX, PX2, PY2, PZ2)
                            StX1 = PX1
                            StY1 = PY1
                            StZ1 = PZ1
                            EdX1 = PX2
                            EdY1 = PY2
                            EdZ1 = PZ2

                            ' Take a member along X with aa at x 200 and ba at x 1200: the zone
                            ' runs from 200 to 1200 and para is 1000.
                            para = Math.Sqrt((EdX1 - StX1) * (EdX1 - StX1) + (EdY1 - StY1) * (EdY1 - StY1) + (EdZ1 - StZ1) * (EdZ1 - StZ1))
                            ' A zone shorter than one pitch gets Ft 1 and KoutenKei 1, so at most
                            ' its two end stations are drawn.
                            If (para < LnX1 Or LnX1 <= 0) Then
                                Ft = 1
                                KoutenKei = 1
                            Else
                                '1197/10/21 追加
                                Ft = CInt(Fix(para / LnX1 + 0.5))
                                KoutenKei = Ft
                                If Ft < 1 Then
                                    Ft = 1
                                    KoutenKei = 1
                                End If
                                ' Ft is recomputed as the smallest count with Ft × pitch ≥ para,
                                ' and KoutenKei, which divides para for station positions, is set
                                ' to the same count. With para 1000 and pitch 300 both are 4.
                                Ft = 1
                                Do While (para > (LnX1 * Ft))
                                    Ft = Ft + 1
                                Loop
                                KoutenKei = Ft
                            End If
                            ' HoopLL sums the zone lengths of all sets and feeds the count of the
                            ' diameter 10 bars after the loop.
                            HoopLL = HoopLL + para
                            Dim NoKabaF As Integer = 0
                            Dim KMENX As Double = 0
                            Dim KMED As Double = 0
                            Dim KMBG As Integer = 0
                            ' KMBG and KMEN are the first and last stations actually drawn: 0 and
                            ' Ft unless the trimming below moves them. NoKabaF instead keeps both
                            ' end stations and only insets them.
                            Dim KMEN As Integer = Ft
                            ' Boundary stations are trimmed only when the member has more than one
                            ' hoop set; a single set draws every station from 0 to Ft.
                            If HoopCnt > 1 Then
                                'Hirakiari
                                If (blcode = 2 And (FileFormat.GirderGroupSettings.LeftBottomWidth <> FileFormat.GirderGroupSettings.CenterBottomWidth Or FileFormat.GirderGroupSettings.CenterBottomWidth <> FileFormat.GirderGroupSettings.RightBottomWidth) _
                                    Or (FileFormat.GirderGroupSettings.LeftDeckDepth <> FileFormat.GirderGroupSettings.CenterDeckDepth Or FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.RightDeckDepth)) Then
                                    ' The If above reads as (blcode = 2 And width differs) Or
                                    ' depth differs, because And binds tighter than Or, so a depth
                                    ' change alone also applies when blcode is 3. In that case set
                                    ' Num 2 keeps every station but insets its first and last by
                                    ' 2.5 × diameter.
                                    If (HoopFL1 = 2) Then
                                        NoKabaF = 1
                                    End If
                                Else
                                    If (FileFormat.GirderGroupSettings.LeftStiffener.NUM >= 2) Then
                                        KMED = Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2))
                                    End If
                                    If (FileFormat.GirderGroupSettings.CSTP.NUM >= 2) Then
                                        KMENX = Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2))
                                    End If
                                    ' Otherwise boundary stations are split by diameter. When the
                                    ' LSTP diameter is at least the CSTP one (also when both read
                                    ' 0 or NUM is under 2), set Num 2 drops both of its end
                                    ' stations. If not, set Num 1 drops its last station and set
                                    ' Num 3 its first. Mid drops the first character before Val
                                    ' reads the number.
                                    If KMED >= KMENX Then
                                        ' Dropping both ends of a set with Ft 1 gives KMBG 1 and
                                        ' KMEN 0. The station loop then runs no times, and that
                                        ' set draws no rings.
                                        If (HoopFL1 = 2) Then
                                            KMBG = 1
                                            KMEN = Ft - 1
                                        End If
                                    Else
                                        If (HoopFL1 = 1) Then
                                            ' With Ft 4, set Num 1 draws stations 0 to 3, and set
                                            ' Num 3 draws stations 1 to 4.
                                            KMEN = Ft - 1
                                        End If
                                        If (HoopFL1 = 3) Then
                                            KMBG = 1
                                        End If
                                    End If

                                End If
                            End If

                            Dim KMBGH As Integer = 0
                            Dim KMENH As Integer = 0
                            ' With KMBG 1, KMEN 3 and Ft 4, the loop visits stations 1 to 3.
                            ' Station positions still divide para by KoutenKei, so a dropped
                            ' station leaves a gap; the remaining stations are not respaced.
                            For i121 = KMBG To KMEN
                                ' The opening rule is the same as on the column path, but it is
                                ' keyed on KMBG and KMEN, the first and last stations that survive
                                ' trimming. A trimmed set still opens an element at its new ends.
                                If i121 = KMBG Or i121 = KMEN Or JobData.DetailArray(I3).HoopStps(I4).SpFlag = 0 Then
                                    h = h + 1
                                    ReDim Preserve Joint(h)
                                    Joint(h) = New BarElement
                                    Joint(h).ID = BRNPID
                                    Joint(h).TkeiMark = JobData.DetailArray(I3).HoopStps(I4).TekMark
                                    Joint(h).TypeName = JobData.DetailArray(I3).HoopStps(I4).Kei
                                    Joint(h).Nblock = 0
                                    Joint(h).BarMat = ""
                                    Joint(h).Layer = JobCls.Layers(I2)
                                    Joint(h).HaiIndex = BZTOPG
                                    Joint(h).LayerX = cellX
                                    Joint(h).LayerY = cellY
                                    Joint(h).LayerZ = cellZ
                                    ' Unlike the column path, girder pieces carry lineAxis as
                                    ' LayerHeight, and the same value goes to AppendBlock.
                                    Joint(h).LayerHeight = lineAxis
                                End If

                                Dim WTFLG As Integer = 0
                                ' KMBGH and KMENH record h at stations 0 and Ft, and each stays 0
                                ' when trimming skipped that station. The tie loop below runs once
                                ' per station from KMBG to KMEN.
                                If i121 = 0 Then
                                    KMBGH = h
                                End If
                                If i121 = Ft Then
                                    KMENH = h
                                End If
                                ' Same bit meaning as HHB in the column path: 1 is a ring, 2 is
                                ' one spiral turn to the next station.
                                If JobData.DetailArray(I3).HoopStps(I4).SpFlag = 0 Then
                                    WTFLG = 1 ' -> Shippo
                                Else
                                    WTFLG = 0
                                    If i121 = 0 Or i121 = Ft Then WTFLG = WTFLG Or 1     '(1)わく材
                                    If i121 <> Ft Then WTFLG = WTFLG Or 2                '(2)わく保護材
                                End If
                                ' First station moves in by 2.5 × diameter and the last moves back
                                ' by the same. Interior stations spread over para less 5 ×
                                ' diameter. Diameter 13 gives an inset of 32.5.
                                If NoKabaF = 1 Then
                                    If i121 = KMBG Then
                                        CoordTool.CalcMove3D(StX1, StY1, StZ1, StX1, StY1, StZ1, EdX1, EdY1, EdZ1, para * i121 / KoutenKei + Val(JobData.DetailArray(I3).HoopStps(I4).Kei) * 2.5, KabaT0, KabaT1, DZua)
                                    ElseIf i121 = KMEN Then
                                        CoordTool.CalcMove3D(StX1, StY1, StZ1, StX1, StY1, StZ1, EdX1, EdY1, EdZ1, para * i121 / KoutenKei - Val(JobData.DetailArray(I3).HoopStps(I4).Kei) * 2.5, KabaT0, KabaT1, DZua)
                                    Else
                                        ' With para 1000, KoutenKei 4 and diameter 13, station 0
                                        ' sits at 32.5, station 2 at 32.5 + 935 × 2 / 4 = 500, and
                                        ' station 4 at 967.5. The interior formula gives the same
                                        ' two ends, so the spacing stays even.
                                        CoordTool.CalcMove3D(StX1, StY1, StZ1, StX1, StY1, StZ1, EdX1, EdY1, EdZ1, Val(JobData.DetailArray(I3).HoopStps(I4).Kei) * 2.5 + (para - Val(JobData.DetailArray(I3).HoopStps(I4).Kei) * 2.5 * 2) * i121 / KoutenKei, KabaT0, KabaT1, DZua)
                                    End If
                                Else
                                    ' Without the inset, stations are spaced evenly at para /
                                    ' KoutenKei from the narrowed start.
                                    CoordTool.CalcMove3D(StX1, StY1, StZ1, StX1, StY1, StZ1, EdX1, EdY1, EdZ1, para * i121 / KoutenKei, KabaT0, KabaT1, DZua)
                                End If

                                RVX = -(KabaT0 * AX01 + KabaT1 * BX01 + DZua * CX01)
                                Dim ReadKBN As Integer = JobData.DetailArray(I3).HoopStps(I4).Type

                                Dim Kaba123 As Double = 0
                                If (WTFLG And 1) > 0 Then
                                    ' Typ 1 draws a single straight bar across the section. Edges
                                    ' 2-6 and 3-7 are cut at the station, and each end is pulled
                                    ' toward the other by Kaba123. Kaba123 is half of
                                    ' AngleFromCode(Kei) plus 1.5 × diameter up to 16, or 2 ×
                                    ' diameter above 16: diameter 13 adds 19.5, diameter 19 adds
                                    ' 38.
                                    If ReadKBN = 1 Then
                                        Kaba123 = AngleFromCode(JobData.DetailArray(I3).HoopStps(I4).Kei) / 2
                                        If (Val(JobData.DetailArray(I3).HoopStps(I4).Kei) <= 16) Then
                                            Kaba123 = Kaba123 + 1.5 * Val(JobData.DetailArray(I3).HoopStps(I4).Kei)
                                        Else
                                            Kaba123 = Kaba123 + 2.0 * Val(JobData.DetailArray(I3).HoopStps(I4).Kei)
                                        End If
                                        Dim LLL As Integer = 2
                                        ' Edges 2-6 and 3-7 are used as given. With eight points,
                                        ' these are the second and third corners of each half of
                                        ' the section.
                                        CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(LLL).x, JobData.DetailArray(I3).HoopStps(I4).Points(LLL).y, JobData.DetailArray(I3).HoopStps(I4).Points(LLL).z, JobData.DetailArray(I3).HoopStps(I4).Points(LLL + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(LLL + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(LLL + 4).z, AX01, BX01, CX01, RVX, TR1, TR2, TR3)
                                        LLL = 3
                                        CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(LLL).x, JobData.DetailArray(I3).HoopStps(I4).Points(LLL).y, JobData.DetailArray(I3).HoopStps(I4).Points(LLL).z, JobData.DetailArray(I3).HoopStps(I4).Points(LLL + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(LLL + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(LLL + 4).z, AX01, BX01, CX01, RVX, TRR1, TRR2, TRR3)

                                        ' Each end is moved toward the other by Kaba123, so the
                                        ' bar is 2 × Kaba123 shorter than the gap between the two
                                        ' edges. A 500 gap with Kaba123 40 gives a 420 bar.
                                        CoordTool.CalcMove3D(TR1, TR2, TR3, TR1, TR2, TR3, TRR1, TRR2, TRR3, Kaba123, cx1, cy1, dx1)
                                        CoordTool.CalcMove3D(TRR1, TRR2, TRR3, TRR1, TRR2, TRR3, TR1, TR2, TR3, Kaba123, cx2, cy2, dx2)
                                        AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.GirderGroupSettings.Fugo, cellX, cellY, cellZ, lineAxis, False, TSKR1, TSKR2, StX1, StY1, EdX1, EdY1)
                                    Else
                                        Dim pib As Integer = 0
                                        For pic = 1 To 4
                                            pib = pic + 1
                                            If pib > 4 Then
                                                pib = 1
                                            End If
                                            ' The ring is cut with the plane normal to the member
                                            ' direction, so on a sloping member each section lies
                                            ' square to the member rather than vertical.
                                            CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(pic).x, JobData.DetailArray(I3).HoopStps(I4).Points(pic).y, JobData.DetailArray(I3).HoopStps(I4).Points(pic).z, JobData.DetailArray(I3).HoopStps(I4).Points(pic + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(pic + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(pic + 4).z, AX01, BX01, CX01, RVX, cx1, cy1, dx1)
                                            CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(pib).x, JobData.DetailArray(I3).HoopStps(I4).Points(pib).y, JobData.DetailArray(I3).HoopStps(I4).Points(pib).z, JobData.DetailArray(I3).HoopStps(I4).Points(pib + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(pib + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(pib + 4).z, AX01, BX01, CX01, RVX, cx2, cy2, dx2)
                                            AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.GirderGroupSettings.Fugo, cellX, cellY, cellZ, lineAxis, False, TSKR1, TSKR2, StX1, StY1, EdX1, EdY1)
                                            ' ZS3 takes the length of an edge whose two ends have
                                            ' equal z, plus the diameter, less 10: a 400 edge with
                                            ' diameter 13 gives 403. The last such edge over all
                                            ' sets wins, and ZS3 > 0 is what adds the diameter 10
                                            ' bars after the loop.
                                            If Math.Abs(dx1 - dx2) < 0.00001 Then
                                                ZS3 = Math.Sqrt(Math.Pow(cx1 - cx2, 2) + Math.Pow(cy1 - cy2, 2) + Math.Pow(dx1 - dx2, 2)) + Val(JobData.DetailArray(I3).HoopStps(I4).Kei) - 10
                                            End If
                                        Next
                                    End If
                                End If
                                ' Spirals here always use the rectangular edges, with station
                                ' spacing para / KoutenKei.
                                If (WTFLG And 2) > 0 Then
                                    If (i121 = 0) Then
                                        h = h + 1
                                        ReDim Preserve Joint(h)
                                        Joint(h) = New BarElement
                                        Joint(h).ID = BRNPID + 5
                                        Joint(h).TkeiMark = JobData.DetailArray(I3).HoopStps(I4).TekMark
                                        Joint(h).TypeName = JobData.DetailArray(I3).HoopStps(I4).Kei
                                        Joint(h).Nblock = 0
                                        Joint(h).BarMat = ""
                                        Joint(h).Layer = JobCls.Layers(I2)
                                        Joint(h).HaiIndex = BZTOPG
                                        Joint(h).LayerX = cellX
                                        Joint(h).LayerY = cellY
                                        Joint(h).LayerZ = cellZ
                                        Joint(h).LayerHeight = lineAxis
                                    End If
                                    Dim i121a As Integer = 0
                                    ' The girder spiral always walks the four edges, even when the
                                    ' settings describe a circular shape, because this path never
                                    ' reads KEIJYO.
                                    For i121b = 1 To 4
                                        i121a = i121b + 1
                                        If i121a > 4 Then
                                            i121a = 1
                                        End If
                                        CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(i121b).x, JobData.DetailArray(I3).HoopStps(I4).Points(i121b).y, JobData.DetailArray(I3).HoopStps(I4).Points(i121b).z, JobData.DetailArray(I3).HoopStps(I4).Points(i121b + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(i121b + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(i121b + 4).z, AX01, BX01, CX01, RVX, cx1, cy1, dx1)

                                        ' Quarter planes follow para × (i121 + k / 4) / KoutenKei,
                                        ' with no NoKabaF inset. When the inset applies, the first
                                        ' quarter still starts on the inset plane, and each turn
                                        ' ends on the next untrimmed station position.
                                        CoordTool.CalcMove3D(StX1, StY1, StZ1, StX1, StY1, StZ1, EdX1, EdY1, EdZ1, para * (i121 + i121b / 4) / KoutenKei, KabaT0, KabaT1, DZua)
                                        RVX = -(KabaT0 * AX01 + KabaT1 * BX01 + DZua * CX01)

                                        CoordTool.CalcCrossLinePlane(JobData.DetailArray(I3).HoopStps(I4).Points(i121a).x, JobData.DetailArray(I3).HoopStps(I4).Points(i121a).y, JobData.DetailArray(I3).HoopStps(I4).Points(i121a).z, JobData.DetailArray(I3).HoopStps(I4).Points(i121a + 4).x, JobData.DetailArray(I3).HoopStps(I4).Points(i121a + 4).y, JobData.DetailArray(I3).HoopStps(I4).Points(i121a + 4).z, AX01, BX01, CX01, RVX, cx2, cy2, dx2)
                                        AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.GirderGroupSettings.Fugo, cellX, cellY, cellZ, lineAxis, False, TSKR1, TSKR2, StX1, StY1, EdX1, EdY1)
                                    Next
                                End If
                            Next

                            ' Typ above 2 adds Typ - 2 intermediate ties at fractions i / (Typ -
                            ' 1) between edge 1-2 and edge 4-3, so Typ 4 gives ties at 1/3 and
                            ' 2/3. They use the section points as given, without a station cut.
                            If Ft > 1 And JobData.DetailArray(I3).HoopStps(I4).Type > 2 Then
                                Dim HST As Integer = JobData.DetailArray(I3).HoopStps(I4).Type - 2
                                If HST > 0 Then
                                    ' Both branches build the ties with the same steps, so a
                                    ' change to one must also be made in the other.
                                    If JobData.DetailArray(I3).HoopStps(I4).SpFlag = 1 Then
                                        ' Ties are added for every drawn station from KMBG to
                                        ' KMEN, with identical coordinates each time. Ft 4 with no
                                        ' trimming and Typ 4 gives 5 stations × 2 ties: 10
                                        ' elements that repeat the same two lines.
                                        For i121 = KMBG To KMEN
                                            For i121b = 1 To HST
                                                h = h + 1
                                                ReDim Preserve Joint(h)
                                                Joint(h) = New BarElement
                                                Joint(h).ID = BRNPID + 6
                                                Joint(h).TkeiMark = JobData.DetailArray(I3).HoopStps(I4).TekMark
                                                Joint(h).TypeName = JobData.DetailArray(I3).HoopStps(I4).Kei
                                                Joint(h).Nblock = 0
                                                Joint(h).BarMat = ""
                                                Joint(h).Layer = JobCls.Layers(I2)
                                                Joint(h).HaiIndex = BZTOPG
                                                Joint(h).LayerX = cellX
                                                Joint(h).LayerY = cellY
                                                Joint(h).LayerZ = cellZ
                                                Joint(h).LayerHeight = lineAxis
                                                ' Tie i121b runs from the point i121b / (HST + 1) of
                                                ' the way from Points 1 to Points 2, to the point
                                                ' the same fraction of the way from Points 4 to
                                                ' Points 3. With Points 1 and 2 at z 0 and 600 and
                                                ' HST 2, the first tie starts at z 200.
                                                dx1 = JobData.DetailArray(I3).HoopStps(I4).Points(1).z + (JobData.DetailArray(I3).HoopStps(I4).Points(2).z - JobData.DetailArray(I3).HoopStps(I4).Points(1).z) * (i121b / (HST + 1))
                                                dx2 = JobData.DetailArray(I3).HoopStps(I4).Points(4).z + (JobData.DetailArray(I3).HoopStps(I4).Points(3).z - JobData.DetailArray(I3).HoopStps(I4).Points(4).z) * (i121b / (HST + 1))
                                                cy1 = JobData.DetailArray(I3).HoopStps(I4).Points(1).y + (JobData.DetailArray(I3).HoopStps(I4).Points(2).y - JobData.DetailArray(I3).HoopStps(I4).Points(1).y) * (i121b / (HST + 1))
                                                cy2 = JobData.DetailArray(I3).HoopStps(I4).Points(4).y + (JobData.DetailArray(I3).HoopStps(I4).Points(3).y - JobData.DetailArray(I3).HoopStps(I4).Points(4).y) * (i121b / (HST + 1))
                                                cx1 = JobData.DetailArray(I3).HoopStps(I4).Points(1).x + (JobData.DetailArray(I3).HoopStps(I4).Points(2).x - JobData.DetailArray(I3).HoopStps(I4).Points(1).x) * (i121b / (HST + 1))
                                                cx2 = JobData.DetailArray(I3).HoopStps(I4).Points(4).x + (JobData.DetailArray(I3).HoopStps(I4).Points(3).x - JobData.DetailArray(I3).HoopStps(I4).Points(4).x) * (i121b / (HST + 1))
                                                ' Ties pass zero node steps and zero zone ends,
                                                ' unlike the rings of the same set.
                                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.GirderGroupSettings.Fugo, cellX, cellY, cellZ, lineAxis, False, 0, 0, 0, 0, 0, 0)
                                            Next
                                        Next
                                    Else
                                        For i121 = KMBG To KMEN
                                            For i121b = 1 To HST
                                                h = h + 1
                                                ReDim Preserve Joint(h)
                                                Joint(h) = New BarElement
                                                Joint(h).ID = BRNPID + 6
                                                Joint(h).TkeiMark = JobData.DetailArray(I3).HoopStps(I4).TekMark
                                                Joint(h).TypeName = JobData.DetailArray(I3).HoopStps(I4).Kei
                                                Joint(h).Nblock = 0
                                                Joint(h).BarMat = ""
                                                Joint(h).Layer = JobCls.Layers(I2)
                                                Joint(h).HaiIndex = BZTOPG
                                                Joint(h).LayerX = cellX
                                                Joint(h).LayerY = cellY
                                                Joint(h).LayerZ = cellZ
                                                Joint(h).LayerHeight = lineAxis
                                                dx1 = JobData.DetailArray(I3).HoopStps(I4).Points(1).z + (JobData.DetailArray(I3).HoopStps(I4).Points(2).z - JobData.DetailArray(I3).HoopStps(I4).Points(1).z) * (i121b / (HST + 1))
                                                dx2 = JobData.DetailArray(I3).HoopStps(I4).Points(4).z + (JobData.DetailArray(I3).HoopStps(I4).Points(3).z - JobData.DetailArray(I3).HoopStps(I4).Points(4).z) * (i121b / (HST + 1))
                                                cy1 = JobData.DetailArray(I3).HoopStps(I4).Points(1).y + (JobData.DetailArray(I3).HoopStps(I4).Points(2).y - JobData.DetailArray(I3).HoopStps(I4).Points(1).y) * (i121b / (HST + 1))
                                                cy2 = JobData.DetailArray(I3).HoopStps(I4).Points(4).y + (JobData.DetailArray(I3).HoopStps(I4).Points(3).y - JobData.DetailArray(I3).HoopStps(I4).Points(4).y) * (i121b / (HST + 1))
                                                cx1 = JobData.DetailArray(I3).HoopStps(I4).Points(1).x + (JobData.DetailArray(I3).HoopStps(I4).Points(2).x - JobData.DetailArray(I3).HoopStps(I4).Points(1).x) * (i121b / (HST + 1))
                                                cx2 = JobData.DetailArray(I3).HoopStps(I4).Points(4).x + (JobData.DetailArray(I3).HoopStps(I4).Points(3).x - JobData.DetailArray(I3).HoopStps(I4).Points(4).x) * (i121b / (HST + 1))
                                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.GirderGroupSettings.Fugo, cellX, cellY, cellZ, lineAxis, False, 0, 0, 0, 0, 0, 0)
                                            Next
                                        Next
                                    End If
                                End If
                            End If
                        Next
                        ' Diameter 10 bars of ID BRNPID + 4, each a line of length ZS3 from the
                        ' origin. Their count comes from FloorDivide(HoopLL, 1000) and HARD.
                        If ZS3 > 0 Then
                            ' HARD × 2 / 2 is HARD as a Double, and CInt rounds it to the nearest
                            ' integer. If FloorDivide(HoopLL, 1000) returns 3 and HARD is 2, six
                            ' bars are added.
                            For i121 = 1 To FloorDivide(HoopLL, 1000) * CInt(FileFormat.GirderGroupSettings.HARD * 2 / 2)
                                h = h + 1
                                ReDim Preserve Joint(h)
                                Joint(h) = New BarElement
                                Joint(h).ID = BRNPID + 4
                                Joint(h).TkeiMark = "D"
                                ' These bars always get mark "D" and type "10", whatever the hoop
                                ' sets use.
                                Joint(h).TypeName = "10"
                                Joint(h).Nblock = 0
                                Joint(h).BarMat = ""
                                Joint(h).Layer = JobCls.Layers(I2)
                                Joint(h).HaiIndex = BZTOPG
                                Joint(h).LayerX = cellX
                                Joint(h).LayerY = cellY
                                Joint(h).LayerZ = cellZ
                                Joint(h).LayerHeight = lineAxis
                                cx1 = 0
                                ' ZS3 is the last level edge found over all sets, so every one of
                                ' these bars has the same length.
                                cx2 = ZS3
                                cy1 = 0
                                cy2 = 0
                                dx1 = 0
                                dx2 = 0
                                AppendBlock(h, Joint, cx1, cy1, dx1, cx2, cy2, dx2, FileFormat.GirderGroupSettings.Fugo, cellX, cellY, cellZ, lineAxis, False, 0, 0, 0, 0, 0, 0)
                            Next
                        End If
                    End If
                    '統括
                    Dim RUPC As Integer = BRNPID + 1
                    ' Main bars here always get ID BRNPID + 1 and run from MainPoints 1 to 2.
                    For I4 = 1 To JobData.DetailArray(I3).ShukinN
                        ' RUPC is reset for each bar but, unlike on the column path, no point code
                        ' changes it here.
                        RUPC = BRNPID + 1

                        Dim PTNOT As Integer = JobData.DetailArray(I3).Shukins(I4).MainPointNot
                        E = E + 1
                        ReDim Preserve Jyoto(E)
                        Jyoto(E) = New BarElement
                        Jyoto(E).ID = RUPC
                        Jyoto(E).TkeiMark = "D"
                        Jyoto(E).TypeName = JobData.DetailArray(I3).Shukins(I4).Kei
                        Jyoto(E).Nblock = 1
                        Jyoto(E).BarMat = ""
                        Jyoto(E).Layer = JobCls.Layers(I2)
                        Jyoto(E).HaiIndex = BZTOPG
                        Jyoto(E).LayerX = cellX
                        Jyoto(E).LayerY = cellY
                        Jyoto(E).LayerZ = cellZ
                        Jyoto(E).LayerHeight = lineAxis

                        Jyoto(E).StartPoints = New CoordTool.Point3D(1) {}
                        Jyoto(E).EndPoints = New CoordTool.Point3D(1) {}
                        Jyoto(E).MidPoints = New CoordTool.Point3D(1) {}
                        Jyoto(E).StartPoints(1) = New CoordTool.Point3D
                        Jyoto(E).StartPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).x
                        Jyoto(E).StartPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).y
                        Jyoto(E).StartPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).z
                        Jyoto(E).EndPoints(1) = New CoordTool.Point3D
                        ' The girder bar ends at MainPoints 2, not at MainPointNum. MainPoints 3
                        ' and beyond are read below for Pos, the bend bit and the bend points.
                        Jyoto(E).EndPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(2).x
                        Jyoto(E).EndPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(2).y
                        Jyoto(E).EndPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(2).z
                        Jyoto(E).MidPoints(1) = New CoordTool.Point3D

                        Jyoto(E).Vertex = New CoordTool.Point3D
                        ComputeUnitDirection(Jyoto(E).StartPoints(1).x, Jyoto(E).StartPoints(1).y, Jyoto(E).StartPoints(1).z, Jyoto(E).EndPoints(1).x, Jyoto(E).EndPoints(1).y, Jyoto(E).EndPoints(1).z, Jyoto(E).Vertex.x, Jyoto(E).Vertex.y, Jyoto(E).Vertex.z)

                        Jyoto(E).Fugo = New String(1) {}
                        Jyoto(E).Angles = New Double(1) {}
                        Jyoto(E).TORIX = New Integer(1) {}
                        Jyoto(E).TORIY = New Integer(1) {}
                        Jyoto(E).ToriZ = New Integer(1) {}
                        Jyoto(E).Torio = New Integer(1) {}
                        Jyoto(E).End1 = New Integer(1) {}
                        Jyoto(E).End2 = New Integer(1) {}
                        Jyoto(E).Fugo(1) = FileFormat.GirderGroupSettings.Fugo
                        Jyoto(E).Angles(1) = 0
                        Jyoto(E).TORIX(1) = cellX
                        Jyoto(E).TORIY(1) = cellY
                        Jyoto(E).ToriZ(1) = cellZ
                        Jyoto(E).Torio(1) = lineAxis
                        Jyoto(E).End1(1) = 0
                        Jyoto(E).End2(1) = 0

                        ReDim Preserve JyotoZai(E)
                        JyotoZai(E) = New BarGroup
                        JyotoZai(E).ID = BRNPID
                        JyotoZai(E).Nblock = 1
                        ReDim Preserve JyotoZai(E).StartPoints(1)
                        ReDim Preserve JyotoZai(E).EndPoints(1)
                        JyotoZai(E).StartPoints(1) = New CoordTool.Point3D
                        JyotoZai(E).StartPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).x
                        JyotoZai(E).StartPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).y
                        JyotoZai(E).StartPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(1).z
                        JyotoZai(E).EndPoints(1) = New CoordTool.Point3D
                        JyotoZai(E).EndPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(2).x
                        JyotoZai(E).EndPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(2).y
                        JyotoZai(E).EndPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(2).z
                        ReDim Preserve JyotoZai(E).ToriZ(1)
                        JyotoZai(E).ToriZ(1) = JobData.DetailArray(I3).STZ
                        Dim PSST As New CoordTool.Point3D
                        Dim PSTCHG As Boolean = False
                        ' Torio(1) is lineAxis. For a member along X (0) the bar is reversed so it runs
                        ' toward larger x, and along Y (1) toward larger y; oblique members (2)
                        ' keep their order. Only Jyoto is reversed, and JyotoZai keeps the
                        ' MainPoints order.
                        If (Jyoto(E).Torio(1) = 0) Then
                            If (Jyoto(E).StartPoints(1).x > Jyoto(E).EndPoints(1).x) Then
                                ' A bar along X stored from x 5000 to x 2000 is swapped to run
                                ' from 2000 to 5000, and PSTCHG records that the swap happened.
                                PSTCHG = True
                                PSST = Jyoto(E).StartPoints(1)
                                Jyoto(E).StartPoints(1) = Jyoto(E).EndPoints(1)
                                Jyoto(E).EndPoints(1) = PSST
                            End If
                        ElseIf (Jyoto(E).Torio(1) = 1) Then
                            If (Jyoto(E).StartPoints(1).y > Jyoto(E).EndPoints(1).y) Then
                                PSTCHG = True
                                PSST = Jyoto(E).StartPoints(1)
                                Jyoto(E).StartPoints(1) = Jyoto(E).EndPoints(1)
                                Jyoto(E).EndPoints(1) = PSST
                            End If
                        End If
                        ' Pos is 2 when MainPoints(3).x is positive, else 1. MainPoints(3) is read
                        ' for every main bar here, so each needs at least three points.
                        If JobData.DetailArray(I3).Shukins(I4).MainPoints(3).x > 0 Then
                            Jyoto(E).Pos = 2
                        Else
                            Jyoto(E).Pos = 1
                        End If
                        If (PSTCHG = True) Then
                            ' Vertex is recomputed only when the ends were swapped above.
                            ComputeUnitDirection(Jyoto(E).StartPoints(1).x, Jyoto(E).StartPoints(1).y, Jyoto(E).StartPoints(1).z, Jyoto(E).EndPoints(1).x, Jyoto(E).EndPoints(1).y, Jyoto(E).EndPoints(1).z, Jyoto(E).Vertex.x, Jyoto(E).Vertex.y, Jyoto(E).Vertex.z)
                        End If
                        Dim NBLOCKSNO As Integer = 0
                        Dim NBSNO As Integer = 0
                        If UBound(JobData.DetailArray(I3).Shukins(I4).MainPoints) >= 3 Then
                            ' Bit 0 of MainPoints(3).y, converted to an integer, marks a bent bar.
                            ' With at least eight points the bend sits at whichever end point 6 is
                            ' nearer: the start gives -1, the end gives 1, and equal distances
                            ' give 1.
                            If (JobData.DetailArray(I3).Shukins(I4).MainPoints(3).y And &H1) Then
                                ' A set bend bit with fewer than eight points leaves NBLOCKSNO at
                                ' 0, so the bar stays a single straight block.
                                If UBound(JobData.DetailArray(I3).Shukins(I4).MainPoints) >= 8 Then
                                    ' Distances are measured to MainPoints 1 and 2 in their stored
                                    ' order, not to Jyoto's possibly swapped ends. Point 6 at 100
                                    ' from point 1 and 4900 from point 2 gives -1.
                                    Dim ph1 As Double = CoordTool.PointPointDist3D(JobData.DetailArray(I3).Shukins(I4).MainPoints(6).x, JobData.DetailArray(I3).Shukins(I4).MainPoints(6).y, JobData.DetailArray(I3).Shukins(I4).MainPoints(6).z, JobData.DetailArray(I3).Shukins(I4).MainPoints(1).x, JobData.DetailArray(I3).Shukins(I4).MainPoints(1).y, JobData.DetailArray(I3).Shukins(I4).MainPoints(1).z)
                                    Dim ph2 As Double = CoordTool.PointPointDist3D(JobData.DetailArray(I3).Shukins(I4).MainPoints(6).x, JobData.DetailArray(I3).Shukins(I4).MainPoints(6).y, JobData.DetailArray(I3).Shukins(I4).MainPoints(6).z, JobData.DetailArray(I3).Shukins(I4).MainPoints(2).x, JobData.DetailArray(I3).Shukins(I4).MainPoints(2).y, JobData.DetailArray(I3).Shukins(I4).MainPoints(2).z)
                                    If (ph1 < ph2) Then
                                        NBLOCKSNO = -1
                                    Else
                                        NBLOCKSNO = 1
                                    End If
                                End If
                            End If
                        End If
                        ' NBSNO is 1 for a straight bar and becomes 3 below for a bent one. In the
                        ' start-bend case it is the slot the straight run moves to.
                        NBSNO = Jyoto(E).Nblock
                        ' A bend adds two blocks, so Nblock goes from 1 to 3 and every per-block
                        ' array grows to index 3 with block 1 kept.
                        If (NBLOCKSNO <> 0) Then
                            Jyoto(E).Nblock = Jyoto(E).Nblock + 2
                            NBSNO = Jyoto(E).Nblock
                            ' ReDim Preserve keeps slot 1 and adds slots 2 and 3 empty. Both bend
                            ' cases below fill every added slot of the points, angles, flags,
                            ' symbols and cells before the bar is passed on.
                            ReDim Preserve Jyoto(E).StartPoints(NBSNO)
                            ReDim Preserve Jyoto(E).EndPoints(NBSNO)
                            ReDim Preserve Jyoto(E).MidPoints(NBSNO)
                            ReDim Preserve Jyoto(E).Fugo(NBSNO)
                            ReDim Preserve Jyoto(E).Angles(NBSNO)
                            ReDim Preserve Jyoto(E).TORIX(NBSNO)
                            ReDim Preserve Jyoto(E).TORIY(NBSNO)
                            ReDim Preserve Jyoto(E).ToriZ(NBSNO)
                            ReDim Preserve Jyoto(E).Torio(NBSNO)
                            ReDim Preserve Jyoto(E).End1(NBSNO)
                            ReDim Preserve Jyoto(E).End2(NBSNO)
                        End If
                        ' Bend at the end: block 1 stays the straight run, block 2 is the 4-5
                        ' piece bent around point 6 at 90, and block 3 is the 7-8 tail. Both added
                        ' blocks are flagged End1.
                        If (NBLOCKSNO = 1) Then
                            Jyoto(E).StartPoints(2) = New CoordTool.Point3D
                            Jyoto(E).StartPoints(2).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(4).x
                            Jyoto(E).StartPoints(2).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(4).y
                            Jyoto(E).StartPoints(2).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(4).z
                            Jyoto(E).EndPoints(2) = New CoordTool.Point3D
                            Jyoto(E).EndPoints(2).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(5).x
                            Jyoto(E).EndPoints(2).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(5).y
                            Jyoto(E).EndPoints(2).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(5).z
                            Jyoto(E).MidPoints(2) = New CoordTool.Point3D
                            Jyoto(E).MidPoints(2).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(6).x
                            Jyoto(E).MidPoints(2).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(6).y
                            Jyoto(E).MidPoints(2).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(6).z
                            Jyoto(E).Angles(2) = 90.0#
                            Jyoto(E).End1(2) = 1
                            Jyoto(E).End2(2) = 0
                            Jyoto(E).StartPoints(3) = New CoordTool.Point3D
                            Jyoto(E).StartPoints(3).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(7).x
                            Jyoto(E).StartPoints(3).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(7).y
                            Jyoto(E).StartPoints(3).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(7).z
                            Jyoto(E).EndPoints(3) = New CoordTool.Point3D
                            Jyoto(E).EndPoints(3).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(8).x
                            Jyoto(E).EndPoints(3).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(8).y
                            Jyoto(E).EndPoints(3).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(8).z
                            Jyoto(E).MidPoints(3) = New CoordTool.Point3D
                            Jyoto(E).Angles(3) = 0.0#
                            Jyoto(E).End1(3) = 1
                            Jyoto(E).End2(3) = 0
                            ' Added blocks share the first block's symbol and grid position.
                            For KKK = 2 To 3
                                Jyoto(E).Fugo(KKK) = Jyoto(E).Fugo(1)
                                Jyoto(E).TORIX(KKK) = Jyoto(E).TORIX(1)
                                Jyoto(E).TORIY(KKK) = Jyoto(E).TORIY(1)
                                Jyoto(E).ToriZ(KKK) = Jyoto(E).ToriZ(1)
                                Jyoto(E).Torio(KKK) = Jyoto(E).Torio(1)
                            Next
                        Else
                            ' Bend at the start: the straight run moves to block 3, and blocks 1
                            ' and 2 become the tail 8-7 and the bent piece 6-5 around point 4.
                            ' Both are written in reverse and flagged End2, so the blocks stay in
                            ' order along the bar.
                            If (NBLOCKSNO = -1) Then
                                ' The straight run is copied into slot 3 first, because slots 1
                                ' and 2 are overwritten next; the other order would lose the
                                ' original block 1. The copy is made field by field into a new
                                ' point, so slot 3 does not share the point object that slot 1
                                ' held.
                                Jyoto(E).StartPoints(NBSNO) = New CoordTool.Point3D
                                Jyoto(E).StartPoints(NBSNO).x = Jyoto(E).StartPoints(1).x
                                Jyoto(E).StartPoints(NBSNO).y = Jyoto(E).StartPoints(1).y
                                Jyoto(E).StartPoints(NBSNO).z = Jyoto(E).StartPoints(1).z
                                Jyoto(E).EndPoints(NBSNO) = New CoordTool.Point3D
                                Jyoto(E).EndPoints(NBSNO).x = Jyoto(E).EndPoints(1).x
                                Jyoto(E).EndPoints(NBSNO).y = Jyoto(E).EndPoints(1).y
                                Jyoto(E).EndPoints(NBSNO).z = Jyoto(E).EndPoints(1).z
                                Jyoto(E).MidPoints(NBSNO) = New CoordTool.Point3D
                                Jyoto(E).MidPoints(NBSNO).x = Jyoto(E).MidPoints(1).x
                                Jyoto(E).MidPoints(NBSNO).y = Jyoto(E).MidPoints(1).y
                                Jyoto(E).MidPoints(NBSNO).z = Jyoto(E).MidPoints(1).z
                                Jyoto(E).Angles(NBSNO) = 0.0#
                                Jyoto(E).End1(NBSNO) = 0
                                Jyoto(E).End2(NBSNO) = 0
                                Jyoto(E).StartPoints(1) = New CoordTool.Point3D
                                Jyoto(E).StartPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(8).x
                                Jyoto(E).StartPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(8).y
                                Jyoto(E).StartPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(8).z
                                Jyoto(E).EndPoints(1) = New CoordTool.Point3D
                                Jyoto(E).EndPoints(1).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(7).x
                                Jyoto(E).EndPoints(1).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(7).y
                                Jyoto(E).EndPoints(1).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(7).z
                                Jyoto(E).MidPoints(1) = New CoordTool.Point3D
                                Jyoto(E).Angles(1) = 0.0#
                                Jyoto(E).End1(1) = 0
                                Jyoto(E).End2(1) = 1
                                Jyoto(E).StartPoints(2) = New CoordTool.Point3D
                                Jyoto(E).StartPoints(2).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(6).x
                                Jyoto(E).StartPoints(2).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(6).y
                                Jyoto(E).StartPoints(2).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(6).z
                                Jyoto(E).EndPoints(2) = New CoordTool.Point3D
                                Jyoto(E).EndPoints(2).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(5).x
                                Jyoto(E).EndPoints(2).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(5).y
                                Jyoto(E).EndPoints(2).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(5).z
                                Jyoto(E).MidPoints(2) = New CoordTool.Point3D
                                Jyoto(E).MidPoints(2).x = JobData.DetailArray(I3).Shukins(I4).MainPoints(4).x
                                Jyoto(E).MidPoints(2).y = JobData.DetailArray(I3).Shukins(I4).MainPoints(4).y
                                Jyoto(E).MidPoints(2).z = JobData.DetailArray(I3).Shukins(I4).MainPoints(4).z
                                Jyoto(E).Angles(2) = 90.0#
                                Jyoto(E).End1(2) = 0
                                Jyoto(E).End2(2) = 1
                                For KKK = 2 To 3
                                    Jyoto(E).Fugo(KKK) = Jyoto(E).Fugo(1)
                                    Jyoto(E).TORIX(KKK) = Jyoto(E).TORIX(1)
                                    Jyoto(E).TORIY(KKK) = Jyoto(E).TORIY(1)
                                    Jyoto(E).ToriZ(KKK) = Jyoto(E).ToriZ(1)
                                    Jyoto(E).Torio(KKK) = Jyoto(E).Torio(1)
                                Next
                            End If
                        End If
                        ' BuildBlockSegments runs after the bend blocks are in place, so it sees
                        ' Nblock 1 or 3 and the final order of the blocks.
                        BuildBlockSegments(blcode, JobCls, I3, I4, E, Jyoto, JyotoZai)
                    Next

                    '1199/06/06 追加
                    If (FileFormat.GirderGroupSettings.HARD > 0) Then
                        ' bk is the SubHoopStp type taken for this record: 12 for blcode 2 and 13
                        ' for blcode 3. Entries of any other type are skipped.
                        Dim bk As Integer = 12
                        If (blcode = 3) Then
                            bk = 13
                        End If
                        ' Index 0 of SubHoopStp is skipped, and Count() - 1 is the last index.
                        For jaa = 1 To JobData.DetailArray(I3).SubHoopStp.Count() - 1
                            If (JobData.DetailArray(I3).SubHoopStp(jaa).BzType = bk) Then
                                ' Each matching entry adds Num1 bars from StartPoints1 and
                                ' EndPoints1, then Num2 bars from StartPoints2 and EndPoints2. All
                                ' of them get ID BRNPID + 2 and one block each.
                                For jab = 1 To JobData.DetailArray(I3).SubHoopStp(jaa).Num1
                                    E = E + 1
                                    ReDim Preserve Jyoto(E)
                                    Jyoto(E) = New BarElement
                                    Jyoto(E).ID = BRNPID + 2
                                    Jyoto(E).TkeiMark = "D"
                                    ' Mid(HARK, 2) drops the first character of the diameter code.
                                    Jyoto(E).TypeName = Mid(FileFormat.GirderGroupSettings.HARK, 2)
                                    Jyoto(E).Nblock = 1
                                    Jyoto(E).BarMat = ""
                                    Jyoto(E).Layer = JobCls.Layers(I2)
                                    Jyoto(E).HaiIndex = BZTOPG
                                    Jyoto(E).LayerX = cellX
                                    Jyoto(E).LayerY = cellY
                                    Jyoto(E).LayerZ = cellZ
                                    Jyoto(E).LayerHeight = lineAxis

                                    ' Pos 3 sets these bars apart from main bars, which get Pos 1
                                    ' or 2 from MainPoints(3).x.
                                    Jyoto(E).Pos = 3
                                    Jyoto(E).StartPoints = New CoordTool.Point3D(1) {}
                                    Jyoto(E).EndPoints = New CoordTool.Point3D(1) {}
                                    Jyoto(E).MidPoints = New CoordTool.Point3D(1) {}
                                    Jyoto(E).StartPoints(1) = New CoordTool.Point3D
                                    Jyoto(E).StartPoints(1).x = JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints1(jab).x
                                    Jyoto(E).StartPoints(1).y = JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints1(jab).y
                                    Jyoto(E).StartPoints(1).z = JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints1(jab).z
                                    Jyoto(E).EndPoints(1) = New CoordTool.Point3D
                                    Jyoto(E).EndPoints(1).x = JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints1(jab).x
                                    Jyoto(E).EndPoints(1).y = JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints1(jab).y
                                    Jyoto(E).EndPoints(1).z = JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints1(jab).z
                                    Jyoto(E).MidPoints(1) = New CoordTool.Point3D

                                    Jyoto(E).Vertex = New CoordTool.Point3D
                                    ' The direction is taken from the sub-entry's points as
                                    ' stored. Unlike main bars, these bars are never swapped by
                                    ' lineAxis and never bent.
                                    ComputeUnitDirection(JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints1(jab).x, JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints1(jab).y, JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints1(jab).z, JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints1(jab).x, JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints1(jab).y, JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints1(jab).z, Jyoto(E).Vertex.x, Jyoto(E).Vertex.y, Jyoto(E).Vertex.z)

                                    Jyoto(E).Fugo = New String(1) {}
                                    Jyoto(E).Angles = New Double(1) {}
                                    Jyoto(E).TORIX = New Integer(1) {}
                                    Jyoto(E).TORIY = New Integer(1) {}
                                    Jyoto(E).ToriZ = New Integer(1) {}
                                    Jyoto(E).Torio = New Integer(1) {}
                                    Jyoto(E).End1 = New Integer(1) {}
                                    Jyoto(E).End2 = New Integer(1) {}
                                    Jyoto(E).Fugo(1) = FileFormat.GirderGroupSettings.Fugo
                                    Jyoto(E).Angles(1) = 0.0#
                                    Jyoto(E).TORIX(1) = cellX
                                    Jyoto(E).TORIY(1) = cellY
                                    Jyoto(E).ToriZ(1) = cellZ
                                    Jyoto(E).Torio(1) = lineAxis
                                    Jyoto(E).End1(1) = 0
                                    Jyoto(E).End2(1) = 0

                                    ' JyotoZai copies Jyoto's ends and cell level. Unlike the main
                                    ' bars, these bars are not passed to BuildBlockSegments.
                                    ReDim Preserve JyotoZai(E)
                                    JyotoZai(E) = New BarGroup
                                    JyotoZai(E).ID = BRNPID
                                    JyotoZai(E).Nblock = 1
                                    ReDim Preserve JyotoZai(E).StartPoints(1)
                                    ReDim Preserve JyotoZai(E).EndPoints(1)
                                    JyotoZai(E).StartPoints(1) = New CoordTool.Point3D
                                    JyotoZai(E).StartPoints(1).x = Jyoto(E).StartPoints(1).x
                                    JyotoZai(E).StartPoints(1).y = Jyoto(E).StartPoints(1).y
                                    JyotoZai(E).StartPoints(1).z = Jyoto(E).StartPoints(1).z
                                    JyotoZai(E).EndPoints(1) = New CoordTool.Point3D
                                    JyotoZai(E).EndPoints(1).x = Jyoto(E).EndPoints(1).x
                                    JyotoZai(E).EndPoints(1).y = Jyoto(E).EndPoints(1).y
                                    JyotoZai(E).EndPoints(1).z = Jyoto(E).EndPoints(1).z
                                    ReDim Preserve JyotoZai(E).ToriZ(1)
                                    JyotoZai(E).ToriZ(1) = Jyoto(E).ToriZ(1)
                                Next
                                ' Num2 bars repeat the Num1 steps with the second pair of point
                                ' lists. A Num1 or Num2 of 0 adds nothing for that list.
                                For jab = 1 To JobData.DetailArray(I3).SubHoopStp(jaa).Num2
                                    E = E + 1
                                    ReDim Preserve Jyoto(E)
                                    Jyoto(E) = New BarElement
                                    Jyoto(E).ID = BRNPID + 2
                                    Jyoto(E).TkeiMark = "D"
                                    Jyoto(E).TypeName = Mid(FileFormat.GirderGroupSettings.HARK, 2)
                                    Jyoto(E).Nblock = 1
                                    Jyoto(E).BarMat = ""
                                    Jyoto(E).Layer = JobCls.Layers(I2)
                                    Jyoto(E).HaiIndex = BZTOPG
                                    Jyoto(E).LayerX = cellX
                                    Jyoto(E).LayerY = cellY
                                    Jyoto(E).LayerZ = cellZ
                                    Jyoto(E).LayerHeight = lineAxis

                                    Jyoto(E).Pos = 3
                                    Jyoto(E).StartPoints = New CoordTool.Point3D(1) {}
                                    Jyoto(E).EndPoints = New CoordTool.Point3D(1) {}
                                    Jyoto(E).MidPoints = New CoordTool.Point3D(1) {}
                                    Jyoto(E).StartPoints(1) = New CoordTool.Point3D
                                    Jyoto(E).StartPoints(1).x = JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints2(jab).x
                                    Jyoto(E).StartPoints(1).y = JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints2(jab).y
                                    Jyoto(E).StartPoints(1).z = JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints2(jab).z
                                    Jyoto(E).EndPoints(1) = New CoordTool.Point3D
                                    Jyoto(E).EndPoints(1).x = JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints2(jab).x
                                    Jyoto(E).EndPoints(1).y = JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints2(jab).y
                                    Jyoto(E).EndPoints(1).z = JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints2(jab).z
                                    Jyoto(E).MidPoints(1) = New CoordTool.Point3D

                                    Jyoto(E).Vertex = New CoordTool.Point3D
                                    ComputeUnitDirection(JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints2(jab).x, JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints2(jab).y, JobData.DetailArray(I3).SubHoopStp(jaa).StartPoints2(jab).z, JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints2(jab).x, JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints2(jab).y, JobData.DetailArray(I3).SubHoopStp(jaa).EndPoints2(jab).z, Jyoto(E).Vertex.x, Jyoto(E).Vertex.y, Jyoto(E).Vertex.z)

                                    Jyoto(E).Fugo = New String(1) {}
                                    Jyoto(E).Angles = New Double(1) {}
                                    Jyoto(E).TORIX = New Integer(1) {}
                                    Jyoto(E).TORIY = New Integer(1) {}
                                    Jyoto(E).ToriZ = New Integer(1) {}
                                    Jyoto(E).Torio = New Integer(1) {}
                                    Jyoto(E).End1 = New Integer(1) {}
                                    Jyoto(E).End2 = New Integer(1) {}
                                    Jyoto(E).Fugo(1) = FileFormat.GirderGroupSettings.Fugo
                                    Jyoto(E).Angles(1) = 0.0#
                                    Jyoto(E).TORIX(1) = cellX
                                    Jyoto(E).TORIY(1) = cellY
                                    Jyoto(E).ToriZ(1) = cellZ
                                    Jyoto(E).Torio(1) = lineAxis
                                    Jyoto(E).End1(1) = 0
                                    Jyoto(E).End2(1) = 0

                                    ReDim Preserve JyotoZai(E)
                                    JyotoZai(E) = New BarGroup
                                    JyotoZai(E).ID = BRNPID
                                    JyotoZai(E).Nblock = 1
                                    ReDim Preserve JyotoZai(E).StartPoints(1)
                                    ReDim Preserve JyotoZai(E).EndPoints(1)
                                    JyotoZai(E).StartPoints(1) = New CoordTool.Point3D
                                    JyotoZai(E).StartPoints(1).x = Jyoto(E).StartPoints(1).x
                                    JyotoZai(E).StartPoints(1).y = Jyoto(E).StartPoints(1).y
                                    JyotoZai(E).StartPoints(1).z = Jyoto(E).StartPoints(1).z
                                    JyotoZai(E).EndPoints(1) = New CoordTool.Point3D
                                    JyotoZai(E).EndPoints(1).x = Jyoto(E).EndPoints(1).x
                                    JyotoZai(E).EndPoints(1).y = Jyoto(E).EndPoints(1).y
                                    JyotoZai(E).EndPoints(1).z = Jyoto(E).EndPoints(1).z
                                    ReDim Preserve JyotoZai(E).ToriZ(1)
                                    JyotoZai(E).ToriZ(1) = Jyoto(E).ToriZ(1)
                                Next
                            End If
                        Next
                    End If
            End Select
        End Sub

    End Module
End Namespace
