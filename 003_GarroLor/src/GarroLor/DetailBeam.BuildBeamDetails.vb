Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class DetailBeam
#Region "梁配筋情報作成メイン"

    '梁配筋データ作成（梁別）
    Private Shared Function BuildBeamDetails(ByVal linenum As Integer, ByRef soliddata As FileFormat.Polygon3DArrayxStructure) As Boolean
        ' soliddata is passed ByRef because, when the first solid (jj = 1) of a reversed beam is
        ' handled, its centerline and corner points are swapped in place. Only those soliddata
        ' fields are swapped back just before the function returns. The scalars declared here are
        ' working copies, so later lowering and reordering of the line leaves soliddata itself
        ' untouched.
        Dim line_id As Integer
        Dim jj As Integer
        Dim jyhjrecnum As Integer
        Dim det_rec As Integer
        Dim stafile As String
        Dim star As Integer
        Dim fgo_name As String
        Dim buzai2 As Double
        Dim x, y, z, ex, ey, ez As Double
        ' old* start as the original centerline and are then replaced by FindFarthestMidpoints.
        ' They are swapped together with the working line and soliddata when the first solid is
        ' reversed.
        Dim oldsx, oldsy, oldsz, oldex, oldey, oldez As Double
        ' Gate for the whole detailing block. It is cleared by the line/special-code test and
        ' again if either node cannot be resolved, and in both cases the function still returns
        ' True with nothing drawn.
        Dim det_beam_flg As Boolean
        ' True when the start point lies on the larger coordinate of the dominant plan axis. It
        ' drives the in-place swaps and the partial undo before return, but only for jj = 1.
        Dim reversal As Boolean = False
        Dim snode, enode As FileFormat.KEINODExStructure
        ' Integer node coordinates from GetNodeCoordinates. The lower of snz and enz becomes sbz,
        ' the base for every anchorage record lookup (getrecno = sbz - 1).
        Dim snx, sny, snz As Integer
        Dim enx, eny, enz As Integer
        Dim sbz As Integer
        Dim movea, moveb As Double
        ' 0 when the X span dominates and 1 when the Y span dominates. It is passed to each
        ' SetRebarMaterialData call.
        Dim movedir As Integer
        ' A and B are the beam's start and end: either the working line ends or, when a crossing
        ' member exists at that side, the points stored in Polygons.
        Dim ax, ay, az As Double
        Dim bx, by, bz As Double
        ' Bar-group table filled by BuildShukinGroups. (0,0).Category is the group count and (0,0)
        ' Start/End is the group reference axis. (j,0).StartX is the bar count of group j. (j,k)
        ' is bar k, with Start/End points, Category (used below as the bar size), SectionType (its
        ' Mod 10 is the signed layer), Flag bits 2 (start done) and 4 (end done), a Qmat whose
        ' third row is compared as a direction, and ShukinNo.
        Dim gtteityaku(,) As GTeityakuStructure
        ' Slots 1 (start) and 2 (end) are filled by ComputeBeamPlanes only when that side has a
        ' crossing member. Slot 0 is not used.
        Dim beam_hit(2) As BeamHitData
        Dim beam_cnt As Integer
        ' Elements collected for the current group from index 1 upward. Slot 0 always stays empty,
        ' so UBound > 0 means at least one element was made.
        Dim beam3d() As DetailElement
        Dim max_up, max_dn, idx, max_num As Integer
        Dim pos_s1(), pos_s2() As Double
        ' Per-layer bar sizes. The *1 arrays hold positive layer numbers and the *2 arrays hold
        ' negative ones. The s arrays are for the start side and the e arrays for the end side,
        ' and index 0 receives layer 0.
        Dim kei_s1(), kei_s2() As Integer
        Dim pos_e1(), pos_e2() As Double
        Dim kei_e1(), kei_e2() As Integer
        ' Largest bar size in the group over all bars, including flagged ones. It is computed
        ' separately for the start side and the end side.
        Dim max_kei_s, max_kei_e As Integer
        Dim beam_len As Double
        Dim move_len As Double
        Dim tei_flag As Boolean
        Dim tei_ary(0) As TEIArrayType
        Dim tei_cnt As Integer
        Dim getrecno, pos_flg As Integer
        Dim rebar_name As String
        ' anc_a* are filled by the lookup with pos_flg 1 and anc_b* by the lookup with pos_flg 0.
        ' Factors 2 and 3 of each set are multiplied by the bar size to give run and tail lengths.
        Dim anc_a1, anc_a2, anc_a3, anc_a4, anc_a5 As Double
        Dim anc_b1, anc_b2, anc_b3, anc_b4, anc_b5 As Double
        ' toptype picks the hook side for negative layers. fkujkjiku maps the STA file name to
        ' AnchorTable2D column 1-8, and jobtyr is the clamped table row.
        Dim toptype, jobtyr, fkujkjiku As Integer
        ' ls is the bar end being anchored and le is the other end. The start side and the end
        ' side fill them in opposite order so that the same formulas extend outward from the
        ' anchored end.
        Dim lsx, lsy, lsz, lex, ley, lez As Double
        ' Index 1 is for the start member and 2 for the end member. pln_a..c come from
        ' CheckSolidCrossing as a plane normal, while pln_d is overwritten per hook so the plane
        ' passes through the bend depth.
        Dim hit_a(2), hit_b(2), hit_c(2), hit_d(2) As Double
        Dim pln_a(2), pln_b(2), pln_c(2), pln_d(2) As Double
        Dim buzai1 As Double
        Dim tatekou_kinri, space, tatekou_kinri2, space2, syutenkan_space As Double
        Dim bbb_beam_hf As Integer
        Dim bbb_beam_rfx As Double
        Dim bbb_head_flg_beam As Boolean
        Dim lx, ly, lz As Double
        ' h_posy is the straight anchorage run and h_posy3 is the tail after the bend (0 means no
        ' bend). hp3 is what remains of buzai1 after the run, and hp4 is its signed copy whose
        ' sign picks the bend side.
        Dim h_posy1, h_posy2, h_posy3, h_posy, hp3, hp4 As Double
        Dim end_x, end_y, end_z As Double
        Dim bend_x, bend_y, bend_z As Double
        Dim mid_x, mid_y, mid_z As Double
        ' axis, up and side form the bend frame. cross and cross2 are the bend corner and its
        ' offset point on the member plane, dir is the tail direction, and inner points back along
        ' the bar.
        Dim axis_x, axis_y, axis_z As Double
        Dim up_x, up_y, up_z As Double
        Dim side_x, side_y, side_z As Double
        Dim cross_x, cross_y, cross_z As Double
        Dim off1_x, off1_y, off1_z As Double
        Dim off2_x, off2_y, off2_z As Double
        Dim cross2_x, cross2_y, cross2_z As Double
        Dim dir_x, dir_y, dir_z As Double
        Dim nrm_x, nrm_y, nrm_z As Double
        Dim inner_x, inner_y, inner_z As Double
        Dim in1_x, in1_y, in1_z As Double
        Dim in2_x, in2_y, in2_z As Double
        ' 4x4 frame matrices for CoordTool. Each hook rebuilds uvn_mat twice: first with its
        ' origin at the bend corner, then at the arc centre.
        Dim uvn_mat(,), inv_mat(,) As Double
        Dim loc1_u, loc1_v, loc1_n As Double
        Dim loc2_u, loc2_v, loc2_n As Double
        Dim loc3_u, loc3_v, loc3_n As Double
        Dim loc4_u, loc4_v, loc4_n As Double
        Dim arc_x, arc_y, arc_z As Double
        Dim plane_k As Double
        ' arc_d first holds a plane constant and is then overwritten by the arc-angle routine with
        ' the sweep in radians.
        Dim arc_d As Double
        Dim st_u, st_v, st_n As Double
        Dim ed_u, ed_v, ed_n As Double
        Dim tail_x, tail_y, tail_z As Double
        Dim tip_x, tip_y, tip_z As Double

        ' Record numbers, the STA source and the centerline are taken from soliddata. From here on
        ' only the local copies are lowered and ordered, except for the jj = 1 reversal swaps.
        line_id = soliddata.LineID
        jj = soliddata.SolidNum
        jyhjrecnum = soliddata.HaiRec
        det_rec = soliddata.Det3DRec
        stafile = soliddata.StaFile
        star = soliddata.StaRec
        fgo_name = soliddata.FgoName
        buzai2 = soliddata.Buzai2
        x = soliddata.SinSx
        y = soliddata.SinSy
        z = soliddata.SinSz
        ex = soliddata.SinEx
        ey = soliddata.SinEy
        ez = soliddata.SinEz
        oldsx = x
        oldsy = y
        oldsz = z
        oldex = ex
        oldey = ey
        oldez = ez

        ' A zero Det3DRec means there is no detail record to work from, so the solid is rejected
        ' with False before TargetDetail or Index change.
        If det_rec = 0 Then
            Return False
        End If
        ' TargetDetail is the shared detail that BuildShukinGroups receives later. It is set even
        ' when the inside test that follows fails.
        TargetDetail = JobData.DetailArray(det_rec).Clone()
        ' Second rejection test. A centerline failing IsPointInsideSolids returns False, and Index
        ' is not advanced.
        If IsPointInsideSolids(soliddata, x, y, z, ex, ey, ez) = False Then
            Return False
        End If

        det_beam_flg = True
        If (line_id = 2502) Then
            If GetSpecialCode(fgo_name) = 999 Or GetSpecialCode(fgo_name) = 888 Then
                det_beam_flg = False
            End If
        Else
            det_beam_flg = False
        End If

        If (det_beam_flg = True) Then
            reversal = False

            '詳細図数
            Index += 1

            ' FindFarthestMidpoints overwrites the old* endpoints. The working line is that result
            ' lowered by half of buzai2 at both ends, e.g. a buzai2 of 600 puts both ends 300
            ' below the returned points.
            Call FindFarthestMidpoints(soliddata, oldsx, oldsy, oldsz, oldex, oldey, oldez)
            x = oldsx
            y = oldsy
            z = oldsz - buzai2 / 2
            ex = oldex
            ey = oldey
            ez = oldez - buzai2 / 2

            ' Each table is addressed 1..UBound. An out-of-range StaRec, or a file name other than
            ' these four, leaves GirderGroupSettings holding whatever it held before this call.
            ' All four tables go through the same SetBBBsta converter.
            Select Case stafile
                Case "FBBSTA"
                    If 0 < star And star <= UBound(JobData.FBBSTA, 1) Then
                        FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.FBBSTA(star))
                    End If
                Case "CFBSTA"
                    If 0 < star And star <= UBound(JobData.CFBSTA, 1) Then
                        FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CFBSTA(star))
                    End If
                Case "BBBSTA"
                    If 0 < star And star <= UBound(JobData.BBBSTA, 1) Then
                        FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.BBBSTA(star))
                    End If
                Case "CBBSTA"
                    If 0 < star And star <= UBound(JobData.CBBSTA, 1) Then
                        FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CBBSTA(star))
                    End If
            End Select

            ' The bar record for HaiRec becomes the shared KobanHatch, and its four Kbr values are
            ' copied into the shared RebarType.
            FileFormat.KobanHatch = SetDataClass.SearchJobDataKOBAhai(jyhjrecnum)
            RebarType.Depth = FileFormat.KobanHatch.Kbr.D
            RebarType.Up = FileFormat.KobanHatch.Kbr.U
            RebarType.Left = FileFormat.KobanHatch.Kbr.L
            RebarType.Right = FileFormat.KobanHatch.Kbr.R

            ' If either node fails to resolve, the rest of the beam is skipped. The function then
            ' returns True with no elements and no swaps.
            snode = CalcSub.GetPolyNode(FileFormat.KobanHatch.SNodeID)
            enode = CalcSub.GetPolyNode(FileFormat.KobanHatch.ENodeID)
            If CalcSub.GetNodeCoordinates(snode, snx, sny, snz, "", "", "") = False Then
                det_beam_flg = False
            End If
            If CalcSub.GetNodeCoordinates(enode, enx, eny, enz, "", "", "") = False Then
                det_beam_flg = False
            End If

            If det_beam_flg = True Then
                ' Plan coordinates and the OffsetRC offsets are written back into the shared
                ' KobanHatch. Z takes the lower node level, which also seeds every anchorage
                ' record lookup, e.g. node levels 3 and 5 give sbz 3 and getrecno 2.
                FileFormat.KobanHatch.STX = snx
                FileFormat.KobanHatch.STY = sny
                FileFormat.KobanHatch.STXP = FileFormat.KobanHatch.OffsetRC.SX
                FileFormat.KobanHatch.STYP = FileFormat.KobanHatch.OffsetRC.SY
                FileFormat.KobanHatch.ENX = enx
                FileFormat.KobanHatch.ENY = eny
                FileFormat.KobanHatch.ENXP = FileFormat.KobanHatch.OffsetRC.EX
                FileFormat.KobanHatch.ENYP = FileFormat.KobanHatch.OffsetRC.EY
                sbz = Math.Min(snz, enz)
                FileFormat.KobanHatch.Z = sbz

                ' The dominant plan axis decides movedir: 0 when the X span is at least the Y span
                ' (a tie goes to X), otherwise 1. For example, x 5000 to ex 1000 with a Y span of
                ' 200 gives movea 4000 and moveb 200, so movedir is 0 and reversal is True.
                movea = Math.Abs(ex - x)
                moveb = Math.Abs(ey - y)
                If movea >= moveb Then
                    movedir = 0
                    If x > ex Then
                        reversal = True
                    End If
                Else
                    movedir = 1
                    If y > ey Then
                        reversal = True
                    End If
                End If

                ' Only the first solid is flipped in place: the working and old lines, the
                ' soliddata centerline, the solid's corners and the listed left/right settings
                ' pairs. This keeps start-side data attached to the new start.
                If reversal = True AndAlso jj = 1 Then
                    Call CoordTool.SwapValue(x, ex)
                    Call CoordTool.SwapValue(y, ey)
                    Call CoordTool.SwapValue(z, ez)
                    Call CoordTool.SwapValue(oldsx, oldex)
                    Call CoordTool.SwapValue(oldsy, oldey)
                    Call CoordTool.SwapValue(oldsz, oldez)
                    Call CoordTool.SwapValue(soliddata.SinSx, soliddata.SinEx)
                    Call CoordTool.SwapValue(soliddata.SinSy, soliddata.SinEy)
                    Call CoordTool.SwapValue(soliddata.SinSz, soliddata.SinEz)

                    ' Corners 1-4 trade places with corners 5-8 one for one, and each group of
                    ' four keeps its internal order.
                    For j As Integer = 1 To 4
                        Call CoordTool.SwapValue(soliddata.Solids(jj).Points(j).x, soliddata.Solids(jj).Points(j + 4).x)
                        Call CoordTool.SwapValue(soliddata.Solids(jj).Points(j).y, soliddata.Solids(jj).Points(j + 4).y)
                        Call CoordTool.SwapValue(soliddata.Solids(jj).Points(j).z, soliddata.Solids(jj).Points(j + 4).z)
                    Next j
                    ' Left and right widths, deck depths, lengths, the LTEK/RTEK bar entries, the
                    ' stiffeners and SCUTOFF/ECUTOFF are exchanged here. The swap back before
                    ' return does not revisit these settings.
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftBottomWidth, FileFormat.GirderGroupSettings.RightBottomWidth)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftDeckDepth, FileFormat.GirderGroupSettings.RightDeckDepth)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftLengthRc, FileFormat.GirderGroupSettings.RightLengthRc)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.FKEI, FileFormat.GirderGroupSettings.RTEK.FKEI)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.HKEI, FileFormat.GirderGroupSettings.RTEK.HKEI)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u1futo, FileFormat.GirderGroupSettings.RTEK.u1futo)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u1hoso, FileFormat.GirderGroupSettings.RTEK.u1hoso)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u2futo, FileFormat.GirderGroupSettings.RTEK.u2futo)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u2hoso, FileFormat.GirderGroupSettings.RTEK.u2hoso)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u3futo, FileFormat.GirderGroupSettings.RTEK.u3futo)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.u3hoso, FileFormat.GirderGroupSettings.RTEK.u3hoso)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d1futo, FileFormat.GirderGroupSettings.RTEK.d1futo)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d1hoso, FileFormat.GirderGroupSettings.RTEK.d1hoso)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d2futo, FileFormat.GirderGroupSettings.RTEK.d2futo)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d2hoso, FileFormat.GirderGroupSettings.RTEK.d2hoso)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d3futo, FileFormat.GirderGroupSettings.RTEK.d3futo)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LTEK.d3hoso, FileFormat.GirderGroupSettings.RTEK.d3hoso)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftStiffener.KEI, FileFormat.GirderGroupSettings.RightStiffener.KEI)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftStiffener.NUM, FileFormat.GirderGroupSettings.RightStiffener.NUM)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftStiffener.TYPS, FileFormat.GirderGroupSettings.RightStiffener.TYPS)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.LeftStiffener.PIT, FileFormat.GirderGroupSettings.RightStiffener.PIT)
                    Call CoordTool.SwapValue(FileFormat.GirderGroupSettings.SCUTOFF, FileFormat.GirderGroupSettings.ECUTOFF)
                End If

                ' The working line is ordered again for every solid. After the jj = 1 swap this
                ' changes nothing. For any other solid of a reversed beam it flips only x..ez and
                ' leaves soliddata and the settings as they are.
                Select Case movedir
                    Case 0
                        If x > ex Then
                            Call CoordTool.SwapValue(x, ex)
                            Call CoordTool.SwapValue(y, ey)
                            Call CoordTool.SwapValue(z, ez)
                        End If
                    Case 1
                        If y > ey Then
                            Call CoordTool.SwapValue(x, ex)
                            Call CoordTool.SwapValue(y, ey)
                            Call CoordTool.SwapValue(z, ez)
                        End If
                End Select

                '梁節点配筋計算
                ReDim gtteityaku(0, 0)
                Call BuildShukinGroups(TargetDetail, x, y, z, ex, ey, ez, gtteityaku)

                ' A side with FirstIndices 0 has no crossing member, so its end is the working
                ' line end. Otherwise the end comes from Polygons and ComputeBeamPlanes fills
                ' beam_hit for that side. Later CheckSolidCrossing calls sit behind a FirstIndices
                ' > 0 test with AndAlso, so an unfilled beam_hit slot is never passed.
                For i As Integer = 1 To 2
                    If FirstIndices(i, Index) = 0 Then
                        If i = 1 Then
                            ax = x
                            ay = y
                            az = z
                        ElseIf i = 2 Then
                            bx = ex
                            by = ey
                            bz = ez
                        End If
                    Else
                        If i = 1 Then
                            ax = Polygons(i, Index).X
                            ay = Polygons(i, Index).Y
                            az = Polygons(i, Index).Z
                        ElseIf i = 2 Then
                            bx = Polygons(i, Index).X
                            by = Polygons(i, Index).Y
                            bz = Polygons(i, Index).Z
                        End If
                        beam_hit(i) = New BeamHitData()
                        Call ComputeBeamPlanes(FirstIndices(i, Index), SecondIndices(i, Index), beam_hit(i))
                    End If
                Next

                ' One pass per bar group, and a group count of 0 skips all anchorage work. The
                ' per-layer arrays are reset here because each group has its own layer set.
                For joint_cnt As Integer = 1 To gtteityaku(0, 0).Category
                    beam_cnt = 0
                    ReDim beam3d(beam_cnt)
                    ReDim pos_s1(0)
                    ReDim pos_s2(0)
                    ReDim kei_s1(0)
                    ReDim kei_s2(0)
                    ReDim pos_e1(0)
                    ReDim pos_e2(0)
                    ReDim kei_e1(0)
                    ReDim kei_e2(0)

                    '始点側の本数
                    max_up = 0
                    max_dn = 0
                    For k As Integer = 1 To CInt(gtteityaku(joint_cnt, 0).StartX)
                        If (gtteityaku(joint_cnt, k).Flag And 2) = 0 Then
                            idx = gtteityaku(joint_cnt, k).SectionType Mod 10
                            If idx > 0 Then
                                If max_up < idx Then
                                    max_up = idx
                                End If
                            ElseIf max_dn < Math.Abs(idx) Then
                                max_dn = Math.Abs(idx)
                            End If
                        End If
                    Next
                    ' The arrays are sized to the deeper side so one index addresses both kei_s1
                    ' and kei_s2. For example, positive layers up to 2 and negative layers down to
                    ' 3 give a bound of 3.
                    max_num = CInt(IIf(max_up > max_dn, max_up, max_dn))
                    ReDim pos_s1(max_num)
                    ReDim pos_s2(max_num)
                    ReDim kei_s1(max_num)
                    ReDim kei_s2(max_num)
                    ' When two unflagged bars share a layer, the one later in the group overwrites
                    ' the earlier size.
                    max_kei_s = 0
                    For k As Integer = 1 To CInt(gtteityaku(joint_cnt, 0).StartX)
                        If max_kei_s < gtteityaku(joint_cnt, k).Category Then
                            max_kei_s = gtteityaku(joint_cnt, k).Category
                        End If
                        If (gtteityaku(joint_cnt, k).Flag And 2) = 0 Then
                            max_num = gtteityaku(joint_cnt, k).SectionType Mod 10
                            If max_num > 0 Then
                                kei_s1(max_num) = gtteityaku(joint_cnt, k).Category
                            Else
                                kei_s2(Math.Abs(max_num)) = gtteityaku(joint_cnt, k).Category
                            End If
                        End If
                    Next

                    '終点側の本数
                    max_up = 0
                    max_dn = 0
                    For k As Integer = 1 To CInt(gtteityaku(joint_cnt, 0).StartX)
                        If (gtteityaku(joint_cnt, k).Flag And 4) = 0 Then
                            idx = gtteityaku(joint_cnt, k).SectionType Mod 10
                            If idx > 0 Then
                                If max_up < idx Then
                                    max_up = idx
                                End If
                            ElseIf max_dn < Math.Abs(idx) Then
                                max_dn = Math.Abs(idx)
                            End If
                        End If
                    Next
                    max_num = CInt(IIf(max_up > max_dn, max_up, max_dn))
                    ReDim pos_e1(max_num)
                    ReDim pos_e2(max_num)
                    ReDim kei_e1(max_num)
                    ReDim kei_e2(max_num)
                    max_kei_e = 0
                    For k As Integer = 1 To CInt(gtteityaku(joint_cnt, 0).StartX)
                        If max_kei_e < gtteityaku(joint_cnt, k).Category Then
                            max_kei_e = gtteityaku(joint_cnt, k).Category
                        End If
                        If (gtteityaku(joint_cnt, k).Flag And 4) = 0 Then
                            max_num = gtteityaku(joint_cnt, k).SectionType Mod 10
                            If max_num > 0 Then
                                kei_e1(max_num) = gtteityaku(joint_cnt, k).Category
                            Else
                                kei_e2(Math.Abs(max_num)) = gtteityaku(joint_cnt, k).Category
                            End If
                        End If
                    Next

                    ' Each bar is handled on its start side first and then on its end side. Flags
                    ' set here change what the next group counts and matches.
                    For rebar_no As Integer = 1 To CInt(gtteityaku(joint_cnt, 0).StartX)
                        ' With exactly three groups, positions along A-B follow quarters of the
                        ' length: for a length of 8000 the start offsets are 0, 2000 and 6000 for
                        ' groups 1-3. Any other group count uses 0.
                        If gtteityaku(0, 0).Category = 3 Then
                            beam_len = Math.Sqrt((bx - ax) ^ 2 + (by - ay) ^ 2 + (bz - az) ^ 2)
                            Select Case joint_cnt
                                Case 1
                                    move_len = 0
                                Case 2
                                    move_len = beam_len / 4
                                Case 3
                                    move_len = beam_len / 4 * 3
                            End Select
                        Else
                            move_len = 0
                        End If

                        tei_flag = False
                        '始点定着
                        If (gtteityaku(joint_cnt, rebar_no).Flag And 2) = 0 Then
                            tei_flag = True
                            tei_cnt += 1
                            ReDim Preserve tei_ary(tei_cnt)
                            tei_ary(tei_cnt).ID = 300
                            tei_ary(tei_cnt).Nblock = 1
                            ReDim tei_ary(tei_cnt).StartPoints(1)
                            Call CoordTool.CalcMove3D(ax, ay, az, ax, ay, az, bx, by, bz, move_len, tei_ary(tei_cnt).StartPoints(1).X, tei_ary(tei_cnt).StartPoints(1).Y, tei_ary(tei_cnt).StartPoints(1).Z)

                            ' Only the first group anchors its bar starts into the start crossing
                            ' member. Later groups look for a continuing bar in the previous group
                            ' or add a lap extension (the Else branch).
                            If joint_cnt = 1 Then
                                getrecno = sbz - 1
                                rebar_name = ""
                                pos_flg = 1
                                ' Two lookups for the same record and bar size, one with pos_flg 1
                                ' filling anc_a* and one with pos_flg 0 filling anc_b*. The bar
                                ' size is passed as "D" followed by Category.
                                Call Detail3D.SetRebarMaterialData(getrecno, stafile, 0, movedir, pos_flg, rebar_name, anc_a1, anc_a2, anc_a3, anc_a4, anc_a5, "D" & gtteityaku(joint_cnt, rebar_no).Category)
                                pos_flg = 0
                                Call Detail3D.SetRebarMaterialData(getrecno, stafile, 0, movedir, pos_flg, rebar_name, anc_b1, anc_b2, anc_b3, anc_b4, anc_b5, "D" & gtteityaku(joint_cnt, rebar_no).Category)

                                ' toptype starts from the job-wide GBtmAnchor and is replaced by
                                ' the AnchorTable2D entry when stafile names one of these eight
                                ' tables. Below, it only decides the hook side for negative
                                ' layers.
                                toptype = JobData.BuildSettings.Rebar.GBtmAnchor
                                Select Case stafile
                                    Case "GGGSTA" : fkujkjiku = 1
                                    Case "CGGSTA" : fkujkjiku = 2
                                    Case "FGGSTA" : fkujkjiku = 3
                                    Case "CFGSTA" : fkujkjiku = 4
                                    Case "BBBSTA" : fkujkjiku = 5
                                    Case "CBBSTA" : fkujkjiku = 6
                                    Case "FBBSTA" : fkujkjiku = 7
                                    Case "CFBSTA" : fkujkjiku = 8
                                    Case Else : fkujkjiku = 0
                                End Select
                                If fkujkjiku > 0 Then
                                    jobtyr = getrecno
                                    ' The row is clamped to 0..Nspz. For example, sbz 0 gives
                                    ' getrecno -1, which reads row 0, and any value above Nspz
                                    ' reads row Nspz.
                                    If jobtyr < 0 Then
                                        jobtyr = 0
                                    End If
                                    If jobtyr > JobData.Nspz Then
                                        jobtyr = JobData.Nspz
                                    End If
                                    toptype = Detail3D.AnchorTable2D(fkujkjiku, jobtyr)
                                End If

                                ' The start side anchors the bar's Start point, so ls is Start and
                                ' le is End.
                                lsx = gtteityaku(joint_cnt, rebar_no).StartX
                                lsy = gtteityaku(joint_cnt, rebar_no).StartY
                                lsz = gtteityaku(joint_cnt, rebar_no).StartZ
                                lex = gtteityaku(joint_cnt, rebar_no).EndX
                                ley = gtteityaku(joint_cnt, rebar_no).EndY
                                lez = gtteityaku(joint_cnt, rebar_no).EndZ

                                ' CheckSolidCrossing has to confirm that the group's reference
                                ' axis meets the start member, and it returns that member's plane
                                ' coefficients in pln_*(1). Without a crossing nothing is drawn
                                ' and flag 2 stays clear for this bar.
                                If FirstIndices(1, Index) > 0 AndAlso CheckSolidCrossing(gtteityaku(0, 0).StartX, gtteityaku(0, 0).StartY, gtteityaku(0, 0).StartZ,
                                        gtteityaku(0, 0).EndX, gtteityaku(0, 0).EndY, gtteityaku(0, 0).EndZ,
                                        FirstIndices(1, Index), SecondIndices(1, Index), beam_hit(1),
                                        hit_a(1), hit_b(1), hit_c(1), hit_d(1), pln_a(1), pln_b(1), pln_c(1), pln_d(1)) Then
                                    ' Buzai1 of the start crossing member bounds every run and
                                    ' tail length chosen below.
                                    buzai1 = JobData.PolygonArray(FirstIndices(1, Index)).Buzai1
                                    tatekou_kinri = LookupDimension(max_kei_s)
                                    syutenkan_space = 150
                                    space = 5 '主筋の間隔
                                    max_num = UBound(kei_s1, 1)
                                    For count_hosuu As Integer = 1 To 2
                                        bbb_beam_hf = 0
                                        bbb_beam_rfx = syutenkan_space
                                        bbb_head_flg_beam = True
                                        For idx = max_num To 1 Step -1
                                            If kei_s1(idx) > 0 Then
                                                If bbb_head_flg_beam = False Then
                                                    bbb_beam_rfx = bbb_beam_rfx + max_kei_s
                                                End If
                                                pos_s1(idx) = bbb_beam_rfx + kei_s1(idx) / 2
                                                bbb_beam_rfx = bbb_beam_rfx + tatekou_kinri
                                                bbb_beam_hf = bbb_beam_hf + 1
                                                bbb_head_flg_beam = False
                                            End If
                                            If kei_s2(idx) > 0 Then
                                                If bbb_head_flg_beam = False Then
                                                    bbb_beam_rfx = bbb_beam_rfx + max_kei_s
                                                End If
                                                pos_s2(idx) = bbb_beam_rfx + kei_s2(idx) / 2
                                                bbb_beam_rfx = bbb_beam_rfx + tatekou_kinri
                                                bbb_beam_hf = bbb_beam_hf + 1
                                                bbb_head_flg_beam = False
                                            End If
                                        Next

                                        If Not (bbb_beam_rfx + tatekou_kinri < syutenkan_space) Then
                                            Exit For
                                        End If
                                        If 0.25 * buzai1 - syutenkan_space - max_kei_s * CDbl(bbb_beam_hf - 1) < 0 Then
                                            tatekou_kinri = space
                                            If Not (0.25 * buzai1 - max_kei_s * CDbl(bbb_beam_hf - 1) - space * (bbb_beam_hf - 1) > 0) Then
                                                tatekou_kinri = 0
                                            End If
                                        Else
                                            tatekou_kinri = (0.25 * buzai1 - syutenkan_space - max_kei_s * CDbl(bbb_beam_hf - 1)) / (bbb_beam_hf - 1)
                                        End If
                                    Next

                                    lx = Detail3D.GetBarSpacingFactor(gtteityaku(joint_cnt, rebar_no).Category, 1) * gtteityaku(joint_cnt, rebar_no).Category / 2
                                    ly = gtteityaku(joint_cnt, rebar_no).Category * anc_b2
                                    If ly + lx < buzai1 Then
                                        If ly >= buzai1 / 2 Then
                                            h_posy1 = ly
                                        Else
                                            h_posy1 = buzai1 / 2 + gtteityaku(joint_cnt, rebar_no).Category + space
                                        End If
                                    Else
                                        h_posy1 = buzai1 / 2 + gtteityaku(joint_cnt, rebar_no).Category + space
                                    End If
                                    lz = gtteityaku(joint_cnt, rebar_no).Category * anc_a3
                                    If lz < buzai1 Then
                                        h_posy2 = lz
                                    Else
                                        lz = gtteityaku(joint_cnt, rebar_no).Category * anc_b3
                                        If lz + lx < buzai1 Then
                                            h_posy2 = lz
                                        Else
                                            h_posy2 = buzai1 / 2
                                        End If
                                    End If
                                    ' lx is half of GetBarSpacingFactor times the bar size, and
                                    ' the hook uses it as its bend radius. For example, a factor
                                    ' of 4 and a size of 25 give an lx of 50.
                                    lx = Detail3D.GetBarSpacingFactor(gtteityaku(joint_cnt, rebar_no).Category, 1) * gtteityaku(joint_cnt, rebar_no).Category / 2
                                    max_num = Math.Abs(gtteityaku(joint_cnt, rebar_no).SectionType Mod 10)
                                    ' Length choice keys on the sign of SectionType itself. For a
                                    ' non-negative value: when size × anc_b2 plus lx fits within
                                    ' buzai1, the tail is 10 sizes and the run is size × anc_b2,
                                    ' raised to buzai1/2 + size + space if it is shorter than
                                    ' buzai1/2. Otherwise the tail is size × anc_a2 with that
                                    ' raised run. With buzai1 800, size 25, anc_b2 20 and lx 50,
                                    ' the result is a run of 500, a tail of 250 and hp3 of 250.
                                    Select Case gtteityaku(joint_cnt, rebar_no).SectionType
                                        Case Is >= 0
                                            ly = gtteityaku(joint_cnt, rebar_no).Category * anc_b2
                                            If ly + lx < buzai1 Then
                                                h_posy3 = 10 * gtteityaku(joint_cnt, rebar_no).Category
                                                If ly >= buzai1 / 2 Then
                                                    h_posy = ly
                                                Else
                                                    h_posy = buzai1 / 2 + gtteityaku(joint_cnt, rebar_no).Category + space
                                                End If
                                                hp3 = buzai1 - h_posy - lx
                                            Else
                                                h_posy3 = gtteityaku(joint_cnt, rebar_no).Category * anc_a2
                                                h_posy = buzai1 / 2 + gtteityaku(joint_cnt, rebar_no).Category + space
                                                hp3 = buzai1 - h_posy - lx
                                            End If
                                        ' For a negative value: if size × anc_a3 is shorter than
                                        ' buzai1, the anchorage is straight (tail 0). Otherwise,
                                        ' if size × anc_b3 plus lx fits, that becomes the run with
                                        ' a 10-size tail, and failing that the run is buzai1/2
                                        ' with a size × anc_a3 tail. With buzai1 800, size 25,
                                        ' anc_a3 35, anc_b3 25 and lx 50: 875 is too long, 625 +
                                        ' 50 fits, so the run is 625, the tail 250 and hp3 125.
                                        Case Is < 0
                                            lz = gtteityaku(joint_cnt, rebar_no).Category * anc_a3
                                            If lz < buzai1 Then
                                                h_posy = lz
                                                h_posy3 = 0
                                                hp3 = buzai1 - h_posy
                                            Else
                                                lz = gtteityaku(joint_cnt, rebar_no).Category * anc_b3
                                                If lz + lx < buzai1 Then
                                                    h_posy = lz
                                                    h_posy3 = 10 * gtteityaku(joint_cnt, rebar_no).Category
                                                Else
                                                    h_posy = buzai1 / 2
                                                    h_posy3 = gtteityaku(joint_cnt, rebar_no).Category * anc_a3
                                                End If
                                                hp3 = buzai1 - h_posy - lx
                                            End If
                                    End Select

                                    ' hp4 only supplies a sign. This Select tests SectionType Mod
                                    ' 10, so -10 (Mod 0) falls in the non-negative case even
                                    ' though the previous Select treated it as negative. For
                                    ' negative layers, toptype 1 forces a negative sign and any
                                    ' other value a positive one.
                                    Select Case gtteityaku(joint_cnt, rebar_no).SectionType Mod 10
                                        Case Is >= 0
                                            hp4 = hp3
                                        Case Is < 0
                                            If toptype = 1 Then
                                                hp4 = -Math.Abs(hp3)
                                            Else
                                                hp4 = Math.Abs(hp3)
                                            End If
                                    End Select

                                    ' A tail of 0 gives one straight element h_posy long pointing
                                    ' out of the bar end. A negative tail matches neither branch,
                                    ' so nothing is drawn, yet flag 2 is still set afterwards.
                                    If h_posy3 = 0 Then
                                        Call CoordTool.CalcMove3D(lsx, lsy, lsz, lex, ley, lez, lsx, lsy, lsz, h_posy, end_x, end_y, end_z)
                                        ' beam3d grows by one slot per element. Kind 11 is used
                                        ' here for two-point pieces and Kind 12 for the
                                        ' three-point arc, ShukinPos 1 marks the start side, and
                                        ' TekFlag is GetKeiCode of SectionType times 100.
                                        beam_cnt = UBound(beam3d, 1) + 1
                                        ReDim Preserve beam3d(beam_cnt)
                                        beam3d(beam_cnt) = New DetailElement With {.Kind = 11, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 2, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 1}
                                        ReDim beam3d(beam_cnt).Points(2)
                                        beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = lsx, .y = lsy, .z = lsz}
                                        beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = end_x, .y = end_y, .z = end_z}

                                    ElseIf h_posy3 > 0 Then
                                        lx = Detail3D.GetBarSpacingFactor(gtteityaku(joint_cnt, rebar_no).Category, 1) * gtteityaku(joint_cnt, rebar_no).Category / 2
                                        Call CoordTool.CalcMove3D(lsx, lsy, lsz, lex, ley, lez, lsx, lsy, lsz, h_posy + lx, mid_x, mid_y, mid_z)
                                        ' axis is the group's reference direction from
                                        ' gtteityaku(0,0), not the bar's own direction, so every
                                        ' bar of the group bends in the same frame.
                                        axis_x = gtteityaku(0, 0).EndX - gtteityaku(0, 0).StartX
                                        axis_y = gtteityaku(0, 0).EndY - gtteityaku(0, 0).StartY
                                        axis_z = gtteityaku(0, 0).EndZ - gtteityaku(0, 0).StartZ
                                        pln_d(1) = -(mid_x * pln_a(1) + mid_y * pln_b(1) + mid_z * pln_c(1))
                                        ' up starts as (0,0,-1000). The two cross products give
                                        ' (axis × up) × axis, the part of that vector
                                        ' perpendicular to the axis scaled by |axis|². For an axis
                                        ' of (1,0,0) it stays (0,0,-1000). A vertical axis makes
                                        ' side and up both zero.
                                        up_x = 0
                                        up_y = 0
                                        up_z = -1000
                                        side_x = axis_y * up_z - axis_z * up_y
                                        side_y = axis_z * up_x - axis_x * up_z
                                        side_z = axis_x * up_y - axis_y * up_x
                                        up_x = side_y * axis_z - side_z * axis_y
                                        up_y = side_z * axis_x - side_x * axis_z
                                        up_z = side_x * axis_y - side_y * axis_x
                                        ' cross is where the line from ls parallel to the axis
                                        ' meets the shifted plane. It is the bend corner on the
                                        ' bar line.
                                        Call CoordTool.CalcCrossLinePlane(lsx, lsy, lsz, lsx + axis_x, lsy + axis_y, lsz + axis_z, pln_a(1), pln_b(1), pln_c(1), pln_d(1), cross_x, cross_y, cross_z)
                                        ' off1 and off2 are two points of the same axis-parallel
                                        ' line, moved lx along up with the sign of hp4. Where that
                                        ' line meets the plane gives cross2, so dir = cross2 -
                                        ' cross is the tail direction within the plane. With a
                                        ' positive hp4 and a level axis the tail heads toward -Z,
                                        ' and a zero hp4 gives Math.Sign 0 and no offset.
                                        Call CoordTool.CalcMove3D(cross_x, cross_y, cross_z, 0, 0, 0, up_x, up_y, up_z, Math.Sign(hp4) * lx, off1_x, off1_y, off1_z)
                                        Call CoordTool.CalcMove3D(cross_x + axis_x, cross_y + axis_y, cross_z + axis_z, 0, 0, 0, up_x, up_y, up_z, Math.Sign(hp4) * lx, off2_x, off2_y, off2_z)
                                        Call CoordTool.CalcCrossLinePlane(off1_x, off1_y, off1_z, off2_x, off2_y, off2_z, pln_a(1), pln_b(1), pln_c(1), pln_d(1), cross2_x, cross2_y, cross2_z)
                                        dir_x = cross2_x - cross_x
                                        dir_y = cross2_y - cross_y
                                        dir_z = cross2_z - cross_z
                                        ' nrm = dir × axis, and inner = nrm × dir is the part of
                                        ' the axis perpendicular to dir, pointing along +axis. in1
                                        ' and in2 are therefore cross and cross2 moved lx back
                                        ' toward the bar. The end side uses the opposite order
                                        ' because its anchorage leaves the bar the other way.
                                        nrm_x = dir_y * axis_z - dir_z * axis_y
                                        nrm_y = dir_z * axis_x - dir_x * axis_z
                                        nrm_z = dir_x * axis_y - dir_y * axis_x
                                        inner_x = nrm_y * dir_z - nrm_z * dir_y
                                        inner_y = nrm_z * dir_x - nrm_x * dir_z
                                        inner_z = nrm_x * dir_y - nrm_y * dir_x
                                        Call CoordTool.CalcMove3D(cross_x, cross_y, cross_z, 0, 0, 0, inner_x, inner_y, inner_z, lx, in1_x, in1_y, in1_z)
                                        Call CoordTool.CalcMove3D(cross2_x, cross2_y, cross2_z, 0, 0, 0, inner_x, inner_y, inner_z, lx, in2_x, in2_y, in2_z)
                                        ReDim uvn_mat(4, 4)
                                        ReDim inv_mat(4, 4)
                                        ' The frame is built from axis and up with its origin at
                                        ' cross, and inv_mat maps local points back to world
                                        ' coordinates. In local (u, v), the line off1-off2 is
                                        ' intersected with the line in1-in2, which gives the arc
                                        ' centre lying lx from the bar line and lx from the tail
                                        ' line.
                                        Call CoordTool.CalcUVNMatrix(axis_x, axis_y, axis_z, up_x, up_y, up_z, cross_x, cross_y, cross_z, uvn_mat)
                                        Call CoordTool.InverseMatrix(uvn_mat, inv_mat)
                                        Call CoordTool.Observation(off1_x, off1_y, off1_z, uvn_mat, loc1_u, loc1_v, loc1_n)
                                        Call CoordTool.Observation(off2_x, off2_y, off2_z, uvn_mat, loc2_u, loc2_v, loc2_n)
                                        Call CoordTool.Observation(in1_x, in1_y, in1_z, uvn_mat, loc3_u, loc3_v, loc3_n)
                                        Call CoordTool.Observation(in2_x, in2_y, in2_z, uvn_mat, loc4_u, loc4_v, loc4_n)
                                        Call CoordTool.CalcCross(loc1_u, loc1_v, loc2_u, loc2_v, loc3_u, loc3_v, loc4_u, loc4_v, mid_x, mid_y)
                                        ' The centre's local (u, v) is mapped back with n = 0 to
                                        ' world coordinates as arc.
                                        Call CoordTool.Observation(mid_x, mid_y, 0, inv_mat, arc_x, arc_y, arc_z)
                                        ' end is the foot of the arc centre on the bar line: the
                                        ' line through cross along the axis is cut by the plane
                                        ' through arc whose normal is the axis. The straight run
                                        ' stops there and the arc begins, h_posy beyond the bar
                                        ' end when the bar runs along the axis.
                                        plane_k = -(arc_x * axis_x + arc_y * axis_y + arc_z * axis_z)
                                        Call CoordTool.CalcCrossLinePlane(cross_x, cross_y, cross_z, cross_x + axis_x, cross_y + axis_y, cross_z + axis_z, axis_x, axis_y, axis_z, plane_k, end_x, end_y, end_z)

                                        beam_cnt = UBound(beam3d, 1) + 1
                                        ReDim Preserve beam3d(beam_cnt)
                                        beam3d(beam_cnt) = New DetailElement With {.Kind = 11, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 2, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 1}
                                        ReDim beam3d(beam_cnt).Points(2)
                                        beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = lsx, .y = lsy, .z = lsz}
                                        beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = end_x, .y = end_y, .z = end_z}

                                        ' Arc element with three points: the centre, the third row
                                        ' of the first frame matrix, and end. Points(2) must be
                                        ' copied before uvn_mat is rebuilt around the arc centre
                                        ' just after.
                                        beam_cnt = UBound(beam3d, 1) + 1
                                        ReDim Preserve beam3d(beam_cnt)
                                        beam3d(beam_cnt) = New DetailElement With {.Kind = 12, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 3, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 1}
                                        ReDim beam3d(beam_cnt).Points(3)
                                        beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = arc_x, .y = arc_y, .z = arc_z}
                                        beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = uvn_mat(3, 1), .y = uvn_mat(3, 2), .z = uvn_mat(3, 3)}
                                        beam3d(beam_cnt).Points(3) = New CoordTool.Point3D With {.x = end_x, .y = end_y, .z = end_z}

                                        ' The plane through arc with normal dir cuts the line
                                        ' cross-cross2 at bend. bend is the arc's other tangent
                                        ' point, about lx from cross along the tail direction.
                                        arc_d = -(arc_x * dir_x + arc_y * dir_y + arc_z * dir_z)
                                        Call CoordTool.CalcCrossLinePlane(cross_x, cross_y, cross_z, cross2_x, cross2_y, cross2_z, dir_x, dir_y, dir_z, arc_d, bend_x, bend_y, bend_z)
                                        ' With the frame re-centred on arc, end and bend become
                                        ' local points, and the angle routine writes the sweep
                                        ' into arc_d. A positive hp4 picks CalcArcAngle and any
                                        ' other sign CalcArcAngleReverse, while the end side uses
                                        ' the opposite pairing.
                                        Call CoordTool.CalcUVNMatrix(axis_x, axis_y, axis_z, up_x, up_y, up_z, arc_x, arc_y, arc_z, uvn_mat)
                                        Call CoordTool.Observation(end_x, end_y, end_z, uvn_mat, st_u, st_v, st_n)
                                        Call CoordTool.Observation(bend_x, bend_y, bend_z, uvn_mat, ed_u, ed_v, ed_n)
                                        If Math.Sign(hp4) = 1 Then
                                            Call CalcArcAngle(st_u, st_v, ed_u, ed_v, arc_d)
                                        Else
                                            Call CalcArcAngleReverse(st_u, st_v, ed_u, ed_v, arc_d)
                                        End If
                                        ' Stored in degrees: a sweep of π/2 is stored as 90.
                                        beam3d(beam_cnt).Angle = 180 * arc_d / Math.PI
                                        ' The tail runs h_posy3 from bend along dir and becomes
                                        ' the third element of the hook.
                                        Call CoordTool.CalcMove3D(bend_x, bend_y, bend_z, 0, 0, 0, dir_x, dir_y, dir_z, h_posy3, tail_x, tail_y, tail_z)

                                        beam_cnt = UBound(beam3d, 1) + 1
                                        ReDim Preserve beam3d(beam_cnt)
                                        beam3d(beam_cnt) = New DetailElement With {.Kind = 11, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 2, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 1}
                                        ReDim beam3d(beam_cnt).Points(2)
                                        beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = bend_x, .y = bend_y, .z = bend_z}
                                        beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = tail_x, .y = tail_y, .z = tail_z}
                                    End If
                                    ' Flag 2 closes the start side for every outcome inside the
                                    ' crossing test, including a straight-only anchorage and a
                                    ' negative tail.
                                    gtteityaku(joint_cnt, rebar_no).Flag = gtteityaku(joint_cnt, rebar_no).Flag Or 2
                                End If
                            Else
                                ' Later groups search the previous group for a bar of the same
                                ' size, with flag 4 clear, whose end lies within 0.00001 of this
                                ' bar's start on each coordinate.
                                idx = joint_cnt - 1
                                For prev_no As Integer = 1 To CInt(gtteityaku(idx, 0).StartX)
                                    If (gtteityaku(idx, prev_no).Flag And 4) = 0 And
                                        gtteityaku(joint_cnt, rebar_no).Category = gtteityaku(idx, prev_no).Category Then
                                        If Math.Abs(gtteityaku(joint_cnt, rebar_no).StartX - gtteityaku(idx, prev_no).EndX) < 0.00001 And
                                            Math.Abs(gtteityaku(joint_cnt, rebar_no).StartY - gtteityaku(idx, prev_no).EndY) < 0.00001 And
                                            Math.Abs(gtteityaku(joint_cnt, rebar_no).StartZ - gtteityaku(idx, prev_no).EndZ) < 0.00001 Then
                                            ' Third Qmat rows are compared as directions: dot =
                                            ' |a||b| within 0.00001 means they point the same way,
                                            ' about 0.26 degrees for unit rows. A match counts as
                                            ' one continuous bar: the previous bar gets flag 4 and
                                            ' this start jumps to X300 with nothing drawn. A
                                            ' coincident bar with a different direction ends the
                                            ' search, and a lap is drawn.
                                            Dim dir_dot As Double = gtteityaku(joint_cnt, rebar_no).Qmat(3, 1) * gtteityaku(idx, prev_no).Qmat(3, 1) + gtteityaku(joint_cnt, rebar_no).Qmat(3, 2) * gtteityaku(idx, prev_no).Qmat(3, 2) + gtteityaku(joint_cnt, rebar_no).Qmat(3, 3) * gtteityaku(idx, prev_no).Qmat(3, 3)
                                            Dim dir_len1 As Double = Math.Sqrt(gtteityaku(joint_cnt, rebar_no).Qmat(3, 1) * gtteityaku(joint_cnt, rebar_no).Qmat(3, 1) + gtteityaku(joint_cnt, rebar_no).Qmat(3, 2) * gtteityaku(joint_cnt, rebar_no).Qmat(3, 2) + gtteityaku(joint_cnt, rebar_no).Qmat(3, 3) * gtteityaku(joint_cnt, rebar_no).Qmat(3, 3))
                                            Dim dir_len2 As Double = Math.Sqrt(gtteityaku(idx, prev_no).Qmat(3, 1) * gtteityaku(idx, prev_no).Qmat(3, 1) + gtteityaku(idx, prev_no).Qmat(3, 2) * gtteityaku(idx, prev_no).Qmat(3, 2) + gtteityaku(idx, prev_no).Qmat(3, 3) * gtteityaku(idx, prev_no).Qmat(3, 3))
                                            If Math.Abs(dir_dot - (dir_len1 * dir_len2)) < 0.00001 Then
                                                '同一定着なら
                                                gtteityaku(idx, prev_no).Flag = gtteityaku(idx, prev_no).Flag Or 4
                                                GoTo X300
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next prev_no

                                getrecno = sbz - 1
                                rebar_name = ""
                                pos_flg = 1
                                Call Detail3D.SetRebarMaterialData(getrecno, stafile, 0, movedir, pos_flg, rebar_name, anc_a1, anc_a2, anc_a3, anc_a4, anc_a5, "D" & gtteityaku(joint_cnt, rebar_no).Category)
                                pos_flg = 0
                                Call Detail3D.SetRebarMaterialData(getrecno, stafile, 0, movedir, pos_flg, rebar_name, anc_b1, anc_b2, anc_b3, anc_b4, anc_b5, "D" & gtteityaku(joint_cnt, rebar_no).Category)
                                ' Lap length in bar sizes: 20 for group 2, 15 for group 3, and
                                ' anc_a2 + 5 for any later group. Group 1 never takes this branch.
                                ' A size of 25 gives 500 in group 2 and 375 in group 3.
                                ly = gtteityaku(joint_cnt, rebar_no).Category * (anc_a2 + 5)
                                Select Case joint_cnt
                                    Case 2
                                        ly = gtteityaku(joint_cnt, rebar_no).Category * 20
                                    Case 3
                                        ly = gtteityaku(joint_cnt, rebar_no).Category * 15
                                End Select
                                ' The direction pair runs from the bar's End to its Start, so tip
                                ' lies ly beyond the start, away from the rest of the bar.
                                Call CoordTool.CalcMove3D(gtteityaku(joint_cnt, rebar_no).StartX, gtteityaku(joint_cnt, rebar_no).StartY, gtteityaku(joint_cnt, rebar_no).StartZ,
                                                          gtteityaku(joint_cnt, rebar_no).EndX, gtteityaku(joint_cnt, rebar_no).EndY, gtteityaku(joint_cnt, rebar_no).EndZ,
                                                          gtteityaku(joint_cnt, rebar_no).StartX, gtteityaku(joint_cnt, rebar_no).StartY, gtteityaku(joint_cnt, rebar_no).StartZ,
                                                          ly, tip_x, tip_y, tip_z)
                                beam_cnt = UBound(beam3d, 1) + 1
                                ReDim Preserve beam3d(beam_cnt)
                                beam3d(beam_cnt) = New DetailElement With {.Kind = 11, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 2, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 1}
                                ReDim beam3d(beam_cnt).Points(2)
                                beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = gtteityaku(joint_cnt, rebar_no).StartX, .y = gtteityaku(joint_cnt, rebar_no).StartY, .z = gtteityaku(joint_cnt, rebar_no).StartZ}
                                beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = tip_x, .y = tip_y, .z = tip_z}
' Both the lap path and the merge jump land here, so flag 2 is set in either case.
X300:
                                gtteityaku(joint_cnt, rebar_no).Flag = gtteityaku(joint_cnt, rebar_no).Flag Or 2
                            End If
                        End If

                        '終点定着
                        If (gtteityaku(joint_cnt, rebar_no).Flag And 4) = 0 Then
                            If tei_flag = False Then
                                tei_cnt += 1
                                ReDim Preserve tei_ary(tei_cnt)
                                tei_ary(tei_cnt).ID = 300
                                tei_ary(tei_cnt).Nblock = 1
                                ReDim tei_ary(tei_cnt).StartPoints(1)
                                Call CoordTool.CalcMove3D(ax, ay, az, ax, ay, az, bx, by, bz, move_len, tei_ary(tei_cnt).StartPoints(1).X, tei_ary(tei_cnt).StartPoints(1).Y, tei_ary(tei_cnt).StartPoints(1).Z)
                            End If
                            ' End-side positions with three groups: for a length of 8000 the
                            ' offsets are 2000, 6000 and 8000 for groups 1-3. Any other group
                            ' count uses 0.
                            If gtteityaku(0, 0).Category = 3 Then
                                beam_len = Math.Sqrt((bx - ax) ^ 2 + (by - ay) ^ 2 + (bz - az) ^ 2)
                                Select Case joint_cnt
                                    Case 1
                                        move_len = beam_len / 4
                                    Case 2
                                        move_len = beam_len / 4 * 3
                                    Case 3
                                        move_len = beam_len
                                End Select
                            Else
                                move_len = 0
                            End If
                            ReDim tei_ary(tei_cnt).EndPoints(1)
                            Call CoordTool.CalcMove3D(ax, ay, az, ax, ay, az, bx, by, bz, move_len, tei_ary(tei_cnt).EndPoints(1).X, tei_ary(tei_cnt).EndPoints(1).Y, tei_ary(tei_cnt).EndPoints(1).Z)

                            ' Only the last group anchors bar ends into the end crossing member,
                            ' and earlier groups look ahead to the next group instead. The lookups
                            ' and the toptype choice repeat the start-side steps, keyed on the
                            ' same getrecno.
                            If joint_cnt = gtteityaku(0, 0).Category Then
                                getrecno = sbz - 1
                                rebar_name = ""
                                pos_flg = 1
                                Call Detail3D.SetRebarMaterialData(getrecno, stafile, 0, movedir, pos_flg, rebar_name, anc_a1, anc_a2, anc_a3, anc_a4, anc_a5, "D" & gtteityaku(joint_cnt, rebar_no).Category)
                                pos_flg = 0
                                Call Detail3D.SetRebarMaterialData(getrecno, stafile, 0, movedir, pos_flg, rebar_name, anc_b1, anc_b2, anc_b3, anc_b4, anc_b5, "D" & gtteityaku(joint_cnt, rebar_no).Category)

                                toptype = JobData.BuildSettings.Rebar.GBtmAnchor
                                Select Case stafile
                                    Case "GGGSTA" : fkujkjiku = 1
                                    Case "CGGSTA" : fkujkjiku = 2
                                    Case "FGGSTA" : fkujkjiku = 3
                                    Case "CFGSTA" : fkujkjiku = 4
                                    Case "BBBSTA" : fkujkjiku = 5
                                    Case "CBBSTA" : fkujkjiku = 6
                                    Case "FBBSTA" : fkujkjiku = 7
                                    Case "CFBSTA" : fkujkjiku = 8
                                    Case Else : fkujkjiku = 0
                                End Select
                                If fkujkjiku > 0 Then
                                    jobtyr = getrecno
                                    If jobtyr < 0 Then
                                        jobtyr = 0
                                    End If
                                    If jobtyr > JobData.Nspz Then
                                        jobtyr = JobData.Nspz
                                    End If
                                    toptype = Detail3D.AnchorTable2D(fkujkjiku, jobtyr)
                                End If

                                ' ls and le are filled the other way round from the start side so
                                ' that the same formulas extend out of the bar's End. Elements
                                ' here carry ShukinPos 2.
                                lsx = gtteityaku(joint_cnt, rebar_no).EndX
                                lsy = gtteityaku(joint_cnt, rebar_no).EndY
                                lsz = gtteityaku(joint_cnt, rebar_no).EndZ
                                lex = gtteityaku(joint_cnt, rebar_no).StartX
                                ley = gtteityaku(joint_cnt, rebar_no).StartY
                                lez = gtteityaku(joint_cnt, rebar_no).StartZ

                                ' Same crossing test against the end member, filling pln_*(2).
                                ' Without a crossing no end element is made and flag 4 stays
                                ' clear.
                                If FirstIndices(2, Index) > 0 AndAlso CheckSolidCrossing(gtteityaku(0, 0).StartX, gtteityaku(0, 0).StartY, gtteityaku(0, 0).StartZ,
                                        gtteityaku(0, 0).EndX, gtteityaku(0, 0).EndY, gtteityaku(0, 0).EndZ,
                                        FirstIndices(2, Index), SecondIndices(2, Index), beam_hit(2),
                                        hit_a(2), hit_b(2), hit_c(2), hit_d(2), pln_a(2), pln_b(2), pln_c(2), pln_d(2)) Then
                                    ' The end member's Buzai1 replaces the start member's value
                                    ' for every length below.
                                    buzai1 = JobData.PolygonArray(FirstIndices(2, Index)).Buzai1
                                    tatekou_kinri2 = LookupDimension(max_kei_e)
                                    syutenkan_space = 150
                                    space2 = 5 '主筋の間隔
                                    max_num = CInt(IIf(max_up > max_dn, max_up, max_dn))
                                    For count_hosuu As Integer = 1 To 2
                                        bbb_beam_hf = 0
                                        bbb_beam_rfx = syutenkan_space
                                        bbb_head_flg_beam = True
                                        For idx = max_num To 1 Step -1
                                            If kei_e1(idx) > 0 Then
                                                If bbb_head_flg_beam = False Then
                                                    bbb_beam_rfx = bbb_beam_rfx + max_kei_e
                                                End If
                                                pos_e1(idx) = bbb_beam_rfx + kei_e1(idx) / 2
                                                bbb_beam_rfx = bbb_beam_rfx + tatekou_kinri2
                                                bbb_beam_hf = bbb_beam_hf + 1
                                                bbb_head_flg_beam = False
                                            End If
                                            If kei_e2(idx) > 0 Then
                                                If bbb_head_flg_beam = False Then
                                                    bbb_beam_rfx = bbb_beam_rfx + max_kei_e
                                                End If
                                                pos_e2(idx) = bbb_beam_rfx + kei_e2(idx) / 2
                                                bbb_beam_rfx = bbb_beam_rfx + tatekou_kinri2
                                                bbb_beam_hf = bbb_beam_hf + 1
                                                bbb_head_flg_beam = False
                                            End If
                                        Next

                                        If Not (bbb_beam_rfx + tatekou_kinri2 < syutenkan_space) Then
                                            Exit For
                                        End If
                                        If 0.25 * buzai1 - syutenkan_space - max_kei_e * CDbl(bbb_beam_hf - 1) < 0 Then
                                            tatekou_kinri2 = space2
                                            If Not (0.25 * buzai1 - max_kei_e * CDbl(bbb_beam_hf - 1) - space2 * (bbb_beam_hf - 1) > 0) Then
                                                tatekou_kinri2 = 0
                                            End If
                                        Else
                                            tatekou_kinri2 = (0.25 * buzai1 - syutenkan_space - max_kei_e * CDbl(bbb_beam_hf - 1)) / (bbb_beam_hf - 1)
                                        End If
                                    Next

                                    lx = Detail3D.GetBarSpacingFactor(gtteityaku(joint_cnt, rebar_no).Category, 1) * gtteityaku(joint_cnt, rebar_no).Category / 2
                                    ly = gtteityaku(joint_cnt, rebar_no).Category * anc_b2
                                    If ly + lx < buzai1 Then
                                        If ly >= buzai1 / 2 Then
                                            h_posy1 = ly
                                        Else
                                            h_posy1 = buzai1 / 2 + gtteityaku(joint_cnt, rebar_no).Category + space2
                                        End If
                                    Else
                                        h_posy1 = buzai1 / 2 + gtteityaku(joint_cnt, rebar_no).Category + space2
                                    End If
                                    lz = gtteityaku(joint_cnt, rebar_no).Category * anc_a3
                                    If lz < buzai1 Then
                                        h_posy2 = lz
                                    Else
                                        lz = gtteityaku(joint_cnt, rebar_no).Category * anc_b3
                                        If lz + lx < buzai1 Then
                                            h_posy2 = lz
                                        Else
                                            h_posy2 = buzai1 / 2
                                        End If
                                    End If
                                    lx = Detail3D.GetBarSpacingFactor(gtteityaku(joint_cnt, rebar_no).Category, 1) * gtteityaku(joint_cnt, rebar_no).Category / 2
                                    ' Run, tail and hp3 follow the same rules as on the start
                                    ' side, with space2 in place of space. The worked numbers
                                    ' there apply unchanged.
                                    Select Case gtteityaku(joint_cnt, rebar_no).SectionType
                                        Case Is >= 0
                                            ly = gtteityaku(joint_cnt, rebar_no).Category * anc_b2
                                            If ly + lx < buzai1 Then
                                                h_posy3 = 10 * gtteityaku(joint_cnt, rebar_no).Category
                                                If ly >= buzai1 / 2 Then
                                                    h_posy = ly
                                                Else
                                                    h_posy = buzai1 / 2 + gtteityaku(joint_cnt, rebar_no).Category + space2
                                                End If
                                                hp3 = buzai1 - h_posy - lx
                                            Else
                                                h_posy3 = gtteityaku(joint_cnt, rebar_no).Category * anc_a2
                                                h_posy = buzai1 / 2 + gtteityaku(joint_cnt, rebar_no).Category + space2
                                                hp3 = buzai1 - h_posy - lx
                                            End If
                                        Case Is < 0
                                            lz = gtteityaku(joint_cnt, rebar_no).Category * anc_a3
                                            If lz < buzai1 Then
                                                h_posy = lz
                                                h_posy3 = 0
                                                hp3 = buzai1 - h_posy
                                            Else
                                                lz = gtteityaku(joint_cnt, rebar_no).Category * anc_b3
                                                If lz + lx < buzai1 Then
                                                    h_posy = lz
                                                    h_posy3 = 10 * gtteityaku(joint_cnt, rebar_no).Category
                                                Else
                                                    h_posy = buzai1 / 2
                                                    h_posy3 = gtteityaku(joint_cnt, rebar_no).Category * anc_a3
                                                End If
                                                hp3 = buzai1 - h_posy - lx
                                            End If
                                    End Select

                                    Select Case gtteityaku(joint_cnt, rebar_no).SectionType Mod 10
                                        Case Is >= 0
                                            hp4 = hp3
                                        Case Is < 0
                                            If toptype = 1 Then
                                                hp4 = -Math.Abs(hp3)
                                            Else
                                                hp4 = Math.Abs(hp3)
                                            End If
                                    End Select

                                    ' Straight-only end anchorage, h_posy out of the bar end along
                                    ' the Start-to-End direction.
                                    If h_posy3 = 0 Then
                                        Call CoordTool.CalcMove3D(lsx, lsy, lsz, lex, ley, lez, lsx, lsy, lsz, h_posy, end_x, end_y, end_z)
                                        beam_cnt = UBound(beam3d, 1) + 1
                                        ReDim Preserve beam3d(beam_cnt)
                                        beam3d(beam_cnt) = New DetailElement With {.Kind = 11, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 2, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 2}
                                        ReDim beam3d(beam_cnt).Points(2)
                                        beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = lsx, .y = lsy, .z = lsz}
                                        beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = end_x, .y = end_y, .z = end_z}

                                    ElseIf h_posy3 > 0 Then
                                        lx = Detail3D.GetBarSpacingFactor(gtteityaku(joint_cnt, rebar_no).Category, 1) * gtteityaku(joint_cnt, rebar_no).Category / 2
                                        ' mid lies h_posy + lx beyond the bar end, and the next
                                        ' steps shift the end member's plane through it, mirroring
                                        ' the start-side hook.
                                        Call CoordTool.CalcMove3D(lsx, lsy, lsz, lex, ley, lez, lsx, lsy, lsz, h_posy + lx, mid_x, mid_y, mid_z)
                                        axis_x = gtteityaku(0, 0).EndX - gtteityaku(0, 0).StartX
                                        axis_y = gtteityaku(0, 0).EndY - gtteityaku(0, 0).StartY
                                        axis_z = gtteityaku(0, 0).EndZ - gtteityaku(0, 0).StartZ
                                        pln_d(2) = -(mid_x * pln_a(2) + mid_y * pln_b(2) + mid_z * pln_c(2))
                                        up_x = 0
                                        up_y = 0
                                        up_z = -1000
                                        side_x = axis_y * up_z - axis_z * up_y
                                        side_y = axis_z * up_x - axis_x * up_z
                                        side_z = axis_x * up_y - axis_y * up_x
                                        up_x = side_y * axis_z - side_z * axis_y
                                        up_y = side_z * axis_x - side_x * axis_z
                                        up_z = side_x * axis_y - side_y * axis_x
                                        Call CoordTool.CalcCrossLinePlane(lsx, lsy, lsz, lsx + axis_x, lsy + axis_y, lsz + axis_z, pln_a(2), pln_b(2), pln_c(2), pln_d(2), cross_x, cross_y, cross_z)
                                        Call CoordTool.CalcMove3D(cross_x, cross_y, cross_z, 0, 0, 0, up_x, up_y, up_z, Math.Sign(hp4) * lx, off1_x, off1_y, off1_z)
                                        Call CoordTool.CalcMove3D(cross_x + axis_x, cross_y + axis_y, cross_z + axis_z, 0, 0, 0, up_x, up_y, up_z, Math.Sign(hp4) * lx, off2_x, off2_y, off2_z)
                                        Call CoordTool.CalcCrossLinePlane(off1_x, off1_y, off1_z, off2_x, off2_y, off2_z, pln_a(2), pln_b(2), pln_c(2), pln_d(2), cross2_x, cross2_y, cross2_z)
                                        dir_x = cross2_x - cross_x
                                        dir_y = cross2_y - cross_y
                                        dir_z = cross2_z - cross_z
                                        nrm_x = dir_y * axis_z - dir_z * axis_y
                                        nrm_y = dir_z * axis_x - dir_x * axis_z
                                        nrm_z = dir_x * axis_y - dir_y * axis_x
                                        ' dir × nrm is the reverse of the start side's nrm × dir,
                                        ' so inner points along -axis, back from the end member
                                        ' toward the bar.
                                        inner_x = dir_y * nrm_z - dir_z * nrm_y
                                        inner_y = dir_z * nrm_x - dir_x * nrm_z
                                        inner_z = dir_x * nrm_y - dir_y * nrm_x
                                        Call CoordTool.CalcMove3D(cross_x, cross_y, cross_z, 0, 0, 0, inner_x, inner_y, inner_z, lx, in1_x, in1_y, in1_z)
                                        Call CoordTool.CalcMove3D(cross2_x, cross2_y, cross2_z, 0, 0, 0, inner_x, inner_y, inner_z, lx, in2_x, in2_y, in2_z)
                                        ReDim uvn_mat(4, 4)
                                        ReDim inv_mat(4, 4)
                                        Call CoordTool.CalcUVNMatrix(axis_x, axis_y, axis_z, up_x, up_y, up_z, cross_x, cross_y, cross_z, uvn_mat)
                                        Call CoordTool.InverseMatrix(uvn_mat, inv_mat)
                                        Call CoordTool.Observation(off1_x, off1_y, off1_z, uvn_mat, loc1_u, loc1_v, loc1_n)
                                        Call CoordTool.Observation(off2_x, off2_y, off2_z, uvn_mat, loc2_u, loc2_v, loc2_n)
                                        Call CoordTool.Observation(in1_x, in1_y, in1_z, uvn_mat, loc3_u, loc3_v, loc3_n)
                                        Call CoordTool.Observation(in2_x, in2_y, in2_z, uvn_mat, loc4_u, loc4_v, loc4_n)
                                        Call CoordTool.CalcCross(loc1_u, loc1_v, loc2_u, loc2_v, loc3_u, loc3_v, loc4_u, loc4_v, mid_x, mid_y)
                                        Call CoordTool.Observation(mid_x, mid_y, 0, inv_mat, arc_x, arc_y, arc_z)
                                        plane_k = -(arc_x * axis_x + arc_y * axis_y + arc_z * axis_z)
                                        Call CoordTool.CalcCrossLinePlane(cross_x, cross_y, cross_z, cross_x + axis_x, cross_y + axis_y, cross_z + axis_z, axis_x, axis_y, axis_z, plane_k, end_x, end_y, end_z)

                                        beam_cnt = UBound(beam3d, 1) + 1
                                        ReDim Preserve beam3d(beam_cnt)
                                        beam3d(beam_cnt) = New DetailElement With {.Kind = 11, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 2, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 2}
                                        ReDim beam3d(beam_cnt).Points(2)
                                        beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = lsx, .y = lsy, .z = lsz}
                                        beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = end_x, .y = end_y, .z = end_z}

                                        beam_cnt = UBound(beam3d, 1) + 1
                                        ReDim Preserve beam3d(beam_cnt)
                                        beam3d(beam_cnt) = New DetailElement With {.Kind = 12, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 3, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 2}
                                        ReDim beam3d(beam_cnt).Points(3)
                                        beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = arc_x, .y = arc_y, .z = arc_z}
                                        beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = uvn_mat(3, 1), .y = uvn_mat(3, 2), .z = uvn_mat(3, 3)}
                                        beam3d(beam_cnt).Points(3) = New CoordTool.Point3D With {.x = end_x, .y = end_y, .z = end_z}

                                        arc_d = -(arc_x * dir_x + arc_y * dir_y + arc_z * dir_z)
                                        Call CoordTool.CalcCrossLinePlane(cross_x, cross_y, cross_z, cross2_x, cross2_y, cross2_z, dir_x, dir_y, dir_z, arc_d, bend_x, bend_y, bend_z)
                                        Call CoordTool.CalcUVNMatrix(axis_x, axis_y, axis_z, up_x, up_y, up_z, arc_x, arc_y, arc_z, uvn_mat)
                                        Call CoordTool.Observation(end_x, end_y, end_z, uvn_mat, st_u, st_v, st_n)
                                        Call CoordTool.Observation(bend_x, bend_y, bend_z, uvn_mat, ed_u, ed_v, ed_n)
                                        ' The angle routines are paired opposite to the start
                                        ' side. Together with the reversed inner direction, this
                                        ' keeps the sweep consistent for a hook at the far end.
                                        If Math.Sign(hp4) = 1 Then
                                            Call CalcArcAngleReverse(st_u, st_v, ed_u, ed_v, arc_d)
                                        Else
                                            Call CalcArcAngle(st_u, st_v, ed_u, ed_v, arc_d)
                                        End If
                                        beam3d(beam_cnt).Angle = 180 * arc_d / Math.PI
                                        Call CoordTool.CalcMove3D(bend_x, bend_y, bend_z, 0, 0, 0, dir_x, dir_y, dir_z, h_posy3, tail_x, tail_y, tail_z)

                                        beam_cnt = UBound(beam3d, 1) + 1
                                        ReDim Preserve beam3d(beam_cnt)
                                        beam3d(beam_cnt) = New DetailElement With {.Kind = 11, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 2, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 2}
                                        ReDim beam3d(beam_cnt).Points(2)
                                        beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = bend_x, .y = bend_y, .z = bend_z}
                                        beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = tail_x, .y = tail_y, .z = tail_z}
                                    End If
                                    ' Flag 4 closes the end side for every outcome inside the
                                    ' crossing test.
                                    gtteityaku(joint_cnt, rebar_no).Flag = gtteityaku(joint_cnt, rebar_no).Flag Or 4
                                End If
                            Else
                                ' Earlier groups look ahead. A next-group bar of the same size,
                                ' with flag 2 clear, whose start lies within 0.00001 of this bar's
                                ' end and whose Qmat row 3 points the same way, takes this bar
                                ' over. Setting its flag 2 makes both its own start pass and the
                                ' next group's start counts skip it.
                                idx = joint_cnt + 1
                                For next_no As Integer = 1 To CInt(gtteityaku(idx, 0).StartX)
                                    If (gtteityaku(idx, next_no).Flag And 2) = 0 And
                                        gtteityaku(joint_cnt, rebar_no).Category = gtteityaku(idx, next_no).Category Then
                                        If Math.Abs(gtteityaku(joint_cnt, rebar_no).EndX - gtteityaku(idx, next_no).StartX) < 0.00001 And
                                            Math.Abs(gtteityaku(joint_cnt, rebar_no).EndY - gtteityaku(idx, next_no).StartY) < 0.00001 And
                                            Math.Abs(gtteityaku(joint_cnt, rebar_no).EndZ - gtteityaku(idx, next_no).StartZ) < 0.00001 Then
                                            Dim dir_dot As Double = gtteityaku(joint_cnt, rebar_no).Qmat(3, 1) * gtteityaku(idx, next_no).Qmat(3, 1) + gtteityaku(joint_cnt, rebar_no).Qmat(3, 2) * gtteityaku(idx, next_no).Qmat(3, 2) + gtteityaku(joint_cnt, rebar_no).Qmat(3, 3) * gtteityaku(idx, next_no).Qmat(3, 3)
                                            Dim dir_len1 As Double = Math.Sqrt(gtteityaku(joint_cnt, rebar_no).Qmat(3, 1) * gtteityaku(joint_cnt, rebar_no).Qmat(3, 1) + gtteityaku(joint_cnt, rebar_no).Qmat(3, 2) * gtteityaku(joint_cnt, rebar_no).Qmat(3, 2) + gtteityaku(joint_cnt, rebar_no).Qmat(3, 3) * gtteityaku(joint_cnt, rebar_no).Qmat(3, 3))
                                            Dim dir_len2 As Double = Math.Sqrt(gtteityaku(idx, next_no).Qmat(3, 1) * gtteityaku(idx, next_no).Qmat(3, 1) + gtteityaku(idx, next_no).Qmat(3, 2) * gtteityaku(idx, next_no).Qmat(3, 2) + gtteityaku(idx, next_no).Qmat(3, 3) * gtteityaku(idx, next_no).Qmat(3, 3))
                                            If Math.Abs(dir_dot - (dir_len1 * dir_len2)) < 0.00001 Then
                                                '同一定着なら
                                                gtteityaku(idx, next_no).Flag = gtteityaku(idx, next_no).Flag Or 2
                                                GoTo X310
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next next_no

                                getrecno = sbz - 1
                                rebar_name = ""
                                pos_flg = 1
                                Call Detail3D.SetRebarMaterialData(getrecno, stafile, 0, movedir, pos_flg, rebar_name, anc_a1, anc_a2, anc_a3, anc_a4, anc_a5, "D" & gtteityaku(joint_cnt, rebar_no).Category)
                                pos_flg = 0
                                Call Detail3D.SetRebarMaterialData(getrecno, stafile, 0, movedir, pos_flg, rebar_name, anc_b1, anc_b2, anc_b3, anc_b4, anc_b5, "D" & gtteityaku(joint_cnt, rebar_no).Category)
                                ' End lap length in bar sizes: 15 for group 1, 20 for group 2, and
                                ' anc_a2 + 5 for later groups. The last group never takes this
                                ' branch. A size of 25 gives 375 in group 1.
                                ly = gtteityaku(joint_cnt, rebar_no).Category * (anc_a2 + 5)
                                Select Case joint_cnt
                                    Case 1
                                        ly = gtteityaku(joint_cnt, rebar_no).Category * 15
                                    Case 2
                                        ly = gtteityaku(joint_cnt, rebar_no).Category * 20
                                End Select
                                ' The direction pair runs from Start to End, so tip lies ly beyond
                                ' the bar's end.
                                Call CoordTool.CalcMove3D(gtteityaku(joint_cnt, rebar_no).EndX, gtteityaku(joint_cnt, rebar_no).EndY, gtteityaku(joint_cnt, rebar_no).EndZ,
                                                          gtteityaku(joint_cnt, rebar_no).StartX, gtteityaku(joint_cnt, rebar_no).StartY, gtteityaku(joint_cnt, rebar_no).StartZ,
                                                          gtteityaku(joint_cnt, rebar_no).EndX, gtteityaku(joint_cnt, rebar_no).EndY, gtteityaku(joint_cnt, rebar_no).EndZ,
                                                          ly, tip_x, tip_y, tip_z)
                                beam_cnt = UBound(beam3d, 1) + 1
                                ReDim Preserve beam3d(beam_cnt)
                                beam3d(beam_cnt) = New DetailElement With {.Kind = 11, .Thickness = gtteityaku(joint_cnt, rebar_no).Category, .TekMark = "D", .TekFlag = GetKeiCode(gtteityaku(joint_cnt, rebar_no).SectionType) * 100, .PointNum = 2, .Det3DRec = det_rec, .ShukinRec = gtteityaku(joint_cnt, rebar_no).ShukinNo, .ShukinPos = 2}
                                ReDim beam3d(beam_cnt).Points(2)
                                beam3d(beam_cnt).Points(1) = New CoordTool.Point3D With {.x = gtteityaku(joint_cnt, rebar_no).EndX, .y = gtteityaku(joint_cnt, rebar_no).EndY, .z = gtteityaku(joint_cnt, rebar_no).EndZ}
                                beam3d(beam_cnt).Points(2) = New CoordTool.Point3D With {.x = tip_x, .y = tip_y, .z = tip_z}
' Flag 4 is set whether the lap was drawn or the bar was handed over to the next group.
X310:
                                gtteityaku(joint_cnt, rebar_no).Flag = gtteityaku(joint_cnt, rebar_no).Flag Or 4
                            End If
                        End If
                    Next

                    ' Elements are flushed once per group. A UBound of 0 means only the empty slot
                    ' exists, so a group that produced nothing makes no AppendShukinSolids call.
                    If UBound(beam3d, 1) > 0 Then
                        Call AppendShukinSolids(beam3d)
                        ReDim beam3d(0)
                    End If
                Next
            End If
        End If

        ' Every path that reaches this point returns True, including beams skipped by the line or
        ' special-code test and beams whose nodes did not resolve.
        BuildBeamDetails = True
        ' Only soliddata's centerline and the first solid's corners are swapped back here. The
        ' girder group settings swapped earlier keep their exchanged left/right values.
        If reversal = True AndAlso jj = 1 Then
            Call CoordTool.SwapValue(soliddata.SinSx, soliddata.SinEx)
            Call CoordTool.SwapValue(soliddata.SinSy, soliddata.SinEy)
            Call CoordTool.SwapValue(soliddata.SinSz, soliddata.SinEz)
            For j As Integer = 1 To 4
                Call CoordTool.SwapValue(soliddata.Solids(jj).Points(j).x, soliddata.Solids(jj).Points(j + 4).x)
                Call CoordTool.SwapValue(soliddata.Solids(jj).Points(j).y, soliddata.Solids(jj).Points(j + 4).y)
                Call CoordTool.SwapValue(soliddata.Solids(jj).Points(j).z, soliddata.Solids(jj).Points(j + 4).z)
            Next j
        End If

        Return BuildBeamDetails

    End Function

#End Region

End Class
End Namespace
