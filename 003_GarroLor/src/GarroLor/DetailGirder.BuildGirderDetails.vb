Option Strict Off
Option Explicit On

Namespace GarroLor
    Partial Public Class DetailGirder

        ''' <summary>
        ''' 梁端部の主筋定着（折曲げ・継手）形状を作成する
        ''' </summary>
        ''' <param name="g">処理対象の導線ID</param>
        ''' <param name="h">処理対象の導線</param>
        Private Shared Function BuildGirderDetails(ByVal g As Integer,
                                                   ByRef h As FileFormat.Polygon3DArrayxStructure) As Boolean

            ' Returns False only from the early checks, before any segment is built; after that it
            ' always returns True, even when no piece is drawn. It writes the shared
            ' FileFormat.GirderGroupSettings and FileFormat.GirderGroupHatch, and changes the Flg
            ' bits of this girder's segments and of the neighbours' segments.
            Dim stX As Integer = 0, stY As Integer = 0, stZ As Integer = 0
            ' The start and end node coordinates are Integer variables filled by
            ' GetNodeCoordinates. So the StartX = EndX test that sets Correction, and the Math.Min
            ' that gives sz, compare whole values. The same variables are reused for every
            ' neighbour's nodes. After the neighbour searches they hold the last nodes read, not
            ' this girder's.
            Dim enX As Integer = 0, enY As Integer = 0, enZ As Integer = 0
            ' planeA to planeD are filled only by CheckDetailVisibility. They are read only when
            ' Detail3D.IsAborted is set. In that case a bar line's crossing with this plane
            ' becomes the far end of an extension, in place of a length.
            Dim planeA As Double = 0, planeB As Double = 0, planeC As Double = 0, planeD As Double = 0
            ' stiffenerFlag stays 0 when no 8-point solid carries a flag, and then both ends are
            ' processed. It is compared only with 1 and 2, so any other quotient behaves like 0
            ' when the ends are chosen.
            Dim stiffenerFlag As Integer = 0
            ' leftDet3DRec and rightDet3DRec are overwritten for every GGGHAI connection examined,
            ' linked or not. They are read only after a link has been made, which ends the search,
            ' so they then hold the linked neighbour's detail record. They stamp that neighbour's
            ' lap pieces.
            Dim leftDet3DRec As Integer = 0
            Dim rightDet3DRec As Integer = 0
            ' face1 and face2 each hold plane coefficients: a normal (X, Y, Z) and an offset D, as
            ' returned by the hit searches. face1 is where a bar start or end may be trimmed.
            ' face2 is the plane that lap candidates are cut with and that the bend is built on.
            ' face2D is overwritten for each bar to move that plane to the bend point.
            Dim face1X As Double = 0, face1Y As Double = 0, face1Z As Double = 0, face1D As Double = 0
            Dim face2X As Double = 0, face2Y As Double = 0, face2Z As Double = 0, face2D As Double = 0
            ' leftLa and rightLa are set only in La2010 mode, from GetLaValue for the largest Kei
            ' of the end segment. They are read only there, as a factor of Kei in ks.
            Dim leftLa As Double = 0, rightLa As Double = 0
            ' KeisanX to KeisanZ receive the girder axis crossing with face2, and mstX1 to mstZ1
            ' its crossing with face1. The distance between the two is the end's span.
            Dim KeisanX As Double = 0, KeisanY As Double = 0, KeisanZ As Double = 0
            Dim mstX1 As Double = 0, mstY1 As Double = 0, mstZ1 As Double = 0
            ' leftSpan is set by the seg 1 layout and read by the start-side anchorage of the same
            ' segment; rightSpan is set and read the same way for the last segment. Layout and
            ' anchorage need the same nonzero pl_group or pr_group, so each span is set before it
            ' is read.
            Dim leftSpan As Double = 0, rightSpan As Double = 0
            ' leftFits and rightFits are reset only by the end layouts, and the anchorage that
            ' reads them runs in those same segments. Between segments they keep their last value.
            Dim leftFits As Boolean = False, rightFits As Boolean = False
            Dim movX As Double = 0, movY As Double = 0, movZ As Double = 0
            Dim vX As Double = 0, vY As Double = 0, vZ As Double = 0
            Dim baseX As Double = 0, baseY As Double = 0, baseZ As Double = 0
            Dim ptX As Double = 0, ptY As Double = 0, ptZ As Double = 0
            Dim nearX As Double = 0, nearY As Double = 0, nearZ As Double = 0
            Dim mat1A As Double = 0, mat1B As Double = 0, mat1C As Double = 0, mat1D As Double = 0, mat1E As Double = 0
            Dim mat0A As Double = 0, mat0B As Double = 0, mat0C As Double = 0, mat0D As Double = 0, mat0E As Double = 0
            ' anchorStart and anchorEnd start at 0 and are refreshed only from row 0 of
            ' AnchorTable2D when staKind is nonzero. While they are 0, the lower-bar tests that
            ' compare them with 1 and 2 fall to the positive hook side.
            Dim anchorStart As Integer = 0, anchorEnd As Integer = 0
            ' Only the sign of hookOffset is read. At each end it chooses the side the hook turns
            ' to and which angle function measures the arc. Its size, the bar position, is never
            ' used.
            Dim hookOffset As Double = 0
            Dim lineX As Double = 0, lineY As Double = 0, lineZ As Double = 0
            Dim sh1X As Double = 0, sh1Y As Double = 0, sh1Z As Double = 0
            Dim sh2X As Double = 0, sh2Y As Double = 0, sh2Z As Double = 0
            Dim sh3X As Double = 0, sh3Y As Double = 0, sh3Z As Double = 0
            Dim off1X As Double = 0, off1Y As Double = 0, off1Z As Double = 0
            Dim off2X As Double = 0, off2Y As Double = 0, off2Z As Double = 0
            Dim o1X As Double = 0, o1Y As Double = 0, o1Z As Double = 0
            Dim o2X As Double = 0, o2Y As Double = 0, o2Z As Double = 0
            Dim o3X As Double = 0, o3Y As Double = 0, o3Z As Double = 0
            Dim o4X As Double = 0, o4Y As Double = 0, o4Z As Double = 0
            Dim bendX As Double = 0, bendY As Double = 0, bendZ As Double = 0
            Dim bendEndX As Double = 0, bendEndY As Double = 0, bendEndZ As Double = 0
            Dim tailX As Double = 0, tailY As Double = 0, tailZ As Double = 0
            Dim a1X As Double = 0, a1Y As Double = 0, a1Z As Double = 0
            Dim a2X As Double = 0, a2Y As Double = 0, a2Z As Double = 0
            Dim tailEndX As Double = 0, tailEndY As Double = 0, tailEndZ As Double = 0
            Dim endPtX As Double = 0, endPtY As Double = 0, endPtZ As Double = 0

            ' startNode and endNode first hold this girder's nodes, then each candidate
            ' neighbour's nodes in turn.
            Dim startNode As FileFormat.KEINODExStructure
            Dim endNode As FileFormat.KEINODExStructure
            Dim sz As Integer
            ' long_dir copies Correction. It is passed to every lookup that takes a direction:
            ' visibility, detail permission, end polygons, and La and material data. It also picks
            ' the axis that is nudged when the girder axis has zero length.
            Dim long_dir As Integer
            ' girderLength is read only by the extension rules for seg 3's start and seg 1's end,
            ' each time as girderLength / 4.
            Dim girderLength As Double
            ' cutoffs and cutoffe come from the hatch's Cutoff.S and Cutoff.E. Only a positive
            ' value has an effect: cutoffs in seg 1's end extension, and cutoffe in seg 3's start
            ' extension.
            Dim cutoffs As Double
            Dim cutoffe As Double
            ' mhanchiHaiRec and hanchiHaiRec stay 0 unless a same-direction neighbour with a
            ' detail record is linked. A nonzero value turns on the lap search at that end. It
            ' also triggers the final ApplyShukinFlags call for that neighbour's segments, using
            ' the value as its detail record.
            Dim mhanchiHaiRec As Integer
            Dim hanchiHaiRec As Integer
            Dim ggsta_Tmp As New FileFormat.GGGSTAxStructure
            Dim gghai_Tmp As New FileFormat.GGGHAIxStructure
            ' leftSta, rightSta, leftHai and rightHai start as New instances. They stay so when no
            ' neighbour's data is read. The La2010 continuation limits, level tests and deck-depth
            ' tests then read those instances.
            Dim leftSta As New FileFormat.GGGSTAxStructure
            Dim rightSta As New FileFormat.GGGSTAxStructure
            Dim leftHai As New FileFormat.GGGHAIxStructure
            Dim rightHai As New FileFormat.GGGHAIxStructure

            Dim leftHaiRec, leftStaRec, rightHaiRec, rightStaRec As Integer
            Dim mHaiFile As String
            Dim HaiFile1 As String
            ' These hold the neighbour's SinSx to SinEz values from its PolygonArray entry. They
            ' are passed to BuildGirderSegments for that neighbour only.
            Dim lSinSx, lSinSy, lSinSz, lSinEx, lSinEy, lSinEz As Double
            Dim rSinSx, rSinSy, rSinSz, rSinEx, rSinEy, rSinEz As Double
            ' pl_group, plb and plk come from FindPolygonIndex for the start; pr_group, prb and
            ' prk come from it for the end. The group is a JobData.PolygonArray index, 0 when none
            ' is found or when stiffenerFlag suppresses the end. plb and plk pick the hook-side
            ' rule and go to ShouldDrawSegment and the tail-length calculations.
            Dim pl_group, plb, plk As Integer
            Dim pr_group, prb, prk As Integer
            ' pl_end_type and pr_end_type are filled by FindPolygonIndex. They are passed to
            ' FindNearestPlaneHits and IsPointInsideBox for that end.
            Dim pl_end_type As GirderBracket
            Dim pr_end_type As GirderBracket
            Dim drawCount As Integer
            Dim kmDetArr() As DetailDrawing
            Dim useEndPoint, isMatch As Boolean
            ' ew_chuTeityaku holds per-bar bits for the end currently being laid out: bit 2 at the
            ' start, bit 4 at the end. A set bit marks a bar that continues into the neighbour and
            ' takes no place in the support layout. It shapes only the layout; the anchorage tests
            ' read Flg directly.
            Dim ew_chuTeityaku() As Integer
            ' ym1Kei to yd3Kei count the bars met so far in each upper (ym) and lower (yd) layer.
            ' yl1awase to yh3awase hold the neighbour's futo + hoso counts that cap those
            ' counters.
            Dim ym1Kei, ym2Kei, ym3Kei, yd1Kei, yd2Kei, yd3Kei As Integer
            Dim yl1awase, yl2awase, yl3awase, yh1awase, yh2awase, yh3awase As Integer
            Dim maxUpper, maxLower, kk, Rtype As Integer
            ' The per-layer arrays are indexed by layer number from 1 to 3. nPos holds the
            ' position chosen for a layer, and nFlg marks layers placed in the first La2010 pass.
            ' nAsi holds a Kei from that layer, where 0 means no bar there. The M arrays hold
            ' lower layers, and the arrays ending in R belong to the end side.
            Dim nPosGhc() As Double, nPosMGhc() As Double
            Dim nFlgGhc() As Boolean, nFlgMGhc() As Boolean
            Dim nAsiGhc() As Integer, nAsiMGhc() As Integer
            Dim nPosGhcR() As Double, nPosMGhcR() As Double
            Dim nFlgGhcR() As Boolean, nFlgMGhcR() As Boolean
            Dim nAsiGhcR() As Integer, nAsiMGhcR() As Integer
            ' maxKeiL and maxKeiR are the largest Kei in the end segment over all its bars,
            ' continuing or not. spanIdx is always sz - 1 where it is used.
            Dim maxKeiL, maxKeiR, spanIdx As Integer
            Dim ks As Double
            Dim nLx, nLy, nLz, nMx, nMy, nMz As Double
            ' tetuKankaku and tetuKankakuR are the step between layers. minn is the edge limit
            ' that the last layer must stay at or above. clearance and clearanceR are the fixed
            ' fallback step.
            Dim tetuKankaku, tetuKankakuR, clearance, clearanceR, minn As Double
            ' lastPos and startPos track the La2010 layout, so that layers placed in its second
            ' loop continue after the last one already placed.
            Dim lastPos, startPos As Double
            Dim barCount As Integer
            Dim tPos As Double
            ' sw_t is True until the first layer of a pass is placed. leftFitsSaved and
            ' rightFitsSaved hold the segment's fit results while single bars re-test them.
            Dim sw_t, leftFitsSaved, rightFitsSaved As Boolean
            Dim nEx, nEy, nEz, rebarPos As Double
            ' keepF1X to keepF2D hold one bar's girder-axis planes, so that a failed per-bar plane
            ' search can put them back.
            Dim keepF1X, keepF1Y, keepF1Z, keepF1D, keepF2X, keepF2Y, keepF2Z, keepF2D As Double
            Dim dX, dY, dZ, uX, uY, uZ As Double
            Dim uvnMat(,) As Double, invMat(,) As Double
            ' minDist is reused. It first holds the closest lap candidate's distance, and later
            ' the straight run's length when the tail is worked out.
            Dim minDist, dist As Double
            ' nearIdx is the chosen candidate bar in the neighbour's segment, and hanchiIdx is
            ' that segment's index. adjSeg is the adjoining segment of this girder in a join.
            Dim nearIdx, hanchiIdx, adjSeg As Integer
            Dim upperFlag As Integer
            Dim matName As String
            Dim bottomAnchor, spanCol, staKind As Integer
            Dim hookShift As Double
            ' leg is the hook leg's direction in the bend plane. nrm is normal to the plane that
            ' holds the leg and the axis direction.
            Dim legX, legY, legZ, nrmX, nrmY, nrmZ As Double
            ' bendD is the offset of the plane normal to the axis through the bend point.
            ' tailLength is the anchorage length left after the straight run. bendAngle first
            ' holds a plane offset and then the arc angle. coverSetting is 10, or
            ' DefaultCoverSetting in La2010 mode. tailExtra is the tail length actually drawn.
            Dim bendD, tailLength, bendAngle, coverSetting, tailExtra As Double
            ' segSx to segEz copy a bar's end points before the D-type coverage test. The test
            ' reads these copies while the bar in g0 may be moved.
            Dim segSx, segSy, segSz, segEx, segEy, segEz As Double
            ' extLength is the straight extension drawn for a bar end that joins nothing. The
            ' value -1 marks an end taken from a plane crossing.
            Dim extLength As Double
            ' leftDone stops the start-side anchorage after a lap, a degenerate bar, an exact
            ' horizontal match or a straight La2010 anchorage. joined records that a bar end meets
            ' a bar of the adjoining segment.
            Dim leftDone, joined As Boolean

            '----- メンバー変数のコピー -----
            Dim HaiRec As Integer = h.HaiRec
            ' Det3DRec selects the detail whose backup is cloned and rebuilt. It is stamped on
            ' every piece drawn for this girder's own bars and receives the final flags.
            Dim Det3DRec As Integer = h.Det3DRec
            ' StaFile names the settings table that StaRec indexes. It also sets staKind for the
            ' anchor table, forces plk and prk for FGGSTA and CFGSTA, and excludes CGGSTA and
            ' CFGSTA from laps. It is passed to the La and material lookups as well.
            Dim StaFile As String = h.StaFile
            Dim StaRec As Integer = h.StaRec
            ' SinSx to SinEz are the girder's end points as stored on h. They feed the alignment
            ' test, the girder length, the visibility test and the segment build.
            Dim SinSx As Double = h.SinSx
            Dim SinSy As Double = h.SinSy
            Dim SinSz As Double = h.SinSz
            Dim SinEx As Double = h.SinEx
            Dim SinEy As Double = h.SinEy
            Dim SinEz As Double = h.SinEz

            '芯三次元座標によるチェック
            If Not IsSectionAligned(h, SinSx, SinSy, SinSz, SinEx, SinEy, SinEz) Then
                ' A False result here leaves DetailBackup, GirderGroupSettings and
                ' GirderGroupHatch as they were, since none of them has been written yet.
                Return False
            End If

            ' A zero Det3DRec stops the method before DetailBackup is replaced, so any earlier
            ' backup stays in place.
            If Det3DRec = 0 Then
                Return False
            End If

            ' The detail is cloned before segments are built, and BuildGirderSegments reads the
            ' clone.
            DetailBackup = JobData.DetailArray(Det3DRec).Clone()

            ' Settings come from the file named by StaFile. An out-of-range StaRec or another file
            ' name keeps whatever GirderGroupSettings already held.
            Select Case StaFile
                ' Each table is read from index 1 to UBound; slot 0 of a table is never loaded.
                Case "FGGSTA"
                    If 0 < StaRec And StaRec <= UBound(JobData.FGGSTA) Then
                        FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.FGGSTA(StaRec))
                    End If
                Case "CFGSTA"
                    If 0 < StaRec And StaRec <= UBound(JobData.CFGSTA) Then
                        FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CFGSTA(StaRec))
                    End If
                Case "GGGSTA"
                    If 0 < StaRec And StaRec <= UBound(JobData.GGGSTA) Then
                        FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.GGGSTA(StaRec))
                    End If
                Case "CGGSTA"
                    If 0 < StaRec And StaRec <= UBound(JobData.CGGSTA) Then
                        FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CGGSTA(StaRec))
                    End If
            End Select

            ' The StartX to Correction fields written below go onto the object that
            ' SearchJobDataGGhai returns for HaiRec. They are not carried over from an earlier
            ' girder's hatch.
            FileFormat.GirderGroupHatch = SetDataClass.SearchJobDataGGhai(HaiRec)

            ' girderLength feeds the quarter-length cut-off rules of the adjacent-segment
            ' extensions.
            girderLength = CalcGirderLength(SinSx, SinSy, SinSz, SinEx, SinEy, SinEz, FileFormat.GirderGroupSettings)

            ' The cut-off values are read here, before the neighbour loops restore the hatch from
            ' a clone, so they always belong to this girder.
            cutoffs = FileFormat.GirderGroupHatch.Cutoff.S
            cutoffe = FileFormat.GirderGroupHatch.Cutoff.E

            ' The hatch's SNodeID and ENodeID give this girder's end nodes. Their coordinates, not
            ' SinSx to SinEz, set StartX to EndY, Z and the orientation.
            startNode = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.SNodeID)
            endNode = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.ENodeID)

            ' A node with ID 0 ends the method with False. The shared settings and hatch keep the
            ' values just loaded.
            If startNode.ID = 0 Then
                Return False
            End If

            If endNode.ID = 0 Then
                Return False
            End If

            '始点、終点の座標取得
            If Not CalcSub.GetNodeCoordinates(startNode, stX, stY, stZ, "", "", "") Then
                ' GetNodeCoordinates is called with three empty strings. A False result for either
                ' node ends the method in the same way.
                Return False
            End If

            If Not CalcSub.GetNodeCoordinates(endNode, enX, enY, enZ, "", "", "") Then
                Return False
            End If

            ' sz is the lower of the two node Z indices. spanIdx = sz - 1 later turns it into a
            ' 0-based column.
            sz = Math.Min(stZ, enZ)

            ' Only X and Y of the two nodes are stored, so the orientation test below ignores
            ' height.
            FileFormat.GirderGroupHatch.StartX = stX
            FileFormat.GirderGroupHatch.StartY = stY
            FileFormat.GirderGroupHatch.EndX = enX
            FileFormat.GirderGroupHatch.EndY = enY
            FileFormat.GirderGroupHatch.Z = sz

            ' Correction is 1 when the girder runs with constant X. Only neighbours with the same
            ' value are linked.
            If FileFormat.GirderGroupHatch.StartX = FileFormat.GirderGroupHatch.EndX Then
                FileFormat.GirderGroupHatch.Correction = 1
            Else
                FileFormat.GirderGroupHatch.Correction = 0
            End If

            long_dir = FileFormat.GirderGroupHatch.Correction

            ' Besides the visibility test, this fills planeA to planeD, which bound the aborted
            ' extensions.
            If Not CheckDetailVisibility(SinSx, SinSy, SinSz, SinEx, SinEy, SinEz, sz, long_dir, planeA, planeB, planeC, planeD) Then
                ' When the detail is not shown, the method returns False after the hatch fields
                ' above have already been written.
                Return False
            End If

            ' The same call is made later for each linked neighbour, with that neighbour's
            ' polygon, hatch and settings.
            NormalizeEndConnections(h, FileFormat.GirderGroupHatch, FileFormat.GirderGroupSettings)

            ' The neighbour loops change the shared settings. These clones, taken after
            ' NormalizeEndConnections, restore them before each neighbour is compared.
            ggsta_Tmp = FileFormat.GirderGroupSettings.Clone()
            gghai_Tmp = FileFormat.GirderGroupHatch.Clone()

            ' Only the first 8-point solid with PointFlag \ 1000 above 0 counts. Example: 2005
            ' gives 2. A value of 1 suppresses the right end and 2 the left end.
            For i As Integer = 1 To h.SolidNum
                ' Only solids with exactly 8 points are read. CInt rounds PointFlag to a whole
                ' number before the integer division, so 1999.6 becomes 2000 and gives 2.
                If h.Solids(i).PointNum = 8 Then
                    Dim shurui As Integer = CInt(h.Solids(i).PointFlag)
                    stiffenerFlag = shurui \ 1000
                    If stiffenerFlag > 0 Then
                        Exit For
                    End If
                End If
            Next

            ' g0 is declared with a single slot. BuildGirderSegments fills it from the backup
            ' clone and the girder's end points, and every later read of g0 rests on that fill.
            Dim g0(0, 0) As GTeityakuStructure
            BuildGirderSegments(DetailBackup, SinSx, SinSy, SinSz, SinEx, SinEy, SinEz, g0)

            '左ハンチ処理
            Dim gmhanchiarry(0, 0) As GTeityakuStructure
            ' These resets make a girder with no linked left neighbour skip the lap search. They
            ' also leave mHaiFile empty, so the CGGSTA and CFGSTA lap exclusion cannot match
            ' through it.
            mhanchiHaiRec = 0
            leftHai.Fugo = ""
            mHaiFile = ""

            ' IsDetailAllowed takes 1 for the start and 2 for the end. When it returns False, no
            ' neighbour is looked for, so that end gets no lap. Its anchorage still depends only
            ' on pl_group.
            If IsDetailAllowed(long_dir, sz, 1) Then

                ' Connections with BUI 1 are at the start; the first GGGHAI neighbour with the
                ' same orientation is used.
                For hc As Integer = 1 To UBound(h.Connect) Step 1
                    If h.Connect(hc).BUI = 1 Then
                        ' ConnectHaiRec indexes JobData.PolygonArray. Connections whose polygon
                        ' has any other HaiFile are passed over.
                        Dim asHaiRec As Integer = h.Connect(hc).ConnectHaiRec
                        If JobData.PolygonArray(asHaiRec).HaiFile = "GGGHAI" Then
                            leftHaiRec = JobData.PolygonArray(asHaiRec).HaiRec
                            leftDet3DRec = JobData.PolygonArray(asHaiRec).Det3DRec
                            ' mHaiFile takes the neighbour's StaFile, its settings-table name.
                            ' This name later decides whether a lap may be made at the start.
                            mHaiFile = JobData.PolygonArray(asHaiRec).StaFile
                            leftStaRec = JobData.PolygonArray(asHaiRec).StaRec

                            lSinSx = JobData.PolygonArray(asHaiRec).SinSx
                            lSinSy = JobData.PolygonArray(asHaiRec).SinSy
                            lSinSz = JobData.PolygonArray(asHaiRec).SinSz
                            lSinEx = JobData.PolygonArray(asHaiRec).SinEx
                            lSinEy = JobData.PolygonArray(asHaiRec).SinEy
                            lSinEz = JobData.PolygonArray(asHaiRec).SinEz

                            ' A neighbour with Det3DRec 0 is passed over, and the loop goes on to
                            ' the next connection.
                            If leftDet3DRec <> 0 Then

                                ' leftSta keeps its earlier value when the neighbour's StaRec is
                                ' out of range or its table name is none of these four.
                                Select Case mHaiFile
                                    Case "FGGSTA"
                                        If 0 < leftStaRec And leftStaRec <= UBound(JobData.FGGSTA) Then
                                            leftSta = SetDataClass.SetGGGsta(JobData.FGGSTA(leftStaRec))
                                        End If
                                    Case "CFGSTA"
                                        If 0 < leftStaRec And leftStaRec <= UBound(JobData.CFGSTA) Then
                                            leftSta = SetDataClass.SetGGGsta(JobData.CFGSTA(leftStaRec))
                                        End If
                                    Case "GGGSTA"
                                        If 0 < leftStaRec And leftStaRec <= UBound(JobData.GGGSTA) Then
                                            leftSta = SetDataClass.SetGGGsta(JobData.GGGSTA(leftStaRec))
                                        End If
                                    Case "CGGSTA"
                                        If 0 < leftStaRec And leftStaRec <= UBound(JobData.CGGSTA) Then
                                            leftSta = SetDataClass.SetGGGsta(JobData.CGGSTA(leftStaRec))
                                        End If
                                End Select

                                ' leftHai is loaded for the neighbour's HaiRec. Its StartX to
                                ' Correction are then filled the same way as this girder's.
                                leftHai = SetDataClass.SearchJobDataGGhai(leftHaiRec)
                                FileFormat.GirderGroupHatch = gghai_Tmp.Clone()
                                FileFormat.GirderGroupSettings = ggsta_Tmp.Clone()

                                ' The neighbour's nodes are read into the shared stX to enZ. A
                                ' missing or unreadable node skips this connection without
                                ' linking.
                                startNode = CalcSub.GetPolyNode(leftHai.SNodeID)
                                endNode = CalcSub.GetPolyNode(leftHai.ENodeID)

                                If startNode.ID <> 0 AndAlso endNode.ID <> 0 Then
                                    '始点、終点の座標取得
                                    If CalcSub.GetNodeCoordinates(startNode, stX, stY, stZ, "", "", "") Then
                                        If CalcSub.GetNodeCoordinates(endNode, enX, enY, enZ, "", "", "") Then
                                            leftHai.StartX = stX
                                            leftHai.StartY = stY
                                            leftHai.EndX = enX
                                            leftHai.EndY = enY
                                            leftHai.Z = Math.Min(stZ, enZ)
                                            If leftHai.StartX = leftHai.EndX Then
                                                leftHai.Correction = 1
                                            Else
                                                leftHai.Correction = 0
                                            End If

                                            ' Only a neighbour running the same way is linked. Its
                                            ' segments are built into gmhanchiarry for the lap
                                            ' search.
                                            If FileFormat.GirderGroupHatch.Correction = leftHai.Correction Then
                                                ' mhanchiHaiRec is set only here, once a
                                                ' same-direction neighbour with a detail record is
                                                ' found.
                                                mhanchiHaiRec = leftDet3DRec
                                                ' The neighbour's segments are built straight from
                                                ' its entry in JobData.DetailArray, not from a
                                                ' clone, with its own end points.
                                                BuildGirderSegments(JobData.DetailArray(mhanchiHaiRec), lSinSx, lSinSy, lSinSz, lSinEx, lSinEy, lSinEz, gmhanchiarry)
                                                ' leftHai and leftSta go through the same
                                                ' normalization as this girder. The La2010
                                                ' continuation tests read them afterwards.
                                                NormalizeEndConnections(JobData.PolygonArray(asHaiRec), leftHai, leftSta)
                                                ' Exit For ends the search at the first linked
                                                ' neighbour, and later BUI 1 connections are
                                                ' ignored. A candidate with another orientation does
                                                ' not stop the loop.
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            '右ハンチ処理
            Dim ghanchiarry(0, 0) As GTeityakuStructure
            hanchiHaiRec = 0
            rightHai.Fugo = ""
            HaiFile1 = ""

            ' The end side repeats the start-side search with BUI 2, the right* variables,
            ' HaiFile1 and ghanchiarry.
            If IsDetailAllowed(long_dir, sz, 2) Then

                For hc As Integer = 1 To UBound(h.Connect) Step 1
                    If h.Connect(hc).BUI = 2 Then
                        Dim asHaiRec As Integer = h.Connect(hc).ConnectHaiRec
                        If JobData.PolygonArray(asHaiRec).HaiFile = "GGGHAI" Then
                            rightHaiRec = JobData.PolygonArray(asHaiRec).HaiRec
                            rightDet3DRec = JobData.PolygonArray(asHaiRec).Det3DRec
                            HaiFile1 = JobData.PolygonArray(asHaiRec).StaFile
                            rightStaRec = JobData.PolygonArray(asHaiRec).StaRec

                            rSinSx = JobData.PolygonArray(asHaiRec).SinSx
                            rSinSy = JobData.PolygonArray(asHaiRec).SinSy
                            rSinSz = JobData.PolygonArray(asHaiRec).SinSz
                            rSinEx = JobData.PolygonArray(asHaiRec).SinEx
                            rSinEy = JobData.PolygonArray(asHaiRec).SinEy
                            rSinEz = JobData.PolygonArray(asHaiRec).SinEz

                            If rightDet3DRec <> 0 Then

                                Select Case HaiFile1
                                    Case "FGGSTA"
                                        If 0 < rightStaRec And rightStaRec <= UBound(JobData.FGGSTA) Then
                                            rightSta = SetDataClass.SetGGGsta(JobData.FGGSTA(rightStaRec))
                                        End If
                                    Case "CFGSTA"
                                        If 0 < rightStaRec And rightStaRec <= UBound(JobData.CFGSTA) Then
                                            rightSta = SetDataClass.SetGGGsta(JobData.CFGSTA(rightStaRec))
                                        End If
                                    Case "GGGSTA"
                                        If 0 < rightStaRec And rightStaRec <= UBound(JobData.GGGSTA) Then
                                            rightSta = SetDataClass.SetGGGsta(JobData.GGGSTA(rightStaRec))
                                        End If
                                    Case "CGGSTA"
                                        If 0 < rightStaRec And rightStaRec <= UBound(JobData.CGGSTA) Then
                                            rightSta = SetDataClass.SetGGGsta(JobData.CGGSTA(rightStaRec))
                                        End If
                                End Select

                                rightHai = SetDataClass.SearchJobDataGGhai(rightHaiRec)
                                FileFormat.GirderGroupHatch = gghai_Tmp.Clone()
                                FileFormat.GirderGroupSettings = ggsta_Tmp.Clone()

                                startNode = CalcSub.GetPolyNode(rightHai.SNodeID)
                                endNode = CalcSub.GetPolyNode(rightHai.ENodeID)

                                If startNode.ID <> 0 AndAlso endNode.ID <> 0 Then
                                    '始点、終点の座標取得
                                    If CalcSub.GetNodeCoordinates(startNode, stX, stY, stZ, "", "", "") Then
                                        If CalcSub.GetNodeCoordinates(endNode, enX, enY, enZ, "", "", "") Then
                                            rightHai.StartX = stX
                                            rightHai.StartY = stY
                                            rightHai.EndX = enX
                                            rightHai.EndY = enY
                                            rightHai.Z = Math.Min(stZ, enZ)
                                            If rightHai.StartX = rightHai.EndX Then
                                                rightHai.Correction = 1
                                            Else
                                                rightHai.Correction = 0
                                            End If

                                            ' Only a right neighbour with the same Correction is
                                            ' linked. Its segments go into ghanchiarry for the
                                            ' end-side lap search.
                                            If FileFormat.GirderGroupHatch.Correction = rightHai.Correction Then
                                                hanchiHaiRec = rightDet3DRec
                                                BuildGirderSegments(JobData.DetailArray(hanchiHaiRec), rSinSx, rSinSy, rSinSz, rSinEx, rSinEy, rSinEz, ghanchiarry)
                                                NormalizeEndConnections(JobData.PolygonArray(asHaiRec), rightHai, rightSta)
                                                ' As on the start side, the first linked right
                                                ' neighbour ends the search.
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' pl_group stays 0 when stiffenerFlag is 2. Every start-side step checks pl_group, so
            ' that end then gets no layout, no anchorage, no lap and no start-side join between
            ' segments.
            pl_group = 0
            plb = 0
            plk = 0
            pl_end_type = New GirderBracket()
            If stiffenerFlag <> 2 Then
                ' FindPolygonIndex gets 1 for the start side. Besides the polygon index, it fills
                ' pl_end_type, plb and plk.
                pl_group = FindPolygonIndex(1, g, h, sz, long_dir, pl_end_type, plb, plk)
                If plb > 0 Then
                    ' These two LineID values clear plb, so that end uses the no-plb anchor rule.
                    If JobData.PolygonArray(plb).LineID = CadLineID.KisoID Then
                        plb = 0
                    End If
                    If JobData.PolygonArray(plb).LineID = CadLineID.FhasID Then
                        plb = 0
                    End If
                End If

                ' For FGGSTA and CFGSTA plk is forced non-zero, so the anchorStart branch is never
                ' used for them.
                Select Case StaFile
                    Case "FGGSTA", "CFGSTA"
                        plk = -1
                End Select
            End If

            ' pr_group stays 0 when stiffenerFlag is 1, which turns off every end-side step in the
            ' same way, including the end-side joins between segments.
            pr_group = 0
            prb = 0
            prk = 0
            pr_end_type = New GirderBracket()
            If stiffenerFlag <> 1 Then
                ' FindPolygonIndex gets 2 for the end side and fills pr_end_type, prb and prk.
                pr_group = FindPolygonIndex(2, g, h, sz, long_dir, pr_end_type, prb, prk)
                If prb > 0 Then
                    If JobData.PolygonArray(prb).LineID = CadLineID.KisoID Then
                        prb = 0
                    End If
                    If JobData.PolygonArray(prb).LineID = CadLineID.FhasID Then
                        prb = 0
                    End If
                End If

                Select Case StaFile
                    Case "FGGSTA", "CFGSTA"
                        prk = -1
                End Select
            End If

            ' g0(0,0) holds the girder axis, and its Kei is used as the segment count.
            ' g0(seg,0).STX is the bar count of a segment, and the bars sit at g0(seg,1) onward.
            ' Flg bit 2 marks a bar's start as finished and bit 4 marks its end as finished.
            For seg As Integer = 1 To g0(0, 0).Kei
                ' drawCount is reset for each segment but is overwritten with UBound + 1 before
                ' each piece is stored.
                drawCount = 0
                ' Pieces are appended at UBound + 1, so slot 0 stays empty and an array with
                ' UBound 0 means nothing was drawn.
                ReDim kmDetArr(drawCount)
                ' These resets keep one segment's positions from reaching the next. Only seg 1 and
                ' the last segment fill the arrays again.
                ReDim nPosGhc(0)
                ReDim nFlgGhc(0)
                ReDim nPosMGhc(0)
                ReDim nFlgMGhc(0)
                ReDim nAsiGhc(0)
                ReDim nAsiMGhc(0)
                ReDim nPosGhcR(0)
                ReDim nFlgGhcR(0)
                ReDim nPosMGhcR(0)
                ReDim nFlgMGhcR(0)
                ReDim nAsiGhcR(0)
                ReDim nAsiMGhcR(0)

                '左端の配筋位置
                If pl_group <> 0 AndAlso seg = 1 Then
                    useEndPoint = False
                    isMatch = False
                    ' LineID 2402 takes its faces from the polygon surface. Other polygons use the
                    ' nearest planes around the end.
                    If JobData.PolygonArray(pl_group).LineID = CadLineID.RharID Then
                        ' The faces are found from the girder axis g0(0, 0), walking from its
                        ' start toward its end. The 0 argument marks the start side; the end side
                        ' passes 1 and swaps the points.
                        isMatch = FindPolygonSurfaceHits(g, h, 0, g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, g0(0, 0).ENX, g0(0, 0).ENY, g0(0, 0).ENZ, pl_group, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D)
                    Else
                        isMatch = FindNearestPlaneHits(g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, g0(0, 0).ENX, g0(0, 0).ENY, g0(0, 0).ENZ, pl_group, pl_end_type, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D)
                    End If

                    ' ew_chuTeityaku is indexed by bar, from 1; slot 0 is unused.
                    ReDim ew_chuTeityaku(CInt(g0(seg, 0).STX))
                    ' In La2010 mode the continuation bits are rebuilt from the left neighbour's
                    ' settings and the checks below. Otherwise they are taken from each bar's Flg
                    ' as it stands.
                    If Detail3D.IsLa2010Mode Then
                        ym1Kei = 0
                        ym2Kei = 0
                        ym3Kei = 0
                        yd1Kei = 0
                        yd2Kei = 0
                        yd3Kei = 0
                        ' With no linked left neighbour, leftSta is still the instance made at the
                        ' top, and its RTEK counts set the caps.
                        yl1awase = leftSta.RTEK.u1futo + leftSta.RTEK.u1hoso
                        yl2awase = leftSta.RTEK.u2futo + leftSta.RTEK.u2hoso
                        yl3awase = leftSta.RTEK.u3futo + leftSta.RTEK.u3hoso
                        yh1awase = leftSta.RTEK.d1futo + leftSta.RTEK.d1hoso
                        yh2awase = leftSta.RTEK.d2futo + leftSta.RTEK.d2hoso
                        yh3awase = leftSta.RTEK.d3futo + leftSta.RTEK.d3hoso
                        ' In La2010 mode the first N bars of each layer are flagged as continuing,
                        ' where N is the neighbour's futo + hoso count for that layer. Example:
                        ' u1futo 2 and u1hoso 1 flag the first three bars with layer type 1. Any
                        ' mismatch checked below clears the flag again.
                        For i As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            ' VB Mod keeps the sign, so a Typ of -13 gives -3. Positive values 1
                            ' to 3 are upper layers (nPosGhc), and negative values -1 to -3 are
                            ' lower layers (nPosMGhc).
                            Rtype = g0(seg, i).Typ Mod 10
                            ' Each bar starts with no bits, and only its layer counter can set bit
                            ' 2.
                            ew_chuTeityaku(i) = 0

                            ' The counters run in bar order within each layer, so the bars that
                            ' continue are the first ones of that layer in g0.
                            Select Case Rtype
                                Case 1
                                    ym1Kei += 1
                                    If ym1Kei <= yl1awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 2
                                    End If
                                Case 2
                                    ym2Kei += 1
                                    If ym2Kei <= yl2awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 2
                                    End If
                                Case 3
                                    ym3Kei += 1
                                    If ym3Kei <= yl3awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 2
                                    End If
                                Case -1
                                    yd1Kei += 1
                                    If yd1Kei <= yh1awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 2
                                    End If
                                Case -2
                                    yd2Kei += 1
                                    If yd2Kei <= yh2awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 2
                                    End If
                                Case -3
                                    yd3Kei += 1
                                    If yd3Kei <= yh3awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 2
                                    End If
                            End Select

                            ' Every check from here on can only clear the bit, so a bar continues
                            ' only if all of them pass.
                            If Math.Sign(Rtype) > 0 Then
                                ' Upper bars continue only when both girders have the same Level.
                                If FileFormat.GirderGroupHatch.Level <> leftHai.Level Then
                                    ew_chuTeityaku(i) = 0
                                End If
                            ElseIf Math.Sign(Rtype) < 0 Then
                                ' Lower bars continue only when the bottoms line up: level plus
                                ' this girder's left deck depth must equal the neighbour's level
                                ' plus its right deck depth.
                                If FileFormat.GirderGroupHatch.Level + FileFormat.GirderGroupSettings.LeftDeckDepth <> leftHai.Level + leftSta.RightDeckDepth Then
                                    ew_chuTeityaku(i) = 0
                                End If
                            End If

                            ' YoriRC.T and YoriRC.S must both match for any bar, upper or lower,
                            ' to continue.
                            If FileFormat.GirderGroupHatch.YoriRC.T <> leftHai.YoriRC.T Then
                                ew_chuTeityaku(i) = 0
                            End If

                            If FileFormat.GirderGroupHatch.YoriRC.S <> leftHai.YoriRC.S Then
                                ew_chuTeityaku(i) = 0
                            End If

                            If Rtype < 0 Then
                                ' A lower bar also needs this girder's centre and left deck depths
                                ' to be equal.
                                If FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.LeftDeckDepth Then
                                    ew_chuTeityaku(i) = 0
                                End If

                                ' The flag is cleared only when both fail: this girder's left
                                ' depth differs from the neighbour's right depth, and the
                                ' neighbour's own centre and right depths differ.
                                If Not (FileFormat.GirderGroupSettings.LeftDeckDepth = leftSta.RightDeckDepth) And Not (leftSta.CenterDeckDepth = leftSta.RightDeckDepth) Then
                                    ew_chuTeityaku(i) = 0
                                End If
                            End If
                        Next
                    Else
                        ' Outside La2010 mode, bit 2 already set in a bar's Flg keeps it out of
                        ' the layout in the same way.
                        For i As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            ew_chuTeityaku(i) = g0(seg, i).Flg
                        Next
                    End If

                    ' maxUpper and maxLower become the deepest upper and lower layers among the
                    ' bars with bit 2 clear. Both stay 0 when every bar continues.
                    maxUpper = 0
                    maxLower = 0

                    For i As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                        ' Bars flagged in ew_chuTeityaku with bit 2 continue into the left
                        ' neighbour. They are left out of the layer count and the spacing, so only
                        ' anchored bars take room in the support.
                        If (ew_chuTeityaku(i) And 2) = 0 Then
                            Rtype = g0(seg, i).Typ Mod 10
                            If Rtype > 0 Then
                                If maxUpper < Rtype Then
                                    maxUpper = Rtype
                                End If
                            ElseIf maxLower < Math.Abs(Rtype) Then
                                maxLower = Math.Abs(Rtype)
                            End If
                        End If
                    Next

                    ' kk is the deepest layer index among anchored bars, upper or lower. If every
                    ' bar is flagged, kk is 0 and the placement loops do nothing.
                    kk = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))

                    ' Slot 0 of these arrays is unused; layers run from 1 to kk.
                    ReDim nPosGhc(kk)
                    ReDim nFlgGhc(kk)
                    ReDim nPosMGhc(kk)
                    ReDim nFlgMGhc(kk)
                    ReDim nAsiGhc(kk)
                    ReDim nAsiMGhc(kk)

                    ' maxKeiL is taken over all bars of the segment, continuing or not, while nAsi
                    ' records only the bars that stay.
                    maxKeiL = 0

                    For i As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                        If maxKeiL < g0(seg, i).Kei Then
                            maxKeiL = g0(seg, i).Kei
                        End If
                        If (ew_chuTeityaku(i) And 2) = 0 Then
                            kk = g0(seg, i).Typ Mod 10
                            If kk > 0 Then
                                ' When several anchored bars share a layer, the last one's Kei is
                                ' the one kept.
                                nAsiGhc(kk) = g0(seg, i).Kei
                            Else
                                nAsiMGhc(Math.Abs(kk)) = g0(seg, i).Kei
                            End If
                        End If
                    Next

                    If Detail3D.IsLa2010Mode Then
                        ' The La value is taken for the largest Kei in the segment, named as "D"
                        ' plus the number.
                        spanIdx = sz - 1
                        ' GetLaValue takes the 0-based span column, the settings file name, the
                        ' direction and a bar name built from the largest Kei. For example,
                        ' maxKeiL 25 gives "D25".
                        leftLa = Detail3D.GetLaValue(spanIdx, StaFile, long_dir, "D" & maxKeiL.ToString())
                    End If

                    ' kk is recomputed because the loop above reused it to hold each bar's Typ Mod
                    ' 10.
                    kk = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))
                    ' nL is the axis start and nM its direction, so both faces are cut with the
                    ' whole girder axis rather than with a single bar.
                    nLx = g0(0, 0).STX
                    nLy = g0(0, 0).STY
                    nLz = g0(0, 0).STZ
                    nMx = g0(0, 0).ENX - g0(0, 0).STX
                    nMy = g0(0, 0).ENY - g0(0, 0).STY
                    nMz = g0(0, 0).ENZ - g0(0, 0).STZ

                    CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nLx + nMx, nLy + nMy, nLz + nMz, face2X, face2Y, face2Z, face2D, KeisanX, KeisanY, KeisanZ)
                    CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nLx + nMx, nLy + nMy, nLz + nMz, face1X, face1Y, face1Z, face1D, mstX1, mstY1, mstZ1)

                    ' leftSpan is the distance along the girder axis between its crossings with
                    ' face1 and face2. Example: crossings at x 0 and x 600 give 600, a quarter
                    ' point of 150.
                    leftSpan = Math.Sqrt((KeisanX - mstX1) ^ 2.0 + (KeisanY - mstY1) ^ 2.0 + (KeisanZ - mstZ1) ^ 2.0)

                    '鉄筋の間隔
                    tetuKankaku = MapDimension(maxKeiL)
                    ' minn is the edge limit for the last bar in the spacing check.
                    minn = 150.0
                    '鉄筋クリアランス
                    clearance = 5.0

                    ' Bars are stacked inward from the quarter point of the support depth, highest
                    ' layer first, lower before upper within a layer. Each bar after the first
                    ' also steps back by the largest Kei. At most two passes run: the first uses
                    ' the mapped spacing, and the second uses a spacing recomputed to fit.
                    For recCount As Integer = 1 To 2
                        ' barCount counts layers placed, not bars. An upper layer and a lower
                        ' layer with the same number count separately.
                        barCount = 0
                        ' tPos starts at a quarter of leftSpan and only decreases. Each stored
                        ' position later puts the bend plane leftSpan - |position| from the bar
                        ' start, so a smaller position puts the bend further along the bar.
                        tPos = 0.25 * leftSpan
                        sw_t = True

                        ' Layers go from kk down to 1. Within a layer number, the lower layer is
                        ' placed before the upper one.
                        For Rtype = kk To 1 Step -1
                            If nAsiMGhc(Rtype) > 0 Then
                                If Not sw_t Then
                                    ' tPos steps back by maxKeiL before every layer except the
                                    ' first of the pass.
                                    tPos -= maxKeiL
                                End If
                                ' The stored position is the bar centre, half the bar's Kei beyond
                                ' the running edge tPos.
                                nPosMGhc(Rtype) = tPos + nAsiMGhc(Rtype) / 2.0
                                tPos -= tetuKankaku
                                barCount += 1
                                sw_t = False
                            End If

                            If nAsiGhc(Rtype) > 0 Then
                                If Not sw_t Then
                                    tPos -= maxKeiL
                                End If
                                nPosGhc(Rtype) = tPos + nAsiGhc(Rtype) / 2.0
                                tPos -= tetuKankaku
                                barCount += 1
                                sw_t = False
                            End If
                        Next

                        ' tPos + spacing is the edge of the last bar placed, since the final step
                        ' is undone. If it stays at or above minn the layout fits and the spacing
                        ' is kept.
                        If Not (tPos + tetuKankaku < minn) Then
                            Exit For
                        End If

                        ' When even zero spacing cannot keep clear of minn, the fallback is a 5
                        ' clearance, dropped to 0 if it would pass the support face. Example:
                        ' quarter 150, three Kei 25 bars: 150 - 150 - 50 < 0, so the spacing is 5,
                        ' and it is kept because 150 - 50 - 10 = 90 > 0.
                        If 0.25 * leftSpan - minn - CDbl(maxKeiL) * (barCount - 1) < 0.0 Then
                            tetuKankaku = clearance
                            If Not (0.25 * leftSpan - CDbl(maxKeiL) * (barCount - 1) - clearance * (barCount - 1) > 0.0) Then
                                tetuKankaku = 0.0
                            End If
                        Else
                            ' This spacing puts the last bar's edge exactly on minn in the second
                            ' pass. Example: leftSpan 800 gives a start of 200. Three Kei 25 bars
                            ' at a first spacing of 50 end at 50, which is under 150, so the
                            ' spacing becomes (200 - 150 - 25*2)/2 = 0. The second pass then puts
                            ' bar centres at 212.5, 187.5 and 162.5.
                            tetuKankaku = (0.25 * leftSpan - minn - CDbl(maxKeiL) * (barCount - 1)) / (barCount - 1)
                        End If
                    Next

                    If Detail3D.IsLa2010Mode Then
                        ' The quarter-point positions are replaced here for every layer that has
                        ' an anchored bar. The first layout still sized the arrays, and the step
                        ' becomes the larger bar size.
                        tetuKankaku = Detail3D.ToLargerBarSize(maxKeiL)
                        ' ks starts as leftLa times the largest Kei and is raised to three
                        ' quarters of the span when shorter.
                        ks = leftLa * maxKeiL
                        If ks < 0.75 * leftSpan Then
                            ks = 0.75 * leftSpan
                        End If
                        ' The La2010 layout starts at span - ks, where ks is the larger of La *
                        ' Kei and three quarters of the span, plus half the larger bar size.
                        ' Example: span 800, La 20, Kei 25: 500 < 600, so ks is 600 and the first
                        ' bar sits at 200 + half the larger size.
                        tPos = leftSpan - ks
                        tPos += Detail3D.ToLargerBarSize(maxKeiL) / 2.0
                        ' lastPos follows tPos after each placed layer. If it still equals
                        ' startPos after the loop, no layer was placed in this pass.
                        lastPos = tPos
                        startPos = tPos
                        sw_t = True

                        For Rtype = kk To 1 Step -1
                            If nAsiMGhc(Rtype) > 0 Then
                                ' The stored value here is the running position itself, not
                                ' shifted by half a Kei as in the quarter-point layout.
                                nPosMGhc(Rtype) = tPos
                                tPos -= tetuKankaku
                                lastPos = tPos
                                sw_t = False
                                ' The nFlg arrays mark the layers placed here, so the later loop
                                ' skips them.
                                nFlgMGhc(Rtype) = True
                            End If
                            If nAsiGhc(Rtype) > 0 Then
                                nPosGhc(Rtype) = tPos
                                tPos -= tetuKankaku
                                lastPos = tPos
                                sw_t = False
                                nFlgGhc(Rtype) = True
                            End If
                        Next

                        ' The layer count is taken again over all bars, this time including the
                        ' bars flagged as continuing.
                        maxUpper = 0
                        maxLower = 0
                        For t As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            Rtype = g0(seg, t).Typ Mod 10
                            If Rtype > 0 Then
                                If maxUpper < Rtype Then
                                    maxUpper = Rtype
                                End If
                            ElseIf maxLower < Math.Abs(Rtype) Then
                                maxLower = Math.Abs(Rtype)
                            End If
                        Next
                        Rtype = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))

                        ' The arrays were sized for anchored bars only. They grow to the deepest
                        ' layer of all bars, so the continuing bars can be placed too; ReDim
                        ' Preserve keeps the positions already set.
                        If kk < Rtype Then
                            ReDim Preserve nPosGhc(Rtype)
                            ReDim Preserve nPosMGhc(Rtype)
                            ReDim Preserve nFlgGhc(Rtype)
                            ReDim Preserve nFlgMGhc(Rtype)
                            ReDim Preserve nAsiGhc(Rtype)
                            ReDim Preserve nAsiMGhc(Rtype)
                        End If

                        ' nAsi is now filled from every bar, including flagged ones. nFlg keeps
                        ' the placed layers from being placed twice.
                        For t As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            If maxKeiL < g0(seg, t).Kei Then
                                maxKeiL = g0(seg, t).Kei
                            End If
                            kk = g0(seg, t).Typ Mod 10
                            If kk > 0 Then
                                nAsiGhc(kk) = g0(seg, t).Kei
                            Else
                                nAsiMGhc(Math.Abs(kk)) = g0(seg, t).Kei
                            End If
                        Next

                        ' kk now covers every layer present in the segment, whether or not its
                        ' bars continue.
                        kk = Rtype
                        tPos = lastPos
                        ' If no bar was placed, maxKeiL is added back, so the subtraction in the
                        ' loop below lands the first remaining bar on startPos.
                        If lastPos = startPos Then
                            tPos += maxKeiL
                        End If

                        ' Bars not yet placed go after the last placed position, each one Kei
                        ' further in and then one spacing.
                        For Rtype = kk To 1 Step -1
                            ' A layer is placed here only if it holds a bar and was not placed
                            ' before. These are the layers with no anchored bar, so all their bars
                            ' continue.
                            If nAsiMGhc(Rtype) > 0 AndAlso Not nFlgMGhc(Rtype) Then
                                tPos -= maxKeiL
                                nPosMGhc(Rtype) = tPos
                                tPos -= tetuKankaku
                            End If
                            If nAsiGhc(Rtype) > 0 AndAlso Not nFlgGhc(Rtype) Then
                                tPos -= maxKeiL
                                nPosGhc(Rtype) = tPos
                                tPos -= tetuKankaku
                            End If
                        Next
                    End If

                    ' leftFits starts True and, in La2010 mode, stays True for the whole segment.
                    leftFits = True
                    ' This fit test runs outside La2010 mode only. If any anchored bar's bend
                    ' point, taken leftSpan - |position| along the bar, falls outside the support
                    ' polygon (result -1), all bars of this end bend along face2 instead.
                    If Not Detail3D.IsLa2010Mode Then
                        For t As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            ' The test reads Flg, not ew_chuTeityaku. Outside La2010 mode the two
                            ' hold the same bits.
                            If (g0(seg, t).Flg And 2) = 0 Then
                                nLx = g0(seg, t).STX
                                nLy = g0(seg, t).STY
                                nLz = g0(seg, t).STZ
                                nEx = g0(seg, t).ENX
                                nEy = g0(seg, t).ENY
                                nEz = g0(seg, t).ENZ
                                kk = g0(seg, t).Typ Mod 10
                                If kk > 0 Then
                                    rebarPos = nPosGhc(kk)
                                Else
                                    rebarPos = nPosMGhc(Math.Abs(kk))
                                End If
                                CoordTool.CalcMove3D(nLx, nLy, nLz, nEx, nEy, nEz, nLx, nLy, nLz, leftSpan - Math.Abs(rebarPos), movX, movY, movZ)
                                ' Only X and Y go to ClassifyPointInPolygon, so the fit is judged
                                ' in plan.
                                If pl_group <> 0 AndAlso ClassifyPointInPolygon(pl_group, movX, movY) = -1 Then
                                    leftFits = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                '右端の配筋位置
                If pr_group <> 0 AndAlso seg = g0(0, 0).Kei Then
                    useEndPoint = False
                    isMatch = False
                    If JobData.PolygonArray(pr_group).LineID = CadLineID.RharID Then
                        ' The 1 argument marks the end side. The axis end points are swapped, so
                        ' the faces are found walking from ENX toward STX.
                        isMatch = FindPolygonSurfaceHits(g, h, 1, g0(0, 0).ENX, g0(0, 0).ENY, g0(0, 0).ENZ, g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, pr_group, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D)
                    Else
                        isMatch = FindNearestPlaneHits(g0(0, 0).ENX, g0(0, 0).ENY, g0(0, 0).ENZ, g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, pr_group, pr_end_type, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D)
                    End If

                    ReDim ew_chuTeityaku(CInt(g0(seg, 0).STX))
                    If Detail3D.IsLa2010Mode Then
                        ym1Kei = 0
                        ym2Kei = 0
                        ym3Kei = 0
                        yd1Kei = 0
                        yd2Kei = 0
                        yd3Kei = 0
                        ' rightSta, the right neighbour's settings, supplies the per-layer caps.
                        yl1awase = rightSta.RTEK.u1futo + rightSta.RTEK.u1hoso
                        yl2awase = rightSta.RTEK.u2futo + rightSta.RTEK.u2hoso
                        yl3awase = rightSta.RTEK.u3futo + rightSta.RTEK.u3hoso
                        yh1awase = rightSta.RTEK.d1futo + rightSta.RTEK.d1hoso
                        yh2awase = rightSta.RTEK.d2futo + rightSta.RTEK.d2hoso
                        yh3awase = rightSta.RTEK.d3futo + rightSta.RTEK.d3hoso
                        For i As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            Rtype = g0(seg, i).Typ Mod 10
                            ew_chuTeityaku(i) = 0

                            Select Case Rtype
                                Case 1
                                    ym1Kei += 1
                                    If ym1Kei <= yl1awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 4
                                    End If
                                Case 2
                                    ym2Kei += 1
                                    If ym2Kei <= yl2awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 4
                                    End If
                                Case 3
                                    ym3Kei += 1
                                    If ym3Kei <= yl3awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 4
                                    End If
                                Case -1
                                    yd1Kei += 1
                                    If yd1Kei <= yh1awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 4
                                    End If
                                Case -2
                                    yd2Kei += 1
                                    If yd2Kei <= yh2awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 4
                                    End If
                                Case -3
                                    yd3Kei += 1
                                    If yd3Kei <= yh3awase Then
                                        ew_chuTeityaku(i) = ew_chuTeityaku(i) Or 4
                                    End If
                            End Select

                            If Math.Sign(Rtype) > 0 Then
                                If FileFormat.GirderGroupHatch.Level <> rightHai.Level Then
                                    ew_chuTeityaku(i) = 0
                                End If
                            ElseIf Math.Sign(Rtype) < 0 Then
                                ' For lower bars the sum pairs this girder's right deck depth with
                                ' the neighbour's left deck depth.
                                If FileFormat.GirderGroupHatch.Level + FileFormat.GirderGroupSettings.RightDeckDepth <> rightHai.Level + rightSta.LeftDeckDepth Then
                                    ew_chuTeityaku(i) = 0
                                End If
                            End If

                            If FileFormat.GirderGroupHatch.YoriRC.T <> rightHai.YoriRC.T Then
                                ew_chuTeityaku(i) = 0
                            End If

                            If FileFormat.GirderGroupHatch.YoriRC.S <> rightHai.YoriRC.S Then
                                ew_chuTeityaku(i) = 0
                            End If

                            If Rtype < 0 Then
                                ' A lower bar also needs this girder's centre and right deck
                                ' depths to be equal.
                                If FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.RightDeckDepth Then
                                    ew_chuTeityaku(i) = 0
                                End If

                                ' The bit is cleared only when both fail: this girder's right
                                ' depth differs from the neighbour's left depth, and the
                                ' neighbour's centre and left depths differ.
                                If Not (FileFormat.GirderGroupSettings.RightDeckDepth = rightSta.LeftDeckDepth) And Not (rightSta.CenterDeckDepth = rightSta.LeftDeckDepth) Then
                                    ew_chuTeityaku(i) = 0
                                End If
                            End If
                        Next
                    Else
                        For i As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            ew_chuTeityaku(i) = g0(seg, i).Flg
                        Next
                    End If

                    maxUpper = 0
                    maxLower = 0

                    For i As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                        If (ew_chuTeityaku(i) And 4) = 0 Then
                            Rtype = g0(seg, i).Typ Mod 10
                            If Rtype > 0 Then
                                If maxUpper < Rtype Then
                                    maxUpper = Rtype
                                End If
                            ElseIf maxLower < Math.Abs(Rtype) Then
                                maxLower = Math.Abs(Rtype)
                            End If
                        End If
                    Next

                    kk = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))

                    ReDim nPosGhcR(kk)
                    ReDim nFlgGhcR(kk)
                    ReDim nPosMGhcR(kk)
                    ReDim nFlgMGhcR(kk)
                    ReDim nAsiGhcR(kk)
                    ReDim nAsiMGhcR(kk)

                    maxKeiR = 0

                    For i As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                        If maxKeiR < g0(seg, i).Kei Then
                            maxKeiR = g0(seg, i).Kei
                        End If
                        If (ew_chuTeityaku(i) And 4) = 0 Then
                            kk = g0(seg, i).Typ Mod 10
                            If kk > 0 Then
                                nAsiGhcR(kk) = g0(seg, i).Kei
                            Else
                                nAsiMGhcR(Math.Abs(kk)) = g0(seg, i).Kei
                            End If
                        End If
                    Next

                    If Detail3D.IsLa2010Mode Then
                        spanIdx = sz - 1
                        ' The right La value is looked up in the same way, for the largest Kei of
                        ' the last segment.
                        rightLa = Detail3D.GetLaValue(spanIdx, StaFile, long_dir, "D" & maxKeiR.ToString())
                    End If

                    kk = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))
                    ' nL is the axis end, and nM points back toward the axis start, so rightSpan
                    ' is measured from the end.
                    nLx = g0(0, 0).ENX
                    nLy = g0(0, 0).ENY
                    nLz = g0(0, 0).ENZ
                    nMx = g0(0, 0).STX - g0(0, 0).ENX
                    nMy = g0(0, 0).STY - g0(0, 0).ENY
                    nMz = g0(0, 0).STZ - g0(0, 0).ENZ

                    CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nLx + nMx, nLy + nMy, nLz + nMz, face2X, face2Y, face2Z, face2D, KeisanX, KeisanY, KeisanZ)
                    CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nLx + nMx, nLy + nMy, nLz + nMz, face1X, face1Y, face1Z, face1D, mstX1, mstY1, mstZ1)

                    rightSpan = Math.Sqrt((KeisanX - mstX1) ^ 2.0 + (KeisanY - mstY1) ^ 2.0 + (KeisanZ - mstZ1) ^ 2.0)

                    '鉄筋の間隔
                    tetuKankakuR = MapDimension(maxKeiR)
                    minn = 150.0
                    '鉄筋クリアランス
                    clearanceR = 5.0

                    ' The two-pass step search repeats the start-side rules with rightSpan,
                    ' tetuKankakuR, clearanceR and maxKeiR.
                    For recCount As Integer = 1 To 2
                        barCount = 0
                        tPos = 0.25 * rightSpan
                        sw_t = True

                        For Rtype = kk To 1 Step -1
                            If nAsiMGhcR(Rtype) > 0 Then
                                If Not sw_t Then
                                    tPos -= maxKeiR
                                End If
                                nPosMGhcR(Rtype) = tPos + nAsiMGhcR(Rtype) / 2.0
                                tPos -= tetuKankakuR
                                barCount += 1
                                sw_t = False
                            End If

                            If nAsiGhcR(Rtype) > 0 Then
                                If Not sw_t Then
                                    tPos -= maxKeiR
                                End If
                                nPosGhcR(Rtype) = tPos + nAsiGhcR(Rtype) / 2.0
                                tPos -= tetuKankakuR
                                barCount += 1
                                sw_t = False
                            End If
                        Next

                        If Not (tPos + tetuKankakuR < minn) Then
                            Exit For
                        End If

                        If 0.25 * rightSpan - minn - CDbl(maxKeiR) * (barCount - 1) < 0.0 Then
                            tetuKankakuR = clearanceR
                            If Not (0.25 * rightSpan - CDbl(maxKeiR) * (barCount - 1) - clearanceR * (barCount - 1) > 0.0) Then
                                tetuKankakuR = 0.0
                            End If
                        Else
                            tetuKankakuR = (0.25 * rightSpan - minn - CDbl(maxKeiR) * (barCount - 1)) / (barCount - 1)
                        End If
                    Next

                    If Detail3D.IsLa2010Mode Then
                        ' The end-side La2010 layout uses the start-side rules with rightLa,
                        ' rightSpan and maxKeiR.
                        tetuKankakuR = Detail3D.ToLargerBarSize(maxKeiR)
                        ks = rightLa * maxKeiR
                        If ks < 0.75 * rightSpan Then
                            ks = 0.75 * rightSpan
                        End If
                        tPos = rightSpan - ks
                        tPos += Detail3D.ToLargerBarSize(maxKeiR) / 2.0
                        lastPos = tPos
                        startPos = tPos
                        sw_t = True

                        For Rtype = kk To 1 Step -1
                            If nAsiMGhcR(Rtype) > 0 Then
                                nPosMGhcR(Rtype) = tPos
                                tPos -= tetuKankakuR
                                lastPos = tPos
                                sw_t = False
                                nFlgMGhcR(Rtype) = True
                            End If
                            If nAsiGhcR(Rtype) > 0 Then
                                nPosGhcR(Rtype) = tPos
                                tPos -= tetuKankakuR
                                lastPos = tPos
                                sw_t = False
                                nFlgGhcR(Rtype) = True
                            End If
                        Next

                        maxUpper = 0
                        maxLower = 0
                        For t As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            Rtype = g0(seg, t).Typ Mod 10
                            If Rtype > 0 Then
                                If maxUpper < Rtype Then
                                    maxUpper = Rtype
                                End If
                            ElseIf maxLower < Math.Abs(Rtype) Then
                                maxLower = Math.Abs(Rtype)
                            End If
                        Next
                        Rtype = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))

                        If kk < Rtype Then
                            ReDim Preserve nPosGhcR(Rtype)
                            ReDim Preserve nPosMGhcR(Rtype)
                            ReDim Preserve nFlgGhcR(Rtype)
                            ReDim Preserve nFlgMGhcR(Rtype)
                            ReDim Preserve nAsiGhcR(Rtype)
                            ReDim Preserve nAsiMGhcR(Rtype)
                        End If

                        For t As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            If maxKeiR < g0(seg, t).Kei Then
                                maxKeiR = g0(seg, t).Kei
                            End If
                            kk = g0(seg, t).Typ Mod 10
                            If kk > 0 Then
                                nAsiGhcR(kk) = g0(seg, t).Kei
                            Else
                                nAsiMGhcR(Math.Abs(kk)) = g0(seg, t).Kei
                            End If
                        Next

                        kk = Rtype
                        tPos = lastPos
                        If lastPos = startPos Then
                            tPos += maxKeiR
                        End If

                        For Rtype = kk To 1 Step -1
                            ' Layers whose bars all continue go after the last placed position,
                            ' each one maxKeiR further in.
                            If nAsiMGhcR(Rtype) > 0 AndAlso Not nFlgMGhcR(Rtype) Then
                                tPos -= maxKeiR
                                nPosMGhcR(Rtype) = tPos
                                tPos -= tetuKankakuR
                            End If
                            If nAsiGhcR(Rtype) > 0 AndAlso Not nFlgGhcR(Rtype) Then
                                tPos -= maxKeiR
                                nPosGhcR(Rtype) = tPos
                                tPos -= tetuKankakuR
                            End If
                        Next
                    End If

                    ' rightFits starts True and, in La2010 mode, stays True for the whole segment.
                    rightFits = True
                    If Not Detail3D.IsLa2010Mode Then
                        For t As Integer = 1 To CInt(g0(seg, 0).STX) Step 1
                            If (g0(seg, t).Flg And 4) = 0 Then
                                ' nL is the bar end and nE its start, so rightSpan - |position| is
                                ' measured from the bar end.
                                nLx = g0(seg, t).ENX
                                nLy = g0(seg, t).ENY
                                nLz = g0(seg, t).ENZ
                                nEx = g0(seg, t).STX
                                nEy = g0(seg, t).STY
                                nEz = g0(seg, t).STZ
                                kk = g0(seg, t).Typ Mod 10
                                If kk > 0 Then
                                    rebarPos = nPosGhcR(kk)
                                Else
                                    rebarPos = nPosMGhcR(Math.Abs(kk))
                                End If
                                CoordTool.CalcMove3D(nLx, nLy, nLz, nEx, nEy, nEz, nLx, nLy, nLz, rightSpan - Math.Abs(rebarPos), movX, movY, movZ)
                                If pr_group <> 0 AndAlso ClassifyPointInPolygon(pr_group, movX, movY) = -1 Then
                                    rightFits = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If

                ' The per-bar trim below may change leftFits and rightFits. Each bar starts again
                ' from the segment-wide result.
                leftFitsSaved = leftFits
                rightFitsSaved = rightFits

                ' Each bar is taken through its start side and then its end side. The start side
                ' affects the end side only through Flg bits and trimmed coordinates.
                For bar As Integer = 1 To CInt(g0(seg, 0).STX)
                    leftFits = leftFitsSaved
                    rightFits = rightFitsSaved
                    ' leftDone starts False for every bar. Only a lap, a degenerate bar, an exact
                    ' horizontal match or a straight La2010 anchorage sets it.
                    leftDone = False

                    '----- 始点側 -----
                    If (g0(seg, bar).Flg And 2) = 0 And pl_group <> 0 Then
                        useEndPoint = False
                        isMatch = False
                        ' The faces are searched again for each bar, because the bend code moves
                        ' face2D and the per-bar search may replace both planes.
                        If JobData.PolygonArray(pl_group).LineID = CadLineID.RharID Then
                            isMatch = FindPolygonSurfaceHits(g, h, 0, g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, g0(0, 0).ENX, g0(0, 0).ENY, g0(0, 0).ENZ, pl_group, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D)
                        Else
                            isMatch = FindNearestPlaneHits(g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, g0(0, 0).ENX, g0(0, 0).ENY, g0(0, 0).ENZ, pl_group, pl_end_type, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D)
                        End If
                        ' The per-bar plane search below overwrites the faces. These copies
                        ' restore the girder-axis result when that search fails.
                        keepF1X = face1X
                        keepF1Y = face1Y
                        keepF1Z = face1Z
                        keepF1D = face1D
                        keepF2X = face2X
                        keepF2Y = face2Y
                        keepF2Z = face2Z
                        keepF2D = face2D

                        ' Only the first segment meets the left support; later segments join or
                        ' extend from the previous segment.
                        If seg = 1 Then
                            ' nL is the bar start and nE its end. The trim below may move nL.
                            nLx = g0(seg, bar).STX
                            nLy = g0(seg, bar).STY
                            nLz = g0(seg, bar).STZ
                            nEx = g0(seg, bar).ENX
                            nEy = g0(seg, bar).ENY
                            nEz = g0(seg, bar).ENZ

                            If Not Detail3D.IsLa2010Mode Then
                                ' If this bar's own line meets face1 outside the end box
                                ' (tolerance 30), the planes are searched again from the bar
                                ' itself. On success the start is trimmed to the new face1 and the
                                ' fit test is repeated for this bar.
                                If CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nEx, nEy, nEz, face1X, face1Y, face1Z, face1D, vX, vY, vZ) <> -1 AndAlso Not IsPointInsideBox(vX, vY, vZ, pl_end_type, 30) Then
                                    ' If the search from the bar itself fails, the girder-axis
                                    ' planes are put back and the start stays where it is.
                                    If Not FindNearestPlaneHits(nLx, nLy, nLz, nEx, nEy, nEz, pl_group, pl_end_type, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D) Then
                                        face1X = keepF1X
                                        face1Y = keepF1Y
                                        face1Z = keepF1Z
                                        face1D = keepF1D
                                        face2X = keepF2X
                                        face2Y = keepF2Y
                                        face2Z = keepF2Z
                                        face2D = keepF2D
                                    ElseIf CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nEx, nEy, nEz, face1X, face1Y, face1Z, face1D, vX, vY, vZ) <> -1 Then
                                        ' The trimmed start is written into g0, so every later
                                        ' read of this bar in the method sees it, the end side
                                        ' included.
                                        g0(seg, bar).STX = vX
                                        g0(seg, bar).STY = vY
                                        g0(seg, bar).STZ = vZ
                                        nLx = vX
                                        nLy = vY
                                        nLz = vZ
                                        ' leftFits is worked out again for this bar alone. It
                                        ' replaces the segment's result until the next bar
                                        ' restores it.
                                        leftFits = True
                                        kk = g0(seg, bar).Typ Mod 10
                                        If kk > 0 Then
                                            rebarPos = nPosGhc(kk)
                                        Else
                                            rebarPos = nPosMGhc(Math.Abs(kk))
                                        End If
                                        CoordTool.CalcMove3D(nLx, nLy, nLz, nEx, nEy, nEz, nLx, nLy, nLz, leftSpan - Math.Abs(rebarPos), movX, movY, movZ)
                                        If pl_group <> 0 AndAlso ClassifyPointInPolygon(pl_group, movX, movY) = -1 Then
                                            leftFits = False
                                        End If
                                    End If
                                End If
                            ElseIf FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.LeftDeckDepth Then
                                leftFits = False
                            End If

                            '接続する梁の主筋と継手で結ぶ
                            If mhanchiHaiRec <> 0 Then
                                isMatch = True
                                ' No lap is made when either girder's settings come from CGGSTA or
                                ' CFGSTA, or when no supporting polygon was found at this end.
                                If StaFile = "CGGSTA" OrElse StaFile = "CFGSTA" Then
                                    isMatch = False
                                ElseIf mHaiFile = "CGGSTA" OrElse mHaiFile = "CFGSTA" Then
                                    isMatch = False
                                End If
                                If pl_group = 0 Then
                                    isMatch = False
                                End If
                                If isMatch Then
                                    ' d runs from the start, possibly trimmed, to the bar end.
                                    ' Only its zero tests are used.
                                    dX = g0(seg, bar).ENX - nLx
                                    dY = g0(seg, bar).ENY - nLy
                                    dZ = g0(seg, bar).ENZ - nLz
                                    ' A zero-length bar, or one with no horizontal run, takes no
                                    ' lap and no bend. leftDone skips both, but bit 2 stays clear.
                                    If (Math.Abs(dX) < 0.00001 And Math.Abs(dY) < 0.00001 And Math.Abs(dZ) < 0.00001) OrElse Math.Sqrt(dX * dX + dY * dY) < 0.00001 Then
                                        leftDone = True
                                    Else
                                        ' v is the girder axis, from start to end.
                                        vX = g0(0, 0).ENX - g0(0, 0).STX
                                        vY = g0(0, 0).ENY - g0(0, 0).STY
                                        vZ = g0(0, 0).ENZ - g0(0, 0).STZ
                                        ' With a zero-length axis the cross products below would
                                        ' vanish. A 0.01 nudge along long_dir keeps the frame
                                        ' defined.
                                        If Math.Abs(vX) < 0.00001 And Math.Abs(vY) < 0.00001 And Math.Abs(vZ) < 0.00001 Then
                                            Select Case long_dir
                                                Case 0
                                                    vX = 0.01
                                                Case 1
                                                    vY = 0.01
                                            End Select
                                        End If
                                        ' u starts vertical. n = u x v is horizontal and
                                        ' perpendicular to the axis, and u = v x n then gives the
                                        ' upward direction perpendicular to the axis. Example: an
                                        ' axis along X gives n along Y and u along Z.
                                        uX = 0.0
                                        uY = 0.0
                                        uZ = 1000.0
                                        nMx = uY * vZ - uZ * vY
                                        nMy = uZ * vX - uX * vZ
                                        nMz = uX * vY - uY * vX
                                        uX = vY * nMz - vZ * nMy
                                        uY = vZ * nMx - vX * nMz
                                        uZ = vX * nMy - vY * nMx
                                        ReDim uvnMat(4, 4)
                                        ReDim invMat(4, 4)
                                        CoordTool.CalcUVNMatrix(nMx, nMy, nMz, uX, uY, uZ, g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, uvnMat)
                                        ' The left neighbour's last segment is searched, because
                                        ' its ends meet this girder's start.
                                        hanchiIdx = gmhanchiarry(0, 0).Kei
                                        ' nearIdx 0 means that no candidate qualified. minDist
                                        ' starts at Double.MaxValue, so the first candidate found
                                        ' always becomes the nearest.
                                        nearIdx = 0
                                        minDist = Double.MaxValue
                                        ' base is where this bar's line meets face2. It is the
                                        ' reference point for choosing a candidate and for testing
                                        ' it.
                                        CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nEx, nEy, nEz, face2X, face2Y, face2Z, face2D, baseX, baseY, baseZ)
                                        ' gmhanchiarry is filled only when mhanchiHaiRec is
                                        ' nonzero, which is the condition guarding this search.
                                        For t As Integer = 1 To CInt(gmhanchiarry(hanchiIdx, 0).STX)
                                            ' A candidate must have its end still free (bit 4
                                            ' clear), the same layer type and the same Kei.
                                            If (gmhanchiarry(hanchiIdx, t).Flg And 4) = 0 And gmhanchiarry(hanchiIdx, t).Typ Mod 10 = g0(seg, bar).Typ Mod 10 And g0(seg, bar).Kei = gmhanchiarry(hanchiIdx, t).Kei Then
                                                If Not useEndPoint Then
                                                    ' The candidate's line is cut with face2, so both
                                                    ' bars are compared at the same support face as
                                                    ' baseX.
                                                    CoordTool.CalcCrossLinePlane(gmhanchiarry(hanchiIdx, t).STX, gmhanchiarry(hanchiIdx, t).STY, gmhanchiarry(hanchiIdx, t).STZ, gmhanchiarry(hanchiIdx, t).ENX, gmhanchiarry(hanchiIdx, t).ENY, gmhanchiarry(hanchiIdx, t).ENZ, face2X, face2Y, face2Z, face2D, ptX, ptY, ptZ)
                                                Else
                                                    ptX = gmhanchiarry(hanchiIdx, t).ENX
                                                    ptY = gmhanchiarry(hanchiIdx, t).ENY
                                                    ptZ = gmhanchiarry(hanchiIdx, t).ENZ
                                                End If
                                                ' The nearest candidate is chosen by 3D distance.
                                                ' The plan-distance and slope tests below then
                                                ' decide whether it laps.
                                                dist = Math.Sqrt((ptX - baseX) * (ptX - baseX) + (ptY - baseY) * (ptY - baseY) + (ptZ - baseZ) * (ptZ - baseZ))
                                                If minDist > dist Then
                                                    minDist = dist
                                                    nearIdx = t
                                                    nearX = ptX
                                                    nearY = ptY
                                                    nearZ = ptZ
                                                End If
                                            End If
                                        Next
                                        If nearIdx > 0 Then
                                            ' dX and dY run from the bar start nL, while dZ runs
                                            ' from base. The slope therefore compares the
                                            ' candidate's height over base with the plan run from
                                            ' the bar start.
                                            dX = nearX - nLx
                                            dY = nearY - nLy
                                            dZ = nearZ - baseZ
                                            isMatch = False
                                            ' An exact horizontal match has no slope to test. It
                                            ' counts as done, with nothing drawn and no flags set.
                                            If Math.Sqrt(dX * dX + dY * dY) = 0.0 Then
                                                leftDone = True
                                            Else
                                                ' A lap is accepted when the crossings are within 30
                                                ' in plan and the rise over the horizontal run is at
                                                ' most 1/6. Example: a run of 300 with dZ 40 gives
                                                ' 0.133 and is accepted; dZ 60 gives 0.2 and is
                                                ' rejected.
                                                If Math.Sqrt((baseX - nearX) ^ 2.0 + (baseY - nearY) ^ 2.0) <= 30.0 And Math.Abs(dZ / Math.Sqrt(dX * dX + dY * dY)) <= 1 / 6 Then
                                                    isMatch = True
                                                End If
                                                If isMatch Then
                                                    If Not useEndPoint Then
                                                        ' The neighbour's piece from its end to the shared
                                                        ' point is drawn only when the two differ by more
                                                        ' than 0.00001.
                                                        If Math.Sqrt((nearX - gmhanchiarry(hanchiIdx, nearIdx).ENX) * (nearX - gmhanchiarry(hanchiIdx, nearIdx).ENX) + (nearY - gmhanchiarry(hanchiIdx, nearIdx).ENY) * (nearY - gmhanchiarry(hanchiIdx, nearIdx).ENY) + (nearZ - gmhanchiarry(hanchiIdx, nearIdx).ENZ) * (nearZ - gmhanchiarry(hanchiIdx, nearIdx).ENZ)) > 0.00001 Then
                                                            ' The neighbour's piece carries the neighbour's
                                                            ' detail record and bar number, so it is recorded
                                                            ' against that girder.
                                                            drawCount = UBound(kmDetArr) + 1
                                                            ReDim Preserve kmDetArr(drawCount)
                                                            kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = gmhanchiarry(hanchiIdx, nearIdx).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(gmhanchiarry(hanchiIdx, nearIdx).Typ) * 100, .PointNum = 2, .Det3DRec = leftDet3DRec, .ShukinRec = gmhanchiarry(hanchiIdx, nearIdx).ShukinNo, .ShukinPos = 1}
                                                            kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                                            kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = gmhanchiarry(hanchiIdx, nearIdx).ENX, .y = gmhanchiarry(hanchiIdx, nearIdx).ENY, .z = gmhanchiarry(hanchiIdx, nearIdx).ENZ}
                                                            kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = nearX, .y = nearY, .z = nearZ}
                                                        End If
                                                        ' This bar's piece is recorded even when the
                                                        ' neighbour's piece was not, for example when the
                                                        ' candidate already ends at the shared point.
                                                        drawCount = UBound(kmDetArr) + 1
                                                        ReDim Preserve kmDetArr(drawCount)
                                                        ' This bar's piece runs from the shared point back
                                                        ' to its start, so the two pieces meet at the
                                                        ' support face.
                                                        kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 1}
                                                        kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                                        kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = nearX, .y = nearY, .z = nearZ}
                                                        kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = nLx, .y = nLy, .z = nLz}
                                                    End If
                                                    ' Setting bit 2 here and bit 4 on the neighbour's
                                                    ' bar marks both ends as lapped. This skips this
                                                    ' bar's start-side anchorage, and the neighbour's
                                                    ' flags reach ApplyShukinFlags at the end.
                                                    g0(seg, bar).Flg = g0(seg, bar).Flg Or 2
                                                    gmhanchiarry(hanchiIdx, nearIdx).Flg = gmhanchiarry(hanchiIdx, nearIdx).Flg Or 4
                                                    leftDone = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            '定着（折曲げ）
                            If Not leftDone AndAlso pl_group <> 0 Then
                                ' spanIdx is the 0-based span column, one less than sz.
                                spanIdx = sz - 1
                                matName = ""
                                upperFlag = 1
                                ' Both material rows are read for this bar's Kei. mat1B (upperFlag
                                ' 1) sets the straight-anchorage threshold and mat0B (upperFlag 0)
                                ' sets the total anchorage length.
                                Detail3D.SetRebarMaterialData(spanIdx, StaFile, 0, long_dir, upperFlag, matName, mat1A, mat1B, mat1C, mat1D, mat1E, "D" & g0(seg, bar).Kei)
                                upperFlag = 0
                                Detail3D.SetRebarMaterialData(spanIdx, StaFile, 0, long_dir, upperFlag, matName, mat0A, mat0B, mat0C, mat0D, mat0E, "D" & g0(seg, bar).Kei)
                                ' bottomAnchor starts from the build setting and is replaced from
                                ' the table only when staKind is nonzero.
                                bottomAnchor = JobData.BuildSettings.Rebar.GBtmAnchor
                                staKind = 0
                                ' The eight listed names map to staKind 1 to 8; any other StaFile
                                ' leaves 0.
                                Select Case StaFile
                                    Case "GGGSTA"
                                        staKind = 1
                                    Case "CGGSTA"
                                        staKind = 2
                                    Case "FGGSTA"
                                        staKind = 3
                                    Case "CFGSTA"
                                        staKind = 4
                                    Case "BBBSTA"
                                        staKind = 5
                                    Case "CBBSTA"
                                        staKind = 6
                                    Case "FBBSTA"
                                        staKind = 7
                                    Case "CFBSTA"
                                        staKind = 8
                                End Select
                                ' The anchor table applies only to the settings files listed.
                                ' anchorStart and anchorEnd are refreshed only here, so with
                                ' staKind 0 they keep any earlier value.
                                If staKind <> 0 Then
                                    spanCol = spanIdx
                                    If spanCol < 0 Then
                                        spanCol = 0
                                    End If
                                    ' spanCol is clamped to 0..Nspz, so the lowest and highest
                                    ' levels use the table's edge columns.
                                    If spanCol > JobData.Nspz Then
                                        spanCol = JobData.Nspz
                                    End If
                                    ' Row staKind of AnchorTable2D gives bottomAnchor by span
                                    ' column. Row 0 holds anchorStart in column 0 and anchorEnd in
                                    ' column 1.
                                    bottomAnchor = Detail3D.AnchorTable2D(staKind, spanCol)
                                    anchorStart = Detail3D.AnchorTable2D(0, 0)
                                    anchorEnd = Detail3D.AnchorTable2D(0, 1)
                                End If

                                ' The position comes from the start-side arrays for the bar's
                                ' layer.
                                kk = g0(seg, bar).Typ Mod 10
                                If kk > 0 Then
                                    rebarPos = nPosGhc(kk)
                                Else
                                    rebarPos = nPosMGhc(Math.Abs(kk))
                                End If

                                ' The sign of hookOffset sets the hook direction; upper bars
                                ' always take the positive side. With no plb, lower bars follow
                                ' anchorEnd; when plk is 0 they follow anchorStart; otherwise only
                                ' bottomAnchor decides. Mode 2 defers to bottomAnchor.
                                If plb = 0 Then
                                    Select Case g0(seg, bar).Typ Mod 10
                                        Case -3 To -1
                                            If anchorEnd = 1 Or (anchorEnd = 2 And bottomAnchor = 1) Then
                                                hookOffset = -Math.Abs(rebarPos)
                                            Else
                                                hookOffset = Math.Abs(rebarPos)
                                            End If
                                        Case 1 To 3
                                            hookOffset = Math.Abs(rebarPos)
                                    End Select
                                ElseIf plk = 0 Then
                                    Select Case g0(seg, bar).Typ Mod 10
                                        Case -3 To -1
                                            If anchorStart = 1 Or (anchorStart = 2 And bottomAnchor = 1) Then
                                                hookOffset = -Math.Abs(rebarPos)
                                            Else
                                                hookOffset = Math.Abs(rebarPos)
                                            End If
                                        Case 1 To 3
                                            hookOffset = Math.Abs(rebarPos)
                                    End Select
                                Else
                                    Select Case g0(seg, bar).Typ Mod 10
                                        Case -3 To -1
                                            If bottomAnchor = 1 Then
                                                hookOffset = -Math.Abs(rebarPos)
                                            Else
                                                hookOffset = Math.Abs(rebarPos)
                                            End If
                                        Case 1 To 3
                                            hookOffset = Math.Abs(rebarPos)
                                    End Select
                                End If

                                ' hookShift is the bend offset from the bar line: spacing factor *
                                ' Kei / 2, plus Kei / 2 in La2010 mode. Example: a factor of 4 and
                                ' Kei 25 give 50, or 62.5 in La2010 mode.
                                hookShift = Detail3D.GetBarSpacingFactor(g0(seg, bar).Kei, 1) * g0(seg, bar).Kei / 2.0
                                If Detail3D.IsLa2010Mode Then
                                    hookShift += g0(seg, bar).Kei / 2.0
                                End If

                                ' When the bars fit, the bend plane sits leftSpan - position along
                                ' the bar. Otherwise the bar is projected horizontally onto face2
                                ' (Z direction zeroed) and moved off face2 by the position along
                                ' its normal.
                                If leftFits Then
                                    ' nM is set to the axis direction because the bend frame below
                                    ' is built on nM.
                                    nMx = g0(0, 0).ENX - g0(0, 0).STX
                                    nMy = g0(0, 0).ENY - g0(0, 0).STY
                                    nMz = g0(0, 0).ENZ - g0(0, 0).STZ
                                    ' Val(rebarPos) keeps the sign, unlike Math.Abs in the fit
                                    ' test. A negative position therefore puts the plane beyond
                                    ' leftSpan from the start.
                                    CoordTool.CalcMove3D(nLx, nLy, nLz, nEx, nEy, nEz, nLx, nLy, nLz, leftSpan - Val(rebarPos), movX, movY, movZ)
                                Else
                                    nMx = face2X
                                    nMy = face2Y
                                    nMz = face2Z
                                    nMz = 0.0
                                    ' pt is where a horizontal line from the bar start along
                                    ' face2's normal meets face2, a plan projection of the start
                                    ' onto face2.
                                    CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nLx + nMx, nLy + nMy, nLz + nMz, face2X, face2Y, face2Z, face2D, ptX, ptY, ptZ)
                                    ' mov is pt moved along face2's normal by the signed position.
                                    CoordTool.CalcMove3D(ptX, ptY, ptZ, 0.0, 0.0, 0.0, face2X, face2Y, face2Z, rebarPos, movX, movY, movZ)
                                End If

                                ' A straight anchorage is used when ks reaches Kei * mat1B and
                                ' ShouldDrawSegment is False. hookShift 0 removes the bend, and
                                ' the plane moves to ks along the bar.
                                If Detail3D.IsLa2010Mode Then
                                    ks = leftLa * g0(seg, bar).Kei
                                    If ks < 0.75 * leftSpan Then
                                        ks = 0.75 * leftSpan
                                    End If
                                    If ks >= g0(seg, bar).Kei * mat1B AndAlso Not ShouldDrawSegment(plk, plb, g0, seg, bar) Then
                                        ' With hookShift 0, sh1 and sh2 stay on the bar line and
                                        ' sh3 at its face2 crossing. The matching test after the
                                        ' straight piece then stops the arc and the tail.
                                        hookShift = 0.0
                                        nMx = g0(0, 0).ENX - g0(0, 0).STX
                                        nMy = g0(0, 0).ENY - g0(0, 0).STY
                                        nMz = g0(0, 0).ENZ - g0(0, 0).STZ
                                        CoordTool.CalcMove3D(nLx, nLy, nLz, nEx, nEy, nEz, nLx, nLy, nLz, ks, movX, movY, movZ)
                                    End If
                                End If

                                ' face2 is moved parallel to itself to pass through the chosen
                                ' bend point. All later crossings use this moved plane.
                                face2D = -(movX * face2X + movY * face2Y + movZ * face2Z)
                                ' Starting from straight down, u = n x v and then v = u x n give
                                ' the vertical direction perpendicular to the bar axis. This
                                ' defines which side the hook turns to.
                                vX = 0.0
                                vY = 0.0
                                vZ = -1000.0
                                uX = nMy * vZ - nMz * vY
                                uY = nMz * vX - nMx * vZ
                                uZ = nMx * vY - nMy * vX
                                vX = uY * nMz - uZ * nMy
                                vY = uZ * nMx - uX * nMz
                                vZ = uX * nMy - uY * nMx
                                ' line is where the line through the bar start along nM meets the
                                ' moved face2.
                                CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nLx + nMx, nLy + nMy, nLz + nMz, face2X, face2Y, face2Z, face2D, lineX, lineY, lineZ)
                                ' sh1 and sh2 are line and a point one nM further along, both
                                ' shifted along v by the signed hookShift. The sign of hookOffset
                                ' therefore sets the side.
                                CoordTool.CalcMove3D(lineX, lineY, lineZ, 0.0, 0.0, 0.0, vX, vY, vZ, Math.Sign(hookOffset) * hookShift, sh1X, sh1Y, sh1Z)
                                CoordTool.CalcMove3D(lineX + nMx, lineY + nMy, lineZ + nMz, 0.0, 0.0, 0.0, vX, vY, vZ, Math.Sign(hookOffset) * hookShift, sh2X, sh2Y, sh2Z)
                                ' sh3 is where the bar line, shifted by the signed hookShift,
                                ' meets the bend plane. leg, from lineX to sh3, is the hook leg's
                                ' direction in that plane.
                                CoordTool.CalcCrossLinePlane(sh1X, sh1Y, sh1Z, sh2X, sh2Y, sh2Z, face2X, face2Y, face2Z, face2D, sh3X, sh3Y, sh3Z)
                                legX = sh3X - lineX
                                legY = sh3Y - lineY
                                legZ = sh3Z - lineZ
                                ' nrm = leg x nM is normal to the plane that holds the leg and the
                                ' axis direction.
                                nrmX = legY * nMz - legZ * nMy
                                nrmY = legZ * nMx - legX * nMz
                                nrmZ = legX * nMy - legY * nMx
                                ' pt is perpendicular to leg within the plane of leg and the axis.
                                ' Moving both lines by hookShift along it gives two lines whose 2D
                                ' crossing is the bend point.
                                ptX = nrmY * legZ - nrmZ * legY
                                ptY = nrmZ * legX - nrmX * legZ
                                ptZ = nrmX * legY - nrmY * legX
                                ' off1 and off2 are line and sh3 moved by hookShift along pt. They
                                ' form a line parallel to the leg, one hookShift away from it.
                                CoordTool.CalcMove3D(lineX, lineY, lineZ, 0.0, 0.0, 0.0, ptX, ptY, ptZ, hookShift, off1X, off1Y, off1Z)
                                CoordTool.CalcMove3D(sh3X, sh3Y, sh3Z, 0.0, 0.0, 0.0, ptX, ptY, ptZ, hookShift, off2X, off2Y, off2Z)
                                ReDim uvnMat(4, 4)
                                ReDim invMat(4, 4)
                                CoordTool.CalcUVNMatrix(nMx, nMy, nMz, vX, vY, vZ, lineX, lineY, lineZ, uvnMat)
                                ' invMat is taken now, before uvnMat is rebuilt at the bend point,
                                ' so the 2D crossing maps back through this frame.
                                CoordTool.InverseMatrix(uvnMat, invMat)
                                CoordTool.Observation(sh1X, sh1Y, sh1Z, uvnMat, o1X, o1Y, o1Z)
                                CoordTool.Observation(sh2X, sh2Y, sh2Z, uvnMat, o2X, o2Y, o2Z)
                                CoordTool.Observation(off1X, off1Y, off1Z, uvnMat, o3X, o3Y, o3Z)
                                CoordTool.Observation(off2X, off2Y, off2Z, uvnMat, o4X, o4Y, o4Z)
                                ' The crossing is found in the 2D frame of uvnMat and mapped back
                                ' with the inverse, so both lines must lie in that frame's plane.
                                CoordTool.CalcCross(o1X, o1Y, o2X, o2Y, o3X, o3Y, o4X, o4Y, movX, movY)
                                CoordTool.Observation(movX, movY, 0.0, invMat, bendX, bendY, bendZ)
                                ' bendD defines a plane normal to nM through the bend point.
                                bendD = -(bendX * nMx + bendY * nMy + bendZ * nMz)
                                ' bendEnd is the foot of the bend point on the bar axis: the end
                                ' of the straight run and the start of the arc.
                                CoordTool.CalcCrossLinePlane(lineX, lineY, lineZ, lineX + nMx, lineY + nMy, lineZ + nMz, nMx, nMy, nMz, bendD, bendEndX, bendEndY, bendEndZ)

                                ' The straight piece runs from the bar start, possibly trimmed, to
                                ' bendEnd.
                                drawCount = UBound(kmDetArr) + 1
                                ReDim Preserve kmDetArr(drawCount)
                                kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 1}
                                kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = nLx, .y = nLy, .z = nLz}
                                kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = bendEndX, .y = bendEndY, .z = bendEndZ}

                                If Detail3D.IsLa2010Mode Then
                                    ' ks is worked out again by the same rule as in the plane
                                    ' choice above, so the two tests agree for this bar.
                                    ks = leftLa * g0(seg, bar).Kei
                                    If ks < 0.75 * leftSpan Then
                                        ks = 0.75 * leftSpan
                                    End If
                                    ' When the anchorage is straight, only the straight piece is
                                    ' recorded and the start is marked finished, so no arc or tail
                                    ' follows.
                                    If ks >= g0(seg, bar).Kei * mat1B AndAlso Not ShouldDrawSegment(plk, plb, g0, seg, bar) Then
                                        g0(seg, bar).Flg = g0(seg, bar).Flg Or 2
                                        leftDone = True
                                    End If
                                End If

                                If Not leftDone Then
                                    ' The tail keeps what the straight run leaves of Kei * mat0B,
                                    ' floored at 0. Example: Kei 25 and mat0B 40 give 1000; a
                                    ' straight run of 700 leaves 300, and one of 1100 leaves 0.
                                    tailLength = g0(seg, bar).Kei * mat0B
                                    ' minDist now holds the straight run from the bar start to
                                    ' bendEnd.
                                    minDist = Math.Sqrt((nLx - bendEndX) ^ 2.0 + (nLy - bendEndY) ^ 2.0 + (nLz - bendEndZ) ^ 2.0)
                                    If minDist >= tailLength Then
                                        tailLength = 0.0
                                    Else
                                        tailLength -= minDist
                                    End If

                                    drawCount = UBound(kmDetArr) + 1
                                    ReDim Preserve kmDetArr(drawCount)
                                    ' Point 2 is read from row 3 of uvnMat while it still holds
                                    ' the frame built at line. The frame is rebuilt at the bend
                                    ' point just below, so this read must come first.
                                    kmDetArr(drawCount) = New DetailDrawing With {.Kind = 12, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 3, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 1}
                                    kmDetArr(drawCount).Points = New CoordTool.Point3D(3) {}
                                    kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = bendX, .y = bendY, .z = bendZ}
                                    kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = uvnMat(3, 1), .y = uvnMat(3, 2), .z = uvnMat(3, 3)}
                                    kmDetArr(drawCount).Points(3) = New CoordTool.Point3D With {.x = bendEndX, .y = bendEndY, .z = bendEndZ}

                                    ' bendAngle first holds the offset of a plane through the bend
                                    ' point normal to leg. tail is the tangent point on the leg;
                                    ' the value is then replaced by the arc angle.
                                    bendAngle = -(bendX * legX + bendY * legY + bendZ * legZ)
                                    CoordTool.CalcCrossLinePlane(lineX, lineY, lineZ, sh3X, sh3Y, sh3Z, legX, legY, legZ, bendAngle, tailX, tailY, tailZ)
                                    ' The frame is rebuilt with the bend point in the place that
                                    ' line had before. bendEnd and the tangent point are mapped
                                    ' into it as a1 and a2.
                                    CoordTool.CalcUVNMatrix(nMx, nMy, nMz, vX, vY, vZ, bendX, bendY, bendZ, uvnMat)
                                    CoordTool.Observation(bendEndX, bendEndY, bendEndZ, uvnMat, a1X, a1Y, a1Z)
                                    CoordTool.Observation(tailX, tailY, tailZ, uvnMat, a2X, a2Y, a2Z)
                                    ' Hooks on opposite sides turn the other way, so the angle
                                    ' function is chosen by the sign of hookOffset.
                                    If Math.Sign(hookOffset) = 1 Then
                                        CalcAngleDifference(a1X, a1Y, a2X, a2Y, bendAngle)
                                    Else
                                        CalcAngleSpan(a1X, a1Y, a2X, a2Y, bendAngle)
                                    End If
                                    ' The angle is stored in degrees.
                                    kmDetArr(drawCount).Angle = 180.0 * bendAngle / Math.PI

                                    ' Outside La2010 mode the cover passed to CalcSegmentLoad is
                                    ' fixed at 10, and tailLength has only the straight-run
                                    ' deduction.
                                    coverSetting = 10.0
                                    If Detail3D.IsLa2010Mode Then
                                        coverSetting = Detail3D.DefaultCoverSetting
                                        ' La2010 mode also takes off the cover times Kei and the
                                        ' arc length. The arc is a quarter circumference of
                                        ' diameter (factor + 1) * Kei; a factor of 4 with Kei 25
                                        ' gives about 98.2.
                                        tailLength -= coverSetting * g0(seg, bar).Kei
                                        tailLength -= (Detail3D.GetBarSpacingFactor(g0(seg, bar).Kei, 1) + 1.0) * g0(seg, bar).Kei * Math.PI / 4.0
                                        ' Both length calculations take plk, plb, the bar, the
                                        ' remaining length, mat1B and the cover. They return the
                                        ' tail length to draw.
                                        tailExtra = CalcSegmentLoadStrict(plk, plb, seg, bar, g0, tailLength, mat1B, coverSetting)
                                    Else
                                        tailExtra = CalcSegmentLoad(plk, plb, seg, bar, g0, tailLength, mat1B, coverSetting)
                                    End If
                                    ' The tail is drawn along leg from the tangent point for the
                                    ' length the load calculation returns.
                                    CoordTool.CalcMove3D(tailX, tailY, tailZ, 0.0, 0.0, 0.0, legX, legY, legZ, tailExtra, tailEndX, tailEndY, tailEndZ)

                                    drawCount = UBound(kmDetArr) + 1
                                    ReDim Preserve kmDetArr(drawCount)
                                    kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 1}
                                    kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                    kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = tailX, .y = tailY, .z = tailZ}
                                    kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = tailEndX, .y = tailEndY, .z = tailEndZ}
                                    ' Bit 2 is set once the tail is drawn. A straight La2010
                                    ' anchorage sets it earlier and skips this block.
                                    g0(seg, bar).Flg = g0(seg, bar).Flg Or 2
                                End If
                            End If
                        Else
                            '隣接区間との接続
                            adjSeg = seg - 1
                            ' adjSeg is the previous segment, whose bar ends may meet this
                            ' segment's starts. The D-type branch below sets it to the same value.
                            joined = False
                            ' For D-type girders the middle segments are first checked against the
                            ' solid faces. If not covered, the start is pulled 20 toward the end
                            ' in plan (Z unchanged) and rebuilt from the stored main bar.
                            If FileFormat.GirderGroupSettings.TypeRC = "D" AndAlso (seg = 2 Or seg = 3) Then
                                segSx = g0(seg, bar).STX
                                segSy = g0(seg, bar).STY
                                segSz = g0(seg, bar).STZ
                                segEx = g0(seg, bar).ENX
                                segEy = g0(seg, bar).ENY
                                segEz = g0(seg, bar).ENZ
                                If seg = 3 Then
                                    adjSeg = 2
                                ElseIf seg = 2 Then
                                    adjSeg = 1
                                End If
                                ' The -1 argument selects the start side; the end side passes 1.
                                If Not CheckSolidFaceCoverage(-1, adjSeg, segSx, segSy, segSz, segEx, segEy, segEz, h) Then
                                    CoordTool.CalcMove(segSx, segSy, segSx, segSy, segEx, segEy, 20.0, endPtX, endPtY)
                                    g0(seg, bar).STX = endPtX
                                    g0(seg, bar).STY = endPtY
                                    ' Only a successful RestoreShukinFromSegment counts as joined.
                                    ' Otherwise the pulled start goes on to the join search and
                                    ' the extension below.
                                    If RestoreShukinFromSegment(Det3DRec, seg, bar, g0) Then
                                        joined = True
                                    End If
                                End If
                            End If

                            If Not joined Then
                                ' Every bar of a non-last segment whose end side ran already
                                ' carries bit 4. Only previous-segment bars whose end side was
                                ' skipped can match here.
                                For t As Integer = 1 To CInt(g0(adjSeg, 0).STX)
                                    ' A bar of the previous segment is joined only if its end is
                                    ' still free, its Kei is equal and its end meets this start
                                    ' within 0.00001 on every axis.
                                    If ((g0(adjSeg, t).Flg And 4) = 0 And g0(seg, bar).Kei = g0(adjSeg, t).Kei) AndAlso (Math.Abs(g0(seg, bar).STX - g0(adjSeg, t).ENX) < 0.00001 And Math.Abs(g0(seg, bar).STY - g0(adjSeg, t).ENY) < 0.00001 And Math.Abs(g0(seg, bar).STZ - g0(adjSeg, t).ENZ) < 0.00001) Then
                                        If AreSegmentsParallel(g0(seg, bar), g0(adjSeg, t)) Then
                                            ' Bit 4 set here stops another bar of this segment
                                            ' from joining the same bar. ApplyShukinFlags writes
                                            ' it out at the end.
                                            g0(adjSeg, t).Flg = g0(adjSeg, t).Flg Or 4
                                            joined = True
                                            Exit For
                                        End If
                                        ' If the bars are not parallel, the third Qmat rows must
                                        ' still point the same way: their dot product must equal
                                        ' the product of their lengths. The first bar that meets
                                        ' this start decides; a mismatch stops the search.
                                        Dim dotValue As Double = g0(seg, bar).Qmat(3, 1) * g0(adjSeg, t).Qmat(3, 1) + g0(seg, bar).Qmat(3, 2) * g0(adjSeg, t).Qmat(3, 2) + g0(seg, bar).Qmat(3, 3) * g0(adjSeg, t).Qmat(3, 3)
                                        Dim lenA As Double = Math.Sqrt(g0(seg, bar).Qmat(3, 1) * g0(seg, bar).Qmat(3, 1) + g0(seg, bar).Qmat(3, 2) * g0(seg, bar).Qmat(3, 2) + g0(seg, bar).Qmat(3, 3) * g0(seg, bar).Qmat(3, 3))
                                        Dim lenB As Double = Math.Sqrt(g0(adjSeg, t).Qmat(3, 1) * g0(adjSeg, t).Qmat(3, 1) + g0(adjSeg, t).Qmat(3, 2) * g0(adjSeg, t).Qmat(3, 2) + g0(adjSeg, t).Qmat(3, 3) * g0(adjSeg, t).Qmat(3, 3))
                                        If Not (Math.Abs(dotValue - lenA * lenB) < 0.00001) Then
                                            Exit For
                                        End If
                                        g0(adjSeg, t).Flg = g0(adjSeg, t).Flg Or 4
                                        joined = True
                                        Exit For
                                    End If
                                Next
                            End If

                            If Not joined Then
                                ' The material data is read again for this bar's Kei. mat1B sets
                                ' the default extension.
                                spanIdx = sz - 1
                                matName = ""
                                upperFlag = 1
                                Detail3D.SetRebarMaterialData(spanIdx, StaFile, 0, long_dir, upperFlag, matName, mat1A, mat1B, mat1C, mat1D, mat1E, "D" & g0(seg, bar).Kei)
                                upperFlag = 0
                                Detail3D.SetRebarMaterialData(spanIdx, StaFile, 0, long_dir, upperFlag, matName, mat0A, mat0B, mat0C, mat0D, mat0E, "D" & g0(seg, bar).Kei)
                                ' isMatch True means the extension is drawn. Only the negative
                                ' cut-off case below clears it.
                                isMatch = True
                                ' An unjoined start gets a straight extension into the segment,
                                ' Kei * (mat1B + 5) unless a case below changes it.
                                extLength = g0(seg, bar).Kei * (mat1B + 5.0)
                                ' seg 2's start follows the left section-change rule. seg 3's
                                ' start follows the right section-change and cut-off rules. Any
                                ' other segment keeps the default length.
                                Select Case seg
                                    Case 2
                                        ' Lower bars at a section change toward the left stop at
                                        ' the visibility plane when aborted. Otherwise they keep
                                        ' the default length, and all other bars get Kei * 20.
                                        If (Not (FileFormat.GirderGroupSettings.LeftBottomWidth = FileFormat.GirderGroupSettings.CenterBottomWidth) Or Not (FileFormat.GirderGroupSettings.LeftDeckDepth = FileFormat.GirderGroupSettings.CenterDeckDepth)) AndAlso Math.Sign(g0(seg, bar).Typ Mod 10) = -1 Then
                                            If Detail3D.IsAborted Then
                                                ' The crossing is taken on the bar's whole line, so
                                                ' the end point can lie beyond the bar.
                                                CoordTool.CalcCrossLinePlane(g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, planeA, planeB, planeC, planeD, endPtX, endPtY, endPtZ)
                                                ' -1 marks an end taken from the plane crossing
                                                ' rather than from a length, and is tested with
                                                ' IsAborted when drawing.
                                                extLength = -1.0
                                            End If
                                        Else
                                            extLength = g0(seg, bar).Kei * 20.0
                                        End If
                                    Case 3
                                        ' When the right section differs, D-type girders start
                                        ' from a zero length. Lower bars then stop here; upper
                                        ' bars go on to the cut-off rules.
                                        If Not (FileFormat.GirderGroupSettings.RightBottomWidth = FileFormat.GirderGroupSettings.CenterBottomWidth) Or Not (FileFormat.GirderGroupSettings.RightDeckDepth = FileFormat.GirderGroupSettings.CenterDeckDepth) Then
                                            If FileFormat.GirderGroupSettings.TypeRC = "D" Then
                                                extLength = 0.0
                                            End If
                                            ' Exit Select keeps lower bars at a right section
                                            ' change out of the cut-off rules below. Without
                                            ' IsAborted they keep 0 for D-type girders, or the
                                            ' default length otherwise.
                                            If Math.Sign(g0(seg, bar).Typ Mod 10) = -1 Then
                                                If Detail3D.IsAborted Then
                                                    CoordTool.CalcCrossLinePlane(g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, planeA, planeB, planeC, planeD, endPtX, endPtY, endPtZ)
                                                    extLength = -1.0
                                                End If
                                                Exit Select
                                            End If
                                        End If
                                        ' Upper bars, and lower bars when the right section
                                        ' matches the centre, end at the visibility plane when
                                        ' aborted.
                                        If Detail3D.IsAborted Then
                                            CoordTool.CalcCrossLinePlane(g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, planeA, planeB, planeC, planeD, endPtX, endPtY, endPtZ)
                                            extLength = -1.0
                                        Else
                                            ' Example: Kei 25 gives 375; a girder of 6000 with
                                            ' RightLengthRc 1200 adds 1500 - 1200 = 300, giving
                                            ' 675.
                                            extLength = g0(seg, bar).Kei * 15.0
                                            If FileFormat.GirderGroupSettings.RightLengthRc <> 0.0 AndAlso girderLength / 4.0 - FileFormat.GirderGroupSettings.RightLengthRc > 0.0 Then
                                                extLength += girderLength / 4.0 - FileFormat.GirderGroupSettings.RightLengthRc
                                            End If
                                            ' A positive cutoffe replaces the length with cutoffe
                                            ' - girderLength / 4. Example: 1400 - 1500 = -100
                                            ' moves the start by -100 along the start-to-end
                                            ' direction and draws nothing; 1800 gives 300.
                                            If extLength > 0.0 AndAlso cutoffe > 0.0 Then
                                                extLength = cutoffe - girderLength / 4.0
                                                If extLength < 0.0 Then
                                                    CoordTool.CalcMove3D(g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, extLength, endPtX, endPtY, endPtZ)
                                                    g0(seg, bar).STX = endPtX
                                                    g0(seg, bar).STY = endPtY
                                                    g0(seg, bar).STZ = endPtZ
                                                    isMatch = False
                                                End If
                                            End If
                                        End If
                                End Select

                                ' With extLength 0, a piece whose two points coincide is still
                                ' recorded.
                                If isMatch Then
                                    drawCount = UBound(kmDetArr) + 1
                                    ReDim Preserve kmDetArr(drawCount)
                                    kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 1}
                                    kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                    kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = g0(seg, bar).STX, .y = g0(seg, bar).STY, .z = g0(seg, bar).STZ}
                                    ' extLength is set to -1 only inside IsAborted branches, so
                                    ' both tests pick the same cases.
                                    If Detail3D.IsAborted And extLength = -1.0 Then
                                        kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = endPtX, .y = endPtY, .z = endPtZ}
                                    Else
                                        ' Otherwise the piece runs extLength from the start toward
                                        ' the bar end.
                                        CoordTool.CalcMove3D(g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, extLength, endPtX, endPtY, endPtZ)
                                        kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = endPtX, .y = endPtY, .z = endPtZ}
                                    End If
                                End If
                            End If
                            ' The start counts as finished whether it was joined, extended or left
                            ' undrawn.
                            g0(seg, bar).Flg = g0(seg, bar).Flg Or 2
                        End If
                    End If

                    '----- 終点側 -----
                    If (g0(seg, bar).Flg And 4) = 0 And pr_group <> 0 Then
                        useEndPoint = False
                        isMatch = False
                        If JobData.PolygonArray(pr_group).LineID = CadLineID.RharID Then
                            isMatch = FindPolygonSurfaceHits(g, h, 1, g0(0, 0).ENX, g0(0, 0).ENY, g0(0, 0).ENZ, g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, pr_group, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D)
                        Else
                            isMatch = FindNearestPlaneHits(g0(0, 0).ENX, g0(0, 0).ENY, g0(0, 0).ENZ, g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, pr_group, pr_end_type, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D)
                        End If
                        keepF1X = face1X
                        keepF1Y = face1Y
                        keepF1Z = face1Z
                        keepF1D = face1D
                        keepF2X = face2X
                        keepF2Y = face2Y
                        keepF2Z = face2Z
                        keepF2D = face2D

                        ' The end side mirrors the start side, walking from ENX toward STX and
                        ' using the right neighbour, the right spacing arrays and ShukinPos 2.
                        If seg = g0(0, 0).Kei Then
                            ' nL is the bar end and nE its start. The trim below may move nL.
                            nLx = g0(seg, bar).ENX
                            nLy = g0(seg, bar).ENY
                            nLz = g0(seg, bar).ENZ
                            nEx = g0(seg, bar).STX
                            nEy = g0(seg, bar).STY
                            nEz = g0(seg, bar).STZ

                            If Not Detail3D.IsLa2010Mode Then
                                If CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nEx, nEy, nEz, face1X, face1Y, face1Z, face1D, vX, vY, vZ) <> -1 AndAlso Not IsPointInsideBox(vX, vY, vZ, pr_end_type, 30) Then
                                    If Not FindNearestPlaneHits(nLx, nLy, nLz, nEx, nEy, nEz, pr_group, pr_end_type, face1X, face1Y, face1Z, face1D, face2X, face2Y, face2Z, face2D) Then
                                        face1X = keepF1X
                                        face1Y = keepF1Y
                                        face1Z = keepF1Z
                                        face1D = keepF1D
                                        face2X = keepF2X
                                        face2Y = keepF2Y
                                        face2Z = keepF2Z
                                        face2D = keepF2D
                                    ElseIf CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nEx, nEy, nEz, face1X, face1Y, face1Z, face1D, vX, vY, vZ) <> -1 Then
                                        ' The trimmed end is written into g0, so later reads of
                                        ' this bar in the method see it.
                                        g0(seg, bar).ENX = vX
                                        g0(seg, bar).ENY = vY
                                        g0(seg, bar).ENZ = vZ
                                        nLx = vX
                                        nLy = vY
                                        nLz = vZ
                                        rightFits = True
                                        kk = g0(seg, bar).Typ Mod 10
                                        If kk > 0 Then
                                            rebarPos = nPosGhcR(kk)
                                        Else
                                            rebarPos = nPosMGhcR(Math.Abs(kk))
                                        End If
                                        CoordTool.CalcMove3D(nLx, nLy, nLz, nEx, nEy, nEz, nLx, nLy, nLz, rightSpan - Math.Abs(rebarPos), movX, movY, movZ)
                                        If pr_group <> 0 AndAlso ClassifyPointInPolygon(Math.Abs(pr_group), movX, movY) = -1 Then
                                            rightFits = False
                                        End If
                                    End If
                                End If
                            ElseIf FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.RightDeckDepth Then
                                rightFits = False
                            End If

                            '接続する梁の主筋と継手で結ぶ
                            If hanchiHaiRec <> 0 Then
                                isMatch = True
                                If StaFile = "CGGSTA" OrElse StaFile = "CFGSTA" Then
                                    isMatch = False
                                ElseIf HaiFile1 = "CGGSTA" OrElse HaiFile1 = "CFGSTA" Then
                                    isMatch = False
                                End If
                                If pr_group = 0 Then
                                    isMatch = False
                                End If
                                If isMatch Then
                                    ' d runs from the bar start to the end, possibly trimmed. Only
                                    ' its zero tests matter.
                                    dX = nLx - g0(seg, bar).STX
                                    dY = nLy - g0(seg, bar).STY
                                    dZ = nLz - g0(seg, bar).STZ
                                    If (Math.Abs(dX) < 0.00001 And Math.Abs(dY) < 0.00001 And Math.Abs(dZ) < 0.00001) OrElse Math.Sqrt(dX * dX + dY * dY) < 0.00001 Then
                                        ' Continue For leaves this bar's end side without drawing
                                        ' and without setting bit 4.
                                        Continue For
                                    End If
                                    vX = g0(0, 0).ENX - g0(0, 0).STX
                                    vY = g0(0, 0).ENY - g0(0, 0).STY
                                    vZ = g0(0, 0).ENZ - g0(0, 0).STZ
                                    If Math.Abs(vX) < 0.00001 And Math.Abs(vY) < 0.00001 And Math.Abs(vZ) < 0.00001 Then
                                        Select Case long_dir
                                            Case 0
                                                vX = 0.01
                                            Case 1
                                                vY = 0.01
                                        End Select
                                    End If
                                    uX = 0.0
                                    uY = 0.0
                                    uZ = 1000.0
                                    nMx = uY * vZ - uZ * vY
                                    nMy = uZ * vX - uX * vZ
                                    nMz = uX * vY - uY * vX
                                    uX = vY * nMz - vZ * nMy
                                    uY = vZ * nMx - vX * nMz
                                    uZ = vX * nMy - vY * nMx
                                    ReDim uvnMat(4, 4)
                                    ReDim invMat(4, 4)
                                    CoordTool.CalcUVNMatrix(nMx, nMy, nMz, uX, uY, uZ, g0(0, 0).STX, g0(0, 0).STY, g0(0, 0).STZ, uvnMat)
                                    ' The right neighbour's first segment is searched, and its
                                    ' starts must still be free (bit 2 clear).
                                    hanchiIdx = 1
                                    nearIdx = 0
                                    minDist = Double.MaxValue
                                    ' base is where this bar's line meets face2, the reference for
                                    ' choosing and testing a candidate.
                                    CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nEx, nEy, nEz, face2X, face2Y, face2Z, face2D, baseX, baseY, baseZ)
                                    For t As Integer = 1 To CInt(ghanchiarry(hanchiIdx, 0).STX)
                                        If (ghanchiarry(hanchiIdx, t).Flg And 2) = 0 And ghanchiarry(hanchiIdx, t).Typ Mod 10 = g0(seg, bar).Typ Mod 10 And g0(seg, bar).Kei = ghanchiarry(hanchiIdx, t).Kei Then
                                            If Not useEndPoint Then
                                                CoordTool.CalcCrossLinePlane(ghanchiarry(hanchiIdx, t).STX, ghanchiarry(hanchiIdx, t).STY, ghanchiarry(hanchiIdx, t).STZ, ghanchiarry(hanchiIdx, t).ENX, ghanchiarry(hanchiIdx, t).ENY, ghanchiarry(hanchiIdx, t).ENZ, face2X, face2Y, face2Z, face2D, ptX, ptY, ptZ)
                                            Else
                                                ptX = ghanchiarry(hanchiIdx, t).STX
                                                ptY = ghanchiarry(hanchiIdx, t).STY
                                                ptZ = ghanchiarry(hanchiIdx, t).STZ
                                            End If
                                            dist = Math.Sqrt((ptX - baseX) * (ptX - baseX) + (ptY - baseY) * (ptY - baseY) + (ptZ - baseZ) * (ptZ - baseZ))
                                            If minDist > dist Then
                                                minDist = dist
                                                nearIdx = t
                                                nearX = ptX
                                                nearY = ptY
                                                nearZ = ptZ
                                            End If
                                        End If
                                    Next
                                    If nearIdx > 0 Then
                                        dX = nearX - nLx
                                        dY = nearY - nLy
                                        ' The slope rule matches the start side: dX and dY are
                                        ' measured from nL, dZ from base.
                                        dZ = nearZ - baseZ
                                        isMatch = False
                                        If Math.Sqrt(dX * dX + dY * dY) = 0.0 Then
                                            Continue For
                                        End If
                                        If Math.Sqrt((baseX - nearX) ^ 2.0 + (baseY - nearY) ^ 2.0) <= 30.0 And Math.Abs(dZ / Math.Sqrt(dX * dX + dY * dY)) <= 1 / 6 Then
                                            isMatch = True
                                        End If
                                        If isMatch Then
                                            If Not useEndPoint Then
                                                If Math.Sqrt((nearX - ghanchiarry(hanchiIdx, nearIdx).STX) * (nearX - ghanchiarry(hanchiIdx, nearIdx).STX) + (nearY - ghanchiarry(hanchiIdx, nearIdx).STY) * (nearY - ghanchiarry(hanchiIdx, nearIdx).STY) + (nearZ - ghanchiarry(hanchiIdx, nearIdx).STZ) * (nearZ - ghanchiarry(hanchiIdx, nearIdx).STZ)) > 0.00001 Then
                                                    drawCount = UBound(kmDetArr) + 1
                                                    ReDim Preserve kmDetArr(drawCount)
                                                    kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = ghanchiarry(hanchiIdx, nearIdx).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(ghanchiarry(hanchiIdx, nearIdx).Typ) * 100, .PointNum = 2, .Det3DRec = rightDet3DRec, .ShukinRec = ghanchiarry(hanchiIdx, nearIdx).ShukinNo, .ShukinPos = 2}
                                                    kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                                    kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = ghanchiarry(hanchiIdx, nearIdx).STX, .y = ghanchiarry(hanchiIdx, nearIdx).STY, .z = ghanchiarry(hanchiIdx, nearIdx).STZ}
                                                    kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = nearX, .y = nearY, .z = nearZ}
                                                End If
                                                drawCount = UBound(kmDetArr) + 1
                                                ReDim Preserve kmDetArr(drawCount)
                                                kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 2}
                                                kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                                kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = nLx, .y = nLy, .z = nLz}
                                                ' This bar's piece runs from its end to the shared
                                                ' point, the reverse of the order on the start side.
                                                kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = nearX, .y = nearY, .z = nearZ}
                                            End If
                                            g0(seg, bar).Flg = g0(seg, bar).Flg Or 4
                                            ' Bit 2 on the neighbour's bar marks its start as
                                            ' lapped. ApplyShukinFlags writes it back at the end.
                                            ghanchiarry(hanchiIdx, nearIdx).Flg = ghanchiarry(hanchiIdx, nearIdx).Flg Or 2
                                            ' After a lap the bar's loop iteration ends here, so
                                            ' no anchorage is drawn for this end.
                                            Continue For
                                        End If
                                    End If
                                End If
                            End If

                            '定着（折曲げ）
                            If pr_group <> 0 Then
                                spanIdx = sz - 1
                                matName = ""
                                upperFlag = 1
                                Detail3D.SetRebarMaterialData(spanIdx, StaFile, 0, long_dir, upperFlag, matName, mat1A, mat1B, mat1C, mat1D, mat1E, "D" & g0(seg, bar).Kei)
                                upperFlag = 0
                                Detail3D.SetRebarMaterialData(spanIdx, StaFile, 0, long_dir, upperFlag, matName, mat0A, mat0B, mat0C, mat0D, mat0E, "D" & g0(seg, bar).Kei)
                                bottomAnchor = JobData.BuildSettings.Rebar.GBtmAnchor
                                staKind = 0
                                Select Case StaFile
                                    Case "GGGSTA"
                                        staKind = 1
                                    Case "CGGSTA"
                                        staKind = 2
                                    Case "FGGSTA"
                                        staKind = 3
                                    Case "CFGSTA"
                                        staKind = 4
                                    Case "BBBSTA"
                                        staKind = 5
                                    Case "CBBSTA"
                                        staKind = 6
                                    Case "FBBSTA"
                                        staKind = 7
                                    Case "CFBSTA"
                                        staKind = 8
                                End Select
                                If staKind <> 0 Then
                                    spanCol = spanIdx
                                    If spanCol < 0 Then
                                        spanCol = 0
                                    End If
                                    If spanCol > JobData.Nspz Then
                                        spanCol = JobData.Nspz
                                    End If
                                    bottomAnchor = Detail3D.AnchorTable2D(staKind, spanCol)
                                    anchorStart = Detail3D.AnchorTable2D(0, 0)
                                    anchorEnd = Detail3D.AnchorTable2D(0, 1)
                                End If

                                ' The position comes from the end-side arrays for the bar's layer.
                                kk = g0(seg, bar).Typ Mod 10
                                If kk > 0 Then
                                    rebarPos = nPosGhcR(kk)
                                Else
                                    rebarPos = nPosMGhcR(Math.Abs(kk))
                                End If

                                ' The hook-side rule mirrors the start side, with prb and prk.
                                If prb = 0 Then
                                    Select Case g0(seg, bar).Typ Mod 10
                                        Case -3 To -1
                                            If anchorEnd = 1 Or (anchorEnd = 2 And bottomAnchor = 1) Then
                                                hookOffset = -Math.Abs(rebarPos)
                                            Else
                                                hookOffset = Math.Abs(rebarPos)
                                            End If
                                        Case 1 To 3
                                            hookOffset = Math.Abs(rebarPos)
                                    End Select
                                ElseIf prk = 0 Then
                                    Select Case g0(seg, bar).Typ Mod 10
                                        Case -3 To -1
                                            If anchorStart = 1 Or (anchorStart = 2 And bottomAnchor = 1) Then
                                                hookOffset = -Math.Abs(rebarPos)
                                            Else
                                                hookOffset = Math.Abs(rebarPos)
                                            End If
                                        Case 1 To 3
                                            hookOffset = Math.Abs(rebarPos)
                                    End Select
                                Else
                                    Select Case g0(seg, bar).Typ Mod 10
                                        Case -3 To -1
                                            If bottomAnchor = 1 Then
                                                hookOffset = -Math.Abs(rebarPos)
                                            Else
                                                hookOffset = Math.Abs(rebarPos)
                                            End If
                                        Case 1 To 3
                                            hookOffset = Math.Abs(rebarPos)
                                    End Select
                                End If

                                hookShift = Detail3D.GetBarSpacingFactor(g0(seg, bar).Kei, 1) * g0(seg, bar).Kei / 2.0
                                If Detail3D.IsLa2010Mode Then
                                    hookShift += g0(seg, bar).Kei / 2.0
                                End If

                                ' rightFits chooses between two bend planes: one rightSpan -
                                ' position from the bar end, or the projection onto face2.
                                If rightFits Then
                                    nMx = g0(0, 0).ENX - g0(0, 0).STX
                                    nMy = g0(0, 0).ENY - g0(0, 0).STY
                                    nMz = g0(0, 0).ENZ - g0(0, 0).STZ
                                    CoordTool.CalcMove3D(nLx, nLy, nLz, nEx, nEy, nEz, nLx, nLy, nLz, rightSpan - Val(rebarPos), movX, movY, movZ)
                                Else
                                    nMx = face2X
                                    nMy = face2Y
                                    nMz = face2Z
                                    nMz = 0.0
                                    CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nLx + nMx, nLy + nMy, nLz + nMz, face2X, face2Y, face2Z, face2D, ptX, ptY, ptZ)
                                    CoordTool.CalcMove3D(ptX, ptY, ptZ, 0.0, 0.0, 0.0, face2X, face2Y, face2Z, rebarPos, movX, movY, movZ)
                                End If

                                If Detail3D.IsLa2010Mode Then
                                    ks = rightLa * g0(seg, bar).Kei
                                    If ks < 0.75 * rightSpan Then
                                        ks = 0.75 * rightSpan
                                    End If
                                    If ks >= g0(seg, bar).Kei * mat1B AndAlso Not ShouldDrawSegment(prk, prb, g0, seg, bar) Then
                                        hookShift = 0.0
                                        nMx = g0(0, 0).ENX - g0(0, 0).STX
                                        nMy = g0(0, 0).ENY - g0(0, 0).STY
                                        nMz = g0(0, 0).ENZ - g0(0, 0).STZ
                                        CoordTool.CalcMove3D(nLx, nLy, nLz, nEx, nEy, nEz, nLx, nLy, nLz, ks, movX, movY, movZ)
                                    End If
                                End If

                                ' face2 is moved parallel to itself to pass through the chosen
                                ' bend point, as on the start side.
                                face2D = -(movX * face2X + movY * face2Y + movZ * face2Z)
                                vX = 0.0
                                vY = 0.0
                                vZ = -1000.0
                                uX = nMy * vZ - nMz * vY
                                uY = nMz * vX - nMx * vZ
                                uZ = nMx * vY - nMy * vX
                                vX = uY * nMz - uZ * nMy
                                vY = uZ * nMx - uX * nMz
                                vZ = uX * nMy - uY * nMx
                                CoordTool.CalcCrossLinePlane(nLx, nLy, nLz, nLx + nMx, nLy + nMy, nLz + nMz, face2X, face2Y, face2Z, face2D, lineX, lineY, lineZ)
                                CoordTool.CalcMove3D(lineX, lineY, lineZ, 0.0, 0.0, 0.0, vX, vY, vZ, Math.Sign(hookOffset) * hookShift, sh1X, sh1Y, sh1Z)
                                CoordTool.CalcMove3D(lineX + nMx, lineY + nMy, lineZ + nMz, 0.0, 0.0, 0.0, vX, vY, vZ, Math.Sign(hookOffset) * hookShift, sh2X, sh2Y, sh2Z)
                                CoordTool.CalcCrossLinePlane(sh1X, sh1Y, sh1Z, sh2X, sh2Y, sh2Z, face2X, face2Y, face2Z, face2D, sh3X, sh3Y, sh3Z)
                                legX = sh3X - lineX
                                legY = sh3Y - lineY
                                legZ = sh3Z - lineZ
                                nrmX = legY * nMz - legZ * nMy
                                nrmY = legZ * nMx - legX * nMz
                                nrmZ = legX * nMy - legY * nMx
                                ' pt is taken as leg x nrm, the reverse of the start side's nrm x
                                ' leg. It points the opposite way, so off1 and off2 fall on the
                                ' other side of the leg.
                                ptX = legY * nrmZ - legZ * nrmY
                                ptY = legZ * nrmX - legX * nrmZ
                                ptZ = legX * nrmY - legY * nrmX
                                CoordTool.CalcMove3D(lineX, lineY, lineZ, 0.0, 0.0, 0.0, ptX, ptY, ptZ, hookShift, off1X, off1Y, off1Z)
                                CoordTool.CalcMove3D(sh3X, sh3Y, sh3Z, 0.0, 0.0, 0.0, ptX, ptY, ptZ, hookShift, off2X, off2Y, off2Z)
                                ReDim uvnMat(4, 4)
                                ReDim invMat(4, 4)
                                CoordTool.CalcUVNMatrix(nMx, nMy, nMz, vX, vY, vZ, lineX, lineY, lineZ, uvnMat)
                                CoordTool.InverseMatrix(uvnMat, invMat)
                                CoordTool.Observation(sh1X, sh1Y, sh1Z, uvnMat, o1X, o1Y, o1Z)
                                CoordTool.Observation(sh2X, sh2Y, sh2Z, uvnMat, o2X, o2Y, o2Z)
                                CoordTool.Observation(off1X, off1Y, off1Z, uvnMat, o3X, o3Y, o3Z)
                                CoordTool.Observation(off2X, off2Y, off2Z, uvnMat, o4X, o4Y, o4Z)
                                CoordTool.CalcCross(o1X, o1Y, o2X, o2Y, o3X, o3Y, o4X, o4Y, movX, movY)
                                CoordTool.Observation(movX, movY, 0.0, invMat, bendX, bendY, bendZ)
                                bendD = -(bendX * nMx + bendY * nMy + bendZ * nMz)
                                ' bendEnd is the foot of the bend point on the bar axis, where the
                                ' straight run ends.
                                CoordTool.CalcCrossLinePlane(lineX, lineY, lineZ, lineX + nMx, lineY + nMy, lineZ + nMz, nMx, nMy, nMz, bendD, bendEndX, bendEndY, bendEndZ)

                                drawCount = UBound(kmDetArr) + 1
                                ReDim Preserve kmDetArr(drawCount)
                                kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 2}
                                kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = nLx, .y = nLy, .z = nLz}
                                kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = bendEndX, .y = bendEndY, .z = bendEndZ}

                                If Detail3D.IsLa2010Mode Then
                                    ks = rightLa * g0(seg, bar).Kei
                                    If ks < 0.75 * rightSpan Then
                                        ks = 0.75 * rightSpan
                                    End If
                                    If ks >= g0(seg, bar).Kei * mat1B AndAlso Not ShouldDrawSegment(prk, prb, g0, seg, bar) Then
                                        g0(seg, bar).Flg = g0(seg, bar).Flg Or 4
                                        ' For a straight anchorage the end is marked finished and
                                        ' the arc and tail are skipped.
                                        Continue For
                                    End If
                                End If

                                ' The tail length is worked out as on the start side: Kei * mat0B,
                                ' less the straight run, floored at 0.
                                tailLength = g0(seg, bar).Kei * mat0B
                                minDist = Math.Sqrt((nLx - bendEndX) ^ 2.0 + (nLy - bendEndY) ^ 2.0 + (nLz - bendEndZ) ^ 2.0)
                                If minDist >= tailLength Then
                                    tailLength = 0.0
                                Else
                                    tailLength -= minDist
                                End If

                                drawCount = UBound(kmDetArr) + 1
                                ReDim Preserve kmDetArr(drawCount)
                                kmDetArr(drawCount) = New DetailDrawing With {.Kind = 12, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 3, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 2}
                                kmDetArr(drawCount).Points = New CoordTool.Point3D(3) {}
                                kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = bendX, .y = bendY, .z = bendZ}
                                ' Row 3 of uvnMat is read here, before the frame is rebuilt at the
                                ' bend point.
                                kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = uvnMat(3, 1), .y = uvnMat(3, 2), .z = uvnMat(3, 3)}
                                kmDetArr(drawCount).Points(3) = New CoordTool.Point3D With {.x = bendEndX, .y = bendEndY, .z = bendEndZ}

                                bendAngle = -(bendX * legX + bendY * legY + bendZ * legZ)
                                CoordTool.CalcCrossLinePlane(lineX, lineY, lineZ, sh3X, sh3Y, sh3Z, legX, legY, legZ, bendAngle, tailX, tailY, tailZ)
                                CoordTool.CalcUVNMatrix(nMx, nMy, nMz, vX, vY, vZ, bendX, bendY, bendZ, uvnMat)
                                CoordTool.Observation(bendEndX, bendEndY, bendEndZ, uvnMat, a1X, a1Y, a1Z)
                                CoordTool.Observation(tailX, tailY, tailZ, uvnMat, a2X, a2Y, a2Z)
                                ' Walking from the end reverses the turn, so the angle functions
                                ' are swapped relative to the start side for the same hook sign.
                                If Math.Sign(hookOffset) = 1 Then
                                    CalcAngleSpan(a1X, a1Y, a2X, a2Y, bendAngle)
                                Else
                                    CalcAngleDifference(a1X, a1Y, a2X, a2Y, bendAngle)
                                End If
                                kmDetArr(drawCount).Angle = 180.0 * bendAngle / Math.PI

                                coverSetting = 10.0
                                If Detail3D.IsLa2010Mode Then
                                    coverSetting = Detail3D.DefaultCoverSetting
                                    tailLength -= coverSetting * g0(seg, bar).Kei
                                    tailLength -= (Detail3D.GetBarSpacingFactor(g0(seg, bar).Kei, 1) + 1.0) * g0(seg, bar).Kei * Math.PI / 4.0
                                    ' The end side passes prk and prb to both length calculations.
                                    tailExtra = CalcSegmentLoadStrict(prk, prb, seg, bar, g0, tailLength, mat1B, coverSetting)
                                Else
                                    tailExtra = CalcSegmentLoad(prk, prb, seg, bar, g0, tailLength, mat1B, coverSetting)
                                End If
                                CoordTool.CalcMove3D(tailX, tailY, tailZ, 0.0, 0.0, 0.0, legX, legY, legZ, tailExtra, tailEndX, tailEndY, tailEndZ)

                                drawCount = UBound(kmDetArr) + 1
                                ReDim Preserve kmDetArr(drawCount)
                                kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 2}
                                kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = tailX, .y = tailY, .z = tailZ}
                                kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = tailEndX, .y = tailEndY, .z = tailEndZ}
                                ' Bit 4 marks the end as finished once the tail is drawn.
                                g0(seg, bar).Flg = g0(seg, bar).Flg Or 4
                            End If
                        Else
                            '隣接区間との接続
                            adjSeg = seg + 1
                            joined = False
                            If FileFormat.GirderGroupSettings.TypeRC = "D" AndAlso (seg = 1 Or seg = 2) Then
                                segSx = g0(seg, bar).STX
                                segSy = g0(seg, bar).STY
                                segSz = g0(seg, bar).STZ
                                segEx = g0(seg, bar).ENX
                                segEy = g0(seg, bar).ENY
                                segEz = g0(seg, bar).ENZ
                                If seg = 1 Then
                                    adjSeg = 2
                                ElseIf seg = 2 Then
                                    adjSeg = 3
                                End If
                                ' The 1 argument selects the end side for the coverage test.
                                If Not CheckSolidFaceCoverage(1, adjSeg, segSx, segSy, segSz, segEx, segEy, segEz, h) Then
                                    ' The end is pulled 20 toward the start in plan, mirroring the
                                    ' start-side pull.
                                    CoordTool.CalcMove(segEx, segEy, segEx, segEy, segSx, segSy, 20.0, endPtX, endPtY)
                                    g0(seg, bar).ENX = endPtX
                                    g0(seg, bar).ENY = endPtY
                                    ' As on the start side, only a successful restore counts as
                                    ' joined.
                                    If RestoreShukinFromSegment(Det3DRec, seg, bar, g0) Then
                                        joined = True
                                    End If
                                End If
                            End If

                            If Not joined Then
                                ' Next-segment bars have not been processed yet, so their bit 2 is
                                ' clear unless an earlier bar of this segment joined them.
                                For t As Integer = 1 To CInt(g0(adjSeg, 0).STX)
                                    If ((g0(adjSeg, t).Flg And 2) = 0 And g0(seg, bar).Kei = g0(adjSeg, t).Kei) AndAlso (Math.Abs(g0(seg, bar).ENX - g0(adjSeg, t).STX) < 0.00001 And Math.Abs(g0(seg, bar).ENY - g0(adjSeg, t).STY) < 0.00001 And Math.Abs(g0(seg, bar).ENZ - g0(adjSeg, t).STZ) < 0.00001) Then
                                        If AreSegmentsParallel(g0(seg, bar), g0(adjSeg, t)) Then
                                            ' Bit 2 on the next segment's bar makes its start side
                                            ' skip when that segment is processed.
                                            g0(adjSeg, t).Flg = g0(adjSeg, t).Flg Or 2
                                            joined = True
                                            Exit For
                                        End If
                                        Dim dotValue As Double = g0(seg, bar).Qmat(3, 1) * g0(adjSeg, t).Qmat(3, 1) + g0(seg, bar).Qmat(3, 2) * g0(adjSeg, t).Qmat(3, 2) + g0(seg, bar).Qmat(3, 3) * g0(adjSeg, t).Qmat(3, 3)
                                        Dim lenA As Double = Math.Sqrt(g0(seg, bar).Qmat(3, 1) * g0(seg, bar).Qmat(3, 1) + g0(seg, bar).Qmat(3, 2) * g0(seg, bar).Qmat(3, 2) + g0(seg, bar).Qmat(3, 3) * g0(seg, bar).Qmat(3, 3))
                                        Dim lenB As Double = Math.Sqrt(g0(adjSeg, t).Qmat(3, 1) * g0(adjSeg, t).Qmat(3, 1) + g0(adjSeg, t).Qmat(3, 2) * g0(adjSeg, t).Qmat(3, 2) + g0(adjSeg, t).Qmat(3, 3) * g0(adjSeg, t).Qmat(3, 3))
                                        ' A coincident start pointing another way stops the search
                                        ' without joining.
                                        If Not (Math.Abs(dotValue - lenA * lenB) < 0.00001) Then
                                            Exit For
                                        End If
                                        g0(adjSeg, t).Flg = g0(adjSeg, t).Flg Or 2
                                        joined = True
                                        Exit For
                                    End If
                                Next
                            End If

                            If Not joined Then
                                spanIdx = sz - 1
                                matName = ""
                                upperFlag = 1
                                Detail3D.SetRebarMaterialData(spanIdx, StaFile, 0, long_dir, upperFlag, matName, mat1A, mat1B, mat1C, mat1D, mat1E, "D" & g0(seg, bar).Kei)
                                upperFlag = 0
                                Detail3D.SetRebarMaterialData(spanIdx, StaFile, 0, long_dir, upperFlag, matName, mat0A, mat0B, mat0C, mat0D, mat0E, "D" & g0(seg, bar).Kei)
                                isMatch = True
                                extLength = g0(seg, bar).Kei * (mat1B + 5.0)
                                Select Case seg
                                    ' seg 1's end follows the left section-change rule and the
                                    ' cutoffs rule. seg 2's end follows the right section-change
                                    ' rule. Other segments keep the default.
                                    Case 1
                                        If Not (FileFormat.GirderGroupSettings.LeftBottomWidth = FileFormat.GirderGroupSettings.CenterBottomWidth) Or Not (FileFormat.GirderGroupSettings.LeftDeckDepth = FileFormat.GirderGroupSettings.CenterDeckDepth) Then
                                            If FileFormat.GirderGroupSettings.TypeRC = "D" Then
                                                extLength = 0.0
                                            End If
                                            If Math.Sign(g0(seg, bar).Typ Mod 10) = -1 Then
                                                If Detail3D.IsAborted Then
                                                    CoordTool.CalcCrossLinePlane(g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, planeA, planeB, planeC, planeD, endPtX, endPtY, endPtZ)
                                                    extLength = -1.0
                                                End If
                                                ' Exit Select keeps lower bars at a left section
                                                ' change out of the aborted and cut-off rules.
                                                ' Without IsAborted they keep 0 for D-type girders,
                                                ' or the default length otherwise.
                                                Exit Select
                                            End If
                                        End If
                                        If Detail3D.IsAborted Then
                                            CoordTool.CalcCrossLinePlane(g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, planeA, planeB, planeC, planeD, endPtX, endPtY, endPtZ)
                                            extLength = -1.0
                                        Else
                                            ' Example: Kei 25 gives 375. A girder of 6000 with
                                            ' LeftLengthRc 1000 adds 1500 - 1000 = 500, giving
                                            ' 875. A positive cutoffs of 1800 then replaces that
                                            ' with 1800 - 1500 = 300.
                                            extLength = g0(seg, bar).Kei * 15.0
                                            If FileFormat.GirderGroupSettings.LeftLengthRc <> 0.0 AndAlso girderLength / 4.0 - FileFormat.GirderGroupSettings.LeftLengthRc > 0.0 Then
                                                extLength += girderLength / 4.0 - FileFormat.GirderGroupSettings.LeftLengthRc
                                            End If
                                            If extLength > 0.0 AndAlso cutoffs > 0.0 Then
                                                ' The left cut-off follows the start-side rule: a
                                                ' negative result moves the end by that distance
                                                ' along the end-to-start direction and draws
                                                ' nothing.
                                                extLength = cutoffs - girderLength / 4.0
                                                If extLength < 0.0 Then
                                                    CoordTool.CalcMove3D(g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, extLength, endPtX, endPtY, endPtZ)
                                                    g0(seg, bar).ENX = endPtX
                                                    g0(seg, bar).ENY = endPtY
                                                    g0(seg, bar).ENZ = endPtZ
                                                    isMatch = False
                                                End If
                                            End If
                                        End If
                                    Case 2
                                        ' Lower bars at a section change toward the right stop at
                                        ' the visibility plane when aborted. Otherwise they keep
                                        ' the default, and all other bars get Kei * 20.
                                        If (Not (FileFormat.GirderGroupSettings.CenterBottomWidth = FileFormat.GirderGroupSettings.RightBottomWidth) Or Not (FileFormat.GirderGroupSettings.CenterDeckDepth = FileFormat.GirderGroupSettings.RightDeckDepth)) AndAlso Math.Sign(g0(seg, bar).Typ Mod 10) = -1 Then
                                            If Detail3D.IsAborted Then
                                                CoordTool.CalcCrossLinePlane(g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, planeA, planeB, planeC, planeD, endPtX, endPtY, endPtZ)
                                                extLength = -1.0
                                            End If
                                        Else
                                            extLength = g0(seg, bar).Kei * 20.0
                                        End If
                                End Select

                                ' The extension is drawn from the bar end back toward its start.
                                If isMatch Then
                                    drawCount = UBound(kmDetArr) + 1
                                    ReDim Preserve kmDetArr(drawCount)
                                    kmDetArr(drawCount) = New DetailDrawing With {.Kind = 11, .Tkei = g0(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(g0(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = Det3DRec, .ShukinRec = g0(seg, bar).ShukinNo, .ShukinPos = 2}
                                    kmDetArr(drawCount).Points = New CoordTool.Point3D(2) {}
                                    kmDetArr(drawCount).Points(1) = New CoordTool.Point3D With {.x = g0(seg, bar).ENX, .y = g0(seg, bar).ENY, .z = g0(seg, bar).ENZ}
                                    If Detail3D.IsAborted And extLength = -1.0 Then
                                        kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = endPtX, .y = endPtY, .z = endPtZ}
                                    Else
                                        ' The piece runs extLength from the end toward the start.
                                        CoordTool.CalcMove3D(g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, g0(seg, bar).STX, g0(seg, bar).STY, g0(seg, bar).STZ, g0(seg, bar).ENX, g0(seg, bar).ENY, g0(seg, bar).ENZ, extLength, endPtX, endPtY, endPtZ)
                                        kmDetArr(drawCount).Points(2) = New CoordTool.Point3D With {.x = endPtX, .y = endPtY, .z = endPtZ}
                                    End If
                                End If
                            End If
                            ' The end counts as finished whether joined, extended or left undrawn.
                            g0(seg, bar).Flg = g0(seg, bar).Flg Or 4
                        End If
                    End If
                Next

                ' Only segments that produced a piece are appended, and the array is reset before
                ' the next segment.
                If UBound(kmDetArr) > 0 Then
                    ' nutFlag is passed as 1.0 or 0.0.
                    Dim nutFlag As Double = 1.0
                    ' Nut geometry is requested only when PlateNutUse is 2.
                    If JobData.BuildSettings.PlateNutUse <> 2 Then
                        nutFlag = 0.0
                    End If
                    ' AppendShukinGeometry receives the segment's pieces with slot 0 empty.
                    AppendShukinGeometry(kmDetArr, nutFlag)
                    kmDetArr = New DetailDrawing(0) {}
                End If
            Next

            ' The neighbours' arrays are written only if a neighbour was linked. Their Flg bits
            ' now carry the laps made here.
            ApplyShukinFlags(Det3DRec, g0)
            ' mhanchiHaiRec holds the neighbour's detail record, so the neighbour's flags go back
            ' to its own detail.
            If mhanchiHaiRec > 0 Then
                ApplyShukinFlags(mhanchiHaiRec, gmhanchiarry)
            End If
            If hanchiHaiRec > 0 Then
                ApplyShukinFlags(hanchiHaiRec, ghanchiarry)
            End If

            ' True is returned even when every bar was skipped or already finished.
            Return True

        End Function
    End Class
End Namespace
