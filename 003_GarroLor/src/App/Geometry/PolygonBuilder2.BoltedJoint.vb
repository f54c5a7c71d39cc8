' Builds the solid geometry of a bolted joint on one face of a member. DrawBoltedJoint takes the
' eight corners in row d of the XXX/YYY/ZZZ arrays and works out one or two plates on the face
' chosen by hari. Each plate is appended as an eight-point row to XXXN/YYYN/ZZZN. When gate is
' True it also lays out holes: FillHolePattern marks the positions to skip, and AddBoltRows writes
' one axis row per hole into XXXB/YYYB/ZZZB. Both outputs advance a ByRef fill counter (XXXC,
' XYZC) only when the whole block fits under the array's upper bound, so callers size the arrays
' beforehand and carry the counters between calls. GetKeijyoFlag and GetJointTypeCode are separate
' lookups that turn ColumnCoreSettings values into integer codes.
Option Strict Off
Option Explicit On

Imports GarroLor
Imports SCLib4

Namespace App.Geometry
    Partial Friend Class PolygonBuilder2

        ''' <summary>
        ''' Corners 1 to 4 of row d form one ring and corners 5 to 8 a second ring, with corner k+4
        ''' paired to corner k. hari (expected 1 to 4) picks the edge mo→mt: 1→2, 2→3, 3→4 or 4→1.
        ''' iti selects the top (0) or bottom shape settings, ZKWD selects the "X" or "Y" shape, and
        ''' KBND selects the layout. XXX1 picks which end the layout starts from when KBND is
        ''' neither 0 nor 1. Nothing is appended when SetJointData leaves bw at zero.
        ''' </summary>
        Private Shared Sub DrawBoltedJoint(ByVal iti As Integer, ByVal d As Integer, ByVal XXX(,) As Double, ByVal YYY(,) As Double, ByVal ZZZ(,) As Double, ByRef XXXC As Integer, ByRef XXXN(,) As Double, ByRef YYYN(,) As Double, ByRef ZZZN(,) As Double, ByRef XYZC As Integer, ByRef XXXB(,) As Double, ByRef YYYB(,) As Double, ByRef ZZZB(,) As Double, ByVal ZKWD As String, ByVal KBND As Integer, ByVal hari As Integer, Optional ByVal XXX1 As Integer = 0, Optional ByVal gate As Boolean = False)

            Dim cwc As Integer
            Dim cwn As Integer
            Dim t1f As Double
            Dim t1w1 As Double
            Dim t2f As Double
            Dim bw As Double
            Dim bn As Integer
            Dim t1 As Double
            Dim tf As Double
            Dim tw As Double
            Dim bolt As Integer
            Dim tw21 As Double
            Dim tw22 As Double
            Dim kankaku As Double
            Dim bnl As Double
            Dim hw As Double
            Dim mo As Integer
            Dim mt As Integer
            Dim xm1 As Double
            Dim ym1 As Double
            Dim zm1 As Double
            Dim xn As Double
            Dim yn As Double
            Dim zn As Double
            Dim x1 As Double
            Dim y1 As Double
            Dim z1 As Double
            Dim xa As Double
            Dim ya As Double
            Dim za As Double
            Dim xb As Double
            Dim yb As Double
            Dim zb As Double
            Dim md As Integer
            Dim tn As Integer
            Dim GX As Double
            Dim GY As Double
            Dim GZ As Double
            Dim FX As Double
            Dim FY As Double
            Dim FZ As Double
            Dim HX As Double
            Dim HY As Double
            Dim HZ As Double
            Dim XX As Double
            Dim YY As Double
            Dim ZZ As Double
            Dim xaa As Double
            Dim yaa As Double
            Dim zaa As Double
            Dim xbb As Double
            Dim ybb As Double
            Dim zbb As Double

            ' m is the number of loop passes, and so the number of plates: KBND 1 draws two plates
            ' mirrored about the edge midpoint, and every other KBND draws one.
            Dim m As Integer = 1

            If KBND = 1 Then m = 2

            ' cwc through kankaku are only declared above, so every later step uses whatever
            ' values this call leaves in them. cwc reaches FillHolePattern, bn is the hole count
            ' step across the plate, bolt is the row count step along it, and tw21/tw22 are the
            ' row pitch and end distance.
            Call SetDataClass.SetJointData(iti, ZKWD, KBND, cwc, cwn, t1f, t1w1, t2f, bw, bn, t1, tf, tw, bolt, tw21, tw22, kankaku)
            ' bw is the plate thickness offset used for the GX..ZZ points and the bolt axis, so
            ' zero means no joint and both counters stay unchanged.
            If bw <> 0 Then
                ' CInt rounds t1f to the nearest integer, with halves going to the even neighbour,
                ' before it is passed on.
                Call SetDataClass.SetBoltNutItem(CInt(t1f), t1w1, t2f, bnl)
                ' t1w1 grows by bw on both sides plus a member thickness, and later becomes the
                ' bolt axis extension zkyori1. Top (iti = 0) reads TXShape/TYShape and any other
                ' iti reads BXShape/BYShape. KBND 0 adds the flange thickness TF; other KBND add
                ' the web thickness TW. Example: t1w1 20, bw 9, TF 12 gives 20 + 18 + 12 = 50. A
                ' ZKWD other than "X" or "Y" adds no thickness.
                t1w1 = t1w1 + bw * 2.0
                If iti = 0 Then
                    If KBND = 0 Then
                        If ZKWD = "X" Then
                            t1w1 = t1w1 + FileFormat.ColumnCoreSettings.TXShape.TF
                        End If
                        If ZKWD = "Y" Then
                            t1w1 = t1w1 + FileFormat.ColumnCoreSettings.TYShape.TF
                        End If
                    Else
                        If ZKWD = "X" Then
                            t1w1 = t1w1 + FileFormat.ColumnCoreSettings.TXShape.TW
                        End If
                        If ZKWD = "Y" Then
                            t1w1 = t1w1 + FileFormat.ColumnCoreSettings.TYShape.TW
                        End If
                    End If
                ElseIf KBND = 0 Then
                    If ZKWD = "X" Then
                        t1w1 = t1w1 + FileFormat.ColumnCoreSettings.BXShape.TF
                    End If
                    If ZKWD = "Y" Then
                        t1w1 = t1w1 + FileFormat.ColumnCoreSettings.BYShape.TF
                    End If
                Else
                    If ZKWD = "X" Then
                        t1w1 = t1w1 + FileFormat.ColumnCoreSettings.BXShape.TW
                    End If
                    If ZKWD = "Y" Then
                        t1w1 = t1w1 + FileFormat.ColumnCoreSettings.BYShape.TW
                    End If
                End If

                ' pitch is the span of the bolt rows along the edge, so bolt of zero or less gives
                ' no span beyond the end distances.
                Dim pitch As Double = 0
                If bolt > 0 Then
                    pitch = bolt * tw21
                End If
                ' ofs1 reaches from the edge midpoint to the far plate end, and ofs2 is the plate
                ' length along the edge: one end distance, the pitch, then another end distance.
                ' Example: bolt 2, tw21 60, tw22 40, kankaku 50 gives pitch 120, ofs1 210 and ofs2
                ' 200.
                Dim ofs1 As Double = kankaku + pitch + tw22
                Dim ofs2 As Double = tw22 + pitch + tw22
                Dim XYr As Double
                Dim av As Double
                ' For KBND 4 the length comes from the member instead: hw is the depth HH minus
                ' both flanges. The plate keeps a gap av = kankaku − tw22 (never below 0) at each
                ' flange. Example: HH 400, TF 16 gives hw 368; kankaku 50 and tw22 40 give av 10,
                ' ofs2 348 and ofs1 358. If ZKWD is neither "X" nor "Y", hw stays 0 and ofs2
                ' becomes −2·av.
                If KBND = 4 Then
                    If iti = 0 Then
                        If ZKWD = "X" Then
                            hw = FileFormat.ColumnCoreSettings.TXShape.HH - FileFormat.ColumnCoreSettings.TXShape.TF * 2.0
                        End If
                        If ZKWD = "Y" Then
                            hw = FileFormat.ColumnCoreSettings.TYShape.HH - FileFormat.ColumnCoreSettings.TYShape.TF * 2.0
                        End If
                    Else
                        If ZKWD = "X" Then
                            hw = FileFormat.ColumnCoreSettings.BXShape.HH - FileFormat.ColumnCoreSettings.BXShape.TF * 2.0
                        End If
                        If ZKWD = "Y" Then
                            hw = FileFormat.ColumnCoreSettings.BYShape.HH - FileFormat.ColumnCoreSettings.BYShape.TF * 2.0
                        End If
                    End If
                    av = kankaku - tw22
                    If av < 0 Then
                        av = 0
                    End If
                    ofs2 = hw - av * 2.0
                    ofs1 = ofs2 + av
                End If
                ' XYr is half the plate width across the edge: edge distance tw, then bn steps of
                ' t1, then tf. AddBoltRows uses the same numbers, placing the first hole tf in
                ' from each side and stepping t1 bn times, which leaves 2·tw between the two hole
                ' groups. Example: tw 40, bn 2, t1 60, tf 40 gives XYr 200.
                pitch = 0
                If bn > 0 Then
                    pitch = bn * t1
                End If
                XYr = tw + pitch + tf
                ' av is reused here as a fixed 5. The two edge ends below are shifted by av/2 =
                ' 2.5, using corner mo+4 and corner mo as the direction pair.
                av = 5.0

                Dim xo As Double
                Dim yo As Double
                Dim zo As Double
                Dim xt As Double
                Dim yt As Double
                Dim zt As Double
                Dim xo1 As Double
                Dim yo1 As Double
                Dim zo1 As Double
                Dim xb1 As Double
                Dim yb1 As Double
                Dim zb1 As Double
                Dim gp() As Integer
                Dim xv As Double
                Dim yv As Double
                Dim zv As Double
                Dim xw As Integer

                ' Any hari outside 1 to 4 leaves mo and mt at 0, so column 0 of the corner arrays
                ' would be read.
                Select Case hari
                    Case 1
                        mo = 1
                        mt = 2
                    Case 2
                        mo = 2
                        mt = 3
                    Case 3
                        mo = 3
                        mt = 4
                    Case 4
                        mo = 4
                        mt = 1
                End Select
                xo = XXX(d, mo)
                yo = YYY(d, mo)
                zo = ZZZ(d, mo)

                xt = XXX(d, mt)
                yt = YYY(d, mt)
                zt = ZZZ(d, mt)

                ' xo1 and xb1 hold corner mo+4 and corner mo of the member. Every later shift
                ' across the plate width, and the 2.5 edge shift just below, uses this pair as its
                ' direction.
                xo1 = XXX(d, mo + 4)
                yo1 = YYY(d, mo + 4)
                zo1 = ZZZ(d, mo + 4)

                xb1 = XXX(d, mo)
                yb1 = YYY(d, mo)
                zb1 = ZZZ(d, mo)

                Call CoordTool.CalcMove3D(XXX(d, mo), YYY(d, mo), ZZZ(d, mo), xo1, yo1, zo1, xb1, yb1, zb1, av / 2.0,
                                        xo, yo, zo)
                Call CoordTool.CalcMove3D(XXX(d, mt), YYY(d, mt), ZZZ(d, mt), xo1, yo1, zo1, xb1, yb1, zb1, av / 2.0,
                                            xt, yt, zt)
                ' gp starts as a one-element array and is only resized when gate is True.
                Dim gp0(0) As Integer
                gp = gp0
                For ii As Integer = 1 To m
                    Select Case KBND
                        ' KBND 0 draws one plate centred on the edge. The edge midpoint is shifted
                        ' by XYr across the face, and xn and x1 are then placed ofs1 away on
                        ' opposite sides, giving a plate 2·ofs1 long.
                        Case 0
                            xv = (xo + xt) / 2
                            yv = (yo + yt) / 2
                            zv = (zo + zt) / 2
                            Call CoordTool.CalcMove3D(xv, yv, zv, xo1, yo1, zo1, xb1, yb1, zb1, XYr,
                                            xm1, ym1, zm1)
                            xv = xm1
                            yv = ym1
                            zv = zm1
                            Call CoordTool.CalcMove3D(xv, yv, zv, xt, yt, zt, xo, yo, zo, ofs1, xn, yn, zn)
                            Call CoordTool.CalcMove3D(xv, yv, zv, xo, yo, zo, xt, yt, zt, ofs1, x1, y1, z1)
                        ' KBND 1 also starts from the midpoint shifted by XYr. Pass 1 spans
                        ' kankaku − tw22 to ofs1 along the xo→xt pair; pass 2 mirrors this with
                        ' the pair reversed. The length works out to ofs2: 210 − 10 = 200 in the
                        ' example above.
                        Case 1
                            xv = (xo + xt) / 2
                            yv = (yo + yt) / 2
                            zv = (zo + zt) / 2
                            Call CoordTool.CalcMove3D(xv, yv, zv, xo1, yo1, zo1, xb1, yb1, zb1, XYr,
                                                xm1, ym1, zm1)
                            xv = xm1
                            yv = ym1
                            zv = zm1

                            If ii = 1 Then
                                Call CoordTool.CalcMove3D(xv, yv, zv, xo, yo, zo, xt, yt, zt, kankaku - tw22, xn, yn, zn)
                                Call CoordTool.CalcMove3D(xv, yv, zv, xo, yo, zo, xt, yt, zt, ofs1, x1, y1, z1)
                            Else
                                Call CoordTool.CalcMove3D(xv, yv, zv, xt, yt, zt, xo, yo, zo, ofs1, xn, yn, zn)
                                Call CoordTool.CalcMove3D(xv, yv, zv, xt, yt, zt, xo, yo, zo, kankaku - tw22, x1, y1, z1)
                            End If

                        ' Every other KBND starts at one end of the edge, shifts by XYr, then
                        ' places x1 ofs2 further along. XXX1 0 starts at the mt end and XXX1 1 at
                        ' the mo end. Any other XXX1 value leaves xm1 and x1 with the values they
                        ' already held.
                        Case Else
                            If XXX1 = 0 Then
                                Call CoordTool.CalcMove3D(xt, yt, zt, xt, yt, zt, xo, yo, zo, ofs1, xm1, ym1, zm1)
                            End If
                            If XXX1 = 1 Then
                                Call CoordTool.CalcMove3D(xo, yo, zo, xo, yo, zo, xt, yt, zt, ofs1, xm1, ym1, zm1)
                            End If
                            Call CoordTool.CalcMove3D(xm1, ym1, zm1, xo1, yo1, zo1, xb1, yb1, zb1, XYr,
                                    xn, yn, zn)
                            If XXX1 = 0 Then
                                Call CoordTool.CalcMove3D(xn, yn, zn, xo, yo, zo, xt, yt, zt, ofs2, x1, y1, z1)
                            End If
                            If XXX1 = 1 Then
                                Call CoordTool.CalcMove3D(xn, yn, zn, xt, yt, zt, xo, yo, zo, ofs2, x1, y1, z1)
                            End If
                    End Select
                    ' xa and xb are xn and x1 moved by 2·XYr with the corner pair in the reverse
                    ' order of the XYr shift above, so xn–x1 and xa–xb are the two long edges of
                    ' the plate face.
                    Call CoordTool.CalcMove3D(xn, yn, zn, xb1, yb1, zb1,
                    xo1, yo1, zo1, XYr * 2, xa, ya, za)
                    Call CoordTool.CalcMove3D(x1, y1, z1, xb1, yb1, zb1,
                    xo1, yo1, zo1, XYr * 2, xb, yb, zb)

                    ' md→tn is the edge that ends at corner mo; with hari 2 this is corner 1 to
                    ' corner 2. Moving each of the four face points by bw along that pair gives
                    ' the plate's other face: G, F, H and XX come from xn, x1, xa and xb
                    ' respectively.
                    Select Case hari
                        Case 1
                            md = 4
                            tn = 1
                        Case 2
                            md = 1
                            tn = 2
                        Case 3
                            md = 2
                            tn = 3
                        Case 4
                            md = 3
                            tn = 4
                    End Select
                    Call CoordTool.CalcMove3D(xn, yn, zn, XXX(d, md),
                    YYY(d, md), ZZZ(d, md), XXX(d, tn), YYY(d, tn),
                    ZZZ(d, tn), bw, GX, GY, GZ)
                    Call CoordTool.CalcMove3D(x1, y1, z1, XXX(d, md),
                    YYY(d, md), ZZZ(d, md), XXX(d, tn), YYY(d, tn),
                    ZZZ(d, tn), bw, FX, FY, FZ)
                    Call CoordTool.CalcMove3D(xa, ya, za, XXX(d, md),
                    YYY(d, md), ZZZ(d, md), XXX(d, tn), YYY(d, tn),
                    ZZZ(d, tn), bw, HX, HY, HZ)
                    Call CoordTool.CalcMove3D(xb, yb, zb, XXX(d, md),
                    YYY(d, md), ZZZ(d, md), XXX(d, tn), YYY(d, tn),
                    ZZZ(d, tn), bw, XX, YY, ZZ)

                    ' The plate row is written only if one more row fits under UBound(XXXN, 1);
                    ' otherwise it is silently dropped and XXXC stays as it was.
                    If XXXC + 1 <= UBound(XXXN, 1) Then
                        XXXC = XXXC + 1
                        ' Slot 0 holds the point count. For every hari, slots 1 to 4 hold G, F,
                        ' x1, xn and slots 5 to 8 hold their counterparts H, XX, xb, xa, rotated
                        ' one place per hari step. So slot k+4 always pairs with slot k, just as
                        ' corner k+4 pairs with corner k in the input.
                        XXXN(XXXC, 0) = 8
                        Select Case hari
                            Case 1
                                XXXN(XXXC, 1) = GX
                                YYYN(XXXC, 1) = GY
                                ZZZN(XXXC, 1) = GZ
                                XXXN(XXXC, 2) = FX
                                YYYN(XXXC, 2) = FY
                                ZZZN(XXXC, 2) = FZ
                                XXXN(XXXC, 3) = x1
                                YYYN(XXXC, 3) = y1
                                ZZZN(XXXC, 3) = z1
                                XXXN(XXXC, 4) = xn
                                YYYN(XXXC, 4) = yn
                                ZZZN(XXXC, 4) = zn
                                XXXN(XXXC, 5) = HX
                                YYYN(XXXC, 5) = HY
                                ZZZN(XXXC, 5) = HZ
                                XXXN(XXXC, 6) = XX
                                YYYN(XXXC, 6) = YY
                                ZZZN(XXXC, 6) = ZZ
                                XXXN(XXXC, 7) = xb
                                YYYN(XXXC, 7) = yb
                                ZZZN(XXXC, 7) = zb
                                XXXN(XXXC, 8) = xa
                                YYYN(XXXC, 8) = ya
                                ZZZN(XXXC, 8) = za
                            Case 2
                                XXXN(XXXC, 1) = xn
                                YYYN(XXXC, 1) = yn
                                ZZZN(XXXC, 1) = zn
                                XXXN(XXXC, 2) = GX
                                YYYN(XXXC, 2) = GY
                                ZZZN(XXXC, 2) = GZ
                                XXXN(XXXC, 3) = FX
                                YYYN(XXXC, 3) = FY
                                ZZZN(XXXC, 3) = FZ
                                XXXN(XXXC, 4) = x1
                                YYYN(XXXC, 4) = y1
                                ZZZN(XXXC, 4) = z1
                                XXXN(XXXC, 5) = xa
                                YYYN(XXXC, 5) = ya
                                ZZZN(XXXC, 5) = za
                                XXXN(XXXC, 6) = HX
                                YYYN(XXXC, 6) = HY
                                ZZZN(XXXC, 6) = HZ
                                XXXN(XXXC, 7) = XX
                                YYYN(XXXC, 7) = YY
                                ZZZN(XXXC, 7) = ZZ
                                XXXN(XXXC, 8) = xb
                                YYYN(XXXC, 8) = yb
                                ZZZN(XXXC, 8) = zb
                            Case 3
                                XXXN(XXXC, 1) = x1
                                YYYN(XXXC, 1) = y1
                                ZZZN(XXXC, 1) = z1
                                XXXN(XXXC, 2) = xn
                                YYYN(XXXC, 2) = yn
                                ZZZN(XXXC, 2) = zn
                                XXXN(XXXC, 3) = GX
                                YYYN(XXXC, 3) = GY
                                ZZZN(XXXC, 3) = GZ
                                XXXN(XXXC, 4) = FX
                                YYYN(XXXC, 4) = FY
                                ZZZN(XXXC, 4) = FZ
                                XXXN(XXXC, 5) = xb
                                YYYN(XXXC, 5) = yb
                                ZZZN(XXXC, 5) = zb
                                XXXN(XXXC, 6) = xa
                                YYYN(XXXC, 6) = ya
                                ZZZN(XXXC, 6) = za
                                XXXN(XXXC, 7) = HX
                                YYYN(XXXC, 7) = HY
                                ZZZN(XXXC, 7) = HZ
                                XXXN(XXXC, 8) = XX
                                YYYN(XXXC, 8) = YY
                                ZZZN(XXXC, 8) = ZZ
                            Case 4
                                XXXN(XXXC, 1) = FX
                                YYYN(XXXC, 1) = FY
                                ZZZN(XXXC, 1) = FZ
                                XXXN(XXXC, 2) = x1
                                YYYN(XXXC, 2) = y1
                                ZZZN(XXXC, 2) = z1
                                XXXN(XXXC, 3) = xn
                                YYYN(XXXC, 3) = yn
                                ZZZN(XXXC, 3) = zn
                                XXXN(XXXC, 4) = GX
                                YYYN(XXXC, 4) = GY
                                ZZZN(XXXC, 4) = GZ
                                XXXN(XXXC, 5) = XX
                                YYYN(XXXC, 5) = YY
                                ZZZN(XXXC, 5) = ZZ
                                XXXN(XXXC, 6) = xb
                                YYYN(XXXC, 6) = yb
                                ZZZN(XXXC, 6) = zb
                                XXXN(XXXC, 7) = xa
                                YYYN(XXXC, 7) = ya
                                ZZZN(XXXC, 7) = za
                                XXXN(XXXC, 8) = HX
                                YYYN(XXXC, 8) = HY
                                ZZZN(XXXC, 8) = HZ
                        End Select
                    End If

                    ' Holes are laid out in rows across the plate. Each row runs from a point on
                    ' the xn–x1 edge to the matching point on the xa–xb edge. The first row is
                    ' tw22 in from the plate end, and bolt more rows follow every tw21, giving
                    ' bolt+1 rows per group.
                    If gate Then

                        ' gp needs bn+1 entries, one per hole position across a row.
                        ' FillHolePattern re-dimensions and clears it again for every row.
                        ReDim gp(bn)
                        Select Case KBND
                            ' Only KBND 0 lays out a second group from the x1 end as well, because
                            ' its plate is centred on the edge and crosses both sides of the
                            ' joint. Example: bolt 2, tw22 40, tw21 60 puts rows at 40, 100 and
                            ' 160 from each end.
                            Case 0
                                xw = 0
                                ' xw is the row index, so the stagger pattern alternates from one
                                ' row to the next.
                                Call FillHolePattern(gp, xw, KBND, cwc, bn, ii)
                                Call CoordTool.CalcMove3D(xn, yn, zn, xn, yn, zn, x1, y1, z1, tw22,
                                         xaa, yaa, zaa)
                                Call CoordTool.CalcMove3D(xa, ya, za, xa, ya, za, xb, yb, zb, tw22,
                                         xbb, ybb, zbb)
                                Call AddBoltRows(XYZC, XXXB, YYYB, ZZZB, gp, bn, xaa, yaa, zaa, xbb, ybb, zbb, d, XXX, YYY, ZZZ, md, tn, tf, t1, bw, t1w1, t2f, t1f)
                                For xw = 1 To bolt
                                    Call FillHolePattern(gp, xw, KBND, cwc, bn, ii)
                                    ' Each step advances the previous row point by tw21, using the
                                    ' same edge pair, so rows accumulate from the row before
                                    ' rather than from the plate end.
                                    Call CoordTool.CalcMove3D(xaa, yaa, zaa, xn, yn, zn, x1, y1, z1, tw21, xm1, ym1, zm1)
                                    xaa = xm1
                                    yaa = ym1
                                    zaa = zm1
                                    Call CoordTool.CalcMove3D(xbb, ybb, zbb, xa, ya, za, xb, yb, zb, tw21, xm1, ym1, zm1)
                                    xbb = xm1
                                    ybb = ym1
                                    zbb = zm1
                                    Call AddBoltRows(XYZC, XXXB, YYYB, ZZZB, gp, bn, xaa, yaa, zaa, xbb, ybb, zbb, d, XXX, YYY, ZZZ, md, tn, tf, t1, bw, t1w1, t2f, t1f)
                                Next

                                xw = 0
                                Call FillHolePattern(gp, xw, KBND, cwc, bn, ii)
                                Call CoordTool.CalcMove3D(x1, y1, z1, x1, y1, z1, xn, yn, zn, tw22,
                                                         xaa, yaa, zaa)
                                Call CoordTool.CalcMove3D(xb, yb, zb, xb, yb, zb, xa, ya, za, tw22,
                                         xbb, ybb, zbb)
                                Call AddBoltRows(XYZC, XXXB, YYYB, ZZZB, gp, bn, xaa, yaa, zaa, xbb, ybb, zbb, d, XXX, YYY, ZZZ, md, tn, tf, t1, bw, t1w1, t2f, t1f)
                                For xw = 1 To bolt
                                    Call FillHolePattern(gp, xw, KBND, cwc, bn, ii)
                                    Call CoordTool.CalcMove3D(xaa, yaa, zaa, x1, y1, z1, xn, yn, zn, tw21, xm1, ym1, zm1)
                                    xaa = xm1
                                    yaa = ym1
                                    zaa = zm1
                                    Call CoordTool.CalcMove3D(xbb, ybb, zbb, xb, yb, zb, xa, ya, za, tw21, xm1, ym1, zm1)
                                    xbb = xm1
                                    ybb = ym1
                                    zbb = zm1
                                    Call AddBoltRows(XYZC, XXXB, YYYB, ZZZB, gp, bn, xaa, yaa, zaa, xbb, ybb, zbb, d, XXX, YYY, ZZZ, md, tn, tf, t1, bw, t1w1, t2f, t1f)
                                Next
                            ' For every KBND other than 0, one group per pass is laid out,
                            ' starting from the xn end.
                            Case Else
                                xw = 0
                                Call FillHolePattern(gp, xw, KBND, cwc, bn, ii)
                                Call CoordTool.CalcMove3D(xn, yn, zn, xn, yn, zn, x1, y1, z1, tw22,
                                                         xaa, yaa, zaa)
                                Call CoordTool.CalcMove3D(xa, ya, za, xa, ya, za, xb, yb, zb, tw22,
                                                         xbb, ybb, zbb)
                                Call AddBoltRows(XYZC, XXXB, YYYB, ZZZB, gp, bn, xaa, yaa, zaa, xbb, ybb, zbb, d, XXX, YYY, ZZZ, md, tn, tf, t1, bw, t1w1, t2f, t1f)
                                For xw = 1 To bolt
                                    Call FillHolePattern(gp, xw, KBND, cwc, bn, ii)
                                    Call CoordTool.CalcMove3D(xaa, yaa, zaa, xn, yn, zn, x1, y1, z1, tw21, xm1, ym1, zm1)
                                    xaa = xm1
                                    yaa = ym1
                                    zaa = zm1
                                    Call CoordTool.CalcMove3D(xbb, ybb, zbb, xa, ya, za, xb, yb, zb, tw21, xm1, ym1, zm1)
                                    xbb = xm1
                                    ybb = ym1
                                    zbb = zm1
                                    Call AddBoltRows(XYZC, XXXB, YYYB, ZZZB, gp, bn, xaa, yaa, zaa, xbb, ybb, zbb, d, XXX, YYY, ZZZ, md, tn, tf, t1, bw, t1w1, t2f, t1f)
                                Next
                        End Select
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Fills yhc with one flag per hole position, 0..m4, where 1 means that hole is left out.
        ''' </summary>
        Private Shared Sub FillHolePattern(ByRef yhc() As Integer, ByVal i As Integer, ByVal n1 As Integer, ByVal mhen As Integer, ByVal m4 As Integer, ByVal kaiten As Integer)
            ' ReDim without Preserve clears yhc, so a fresh pattern starts from all zeros, meaning
            ' every hole is kept.
            ReDim yhc(m4)
            ' And binds tighter than Or, so the test passes only when n1 is 0 or 1 and mhen is 9.
            ' Any other combination returns all zeros, a full grid.
            If Not (n1 <> 0 And n1 <> 1 Or mhen <> 9) Then
                ' The loop reuses kaiten as its counter, so the value passed in for it has no
                ' effect on the result.
                For kaiten = 0 To m4
                    ' A stagger: even rows drop the even positions and odd rows drop the odd ones.
                    ' Example with m4 = 3: row 0 gives {1,0,1,0} and row 1 gives {0,1,0,1}.
                    If i Mod 2 = 0 And kaiten Mod 2 = 0 Then yhc(kaiten) = 1
                    If i Mod 2 > 0 And kaiten Mod 2 > 0 Then yhc(kaiten) = 1
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes one bolt axis row per kept hole. Holes are spaced along the line between the two
        ''' given points from both ends: aaw in from the end, then kaidan steps of aw. Each row is
        ''' then turned into a segment along the a1→a2 corner direction of row a in xfj/yfj/zfj.
        ''' </summary>
        Private Shared Sub AddBoltRows(ByRef XYZC As Integer, ByRef XXXN(,) As Double, ByRef YYYN(,) As Double, ByRef ZZZN(,) As Double, ByVal yhc() As Integer, ByVal kaidan As Integer, ByVal xt As Double, ByVal yt As Double, ByVal zt As Double, ByVal xn As Double, ByVal yn As Double, ByVal zn As Double, ByVal a As Integer, ByVal xfj(,) As Double, ByVal yfj(,) As Double, ByVal zfj(,) As Double, ByVal a1 As Integer, ByVal a2 As Integer, ByVal aaw As Double, ByVal aw As Double, ByVal ss As Double, ByVal zkyori1 As Double, ByVal zkyori2 As Double, ByVal strc As Double)
            ' Each of the two lines gets kaidan+1 positions minus the skipped ones, so the check
            ' reserves twice that count. Example: kaidan 2 and yhc {1,0,1} need 2·(3 − 2) = 2
            ' rows. If they don't fit, the whole call writes nothing, and yhc.Sum() relies on
            ' LINQ.
            If XYZC + 2 * (kaidan + 1 - yhc.Sum()) <= UBound(XXXN, 1) Then
                ' xti remembers the first row added by this call, so the final loop only touches
                ' those rows.
                Dim xti As Integer = XYZC + 1
                Dim xf(kaidan) As Double
                Dim yf(kaidan) As Double
                Dim zf(kaidan) As Double

                ' Position 0 is aaw in from the first point. Each later position steps aw from the
                ' one before, so xf holds every position, including skipped ones, for the next
                ' step to build on.
                Call CoordTool.CalcMove3D(xt, yt, zt, xt, yt, zt, xn, yn, zn, aaw, xf(0), yf(0), zf(0))
                If yhc(0) = 0 Then
                    XYZC = XYZC + 1
                    XXXN(XYZC, 1) = xf(0)
                    YYYN(XYZC, 1) = yf(0)
                    ZZZN(XYZC, 1) = zf(0)
                End If
                For xw As Integer = 1 To kaidan
                    Call CoordTool.CalcMove3D(xf(xw - 1), yf(xw - 1), zf(xw - 1), xt, yt, zt, xn, yn, zn, aw, xf(xw), yf(xw), zf(xw))
                    If yhc(xw) = 0 Then
                        XYZC = XYZC + 1
                        XXXN(XYZC, 1) = xf(xw)
                        YYYN(XYZC, 1) = yf(xw)
                        ZZZN(XYZC, 1) = zf(xw)
                    End If
                Next
                ' Fresh arrays start the second line from the other point, walking back toward the
                ' first. The same yhc pattern applies, so the skips mirror the first line.
                xf = New Double(kaidan) {}
                yf = New Double(kaidan) {}
                zf = New Double(kaidan) {}
                Call CoordTool.CalcMove3D(xn, yn, zn, xn, yn, zn, xt, yt, zt, aaw, xf(0), yf(0), zf(0))
                If yhc(0) = 0 Then
                    XYZC = XYZC + 1
                    XXXN(XYZC, 1) = xf(0)
                    YYYN(XYZC, 1) = yf(0)
                    ZZZN(XYZC, 1) = zf(0)
                End If
                For xw As Integer = 1 To kaidan
                    Call CoordTool.CalcMove3D(xf(xw - 1), yf(xw - 1), zf(xw - 1), xn, yn, zn, xt, yt, zt, aw, xf(xw), yf(xw), zf(xw))
                    If yhc(xw) = 0 Then
                        XYZC = XYZC + 1
                        XXXN(XYZC, 1) = xf(xw)
                        YYYN(XYZC, 1) = yf(xw)
                        ZZZN(XYZC, 1) = zf(xw)
                    End If
                Next
                xf = Nothing
                yf = Nothing
                zf = Nothing

                ' Slot 1 holds the hole on the plate face, and slot 2 is that point moved by ss
                ' along the a1→a2 pair, the same bw direction used for the plate's other face.
                For i As Integer = xti To XYZC
                    Dim ss1 As CoordTool.Point3D = New CoordTool.Point3D
                    Dim ss2 As CoordTool.Point3D = New CoordTool.Point3D
                    Call CoordTool.CalcMove3D(XXXN(i, 1), YYYN(i, 1), ZZZN(i, 1), xfj(a, a1), yfj(a, a1), zfj(a, a1), xfj(a, a2), yfj(a, a2), zfj(a, a2), ss, XXXN(i, 2), YYYN(i, 2), ZZZN(i, 2))
                    ' ss1 extends zkyori1 beyond slot 2 away from slot 1, and ss2 extends zkyori2
                    ' from slot 2 back through slot 1. Together they give the end points of the
                    ' bolt axis segment.
                    Call CoordTool.CalcMove3D(XXXN(i, 2), YYYN(i, 2), ZZZN(i, 2), XXXN(i, 2), YYYN(i, 2), ZZZN(i, 2), XXXN(i, 1), YYYN(i, 1), ZZZN(i, 1), zkyori1, ss1.x, ss1.y, ss1.z)
                    Call CoordTool.CalcMove3D(XXXN(i, 2), YYYN(i, 2), ZZZN(i, 2), XXXN(i, 1), YYYN(i, 1), ZZZN(i, 1), XXXN(i, 2), YYYN(i, 2), ZZZN(i, 2), zkyori2, ss2.x, ss2.y, ss2.z)
                    Dim v1 As CoordTool.Vector3D = New CoordTool.Vector3D
                    Dim v2 As CoordTool.Vector3D = New CoordTool.Vector3D
                    Dim v3 As CoordTool.Vector3D = New CoordTool.Vector3D
                    ' The frame routine depends on which coordinate changes along the axis. When
                    ' ss1 and ss2 differ only in z, neither branch runs: slots 1 and 2 keep the
                    ' raw hole points and slot 0 is left as it was.
                    If ss1.x <> ss2.x Then
                        Call CalcSub.ComputeAxisFrame(ss1, ss2, v1, v2, v3)
                        ' Slot 0 marks the row with −1 instead of a point count, and its Y holds
                        ' strc/2, which is half of t1f as passed in.
                        XXXN(i, 0) = -1
                        YYYN(i, 0) = strc / 2.0
                        XXXN(i, 1) = ss1.x
                        YYYN(i, 1) = ss1.y
                        ZZZN(i, 1) = ss1.z
                        XXXN(i, 2) = ss2.x
                        YYYN(i, 2) = ss2.y
                        ZZZN(i, 2) = ss2.z
                        ' Slots 3 and 4 both receive the same frame vector: v1 here and v2 in the
                        ' branch below.
                        XXXN(i, 3) = v1.x
                        YYYN(i, 3) = v1.y
                        ZZZN(i, 3) = v1.z
                        XXXN(i, 4) = v1.x
                        YYYN(i, 4) = v1.y
                        ZZZN(i, 4) = v1.z
                    ElseIf ss1.y <> ss2.y Then
                        Call CalcSub.ComputeAlignedFrame(ss1, ss2, v1, v2, v3)
                        XXXN(i, 0) = -1
                        YYYN(i, 0) = strc / 2.0
                        XXXN(i, 1) = ss1.x
                        YYYN(i, 1) = ss1.y
                        ZZZN(i, 1) = ss1.z
                        XXXN(i, 2) = ss2.x
                        YYYN(i, 2) = ss2.y
                        ZZZN(i, 2) = ss2.z
                        XXXN(i, 3) = v2.x
                        YYYN(i, 3) = v2.y
                        ZZZN(i, 3) = v2.z
                        XXXN(i, 4) = v2.x
                        YYYN(i, 4) = v2.y
                        ZZZN(i, 4) = v2.z
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns 1 only when KEIJYO equals "0" exactly, with no trimming; any other value, spaces
        ''' included, gives 0.
        ''' </summary>
        Private Shared Function GetKeijyoFlag() As Integer

            Dim result As Integer = 0
            If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                result = 1
            Else
                result = 0
            End If
            Return result
        End Function

        Private Shared Function GetJointTypeCode() As Integer

            Dim s1 As Double
            Dim s2 As Double
            Dim s3 As Double
            Dim s4 As Double
            ' Both marks start as "C", so if GetSignMarks leaves them unchanged every test below
            ' takes its non-"-" branch.
            Dim tw21 As String = "C"
            Dim tw22n As String = "C"
            Call GetSignMarks(0, s1, tw21, s2, s3, tw22n, s4)

            ' TPat is compared with spaces removed. A pattern not listed here matches no case, so
            ' the function returns the Integer default of 0.
            Select Case RemoveSpaces(FileFormat.ColumnCoreSettings.TPat)
                Case "H"
                    GetJointTypeCode = 101
                Case "B"
                    GetJointTypeCode = 102
                Case "P"
                    GetJointTypeCode = 103
                Case "T"
                    ' The T and L patterns read TXShape.KEI only, never TYShape. "H", "BH", "HY"
                    ' and "SH" form one family and all other KEI values the other.
                    Select Case RemoveSpaces(FileFormat.ColumnCoreSettings.TXShape.KEI)
                        Case "H", "BH", "HY", "SH"
                            If tw22n = "-" Then
                                GetJointTypeCode = 111
                            Else
                                GetJointTypeCode = 112
                            End If
                        Case Else
                            If tw21 = "-" Then
                                GetJointTypeCode = 113
                            Else
                                GetJointTypeCode = 114
                            End If
                    End Select

                Case "L"
                    Select Case RemoveSpaces(FileFormat.ColumnCoreSettings.TXShape.KEI)
                        ' The two families order their codes differently. For the H family, tw21
                        ' "-" with tw22n not "-" gives 123, and the reverse gives 122. The other
                        ' family counts 131 to 134 in plain tw21-then-tw22n order.
                        Case "H", "BH", "HY", "SH"
                            If tw21 = "-" Then
                                If tw22n = "-" Then
                                    GetJointTypeCode = 121
                                Else
                                    GetJointTypeCode = 123
                                End If
                            Else
                                If tw22n = "-" Then
                                    GetJointTypeCode = 122
                                Else
                                    GetJointTypeCode = 124
                                End If
                            End If
                        Case Else
                            If tw21 = "-" Then
                                If tw22n = "-" Then
                                    GetJointTypeCode = 131
                                Else
                                    GetJointTypeCode = 132
                                End If
                            Else
                                If tw22n = "-" Then
                                    GetJointTypeCode = 133
                                Else
                                    GetJointTypeCode = 134
                                End If
                            End If
                    End Select
                ' With both marks "-" the result is 143, tw21 alone gives 144, tw22n alone gives
                ' 141, and neither gives 142.
                Case "LX"
                    If tw21 = "-" Then
                        If tw22n = "-" Then
                            GetJointTypeCode = 143
                        Else
                            GetJointTypeCode = 144
                        End If
                    Else
                        If tw22n = "-" Then
                            GetJointTypeCode = 141
                        Else
                            GetJointTypeCode = 142
                        End If
                    End If
                ' With both marks "-" the result is 152, tw21 alone gives 154, tw22n alone gives
                ' 151, and neither gives 153.
                Case "LY"
                    If tw21 = "-" Then
                        If tw22n = "-" Then
                            GetJointTypeCode = 152
                        Else
                            GetJointTypeCode = 154
                        End If
                    Else
                        If tw22n = "-" Then
                            GetJointTypeCode = 151
                        Else
                            GetJointTypeCode = 153
                        End If
                    End If
                Case "C"
                    GetJointTypeCode = 110
            End Select
        End Function

    End Class
End Namespace
