' Generates hoop and spiral bar geometry for one detail record of a window and appends the
' resulting elements to a growing work array, alongside a few helpers over the same job data.
' AddHoopBars looks up the hatch and settings tables in JobData and stores the chosen ones in
' FileFormat. For each hoop set it trims the run line to the set's end sections, divides that run
' by the pitch, and emits closed hoops or four-segment spiral turns through AppendBlock.
' CollectBars builds empty grids and placeholder arrays, hands them to AddBarElements and reports
' the resulting count. CloneDetailArray copies the detail array into SSC_DetailArray, and
' ShowDetailCounts reports array sizes in a message box.
Imports GarroLor

Namespace App.Geometry
Partial Module BlockBuilder

    ''' <summary>
    ''' barWorkd is the running element count and barWorks the array it indexes; each header or
    ''' block added here raises it, so totals accumulate across calls. For states GGGSTA, CGGSTA,
    ''' BBBSTA and CBBSTA, dmode 0 emits bars and dmode 1 returns at once. For FGGSTA, CFGSTA,
    ''' FBBSTA and CFBSTA it is the other way round. Any other dmode value emits bars for every
    ''' state.
    ''' </summary>
    Private Sub AddHoopBars(ByVal window As BarRecord, ByVal win_index As Integer,
                   ByRef barBase As Integer, ByRef barWorkf() As BarElement, ByRef barMat() As BarGroup,
                   ByRef barWorkd As Integer, ByRef barWorks() As BarElement,
                   ByRef Bzwork(,,) As BarExtent, Optional ByVal dmode As Integer = 0)
        Dim ii, jj, kk As Double
        ' i indexes JobData.DetailArray, and every detail value read below goes through it.
        Dim i As Integer = window.Rec(win_index) ' rec
        Dim tmpSSTTZ As Integer = 0

        Dim tmpSSTTX As Integer = 0
        Dim tmpSSTTY As Integer = 0
        Dim tmpSSTTH As Integer = 0
        ' Only BzType 2 and 3 produce output; any other value falls through the Select and nothing
        ' is added.
        Dim BzType As Integer = JobData.DetailArray(i).BzType

        ' These start values are copied onto every header element as LayerX, LayerY and LayerZ.
        tmpSSTTZ = JobData.DetailArray(i).STZ : tmpSSTTX = JobData.DetailArray(i).StartX
        tmpSSTTY = JobData.DetailArray(i).StartY

        Dim pm As Integer = window.PolyRec
        '基準点断面の奥行き
        tmpSSTTH = 2
        ' The sink direction is normalised and classified into tmpSSTTH: 0 when it runs along X, 1
        ' along Y (each within 1e-5), otherwise the default 2. A direction of (3,0) normalises to
        ' (1,0) and gives 0, while (3,4) gives (0.6,0.8) and stays 2. If start and end coincide,
        ' sinkl is 0, the division yields NaN, both tests fail and 2 remains.
        Dim sinkx As Double = JobData.PolygonArray(pm).SinEx - JobData.PolygonArray(pm).SinSx
        Dim sinky As Double = JobData.PolygonArray(pm).SinEy - JobData.PolygonArray(pm).SinSy
        Dim sinkl As Double = Math.Sqrt(sinkx ^ 2.0 + sinky ^ 2.0)
        sinkx /= sinkl
        sinky /= sinkl
        If Math.Abs(Math.Abs(sinkx) - 1.0#) < 0.00001 And Math.Abs(sinky) < 0.00001 Then
            tmpSSTTH = 0
        ElseIf Math.Abs(Math.Abs(sinky) - 1.0#) < 0.00001 And Math.Abs(sinkx) < 0.00001 Then
            tmpSSTTH = 1
        End If

        '座標計算用
        Dim tx1 As Double = 0.0!, ty1 As Double = 0.0!, tz1 As Double = 0.0!
        Dim tx2 As Double = 0.0!, ty2 As Double = 0.0!, tz2 As Double = 0.0!
        Dim dtkei As Double = 0.0!
        Dim BASEIDN As Integer = 0
        Dim BarBaseIndex As Integer = 0
        Dim ox1 As Double = 0.0!, oy1 As Double = 0.0!, oz1 As Double = 0.0!
        Dim ox2 As Double = 0.0!, oy2 As Double = 0.0!, oz2 As Double = 0.0!

        Select Case BzType
            Case 2, 3
                '切断ブロックと構型設定
                Select Case BzType
                    Case 2 'UpGround
                        BASEIDN = 100
                        ' Linear search for the first hatch whose GroupId matches; with no match
                        ' BarBaseIndex stays 0 and FileFormat.GirderGroupHatch keeps whatever was
                        ' there before, which dvx and dvy then read.
                        For BBIND As Integer = 1 To UBound(JobData.GGhai)
                            If JobData.GGhai(BBIND).GroupId = window.HaiRec(win_index) Then
                                BarBaseIndex = BBIND : FileFormat.GirderGroupHatch = JobData.GGhai(BarBaseIndex) : Exit For
                            End If
                        Next
                        ' The state string selects which settings table fills
                        ' FileFormat.GirderGroupSettings; a state not listed leaves the previous
                        ' settings in place and processing continues.
                        Select Case window.States(win_index)
                            Case "GGGSTA"
                                FileFormat.GirderGroupSettings = JobData.GGGSTA(window.Staind(win_index))
                                If dmode = 1 Then Return
                            Case "CGGSTA"
                                FileFormat.GirderGroupSettings = JobData.CGGSTA(window.Staind(win_index))
                                If dmode = 1 Then Return
                            Case "FGGSTA"
                                FileFormat.GirderGroupSettings = JobData.FGGSTA(window.Staind(win_index))
                                If dmode = 0 Then Return
                            Case "CFGSTA"
                                FileFormat.GirderGroupSettings = JobData.CFGSTA(window.Staind(win_index))
                                If dmode = 0 Then Return
                        End Select

                    Case 3 'UpSezai
                        BASEIDN = 300
                        ' Same lookup against KOBAhai; this branch also writes
                        ' GirderGroupSettings, which the width and depth tests and every Fugo
                        ' argument below read for both types.
                        For BBIND As Integer = 1 To UBound(JobData.KOBAhai)
                            If JobData.KOBAhai(BBIND).GID = window.HaiRec(win_index) Then
                                BarBaseIndex = BBIND : FileFormat.KobanHatch = JobData.KOBAhai(BarBaseIndex) : Exit For
                            End If
                        Next
                        Select Case window.States(win_index)
                            Case "BBBSTA"
                                FileFormat.GirderGroupSettings = JobData.BBBSTA(window.Staind(win_index))
                                If dmode = 1 Then Return
                            Case "CBBSTA"
                                FileFormat.GirderGroupSettings = JobData.CBBSTA(window.Staind(win_index))
                                If dmode = 1 Then Return
                            Case "FBBSTA"
                                FileFormat.GirderGroupSettings = JobData.FBBSTA(window.Staind(win_index))
                                If dmode = 0 Then Return
                            Case "CFBSTA"
                                FileFormat.GirderGroupSettings = JobData.CFBSTA(window.Staind(win_index))
                                If dmode = 0 Then Return
                        End Select

                End Select

                Dim stpx1 As Double = 0.0!, stpy1 As Double = 0.0!, stpz1 As Double = 0.0!, stpx2 As Double = 0.0!, stpy2 As Double = 0.0!, stpz2 As Double = 0.0!
                Dim dvx As Integer = 0, dvy As Integer = 0
                If BzType = 2 Then
                    ' dvx and dvy are the differences in vertical link ids between the hatch's end
                    ' and start nodes, passed unchanged to every AppendBlock call.
                    dvx = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID).VerticalLinkId1 - JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID).VerticalLinkId1
                    dvy = JobData.KeiNode(FileFormat.GirderGroupHatch.ENodeID).VerticalLinkId2 - JobData.KeiNode(FileFormat.GirderGroupHatch.SNodeID).VerticalLinkId2
                Else
                    dvx = JobData.KeiNode(FileFormat.KobanHatch.ENodeID).VerticalLinkId1 - JobData.KeiNode(FileFormat.KobanHatch.SNodeID).VerticalLinkId1
                    dvy = JobData.KeiNode(FileFormat.KobanHatch.ENodeID).VerticalLinkId2 - JobData.KeiNode(FileFormat.KobanHatch.SNodeID).VerticalLinkId2
                End If


                ' A hoop set count of zero or less adds nothing.
                If JobData.DetailArray(i).HoopStpN > 0 Then
                    Dim bm1 As Integer = JobData.DetailArray(i).HoopStpN
                    Dim labelmode As Integer = 0
                    For tj As Integer = 1 To JobData.DetailArray(i).HoopStpN
                        labelmode = JobData.DetailArray(i).HoopStps(tj).Num
                        Dim Rn As Integer = 0
                        Dim dv As Integer = 0
                        Dim pith As Double = JobData.DetailArray(i).HoopStps(tj).Pitch
                        ' Rn is half the upper bound of Points, giving the index where the second
                        ' end section starts; with upper bound 8, Rn is 4 and the far midpoint
                        ' uses Points 5 and 6. CType rounds a .5 result to the nearest even
                        ' integer, so 7 / 2 gives 4.
                        Rn = CType(UBound(JobData.DetailArray(i).HoopStps(tj).Points) / 2, Integer)
                        Dim mpx As Double = 0.0!, mpy As Double = 0.0!, mpz As Double = 0.0!
                        ' mp is the midpoint of Points 1 and 2, one end of the hoop set.
                        For planeKIdx As Integer = 1 To 2
                            mpx += JobData.DetailArray(i).HoopStps(tj).Points(planeKIdx).X
                            mpy += JobData.DetailArray(i).HoopStps(tj).Points(planeKIdx).Y
                            mpz += JobData.DetailArray(i).HoopStps(tj).Points(planeKIdx).Z
                        Next
                        mpx /= 2 : mpy /= 2 : mpz /= 2
                        Dim npx As Double = 0.0!, npy As Double = 0.0!, npz As Double = 0.0!
                        For planeKIdx As Integer = Rn + 1 To Rn + 2
                            npx += JobData.DetailArray(i).HoopStps(tj).Points(planeKIdx).X
                            npy += JobData.DetailArray(i).HoopStps(tj).Points(planeKIdx).Y
                            npz += JobData.DetailArray(i).HoopStps(tj).Points(planeKIdx).Z
                        Next
                        npx /= 2 : npy /= 2 : npz /= 2

                        ' The run endpoints are reloaded from StPos and EdPos for each hoop set,
                        ' because the trimming below overwrites stp1 and stp2.
                        stpx1 = JobData.DetailArray(i).StPos.X
                        stpy1 = JobData.DetailArray(i).StPos.Y
                        stpz1 = JobData.DetailArray(i).StPos.Z
                        stpx2 = JobData.DetailArray(i).EdPos.X
                        stpy2 = JobData.DetailArray(i).EdPos.Y
                        stpz2 = JobData.DetailArray(i).EdPos.Z

                        Dim px, py, pz, pd, cx1, cy1, cz1, cx2, cy2, cz2 As Double
                        px = stpx2 - stpx1 : py = stpy2 - stpy1 : pz = stpz2 - stpz1
                        cx1 = 0.0! : cy1 = 0.0! : cz1 = 0.0! : cx2 = 0.0! : cy2 = 0.0! : cz2 = 0.0!

                        ' A plane normal to the run direction through mp, intersected with the run
                        ' line, gives c1; the same through np gives c2. The run is thus trimmed to
                        ' the stretch between this set's two end sections, and dtkei is its
                        ' length.
                        pd = -(px * mpx + py * mpy + pz * mpz)
                        CoordTool.CalcCrossLinePlane(stpx1, stpy1, stpz1, stpx2, stpy2, stpz2, px, py, pz, pd, cx1, cy1, cz1)
                        pd = -(px * npx + py * npy + pz * npz)
                        CoordTool.CalcCrossLinePlane(stpx1, stpy1, stpz1, stpx2, stpy2, stpz2, px, py, pz, pd, cx2, cy2, cz2)
                        stpx1 = cx1 : stpy1 = cy1 : stpz1 = cz1
                        stpx2 = cx2 : stpy2 = cy2 : stpz2 = cz2
                        dtkei = Math.Sqrt(((stpx2 - stpx1) * (stpx2 - stpx1)) + ((stpy2 - stpy1) * (stpy2 - stpy1)) + ((stpz2 - stpz1) * (stpz2 - stpz1)))
                        Dim nb As Integer = 0
                        ' A run shorter than one pitch gets a single division, so positions 0 and
                        ' 1 lie at its two ends.
                        If dtkei < pith Then
                            nb = 1 : dv = 1
                        Else
                            nb = CInt(Fix(dtkei / pith + 0.5)) : dv = nb : If nb < 1 Then nb = 1 : dv = 1
                            ' nb is rebuilt as the ceiling of dtkei / pith, and dv is then set to
                            ' the same count. For dtkei 1000 and pith 300, dv and nb are both 4.
                            ' PIT must be positive, or the division and this loop never end normally.
                            nb = 1 : Do While dtkei > pith * nb : nb += 1 : Loop
                            dv = nb
                        End If
                        Dim spflg As Integer = 0, mont As Double = 0.0!, ostp As Double = 0.0!
                        Dim jisonf As Integer = 0, ndv As Integer = nb
                        ' Start and end adjustments apply only when the detail has more than one
                        ' hoop set.
                        If bm1 > 1 Then
                            ' And binds tighter than Or, so this reads (type 2 and a width
                            ' differs) or a deck depth differs; a depth difference alone triggers
                            ' it for type 3 as well. Label 2 then sets spflg, which pulls the end
                            ' hoops inward.
                            If BzType = 2 And (FileFormat.GirderGroupSettings.LeftBottomWidth <> FileFormat.GirderGroupSettings.CenterBottomWidth Or FileFormat.GirderGroupSettings.CenterBottomWidth <> FileFormat.GirderGroupSettings.RightBottomWidth) Or (FileFormat.GirderGroupSettings.LeftDeckDepth <> FileFormat.GirderGroupSettings.CenterDeckDepth Or FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.RightDeckDepth) Then
                                If labelmode = 2 Then
                                    spflg = 1
                                End If
                            Else
                                ' mont and ostp are the KEI text from its second character, read
                                ' with Val; when NUM is below 2 they stay 0, so mont >= ostp holds
                                ' and the first branch runs.
                                If FileFormat.GirderGroupSettings.LeftStiffener.NUM >= 2 Then
                                    mont = Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2))
                                End If
                                If FileFormat.GirderGroupSettings.CSTP.NUM >= 2 Then
                                    ostp = Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2))
                                End If
                                If mont >= ostp Then 'スパンが広い方を左側に設定
                                    If labelmode = 2 Then '１番目のフープ
                                        jisonf = 1 : ndv = nb - 1 '継フープが必要
                                    End If
                                Else
                                    ' With nb 4, label 1 covers positions 0 to 3 and label 3
                                    ' covers 1 to 4, while label 2 in the branch above covers 1 to
                                    ' 3.
                                    If labelmode = 1 Then
                                        ndv = nb - 1 '最後のフープをkeiの関数付で表示
                                    End If
                                    If labelmode = 3 Then '２番目のフープ・・前回のフープをKeiの関数付で表示
                                        jisonf = 1 '継フープ必要
                                    End If
                                End If
                            End If
                        End If
                        ' Each position is one station along the trimmed run; with dtkei 1000, dv
                        ' 4, jisonf 0 and ndv 4 the stations lie at 0, 250, 500, 750 and 1000.
                        For utpi As Integer = jisonf To ndv
                            '１．Marking
                            If utpi = jisonf Or utpi = ndv Or JobData.DetailArray(i).HoopStps(tj).SpFlag = 0 Then
                                barWorkd += 1
                                ReDim Preserve barWorks(barWorkd) : barWorks(barWorkd) = New BarElement
                                barWorks(barWorkd).ID = BASEIDN
                                barWorks(barWorkd).TkeiMark = JobData.DetailArray(i).HoopStps(tj).TekMark
                                barWorks(barWorkd).TypeName = JobData.DetailArray(i).HoopStps(tj).Kei
                                barWorks(barWorkd).Nblock = 0
                                barWorks(barWorkd).BarMat = ""
                                barWorks(barWorkd).Layer = window.Layers(win_index)
                                barWorks(barWorkd).HaiIndex = BarBaseIndex
                                barWorks(barWorkd).LayerX = tmpSSTTX
                                barWorks(barWorkd).LayerY = tmpSSTTY
                                barWorks(barWorkd).LayerZ = tmpSSTTZ
                                barWorks(barWorkd).LayerHeight = tmpSSTTH
                            End If
                            '２．Bar生成
                            Dim vcn As Integer = 0
                            ' Bit 1 draws a closed hoop at the station and bit 2 a spiral turn to
                            ' the next station. A plain set (SpFlag 0) sets only bit 1; a spiral
                            ' sets bit 1 at positions 0 and nb, and bit 2 at every position except
                            ' nb.
                            If JobData.DetailArray(i).HoopStps(tj).SpFlag = 0 Then
                                vcn = &H1
                            Else
                                vcn = 0
                                If utpi = 0 Or utpi = nb Then vcn = vcn Or &H1
                                If utpi <> nb Then vcn = vcn Or &H2
                            End If
                            ' With spflg set, the end stations move inward by 2.5 times the bar
                            ' size and interior stations are spread over the shortened length.
                            ' With dtkei 1000, dv 4 and Kei 16 (offset 40), position 0 lies at 40,
                            ' position 2 at 40 + 920 * 2 / 4 = 500 and position 4 at 960.
                            If spflg = 1 Then
                                If utpi = jisonf Then
                                    Dim len2 As Double = dtkei * utpi / dv + Val(JobData.DetailArray(i).HoopStps(tj).Kei) * 2.5
                                    CoordTool.CalcMove3D(stpx1, stpy1, stpz1, stpx1, stpy1, stpz1, stpx2, stpy2, stpz2, len2, ii, jj, kk)
                                ElseIf utpi = ndv Then
                                    Dim len2 As Double = dtkei * utpi / dv - Val(JobData.DetailArray(i).HoopStps(tj).Kei) * 2.5
                                    CoordTool.CalcMove3D(stpx1, stpy1, stpz1, stpx1, stpy1, stpz1, stpx2, stpy2, stpz2, len2, ii, jj, kk)
                                Else
                                    Dim len2 As Double = Val(JobData.DetailArray(i).HoopStps(tj).Kei) * 2.5 + (dtkei - Val(JobData.DetailArray(i).HoopStps(tj).Kei) * 2.5 * 2) * utpi / dv
                                    CoordTool.CalcMove3D(stpx1, stpy1, stpz1, stpx1, stpy1, stpz1, stpx2, stpy2, stpz2, len2, ii, jj, kk)
                                End If
                            Else
                                CoordTool.CalcMove3D(stpx1, stpy1, stpz1, stpx1, stpy1, stpz1, stpx2, stpy2, stpz2, dtkei * utpi / dv, ii, jj, kk)
                            End If
                            ' pd defines the plane through the station point, normal to the run;
                            ' the hoop edges are cut by this plane.
                            pd = -(ii * px + jj * py + kk * pz)
                            Dim hptype As Integer = JobData.DetailArray(i).HoopStps(tj).Type
                            Dim llen As Double = 0.0!
                            If (vcn And &H1) > 0 Then
                                If hptype = 1 Then
                                    ' llen is half of AngleFromCode plus a straight part of 2
                                    ' times the bar size above 16 and 1.5 times otherwise; Kei 19
                                    ' adds 38 and Kei 13 adds 19.5.
                                    llen = AngleFromCode(JobData.DetailArray(i).HoopStps(tj).Kei) / 2
                                    If Val(JobData.DetailArray(i).HoopStps(tj).Kei) > 16 Then
                                        llen += 2 * Val(JobData.DetailArray(i).HoopStps(tj).Kei)
                                    Else
                                        llen += 1.5 * Val(JobData.DetailArray(i).HoopStps(tj).Kei)
                                    End If

                                    Dim lj As Integer = 2
                                    ' Points(j) and Points(j + 4) pair a corner of one end section
                                    ' with the same corner of the other, so each pair is an edge
                                    ' line cut by the station plane.
                                    CoordTool.CalcCrossLinePlane(JobData.DetailArray(i).HoopStps(tj).Points(lj).X, JobData.DetailArray(i).HoopStps(tj).Points(lj).Y, JobData.DetailArray(i).HoopStps(tj).Points(lj).Z,
                                                        JobData.DetailArray(i).HoopStps(tj).Points(lj + 4).X, JobData.DetailArray(i).HoopStps(tj).Points(lj + 4).Y, JobData.DetailArray(i).HoopStps(tj).Points(lj + 4).Z, px, py, pz, pd, tx1, ty1, tz1)
                                    lj = 3
                                    CoordTool.CalcCrossLinePlane(JobData.DetailArray(i).HoopStps(tj).Points(lj).X, JobData.DetailArray(i).HoopStps(tj).Points(lj).Y, JobData.DetailArray(i).HoopStps(tj).Points(lj).Z,
                                                        JobData.DetailArray(i).HoopStps(tj).Points(lj + 4).X, JobData.DetailArray(i).HoopStps(tj).Points(lj + 4).Y, JobData.DetailArray(i).HoopStps(tj).Points(lj + 4).Z, px, py, pz, pd, tx2, ty2, tz2)
                                    ' Each cut point is moved by llen toward the other, giving one
                                    ' block between the two moved points for hoop type 1.
                                    CoordTool.CalcMove3D(tx1, ty1, tz1, tx1, ty1, tz1, tx2, ty2, tz2, llen, ox1, oy1, oz1)
                                    CoordTool.CalcMove3D(tx2, ty2, tz2, tx2, ty2, tz2, tx1, ty1, tz1, llen, ox2, oy2, oz2)
                                    AppendBlock(barWorkd, barWorks, ox1, oy1, oz1, ox2, oy2, oz2, FileFormat.GirderGroupSettings.Fugo, tmpSSTTX, tmpSSTTY, tmpSSTTZ, tmpSSTTH, False, dvx, dvy, stpx1, stpy1, stpx2, stpy2)
                                Else


                                    ' Edges j to k with k wrapping from 4 back to 1 give four
                                    ' blocks that close the hoop around the section.
                                    Dim k As Integer = 0, j As Integer = 1
                                    Do
                                        k = j + 1 : If k > 4 Then k = 1
                                        CoordTool.CalcCrossLinePlane(JobData.DetailArray(i).HoopStps(tj).Points(j).X, JobData.DetailArray(i).HoopStps(tj).Points(j).Y, JobData.DetailArray(i).HoopStps(tj).Points(j).Z,
                                                            JobData.DetailArray(i).HoopStps(tj).Points(j + 4).X, JobData.DetailArray(i).HoopStps(tj).Points(j + 4).Y, JobData.DetailArray(i).HoopStps(tj).Points(j + 4).Z, px, py, pz, pd, ox1, oy1, oz1)
                                        CoordTool.CalcCrossLinePlane(JobData.DetailArray(i).HoopStps(tj).Points(k).X, JobData.DetailArray(i).HoopStps(tj).Points(k).Y, JobData.DetailArray(i).HoopStps(tj).Points(k).Z,
                                                            JobData.DetailArray(i).HoopStps(tj).Points(k + 4).X, JobData.DetailArray(i).HoopStps(tj).Points(k + 4).Y, JobData.DetailArray(i).HoopStps(tj).Points(k + 4).Z, px, py, pz, pd, ox2, oy2, oz2)
                                        AppendBlock(barWorkd, barWorks, ox1, oy1, oz1, ox2, oy2, oz2, FileFormat.GirderGroupSettings.Fugo, tmpSSTTX, tmpSSTTY, tmpSSTTZ, tmpSSTTH, False, dvx, dvy, stpx1, stpy1, stpx2, stpy2)
                                        j += 1
                                    Loop While j <= 4
                                End If
                            End If
                            If (vcn And &H2) > 0 Then
                                ' The spiral's own header, with ID BASEIDN + 5, is opened only at
                                ' position 0.
                                If utpi = 0 Then
                                    barWorkd += 1
                                    ReDim Preserve barWorks(barWorkd) : barWorks(barWorkd) = New BarElement
                                    barWorks(barWorkd).ID = BASEIDN + 5
                                    barWorks(barWorkd).TkeiMark = JobData.DetailArray(i).HoopStps(tj).TekMark
                                    barWorks(barWorkd).TypeName = JobData.DetailArray(i).HoopStps(tj).Kei
                                    barWorks(barWorkd).Nblock = 0
                                    barWorks(barWorkd).BarMat = ""
                                    barWorks(barWorkd).Layer = window.Layers(win_index)
                                    barWorks(barWorkd).HaiIndex = BarBaseIndex
                                    barWorks(barWorkd).LayerX = tmpSSTTX
                                    barWorks(barWorkd).LayerY = tmpSSTTY
                                    barWorks(barWorkd).LayerZ = tmpSSTTZ
                                    barWorks(barWorkd).LayerHeight = tmpSSTTH
                                End If
                                Dim k As Integer = 0, j As Integer = 1
                                Do
                                    k = j + 1 : If k > 4 Then k = 1
                                    CoordTool.CalcCrossLinePlane(JobData.DetailArray(i).HoopStps(tj).Points(j).X, JobData.DetailArray(i).HoopStps(tj).Points(j).Y, JobData.DetailArray(i).HoopStps(tj).Points(j).Z,
                                                       JobData.DetailArray(i).HoopStps(tj).Points(j + 4).X, JobData.DetailArray(i).HoopStps(tj).Points(j + 4).Y, JobData.DetailArray(i).HoopStps(tj).Points(j + 4).Z, px, py, pz, pd, ox1, oy1, oz1)
                                    ' Each quarter segment ends one quarter division further
                                    ' along; j / 4 is floating division, so j 1 gives 0.25.
                                    ' Because pd is left on the advanced plane, the next segment
                                    ' starts where this one ended, and after four segments the
                                    ' spiral reaches station utpi + 1.
                                    CoordTool.CalcMove3D(stpx1, stpy1, stpz1, stpx1, stpy1, stpz1, stpx2, stpy2, stpz2, dtkei * (utpi + j / 4) / dv, ii, jj, kk)
                                    pd = -(ii * px + jj * py + kk * pz)
                                    CoordTool.CalcCrossLinePlane(JobData.DetailArray(i).HoopStps(tj).Points(k).X, JobData.DetailArray(i).HoopStps(tj).Points(k).Y, JobData.DetailArray(i).HoopStps(tj).Points(k).Z,
                                                            JobData.DetailArray(i).HoopStps(tj).Points(k + 4).X, JobData.DetailArray(i).HoopStps(tj).Points(k + 4).Y, JobData.DetailArray(i).HoopStps(tj).Points(k + 4).Z, px, py, pz, pd, ox2, oy2, oz2)
                                    AppendBlock(barWorkd, barWorks, ox1, oy1, oz1, ox2, oy2, oz2, FileFormat.GirderGroupSettings.Fugo, tmpSSTTX, tmpSSTTY, tmpSSTTZ, tmpSSTTH, False, dvx, dvy, stpx1, stpy1, stpx2, stpy2)
                                    j += 1
                                Loop While j <= 4
                            End If
                        Next
                    Next
                End If

        End Select

    End Sub

    '2000/11/2 バグとり時のデバッグ用関数
    Public Sub ShowDetailCounts()
        ' Reads index 1 of DetailArray and of its first HoopStps, so both arrays need an upper
        ' bound of at least 1.
        Dim i, j, k As Integer
        i = JobData.DetailArray.Length
        j = JobData.DetailArray(1).HoopStps.Length
        k = JobData.DetailArray(1).HoopStps(1).Points.Length
        MessageBox.Show("DetailArray:" + i.ToString + ", DetailArray(1).HoopStps:" + j.ToString + ", DetailArray(1).HoopStps(1).Points:" + k.ToString)

    End Sub


    ''' <summary>
    ''' SSC_DetailArray is given upper bound Length, one more than DetailArray, and every source
    ''' index from 0 is filled with a Clone; the top slot is left as Nothing.
    ''' </summary>
    Private Sub CloneDetailArray()
        '詳細情報の設定
        ReDim SSC_DetailArray(JobData.DetailArray.Length)
        Dim id As Integer
        For id = 0 To UBound(JobData.DetailArray)
            SSC_DetailArray(id) = JobData.DetailArray(id).Clone
        Next
    End Sub

    ''' <summary>
    ''' Builds empty per-cell grids and returns in number the count of bar elements added for cell
    ''' (xIndex, yIndex, zIndex). Each index must lie between 0 and its Nsp value plus 1.
    ''' </summary>
    Private Sub CollectBars(ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal zIndex As Integer, ByRef number As Integer)
        ' Grids span 0 to Nsp + 1 on each axis, with three entries in the last dimension, and
        ' every entry starts as a new empty BarRecord.
        Dim wind(JobData.Nspx + 1, JobData.Nspy + 1, JobData.Nspz + 1, 2) As BarRecord
        Dim wpx, wpy, wpz As Integer
        For wpx = 0 To JobData.Nspx + 1
            For wpy = 0 To JobData.Nspy + 1
                For wpz = 0 To JobData.Nspz + 1
                    Dim ish As Integer
                    For ish = 0 To 2
                        wind(wpx, wpy, wpz, ish) = New BarRecord
                    Next
                Next
            Next
        Next
        Dim BARDBASE As Integer = 0
        Dim BARD As Integer = 0

        ' Each array starts with one placeholder at index 0 and BARD at 0, so elements appended by
        ' index start at 1.
        Dim barWorkf() As BarElement = New BarElement(0 To 0) {}
        barWorkf(0) = New BarElement
        Dim barMat() As BarGroup = New BarGroup(0 To 0) {}
        barMat(0) = New BarGroup
        Dim barWorks() As BarElement = New BarElement(0 To 0) {}
        barWorks(0) = New BarElement
        Dim Bzwork(JobData.Nspx + 1, JobData.Nspy + 1, JobData.Nspz + 1) As BarExtent
        Dim wx, wy, wz As Integer
        For wx = 0 To JobData.Nspx + 1
            For wy = 0 To JobData.Nspy + 1
                For wz = 0 To JobData.Nspz + 1
                    Bzwork(wx, wy, wz) = New BarExtent
                Next
            Next
        Next
        ' k1 is 0, so the first of the three records for the chosen cell is passed on.
        Dim k1 As Integer = 0, k2 As Integer = 0
        Dim tempk2 As Integer = 0

        AddBarElements(wind(xIndex, yIndex, zIndex, k1), k2, BARDBASE, barWorkf, barMat, BARD, barWorks, Bzwork, tempk2)

        ' number takes whatever BARD holds after AddBarElements.
        number = BARD
    End Sub

End Module
End Namespace
