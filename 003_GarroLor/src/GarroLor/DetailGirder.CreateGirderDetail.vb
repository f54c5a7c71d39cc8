Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class DetailGirder

    ''' <summary>
    ''' Builds the lap, hook, bend and tail records for one girder polygon and hands them to
    ''' AppendShukinGeometry one segment at a time. It returns False before any drawing record is
    ''' made when the section check fails, there is no detail record, or a node is missing or
    ''' unreadable. The missing-node exits in the neighbour lookups also return False. The method
    ''' rewrites the shared FileFormat.GirderGroupSettings and GirderGroupHatch and the Flg bits of
    ''' this girder and of the neighbours it matches.
    ''' </summary>
    Private Shared Function CreateGirderDetail(ByVal polyIndex As Integer, ByRef poly As FileFormat.Polygon3DArrayxStructure) As Boolean

        Dim topTeichaku, btmTeichaku, chihanryoku As Integer
        ' detRec is the girder's own detail record for the whole call. Every record drawn for this
        ' girder's bars carries it as Det3DRec, while the lap extension of a neighbour's bar
        ' carries that neighbour's record instead. ApplyShukinFlags writes mainSegs back to detRec
        ' once all segments are done.
        Dim girderHaiRec, detRec As Integer
        Dim girderStaFile As String
        Dim girderStaRec As Integer
        ' These are the axis end points stored on the polygon. The same six values go to
        ' IsSectionAligned, CalcGirderLength, CheckDetailVisibility and BuildGirderSegments, so
        ' all four work from one axis. The neighbours' axes are read into the separate start and
        ' end variables.
        Dim sinSx, sinSy, sinSz, sinEx, sinEy, sinEz As Double
        Dim sectionWidth, cutoffStart, cutoffEnd As Double
        Dim startNode, endNode As FileFormat.KEINODExStructure
        Dim nodeSX, nodeSY, nodeSZ, nodeEX, nodeEY, nodeEZ As Integer
        Dim girderZ, direction As Integer
        Dim planeA, planeB, planeC, planeD As Double
        Dim savedGGS As New FileFormat.GGGSTAxStructure
        Dim savedGGH As New FileFormat.GGGHAIxStructure
        Dim endFlag As Integer
        Dim mainSegs(,), startSegs(,), endSegs(,) As GTeityakuStructure
        Dim startDetRec, endDetRec As Integer
        Dim startGGS As New FileFormat.GGGSTAxStructure
        Dim endGGS As New FileFormat.GGGSTAxStructure
        Dim startGGH As New FileFormat.GGGHAIxStructure
        Dim endGGH As New FileFormat.GGGHAIxStructure
        Dim connRec As Integer
        Dim startHaiRec, startDetailRec, startStaRec As Integer
        Dim startStaFile As String
        Dim startSinSx, startSinSy, startSinSz, startSinEx, startSinEy, startSinEz As Double
        Dim endHaiRec, endDetailRec, endStaRec As Integer
        Dim endStaFile As String
        Dim endSinSx, endSinSy, endSinSz, endSinEx, endSinEy, endSinEz As Double
        Dim startPoly, endPoly, startConnRec, startConnFlag, endConnRec, endConnFlag As Integer
        ' Each bracket starts as a fresh GirderBracket and is passed to FindPolygonIndex for its
        ' side. After that it goes to FindNearestPlaneHits and IsPointInsideBox whenever that
        ' side's support planes are searched. A side skipped through endFlag keeps the fresh
        ' bracket, but none of its steps run.
        Dim startBracket, endBracket As GirderBracket
        Dim recCount As Integer
        Dim drawings() As DetailDrawing
        ' These arrays are indexed by layer number. The start set is used for bars of segment 1
        ' and the endUpper/endLower set for bars of the last segment, so a single-segment girder
        ' fills both sets independently. The Fixed arrays are set only in La2010 mode, for layers
        ' placed in its first pass.
        Dim upperOffsets(), lowerOffsets(), endUpperOffsets(), endLowerOffsets() As Double
        Dim upperFixed(), lowerFixed(), endUpperFixed(), endLowerFixed() As Boolean
        Dim upperDia(), lowerDia(), endUpperDia(), endLowerDia() As Integer
        Dim hit, useEndPoint As Boolean
        Dim outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD As Double
        Dim skipFlags() As Integer
        Dim cntU1, cntU2, cntU3, cntD1, cntD2, cntD3 As Integer
        Dim limU1, limU2, limU3, limD1, limD2, limD3 As Integer
        ' lay and layMax are general scratch integers. Besides layer numbers, lay holds a segment
        ' number in the lap searches and the inner-segment joints, and layMax is briefly a single
        ' bar's layer inside several loops.
        Dim lay, layMax, maxUpper, maxLower, maxDiaStart, maxDiaEnd, spanIndex As Integer
        ' anchorLen is set and read only inside La2010 blocks, where it is la times a diameter,
        ' raised to three quarters of the depth when shorter.
        Dim anchorLen, laStart, laEnd As Double
        Dim baseX, baseY, baseZ, dirX, dirY, dirZ As Double
        Dim hit2X, hit2Y, hit2Z, hit1X, hit1Y, hit1Z As Double
        ' depthStart and depthEnd are computed in the layout step of the first and the last
        ' segment. They are read again only when that same segment's bars are anchored into the
        ' support, so they never carry over to a middle segment.
        Dim depthStart, depthEnd, pitchStart, pitchEnd, minPitchStart, minPitchEnd, edgeLimit As Double
        ' firstPos and lastPos are set only in La2010 mode. They record where the fixed pass began
        ' and where it stopped, and the second placement pass starts from them.
        Dim lastPos, firstPos, pos As Double
        Dim barCount As Integer
        Dim isFirst As Boolean
        Dim startBent, endBent, startBentSaved, endBentSaved As Boolean
        Dim tipX, tipY, tipZ, offset, moveX, moveY, moveZ As Double
        Dim posAbs, posThousands, posHundreds, posTens, posUnits As Integer
        Dim stAnchor, enAnchor As Integer
        Dim savedOuterA, savedOuterB, savedOuterC, savedOuterD, savedInnerA, savedInnerB, savedInnerC, savedInnerD As Double
        Dim vecX, vecY, vecZ, diffX, diffY, diffZ, upX, upY, upZ As Double
        Dim uvnMatrix(,), invMatrix(,) As Double
        Dim minDist, dist As Double
        Dim nearestIndex As Integer
        Dim crossX, crossY, crossZ, ptX, ptY, ptZ, nearX, nearY, nearZ As Double
        Dim materialMode As Integer
        Dim materialName As String
        Dim anchorData1, anchorData2, anchorData3, anchorData4, anchorData5 As Double
        Dim spliceData1, spliceData2, spliceData3, spliceData4, spliceData5 As Double
        Dim btmAnchor, spanCol, anchorMode1, anchorMode2, tableRow As Integer
        Dim needHook As Boolean
        ' Only the sign of signedOffset is ever read. The radius shift of the bend and the choice
        ' of angle routine use Math.Sign(signedOffset), and its size plays no part.
        Dim signedOffset As Double
        Dim inner1X, inner1Y, inner1Z, outer1X, outer1Y, outer1Z, faceDistance, hookLen As Double
        Dim plateType As Integer
        Dim plateData1, plateData2, plateData3, plateData4, plateData5, plateData6 As Double
        Dim bendRadius, bendX, bendY, bendZ As Double
        Dim shift1X, shift1Y, shift1Z, shift2X, shift2Y, shift2Z, cross2X, cross2Y, cross2Z As Double
        Dim legX, legY, legZ, normX, normY, normZ As Double
        Dim obs1X, obs1Y, obs1Z, obs2X, obs2Y, obs2Z, obs3X, obs3Y, obs3Z, obs4X, obs4Y, obs4Z As Double
        Dim centerX, centerY, centerZ, planeOffset As Double
        Dim arcStartX, arcStartY, arcStartZ, arcEndX, arcEndY, arcEndZ As Double
        Dim remainLen, arcValue As Double
        Dim loc1X, loc1Y, loc1Z, loc2X, loc2Y, loc2Z As Double
        Dim coverFactor, tailLen, tailX, tailY, tailZ As Double
        Dim segSX, segSY, segSZ, segEX, segEY, segEZ, resX, resY, resZ As Double
        Dim joined, anchored, linked As Boolean
        Dim dotProduct, lenA, lenB As Double
        Dim nutGap As Double

        ' topTeichaku, btmTeichaku and chihanryoku are read once and steer only the hook decision
        ' for bars anchored in a support. topTeichaku is consulted for top bars, and btmTeichaku
        ' for bottom bars. chihanryoku decides whether btmTeichaku is consulted at all or the
        ' anchor code decides alone.
        topTeichaku = JobData.BuildSettings.Rebar.GirderTeichaku.Top
        btmTeichaku = JobData.BuildSettings.Rebar.GirderTeichaku.Btm
        chihanryoku = JobData.BuildSettings.Kutai.Chihanryoku
        girderHaiRec = poly.HaiRec
        detRec = poly.Det3DRec
        ' girderStaFile is compared with literal names throughout. It picks the settings source
        ' here, the AnchorTable2D row, whether laps to neighbours are allowed, and whether the
        ' connection flags are forced to -1. It is also passed to GetLaValue and
        ' SetRebarMaterialData, so the La value and the anchorage and splice data depend on it.
        girderStaFile = poly.StaFile
        girderStaRec = poly.StaRec
        sinSx = poly.SinSx
        sinSy = poly.SinSy
        sinSz = poly.SinSz
        sinEx = poly.SinEx
        sinEy = poly.SinEy
        sinEz = poly.SinEz

        ' The section check comes before this method touches DetailBackup or the shared settings
        ' and hatch. A failure here therefore leaves all of them as they were before the call.
        If (IsSectionAligned(poly, sinSx, sinSy, sinSz, sinEx, sinEy, sinEz) = False) Then
            CreateGirderDetail = False
            Exit Function
        End If

        ' 0 is the value for no detail record. The test comes before the clone, so
        ' JobData.DetailArray(0) is never cloned.
        If (detRec = 0) Then
            '詳細寸法データが存在しない
            CreateGirderDetail = False
            Exit Function
        End If

        ' The segments of this girder are built from DetailBackup, not from
        ' JobData.DetailArray(detRec). Flags collected on mainSegs reach detRec only through
        ' ApplyShukinFlags at the end.
        DetailBackup = JobData.DetailArray(detRec).Clone()

        ' Settings are replaced only for one of these four file names with a record inside
        ' 1..UBound. Otherwise GirderGroupSettings keeps the value it already held.
        If (girderStaFile = "FGGSTA") Then
            If (0 < girderStaRec And girderStaRec <= UBound(JobData.FGGSTA)) Then
                ' SetGGGsta builds the settings from the chosen record, and the result replaces
                ' the shared GirderGroupSettings outright. The four branches differ only in which
                ' JobData array the record number indexes. The comparisons are exact, so a name in
                ' another case or with spaces matches none of them.
                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.FGGSTA(girderStaRec))
            End If
        ElseIf (girderStaFile = "CFGSTA") Then
            If (0 < girderStaRec And girderStaRec <= UBound(JobData.CFGSTA)) Then
                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CFGSTA(girderStaRec))
            End If
        ElseIf (girderStaFile = "GGGSTA") Then
            If (0 < girderStaRec And girderStaRec <= UBound(JobData.GGGSTA)) Then
                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.GGGSTA(girderStaRec))
            End If
        ElseIf (girderStaFile = "CGGSTA") Then
            If (0 < girderStaRec And girderStaRec <= UBound(JobData.CGGSTA)) Then
                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CGGSTA(girderStaRec))
            End If
        End If

        ' The hatch is replaced whatever the STA file name. Its Cutoff, node IDs, Teichaku codes,
        ' Level and YoriRC are all read from this shared object later. The Teichaku codes used for
        ' every bar always come from here, never from startGGH or endGGH.
        FileFormat.GirderGroupHatch = SetDataClass.SearchJobDataGGhai(girderHaiRec)

        ' sectionWidth is worked out from the stored axis and the settings in force at this point,
        ' before NormalizeEndConnections runs. It is read only in the inner-segment joints, always
        ' as sectionWidth / 4.
        sectionWidth = CalcGirderLength(sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, FileFormat.GirderGroupSettings)
        ' cutoffStart is read only at the end of segment 1 and cutoffEnd only at the start of
        ' segment 3. There a positive value replaces the computed lap length with itself less a
        ' quarter of sectionWidth.
        cutoffStart = FileFormat.GirderGroupHatch.Cutoff.S       '始点延長
        cutoffEnd = FileFormat.GirderGroupHatch.Cutoff.E         '終点延長

        ' Both nodes are fetched before either is checked. When one is missing, the method returns
        ' False with DetailBackup and GirderGroupHatch already replaced, so those shared values
        ' stay as this call left them.
        startNode = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.SNodeID)
        endNode = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.ENodeID)
        If (startNode.ID = 0) Then
            '節点が存在しない
            CreateGirderDetail = False
            Exit Function
        End If
        If (endNode.ID = 0) Then
            '節点が存在しない
            CreateGirderDetail = False
            Exit Function
        End If

#Region "桁座標のZ座標の決定"
        ' The three empty strings are passed as they stand. Coordinates come back as Integers, and
        ' only the plan values and the smaller of the two Z values are kept on the hatch.
        If (CalcSub.GetNodeCoordinates(startNode, nodeSX, nodeSY, nodeSZ, "", "", "") = False) Then
            CreateGirderDetail = False
            Exit Function
        End If
        If (CalcSub.GetNodeCoordinates(endNode, nodeEX, nodeEY, nodeEZ, "", "", "") = False) Then
            CreateGirderDetail = False
            Exit Function
        End If
        ' The lower of the two node levels is the girder level. Span lookups below use girderZ -
        ' 1, so nodes at levels 3 and 4 give girderZ 3 and span index 2.
        girderZ = Math.Min(nodeSZ, nodeEZ)
#End Region

        ' The hatch's plan end points are overwritten with the node coordinates. Every later test
        ' on StartX and EndX, including the Correction test just below, therefore uses node values
        ' and not whatever the hatch record held.
        FileFormat.GirderGroupHatch.StartX = nodeSX
        FileFormat.GirderGroupHatch.StartY = nodeSY
        FileFormat.GirderGroupHatch.EndX = nodeEX
        FileFormat.GirderGroupHatch.EndY = nodeEY
        FileFormat.GirderGroupHatch.Z = girderZ

        ' Correction is 1 when both ends share the same X and 0 otherwise. It becomes direction,
        ' which picks the axis of the 0.01 nudge for a zero-length axis and is passed to every
        ' table lookup. Neighbours are joined only when their Correction equals this one.
        If (FileFormat.GirderGroupHatch.StartX = FileFormat.GirderGroupHatch.EndX) Then
            FileFormat.GirderGroupHatch.Correction = 1
        Else
            FileFormat.GirderGroupHatch.Correction = 0
        End If
        direction = FileFormat.GirderGroupHatch.Correction

        ' planeA..planeD returned here are the plane that bars are cut at when Detail3D.IsAborted
        ' is set in the segment-joint branches.
        If (CheckDetailVisibility(sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, girderZ, direction, planeA, planeB, planeC, planeD) = False) Then
            CreateGirderDetail = False
            Exit Function
        End If

        ' NormalizeEndConnections runs after the hatch has its node coordinates, level and
        ' Correction. Its results are captured in the snapshots taken next.
        NormalizeEndConnections(poly, FileFormat.GirderGroupHatch, FileFormat.GirderGroupSettings)

        ' These are the values from after NormalizeEndConnections. Each neighbour lookup below
        ' puts them back into the shared fields, so once a neighbour has been examined, the main
        ' girder's shared settings are these saved ones.
        savedGGS = FileFormat.GirderGroupSettings.Clone()
        savedGGH = FileFormat.GirderGroupHatch.Clone()

        ' The thousands digit of PointFlag, from the first eight-point solid that has one, picks a
        ' side to leave out: 1 skips the end-side support search and 2 the start side. PointFlag
        ' 2031 gives endFlag 2. Any other value, including none found, searches both sides.
        For solidIdx As Integer = 1 To poly.SolidNum
            If (poly.Solids(solidIdx).PointNum = 8) Then
                ' CInt rounds to the nearest integer, with halves going to the even number, before
                ' the integer division.
                Dim pointFlag As Integer = CInt(poly.Solids(solidIdx).PointFlag)
                ' Integer division keeps everything above the last three digits, so 12031 gives
                ' 12. That stops the scan but matches neither 1 nor 2. A zero or negative result
                ' does not stop the scan, so with no positive result endFlag ends at 0 or below.
                endFlag = pointFlag \ 1000
                If (endFlag > 0) Then Exit For
            End If
        Next

        ' After BuildGirderSegments, mainSegs(0, 0) carries the girder axis in STX..ENZ and the
        ' segment count in Kei. mainSegs(s, 0).STX carries the bar count of segment s, and its
        ' bars start at mainSegs(s, 1). startSegs and endSegs are laid out the same way.
        ReDim mainSegs(0, 0)
        BuildGirderSegments(DetailBackup, sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, mainSegs)

#Region "始点側の接続桁"
        ' With no matching neighbour, startDetRec stays 0 and startSegs stays 0 by 0. Every later
        ' read of startSegs sits behind a startDetRec check.
        ReDim startSegs(0, 0)
        startDetRec = 0
        startGGH.Fugo = ""
        startStaFile = ""
        ' IsDetailAllowed is asked with side 1, this girder's Correction and its level. It governs
        ' only the neighbour search and so the lap. Whether a start support exists is decided
        ' separately, by endFlag and FindPolygonIndex further down.
        If (IsDetailAllowed(direction, girderZ, 1) = True) Then
            ' The first start-side (BUI = 1) connection wins if it is a GGGHAI polygon with a
            ' detail record and the same Correction as this girder. Connections that fail a test
            ' are passed over, and a neighbour running across this girder is never joined.
            For ci As Integer = 1 To UBound(poly.Connect)
                If (poly.Connect(ci).BUI = 1) Then
                    ' ConnectHaiRec indexes JobData.PolygonArray directly. It is used for the
                    ' HaiFile test, for the neighbour's values and later for the neighbour's
                    ' NormalizeEndConnections call.
                    connRec = poly.Connect(ci).ConnectHaiRec
                    If (JobData.PolygonArray(connRec).HaiFile = "GGGHAI") Then
                        ' These locals are overwritten by every GGGHAI connection examined. After
                        ' the loop they hold the matched neighbour's values, or those of the last
                        ' connection examined when none matched. In that case startDetRec stays 0,
                        ' and the lap code that reads the leftovers does not run.
                        startHaiRec = JobData.PolygonArray(connRec).HaiRec
                        startDetailRec = JobData.PolygonArray(connRec).Det3DRec
                        startStaFile = JobData.PolygonArray(connRec).StaFile
                        startStaRec = JobData.PolygonArray(connRec).StaRec
                        startSinSx = JobData.PolygonArray(connRec).SinSx
                        startSinSy = JobData.PolygonArray(connRec).SinSy
                        startSinSz = JobData.PolygonArray(connRec).SinSz
                        startSinEx = JobData.PolygonArray(connRec).SinEx
                        startSinEy = JobData.PolygonArray(connRec).SinEy
                        startSinEz = JobData.PolygonArray(connRec).SinEz
                        ' A connection whose Det3DRec is 0 is passed over before its settings,
                        ' hatch or nodes are read, and the shared fields are not restored for it.
                        If (startDetailRec <> 0) Then
                            ' startGGS follows the same file-name and range rule as this girder's
                            ' settings. With no matching branch it keeps what it held, which is
                            ' the empty object from the declaration or the settings of an earlier
                            ' examined neighbour.
                            If (startStaFile = "FGGSTA") Then
                                If (0 < startStaRec And startStaRec <= UBound(JobData.FGGSTA)) Then
                                    startGGS = SetDataClass.SetGGGsta(JobData.FGGSTA(startStaRec))
                                End If
                            ElseIf (startStaFile = "CFGSTA") Then
                                If (0 < startStaRec And startStaRec <= UBound(JobData.CFGSTA)) Then
                                    startGGS = SetDataClass.SetGGGsta(JobData.CFGSTA(startStaRec))
                                End If
                            ElseIf (startStaFile = "GGGSTA") Then
                                If (0 < startStaRec And startStaRec <= UBound(JobData.GGGSTA)) Then
                                    startGGS = SetDataClass.SetGGGsta(JobData.GGGSTA(startStaRec))
                                End If
                            ElseIf (startStaFile = "CGGSTA") Then
                                If (0 < startStaRec And startStaRec <= UBound(JobData.CGGSTA)) Then
                                    startGGS = SetDataClass.SetGGGsta(JobData.CGGSTA(startStaRec))
                                End If
                            End If

                            startGGH = SetDataClass.SearchJobDataGGhai(startHaiRec)
                            ' The restore happens for every neighbour that gets this far,
                            ' including one that is then rejected because its Correction differs.
                            FileFormat.GirderGroupHatch = savedGGH.Clone()
                            FileFormat.GirderGroupSettings = savedGGS.Clone()

                            ' These lookups reuse startNode, endNode and the node coordinates.
                            ' The neighbour's level goes to startGGH.Z, and girderZ keeps this
                            ' girder's own level.
                            startNode = CalcSub.GetPolyNode(startGGH.SNodeID)
                            endNode = CalcSub.GetPolyNode(startGGH.ENodeID)
                            ' A missing or unreadable node on a neighbour ends the whole method
                            ' with False, not only this search. No segment is drawn and
                            ' ApplyShukinFlags is never called, so no flag of this girder or of
                            ' any neighbour is written back.
                            If (startNode.ID = 0) Then
                                '節点が存在しない
                                CreateGirderDetail = False
                                Exit Function
                            End If
                            If (endNode.ID = 0) Then
                                '節点が存在しない
                                CreateGirderDetail = False
                                Exit Function
                            End If
                            If (CalcSub.GetNodeCoordinates(startNode, nodeSX, nodeSY, nodeSZ, "", "", "") = False) Then
                                CreateGirderDetail = False
                                Exit Function
                            End If
                            If (CalcSub.GetNodeCoordinates(endNode, nodeEX, nodeEY, nodeEZ, "", "", "") = False) Then
                                CreateGirderDetail = False
                                Exit Function
                            End If
                            ' The neighbour's hatch gets its plan end points from its own nodes,
                            ' exactly as this girder's hatch did, so its Correction below comes
                            ' from node coordinates too.
                            startGGH.StartX = nodeSX
                            startGGH.StartY = nodeSY
                            startGGH.EndX = nodeEX
                            startGGH.EndY = nodeEY
                            startGGH.Z = Math.Min(nodeSZ, nodeEZ)

                            If (startGGH.StartX = startGGH.EndX) Then
                                startGGH.Correction = 1
                            Else
                                startGGH.Correction = 0
                            End If

                            ' The shared hatch was just put back, so this compares the neighbour
                            ' with this girder's own Correction.
                            If (FileFormat.GirderGroupHatch.Correction = startGGH.Correction) Then
                                ' startDetRec is set only here. From now on a non-zero value marks
                                ' the start side as matched. It opens the lap search for segment 1
                                ' and the final ApplyShukinFlags call for startSegs.
                                startDetRec = startDetailRec
                                ' The neighbour's segments are built from JobData.DetailArray
                                ' itself, not from a clone, and along the neighbour's own stored
                                ' axis.
                                BuildGirderSegments(JobData.DetailArray(startDetRec), startSinSx, startSinSy, startSinSz, startSinEx, startSinEy, startSinEz, startSegs)
                                ' NormalizeEndConnections runs here on the neighbour's polygon
                                ' with startGGH and startGGS, not with the shared fields. The
                                ' La2010 flag rules later compare this girder's shared values with
                                ' startGGH and startGGS as they stand after this call.
                                NormalizeEndConnections(JobData.PolygonArray(connRec), startGGH, startGGS)
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End If
#End Region

#Region "終点側の接続桁"
        ' Same reset as on the start side. endSegs is read only when endDetRec is non-zero.
        ReDim endSegs(0, 0)
        endDetRec = 0
        endGGH.Fugo = ""
        endStaFile = ""
        ' As on the start side, a refusal here only rules out an end lap. The end support search
        ' further down is governed by endFlag and not by this test.
        If (IsDetailAllowed(direction, girderZ, 2) = True) Then
            ' Mirror of the start-side search over end-side (BUI = 2) connections. The first
            ' qualifying neighbour wins, and its level goes to endGGH.Z.
            For ci As Integer = 1 To UBound(poly.Connect)
                If (poly.Connect(ci).BUI = 2) Then
                    connRec = poly.Connect(ci).ConnectHaiRec
                    ' Only GGGHAI end neighbours are examined. The locals below are overwritten
                    ' for each one, so after the loop they hold the matched neighbour's values or
                    ' those of the last one examined.
                    If (JobData.PolygonArray(connRec).HaiFile = "GGGHAI") Then
                        endHaiRec = JobData.PolygonArray(connRec).HaiRec
                        endDetailRec = JobData.PolygonArray(connRec).Det3DRec
                        endStaFile = JobData.PolygonArray(connRec).StaFile
                        endStaRec = JobData.PolygonArray(connRec).StaRec
                        endSinSx = JobData.PolygonArray(connRec).SinSx
                        endSinSy = JobData.PolygonArray(connRec).SinSy
                        endSinSz = JobData.PolygonArray(connRec).SinSz
                        endSinEx = JobData.PolygonArray(connRec).SinEx
                        endSinEy = JobData.PolygonArray(connRec).SinEy
                        endSinEz = JobData.PolygonArray(connRec).SinEz
                        If (endDetailRec <> 0) Then
                            If (endStaFile = "FGGSTA") Then
                                If (0 < endStaRec And endStaRec <= UBound(JobData.FGGSTA)) Then
                                    endGGS = SetDataClass.SetGGGsta(JobData.FGGSTA(endStaRec))
                                End If
                            ElseIf (endStaFile = "CFGSTA") Then
                                If (0 < endStaRec And endStaRec <= UBound(JobData.CFGSTA)) Then
                                    endGGS = SetDataClass.SetGGGsta(JobData.CFGSTA(endStaRec))
                                End If
                            ElseIf (endStaFile = "GGGSTA") Then
                                If (0 < endStaRec And endStaRec <= UBound(JobData.GGGSTA)) Then
                                    endGGS = SetDataClass.SetGGGsta(JobData.GGGSTA(endStaRec))
                                End If
                            ElseIf (endStaFile = "CGGSTA") Then
                                If (0 < endStaRec And endStaRec <= UBound(JobData.CGGSTA)) Then
                                    endGGS = SetDataClass.SetGGGsta(JobData.CGGSTA(endStaRec))
                                End If
                            End If

                            endGGH = SetDataClass.SearchJobDataGGhai(endHaiRec)
                            ' The shared fields are restored for each examined end neighbour too.
                            ' After both searches they again equal the snapshots, whichever
                            ' neighbour was looked at last.
                            FileFormat.GirderGroupHatch = savedGGH.Clone()
                            FileFormat.GirderGroupSettings = savedGGS.Clone()

                            startNode = CalcSub.GetPolyNode(endGGH.SNodeID)
                            endNode = CalcSub.GetPolyNode(endGGH.ENodeID)
                            ' A missing end-neighbour node ends the method with False even when
                            ' the start side already matched and built startSegs. Those start-side
                            ' results are dropped, and no flags are written back.
                            If (startNode.ID = 0) Then
                                '節点が存在しない
                                CreateGirderDetail = False
                                Exit Function
                            End If
                            If (endNode.ID = 0) Then
                                '節点が存在しない
                                CreateGirderDetail = False
                                Exit Function
                            End If
                            If (CalcSub.GetNodeCoordinates(startNode, nodeSX, nodeSY, nodeSZ, "", "", "") = False) Then
                                CreateGirderDetail = False
                                Exit Function
                            End If
                            If (CalcSub.GetNodeCoordinates(endNode, nodeEX, nodeEY, nodeEZ, "", "", "") = False) Then
                                CreateGirderDetail = False
                                Exit Function
                            End If
                            endGGH.StartX = nodeSX
                            endGGH.StartY = nodeSY
                            endGGH.EndX = nodeEX
                            endGGH.EndY = nodeEY
                            endGGH.Z = Math.Min(nodeSZ, nodeEZ)

                            If (endGGH.StartX = endGGH.EndX) Then
                                endGGH.Correction = 1
                            Else
                                endGGH.Correction = 0
                            End If

                            ' Only a neighbour whose Correction equals this girder's is joined at
                            ' the end.
                            If (FileFormat.GirderGroupHatch.Correction = endGGH.Correction) Then
                                ' endDetRec is set only here. A non-zero value opens the end lap
                                ' search and the ApplyShukinFlags call for endSegs.
                                endDetRec = endDetailRec
                                ' The end neighbour's segments also come straight from
                                ' JobData.DetailArray, built along that neighbour's own stored
                                ' axis.
                                BuildGirderSegments(JobData.DetailArray(endDetRec), endSinSx, endSinSy, endSinSz, endSinEx, endSinEy, endSinEz, endSegs)
                                NormalizeEndConnections(JobData.PolygonArray(connRec), endGGH, endGGS)
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End If
#End Region

#Region "ポリゴン、メンバー"
        startPoly = 0
        ' startConnRec and startConnFlag stay 0 when the side is skipped. They are read only
        ' inside blocks that also require startPoly, so in that case their value has no effect.
        startConnRec = 0
        startConnFlag = 0
        startBracket = New GirderBracket()
        ' endFlag 2 leaves startPoly 0, which turns off every start-side step below.
        If (endFlag <> 2) Then
            ' FindPolygonIndex is asked for side 1 with this girder's level and Correction. It
            ' receives startBracket, startConnRec and startConnFlag, and a returned index of 0 is
            ' treated as no start support.
            startPoly = FindPolygonIndex(1, polyIndex, poly, girderZ, direction, startBracket, startConnRec, startConnFlag)
            ' A connected member with LineID 2002 or 2102 counts as no connection (startConnRec
            ' 0). That selects the first branch of the hook rule.
            If (startConnRec > 0) Then
                If (JobData.PolygonArray(startConnRec).LineID = CadLineID.KisoID) Then
                    startConnRec = 0
                End If
                If (JobData.PolygonArray(startConnRec).LineID = CadLineID.FhasID) Then
                    startConnRec = 0
                End If
            End If
            ' For FGGSTA and CFGSTA girders, the flag from FindPolygonIndex is replaced by -1. Top
            ' bars then ignore topTeichaku and hook only on a non-zero anchor code. With a
            ' connection record, bottom bars do the same.
            If (girderStaFile = "FGGSTA") OrElse (girderStaFile = "CFGSTA") Then
                startConnFlag = -1
            End If
        End If

        endPoly = 0
        endConnRec = 0
        endConnFlag = 0
        endBracket = New GirderBracket()
        ' endFlag 1 leaves endPoly 0, which turns off every end-side step below.
        If (endFlag <> 1) Then
            ' The end-side call passes 2 and receives endBracket, endConnRec and endConnFlag. The
            ' end anchorage reads these in place of the start values.
            endPoly = FindPolygonIndex(2, polyIndex, poly, girderZ, direction, endBracket, endConnRec, endConnFlag)
            If (endConnRec > 0) Then
                If (JobData.PolygonArray(endConnRec).LineID = CadLineID.KisoID) Then
                    endConnRec = 0
                End If
                If (JobData.PolygonArray(endConnRec).LineID = CadLineID.FhasID) Then
                    endConnRec = 0
                End If
            End If
            ' The -1 override is applied whatever FindPolygonIndex returned, so it also holds when
            ' no end support was found.
            If (girderStaFile = "FGGSTA") OrElse (girderStaFile = "CFGSTA") Then
                endConnFlag = -1
            End If
        End If
#End Region

        ' Each segment gets its own drawings list. Element 0 stays empty and records are appended
        ' from index 1, so UBound(drawings) > 0 means at least one record. With Kei 0 nothing is
        ' drawn, but the flags are still written back and True is returned.
        For seg As Integer = 1 To mainSegs(0, 0).Kei
            ' recCount is reset with the array. Each append below recomputes it from
            ' UBound(drawings) and does not increment it.
            recCount = 0
            ReDim drawings(recCount)
            ' All offset, Fixed and diameter arrays go back to one element for every segment, and
            ' their values are cleared. A middle segment therefore never sees the layer data of
            ' the first or the last.
            ReDim upperOffsets(0)
            ReDim upperFixed(0)
            ReDim lowerOffsets(0)
            ReDim lowerFixed(0)
            ReDim upperDia(0)
            ReDim lowerDia(0)
            ReDim endUpperOffsets(0)
            ReDim endUpperFixed(0)
            ReDim endLowerOffsets(0)
            ReDim endLowerFixed(0)
            ReDim endUpperDia(0)
            ReDim endLowerDia(0)

#Region "始点側の鉄筋配置"
            ' The start-side layer layout is worked out only for the first segment and the end
            ' side only for the last. With a single segment, both run on it.
            If (startPoly <> 0 AndAlso seg = 1) Then
                useEndPoint = False
                ' A support whose LineID is RharID gets its faces from FindPolygonSurfaceHits,
                ' with side 0 and the girder axis taken from start to end. Any other support uses
                ' FindNearestPlaneHits with the bracket. Both give the outer and inner faces as
                ' plane coefficients A, B, C, D, matching A x + B y + C z + D = 0, which is how
                ' innerD is rebuilt later.
                hit = False
                If (JobData.PolygonArray(startPoly).LineID = CadLineID.RharID) Then
                    hit = FindPolygonSurfaceHits(polyIndex, poly, 0, mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, mainSegs(0, 0).ENX, mainSegs(0, 0).ENY, mainSegs(0, 0).ENZ, startPoly, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)
                Else
                    hit = FindNearestPlaneHits(mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, mainSegs(0, 0).ENX, mainSegs(0, 0).ENY, mainSegs(0, 0).ENZ, startPoly, startBracket, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)
                End If
                ' Bit 2 marks a bar's start end as already handled and bit 4 its end end. Bars
                ' carrying the bit are left out of the layer count and diameters below.
                ReDim skipFlags(CInt(mainSegs(seg, 0).STX))
                ' In La2010 mode the flags are rebuilt. In array order, the first u1futo + u1hoso
                ' bars of top layer 1 get bit 2, and likewise for the other five layers, so with 2
                ' + 1 the first three layer-1 bars are set. A mismatch with the start neighbour in
                ' level, Level plus deck depth, YoriRC or deck depths clears the flag again.
                If (Detail3D.IsLa2010Mode) Then
                    ' The six counters restart for each first segment and number the bars of each
                    ' layer in array order. Which bars receive bit 2 therefore depends on the
                    ' order in which BuildGirderSegments produced them.
                    cntU1 = 0
                    cntU2 = 0
                    cntU3 = 0
                    cntD1 = 0
                    cntD2 = 0
                    cntD3 = 0
                    ' Each limit is the start neighbour's futo count plus its hoso count for that
                    ' layer, taken from startGGS and not from this girder's settings. With no
                    ' matched neighbour, startGGS keeps its initial or last-loaded values.
                    limU1 = startGGS.RTEK.u1futo + startGGS.RTEK.u1hoso
                    limU2 = startGGS.RTEK.u2futo + startGGS.RTEK.u2hoso
                    limU3 = startGGS.RTEK.u3futo + startGGS.RTEK.u3hoso
                    limD1 = startGGS.RTEK.d1futo + startGGS.RTEK.d1hoso
                    limD2 = startGGS.RTEK.d2futo + startGGS.RTEK.d2hoso
                    limD3 = startGGS.RTEK.d3futo + startGGS.RTEK.d3hoso
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        ' Mod keeps the sign of Typ, so -12 gives -2. Positive values are top
                        ' layers 1 to 3 and negative values bottom layers 1 to 3.
                        lay = mainSegs(seg, b).Typ Mod 10
                        ' skipFlags starts at 0 for every bar, so in this mode the stored Flg bits
                        ' play no part in the layout.
                        skipFlags(b) = 0
                        Select Case lay
                            Case 1
                                cntU1 += 1
                                If (cntU1 <= limU1) Then skipFlags(b) = skipFlags(b) Or 2
                            Case 2
                                cntU2 += 1
                                If (cntU2 <= limU2) Then skipFlags(b) = skipFlags(b) Or 2
                            Case 3
                                cntU3 += 1
                                If (cntU3 <= limU3) Then skipFlags(b) = skipFlags(b) Or 2
                            Case -1
                                cntD1 += 1
                                If (cntD1 <= limD1) Then skipFlags(b) = skipFlags(b) Or 2
                            Case -2
                                cntD2 += 1
                                If (cntD2 <= limD2) Then skipFlags(b) = skipFlags(b) Or 2
                            Case -3
                                cntD3 += 1
                                If (cntD3 <= limD3) Then skipFlags(b) = skipFlags(b) Or 2
                        End Select
                        ' The mismatch tests run after the counting, so a bar whose flag is then
                        ' cleared still uses up one place in its layer's count. Top bars compare
                        ' hatch levels directly. Bottom bars compare level plus this girder's
                        ' LeftDeckDepth with the neighbour's level plus its RightDeckDepth, and
                        ' the end side swaps the two depths.
                        If (Math.Sign(lay) > 0) Then
                            If (FileFormat.GirderGroupHatch.Level <> startGGH.Level) Then
                                skipFlags(b) = 0
                            End If
                        ElseIf (Math.Sign(lay) < 0 AndAlso FileFormat.GirderGroupHatch.Level + FileFormat.GirderGroupSettings.LeftDeckDepth <> startGGH.Level + startGGS.RightDeckDepth) Then
                            skipFlags(b) = 0
                        End If
                        ' The YoriRC T and S values must match as well. These two tests apply to
                        ' top and bottom bars alike.
                        If (FileFormat.GirderGroupHatch.YoriRC.T <> startGGH.YoriRC.T) Then
                            skipFlags(b) = 0
                        End If
                        If (FileFormat.GirderGroupHatch.YoriRC.S <> startGGH.YoriRC.S) Then
                            skipFlags(b) = 0
                        End If
                        If (lay < 0) Then
                            ' For a bottom bar, this girder's CenterDeckDepth must also equal its
                            ' own LeftDeckDepth. This test uses only this girder's settings.
                            If (FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.LeftDeckDepth) Then
                                skipFlags(b) = 0
                            End If
                            ' And evaluates both sides, and the flag is cleared only when both
                            ' comparisons fail.
                            If (Not (FileFormat.GirderGroupSettings.LeftDeckDepth = startGGS.RightDeckDepth) And Not (startGGS.CenterDeckDepth = startGGS.RightDeckDepth)) Then
                                skipFlags(b) = 0
                            End If
                        End If
                    Next
                Else
                    ' Outside La2010 mode, the stored Flg bits are used as they are.
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        skipFlags(b) = mainSegs(seg, b).Flg
                    Next
                End If

                ' maxUpper and maxLower are the deepest top and bottom layer numbers among bars
                ' without bit 2 in skipFlags. A bottom layer counts by its absolute value.
                maxUpper = 0
                maxLower = 0
                For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                    If ((skipFlags(b) And 2) = 0) Then
                        lay = mainSegs(seg, b).Typ Mod 10
                        If (lay > 0) Then
                            If (maxUpper < lay) Then maxUpper = lay
                        ElseIf (maxLower < Math.Abs(lay)) Then
                            maxLower = Math.Abs(lay)
                        End If
                    End If
                Next
                ' Layer arrays are indexed by layer number 1..layMax, and index 0 is unused. With
                ' every bar flagged out, layMax is 0 and no layer is placed.
                layMax = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))
                ' Each of the six arrays is re-created with layMax + 1 elements, which also clears
                ' any value from before.
                ReDim upperOffsets(layMax)
                ReDim upperFixed(layMax)
                ReDim lowerOffsets(layMax)
                ReDim lowerFixed(layMax)
                ReDim upperDia(layMax)
                ReDim lowerDia(layMax)
                maxDiaStart = 0
                ' maxDiaStart takes every bar of the segment, including those flagged out of the
                ' layout. upperDia and lowerDia keep the diameter of the last unflagged bar of
                ' each layer.
                For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                    ' maxDiaStart is the largest Kei in the whole segment. It sets the first-pass
                    ' gap through MapDimension, the step between positions and the La lookup, so a
                    ' thick bar that is already handled still widens the layout of the others.
                    If (maxDiaStart < mainSegs(seg, b).Kei) Then
                        maxDiaStart = mainSegs(seg, b).Kei
                    End If
                    If ((skipFlags(b) And 2) = 0) Then
                        layMax = mainSegs(seg, b).Typ Mod 10
                        If (layMax > 0) Then
                            upperDia(layMax) = mainSegs(seg, b).Kei
                        Else
                            lowerDia(Math.Abs(layMax)) = mainSegs(seg, b).Kei
                        End If
                    End If
                Next
                If (Detail3D.IsLa2010Mode) Then
                    ' The La value is looked up for the largest diameter as "D" & size, for
                    ' example "D25". Outside La2010 mode laStart is not refreshed and is not read.
                    spanIndex = girderZ - 1
                    laStart = Detail3D.GetLaValue(spanIndex, girderStaFile, direction, "D" & maxDiaStart.ToString())
                End If
                ' This recomputation restores layMax after its use as a single bar's layer number
                ' in the diameter loop.
                layMax = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))

                ' depthStart is the distance along the girder axis between the inner and outer
                ' support planes. Planes 800 apart along the axis give 800.
                baseX = mainSegs(0, 0).STX
                baseY = mainSegs(0, 0).STY
                baseZ = mainSegs(0, 0).STZ
                dirX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                dirY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                dirZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, innerA, innerB, innerC, innerD, hit2X, hit2Y, hit2Z)
                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, outerA, outerB, outerC, outerD, hit1X, hit1Y, hit1Z)
                depthStart = Math.Sqrt((hit2X - hit1X) ^ 2 + (hit2Y - hit1Y) ^ 2 + (hit2Z - hit1Z) ^ 2)
                ' The initial gap between bars comes from MapDimension for the largest diameter.
                ' 150 is the lowest position the last bar may reach on the first pass, and 5 is
                ' the smallest gap tried.
                pitchStart = MapDimension(maxDiaStart)
                edgeLimit = 150
                minPitchStart = 5

                ' Bars are placed from the outermost layer inward, bottom before top within a
                ' layer. Placing starts at a quarter of the depth and steps by gap plus largest
                ' diameter between bars, and each offset is the position plus half that layer's
                ' own diameter. If the last bar's position is still at least 150, the first pass
                ' stands. Otherwise the gap is recomputed and a second pass runs, and its result
                ' is kept whatever it gives. Example with depth 800, two D25 bars in layer 1 and
                ' gap 30: the offsets are 212.5 and 157.5 and the last position is 145, below 150.
                ' The new gap is (200 - 150 - 25) / 1 = 25, and the second pass gives offsets
                ' 212.5 and 162.5.
                For iter As Integer = 1 To 2
                    barCount = 0
                    pos = 0.25 * depthStart
                    isFirst = True
                    For lay = layMax To 1 Step -1
                        If (lowerDia(lay) > 0) Then
                            If (Not isFirst) Then
                                pos -= maxDiaStart
                            End If
                            lowerOffsets(lay) = pos + lowerDia(lay) / 2
                            pos -= pitchStart
                            ' barCount counts layer entries and not bars. A layer side holding
                            ' several bars gets one position and counts once.
                            barCount += 1
                            isFirst = False
                        End If
                        If (upperDia(lay) > 0) Then
                            If (Not isFirst) Then
                                pos -= maxDiaStart
                            End If
                            upperOffsets(lay) = pos + upperDia(lay) / 2
                            pos -= pitchStart
                            barCount += 1
                            isFirst = False
                        End If
                    Next
                    ' pos + pitchStart is the position of the last bar placed, because one gap was
                    ' already taken off after it.
                    If Not (pos + pitchStart < edgeLimit) Then
                        Exit For
                    End If
                    ' If the 150 margin leaves no room at all, the gap drops to 5, and to 0 when a
                    ' gap of five cannot fit either.
                    If (0.25 * depthStart - edgeLimit - maxDiaStart * CDbl(barCount - 1) < 0) Then
                        pitchStart = minPitchStart
                        If (0.25 * depthStart - maxDiaStart * CDbl(barCount - 1) - minPitchStart * (barCount - 1) <= 0) Then
                            ' With a gap of 0, the second pass places positions exactly one
                            ' largest diameter apart.
                            pitchStart = 0
                        End If
                    Else
                        ' The room left above the 150 margin, after one largest diameter per step,
                        ' is shared out over the barCount - 1 steps between bars.
                        pitchStart = (0.25 * depthStart - edgeLimit - maxDiaStart * CDbl(barCount - 1)) / (barCount - 1)
                    End If
                Next

                ' La2010 mode replaces these offsets. The first bar sits at depth minus the
                ' anchorage length plus half of ToLargerBarSize(largest diameter), and later bars
                ' step inward by that same size. The anchorage length is la times diameter but
                ' never less than three quarters of the depth. For example, la 20 with D25 gives
                ' 500, which is raised to 600 for depth 800, so the first bar is at 200 plus half
                ' the larger size.
                If (Detail3D.IsLa2010Mode) Then
                    pitchStart = Detail3D.ToLargerBarSize(maxDiaStart)
                    anchorLen = laStart * maxDiaStart
                    If (anchorLen < 0.75 * depthStart) Then
                        anchorLen = 0.75 * depthStart
                    End If
                    pos = depthStart - anchorLen
                    pos += Detail3D.ToLargerBarSize(maxDiaStart) / 2
                    lastPos = pos
                    firstPos = pos
                    isFirst = True
                    ' This pass still uses the layMax and the diameters from the bit-2 filter, so
                    ' only layers with at least one unflagged bar are fixed here.
                    For lay = layMax To 1 Step -1
                        If (lowerDia(lay) > 0) Then
                            lowerOffsets(lay) = pos
                            pos -= pitchStart
                            lastPos = pos
                            isFirst = False
                            ' The Fixed mark keeps this layer's offset from being overwritten when
                            ' the remaining layers are placed below.
                            lowerFixed(lay) = True
                        End If
                        If (upperDia(lay) > 0) Then
                            upperOffsets(lay) = pos
                            pos -= pitchStart
                            lastPos = pos
                            isFirst = False
                            upperFixed(lay) = True
                        End If
                    Next
                    ' This second La2010 pass counts layers over all bars, including those flagged
                    ' out above. It grows the arrays with Preserve only when more layers appear,
                    ' so offsets and Fixed marks from the first pass survive. It then resets the
                    ' diameters from every bar, and this may raise maxDiaStart after the anchorage
                    ' length was already taken.
                    maxUpper = 0
                    maxLower = 0
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        lay = mainSegs(seg, b).Typ Mod 10
                        If (lay > 0) Then
                            If (maxUpper < lay) Then maxUpper = lay
                        ElseIf (maxLower < Math.Abs(lay)) Then
                            maxLower = Math.Abs(lay)
                        End If
                    Next
                    lay = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))
                    If (layMax < lay) Then
                        ReDim Preserve upperOffsets(lay)
                        ReDim Preserve lowerOffsets(lay)
                        ReDim Preserve upperFixed(lay)
                        ReDim Preserve lowerFixed(lay)
                        ReDim Preserve upperDia(lay)
                        ReDim Preserve lowerDia(lay)
                    End If
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        If (maxDiaStart < mainSegs(seg, b).Kei) Then
                            maxDiaStart = mainSegs(seg, b).Kei
                        End If
                        layMax = mainSegs(seg, b).Typ Mod 10
                        If (layMax > 0) Then
                            upperDia(layMax) = mainSegs(seg, b).Kei
                        Else
                            lowerDia(Math.Abs(layMax)) = mainSegs(seg, b).Kei
                        End If
                    Next
                    ' From here layMax covers every layer present in the segment, flagged or not,
                    ' and the arrays have at least that many elements.
                    layMax = lay
                    ' Bars not fixed by the first La2010 pass are placed after the last fixed one,
                    ' each one largest diameter further and then one gap. If nothing was fixed,
                    ' the start is moved out by one diameter so the first step cancels it.
                    pos = lastPos
                    If (lastPos = firstPos) Then
                        pos += maxDiaStart
                    End If
                    ' Example: with lastPos 150, maxDiaStart 25 and a step of 32, the first
                    ' unfixed layer is placed at 125. The position then drops to 93, so a second
                    ' unfixed layer would sit at 68.
                    For lay = layMax To 1 Step -1
                        If (lowerDia(lay) > 0 AndAlso Not lowerFixed(lay)) Then
                            pos -= maxDiaStart
                            lowerOffsets(lay) = pos
                            pos -= pitchStart
                        End If
                        If (upperDia(lay) > 0 AndAlso Not upperFixed(lay)) Then
                            pos -= maxDiaStart
                            upperOffsets(lay) = pos
                            pos -= pitchStart
                        End If
                    Next
                End If

                ' Outside La2010 mode, one unhandled bar whose bend point (depth less its offset,
                ' from its start) falls outside the support polygon turns the bend off for the
                ' whole segment. Per-bar trimming below can turn it back on for that bar only.
                startBent = True
                If (Not Detail3D.IsLa2010Mode) Then
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        ' The segment-wide test reads the stored Flg, not skipFlags, and takes
                        ' each bar's offset from the arrays just filled.
                        If ((mainSegs(seg, b).Flg And 2) = 0) Then
                            baseX = mainSegs(seg, b).STX
                            baseY = mainSegs(seg, b).STY
                            baseZ = mainSegs(seg, b).STZ
                            tipX = mainSegs(seg, b).ENX
                            tipY = mainSegs(seg, b).ENY
                            tipZ = mainSegs(seg, b).ENZ
                            layMax = mainSegs(seg, b).Typ Mod 10
                            If (layMax > 0) Then
                                offset = upperOffsets(layMax)
                            Else
                                offset = lowerOffsets(Math.Abs(layMax))
                            End If
                            CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, depthStart - Math.Abs(offset), moveX, moveY, moveZ)
                            ' ClassifyPointInPolygon gets only the plan X and Y of the probe
                            ' point. A result of -1 is the one that turns the bend off.
                            If (startPoly <> 0 AndAlso ClassifyPointInPolygon(startPoly, moveX, moveY) = -1) Then
                                startBent = False
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
#End Region

#Region "終点側の鉄筋配置"
            ' Mirror of the start-side layout for the last segment. It uses the end neighbour's
            ' RTEK limits, bit 4, and endUpper/endLower arrays.
            If (endPoly <> 0 AndAlso seg = mainSegs(0, 0).Kei) Then
                useEndPoint = False
                hit = False
                If (JobData.PolygonArray(endPoly).LineID = CadLineID.RharID) Then
                    ' Side 1 and the axis taken from its end back to its start make the face
                    ' search work from the girder's end support.
                    hit = FindPolygonSurfaceHits(polyIndex, poly, 1, mainSegs(0, 0).ENX, mainSegs(0, 0).ENY, mainSegs(0, 0).ENZ, mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, endPoly, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)
                Else
                    hit = FindNearestPlaneHits(mainSegs(0, 0).ENX, mainSegs(0, 0).ENY, mainSegs(0, 0).ENZ, mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, endPoly, endBracket, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)
                End If
                ReDim skipFlags(CInt(mainSegs(seg, 0).STX))
                If (Detail3D.IsLa2010Mode) Then
                    cntU1 = 0
                    cntU2 = 0
                    cntU3 = 0
                    cntD1 = 0
                    cntD2 = 0
                    cntD3 = 0
                    ' The limits come from endGGS, so the number of bars given bit 4 in each layer
                    ' follows the end neighbour's futo and hoso counts.
                    limU1 = endGGS.RTEK.u1futo + endGGS.RTEK.u1hoso
                    limU2 = endGGS.RTEK.u2futo + endGGS.RTEK.u2hoso
                    limU3 = endGGS.RTEK.u3futo + endGGS.RTEK.u3hoso
                    limD1 = endGGS.RTEK.d1futo + endGGS.RTEK.d1hoso
                    limD2 = endGGS.RTEK.d2futo + endGGS.RTEK.d2hoso
                    limD3 = endGGS.RTEK.d3futo + endGGS.RTEK.d3hoso
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        lay = mainSegs(seg, b).Typ Mod 10
                        skipFlags(b) = 0
                        Select Case lay
                            Case 1
                                cntU1 += 1
                                If (cntU1 <= limU1) Then skipFlags(b) = skipFlags(b) Or 4
                            Case 2
                                cntU2 += 1
                                If (cntU2 <= limU2) Then skipFlags(b) = skipFlags(b) Or 4
                            Case 3
                                cntU3 += 1
                                If (cntU3 <= limU3) Then skipFlags(b) = skipFlags(b) Or 4
                            Case -1
                                cntD1 += 1
                                If (cntD1 <= limD1) Then skipFlags(b) = skipFlags(b) Or 4
                            Case -2
                                cntD2 += 1
                                If (cntD2 <= limD2) Then skipFlags(b) = skipFlags(b) Or 4
                            Case -3
                                cntD3 += 1
                                If (cntD3 <= limD3) Then skipFlags(b) = skipFlags(b) Or 4
                        End Select
                        ' Top bars compare this girder's Level with the end neighbour's. Bottom
                        ' bars compare Level plus this girder's RightDeckDepth with the
                        ' neighbour's Level plus its LeftDeckDepth, the reverse pairing of the
                        ' start side.
                        If (Math.Sign(lay) > 0) Then
                            If (FileFormat.GirderGroupHatch.Level <> endGGH.Level) Then
                                skipFlags(b) = 0
                            End If
                        ElseIf (Math.Sign(lay) < 0 AndAlso FileFormat.GirderGroupHatch.Level + FileFormat.GirderGroupSettings.RightDeckDepth <> endGGH.Level + endGGS.LeftDeckDepth) Then
                            skipFlags(b) = 0
                        End If
                        If (FileFormat.GirderGroupHatch.YoriRC.T <> endGGH.YoriRC.T) Then
                            skipFlags(b) = 0
                        End If
                        If (FileFormat.GirderGroupHatch.YoriRC.S <> endGGH.YoriRC.S) Then
                            skipFlags(b) = 0
                        End If
                        If (lay < 0) Then
                            ' Bottom bars here also need CenterDeckDepth to equal RightDeckDepth,
                            ' where the start side tested LeftDeckDepth. The next test clears the
                            ' flag only when both of its comparisons fail.
                            If (FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.RightDeckDepth) Then
                                skipFlags(b) = 0
                            End If
                            If (Not (FileFormat.GirderGroupSettings.RightDeckDepth = endGGS.LeftDeckDepth) And Not (endGGS.CenterDeckDepth = endGGS.LeftDeckDepth)) Then
                                skipFlags(b) = 0
                            End If
                        End If
                    Next
                Else
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        skipFlags(b) = mainSegs(seg, b).Flg
                    Next
                End If

                maxUpper = 0
                maxLower = 0
                For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                    If ((skipFlags(b) And 4) = 0) Then
                        lay = mainSegs(seg, b).Typ Mod 10
                        If (lay > 0) Then
                            If (maxUpper < lay) Then maxUpper = lay
                        ElseIf (maxLower < Math.Abs(lay)) Then
                            maxLower = Math.Abs(lay)
                        End If
                    End If
                Next
                layMax = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))
                ReDim endUpperOffsets(layMax)
                ReDim endUpperFixed(layMax)
                ReDim endLowerOffsets(layMax)
                ReDim endLowerFixed(layMax)
                ReDim endUpperDia(layMax)
                ReDim endLowerDia(layMax)
                maxDiaEnd = 0
                For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                    If (maxDiaEnd < mainSegs(seg, b).Kei) Then
                        maxDiaEnd = mainSegs(seg, b).Kei
                    End If
                    If ((skipFlags(b) And 4) = 0) Then
                        layMax = mainSegs(seg, b).Typ Mod 10
                        If (layMax > 0) Then
                            endUpperDia(layMax) = mainSegs(seg, b).Kei
                        Else
                            endLowerDia(Math.Abs(layMax)) = mainSegs(seg, b).Kei
                        End If
                    End If
                Next
                If (Detail3D.IsLa2010Mode) Then
                    ' The end side looks up its own La value for the largest diameter in this
                    ' segment. With one segment that is the same diameter as the start's, but the
                    ' lookup is still made separately.
                    spanIndex = girderZ - 1
                    laEnd = Detail3D.GetLaValue(spanIndex, girderStaFile, direction, "D" & maxDiaEnd.ToString())
                End If
                layMax = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))

                baseX = mainSegs(0, 0).ENX
                baseY = mainSegs(0, 0).ENY
                baseZ = mainSegs(0, 0).ENZ
                dirX = mainSegs(0, 0).STX - mainSegs(0, 0).ENX
                dirY = mainSegs(0, 0).STY - mainSegs(0, 0).ENY
                dirZ = mainSegs(0, 0).STZ - mainSegs(0, 0).ENZ
                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, innerA, innerB, innerC, innerD, hit2X, hit2Y, hit2Z)
                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, outerA, outerB, outerC, outerD, hit1X, hit1Y, hit1Z)
                ' depthEnd is measured along the axis from the girder end back toward its start.
                depthEnd = Math.Sqrt((hit2X - hit1X) ^ 2 + (hit2Y - hit1Y) ^ 2 + (hit2Z - hit1Z) ^ 2)
                ' The end layout repeats the start's two-pass gap search with depthEnd, maxDiaEnd
                ' and pitchEnd. It writes only into the endUpper and endLower arrays, so the start
                ' arrays of a single-segment girder are left as they were.
                pitchEnd = MapDimension(maxDiaEnd)
                edgeLimit = 150
                minPitchEnd = 5

                For iter As Integer = 1 To 2
                    barCount = 0
                    pos = 0.25 * depthEnd
                    isFirst = True
                    For lay = layMax To 1 Step -1
                        If (endLowerDia(lay) > 0) Then
                            If (Not isFirst) Then
                                pos -= maxDiaEnd
                            End If
                            endLowerOffsets(lay) = pos + endLowerDia(lay) / 2
                            pos -= pitchEnd
                            barCount += 1
                            isFirst = False
                        End If
                        If (endUpperDia(lay) > 0) Then
                            If (Not isFirst) Then
                                pos -= maxDiaEnd
                            End If
                            endUpperOffsets(lay) = pos + endUpperDia(lay) / 2
                            pos -= pitchEnd
                            barCount += 1
                            isFirst = False
                        End If
                    Next
                    If Not (pos + pitchEnd < edgeLimit) Then
                        Exit For
                    End If
                    If (0.25 * depthEnd - edgeLimit - maxDiaEnd * CDbl(barCount - 1) < 0) Then
                        pitchEnd = minPitchEnd
                        If (0.25 * depthEnd - maxDiaEnd * CDbl(barCount - 1) - minPitchEnd * (barCount - 1) <= 0) Then
                            pitchEnd = 0
                        End If
                    Else
                        pitchEnd = (0.25 * depthEnd - edgeLimit - maxDiaEnd * CDbl(barCount - 1)) / (barCount - 1)
                    End If
                Next

                If (Detail3D.IsLa2010Mode) Then
                    pitchEnd = Detail3D.ToLargerBarSize(maxDiaEnd)
                    anchorLen = laEnd * maxDiaEnd
                    If (anchorLen < 0.75 * depthEnd) Then
                        anchorLen = 0.75 * depthEnd
                    End If
                    pos = depthEnd - anchorLen
                    pos += Detail3D.ToLargerBarSize(maxDiaEnd) / 2
                    lastPos = pos
                    firstPos = pos
                    isFirst = True
                    For lay = layMax To 1 Step -1
                        If (endLowerDia(lay) > 0) Then
                            endLowerOffsets(lay) = pos
                            pos -= pitchEnd
                            lastPos = pos
                            isFirst = False
                            endLowerFixed(lay) = True
                        End If
                        If (endUpperDia(lay) > 0) Then
                            endUpperOffsets(lay) = pos
                            pos -= pitchEnd
                            lastPos = pos
                            isFirst = False
                            endUpperFixed(lay) = True
                        End If
                    Next
                    maxUpper = 0
                    maxLower = 0
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        lay = mainSegs(seg, b).Typ Mod 10
                        If (lay > 0) Then
                            If (maxUpper < lay) Then maxUpper = lay
                        ElseIf (maxLower < Math.Abs(lay)) Then
                            maxLower = Math.Abs(lay)
                        End If
                    Next
                    lay = CInt(IIf(maxUpper > maxLower, maxUpper, maxLower))
                    If (layMax < lay) Then
                        ReDim Preserve endUpperOffsets(lay)
                        ReDim Preserve endLowerOffsets(lay)
                        ReDim Preserve endUpperFixed(lay)
                        ReDim Preserve endLowerFixed(lay)
                        ReDim Preserve endUpperDia(lay)
                        ReDim Preserve endLowerDia(lay)
                    End If
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        If (maxDiaEnd < mainSegs(seg, b).Kei) Then
                            maxDiaEnd = mainSegs(seg, b).Kei
                        End If
                        layMax = mainSegs(seg, b).Typ Mod 10
                        If (layMax > 0) Then
                            endUpperDia(layMax) = mainSegs(seg, b).Kei
                        Else
                            endLowerDia(Math.Abs(layMax)) = mainSegs(seg, b).Kei
                        End If
                    Next
                    layMax = lay
                    pos = lastPos
                    If (lastPos = firstPos) Then
                        pos += maxDiaEnd
                    End If
                    For lay = layMax To 1 Step -1
                        If (endLowerDia(lay) > 0 AndAlso Not endLowerFixed(lay)) Then
                            pos -= maxDiaEnd
                            endLowerOffsets(lay) = pos
                            pos -= pitchEnd
                        End If
                        If (endUpperDia(lay) > 0 AndAlso Not endUpperFixed(lay)) Then
                            pos -= maxDiaEnd
                            endUpperOffsets(lay) = pos
                            pos -= pitchEnd
                        End If
                    Next
                End If

                ' Same rule as startBent, taken from each bar's end toward its start.
                endBent = True
                If (Not Detail3D.IsLa2010Mode) Then
                    For b As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                        ' The end test reads bit 4 of the stored Flg and probes from each bar's
                        ' end toward its start, using the end layout's offsets.
                        If ((mainSegs(seg, b).Flg And 4) = 0) Then
                            baseX = mainSegs(seg, b).ENX
                            baseY = mainSegs(seg, b).ENY
                            baseZ = mainSegs(seg, b).ENZ
                            tipX = mainSegs(seg, b).STX
                            tipY = mainSegs(seg, b).STY
                            tipZ = mainSegs(seg, b).STZ
                            layMax = mainSegs(seg, b).Typ Mod 10
                            If (layMax > 0) Then
                                offset = endUpperOffsets(layMax)
                            Else
                                offset = endLowerOffsets(Math.Abs(layMax))
                            End If
                            CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, depthEnd - Math.Abs(offset), moveX, moveY, moveZ)
                            If (endPoly <> 0 AndAlso ClassifyPointInPolygon(endPoly, moveX, moveY) = -1) Then
                                endBent = False
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
#End Region

            ' Bar-level changes to startBent and endBent are undone from these copies before the
            ' next bar.
            startBentSaved = startBent
            endBentSaved = endBent

            ' Bars are processed in array order. A lap or joint made for one bar sets flags that
            ' later bars and later segments check, so the order of the bars decides which ones
            ' pair up.
            For bar As Integer = 1 To CInt(mainSegs(seg, 0).STX)
                ' Only the sign of Pos and its units digit are used. Pos -1023 gives units 3 and
                ' picks the D3 anchor code. A units digit outside 1..3 leaves the code at the
                ' previous bar's value.
                posAbs = Math.Abs(mainSegs(seg, bar).Pos)
                ' posUnits equals posAbs Mod 10, and only posUnits is read afterwards. For 1023
                ' the three steps give 1000, 0 and 20, which leaves 3.
                posThousands = (posAbs \ 1000) * 1000
                posHundreds = ((posAbs - posThousands) \ 100) * 100
                posTens = ((posAbs - posThousands - posHundreds) \ 10) * 10
                posUnits = posAbs - posThousands - posHundreds - posTens

                ' Bars thinner than the KEI threshold get anchor code 0, which later always vetoes
                ' a hook.
                If (mainSegs(seg, bar).Kei < FileFormat.GirderGroupHatch.Teichaku.St.KEI) Then
                    stAnchor = 0
                ElseIf (mainSegs(seg, bar).Pos >= 0) Then
                    Select Case posUnits
                        Case 1
                            stAnchor = FileFormat.GirderGroupHatch.Teichaku.St.U1
                        Case 2
                            stAnchor = FileFormat.GirderGroupHatch.Teichaku.St.U2
                        Case 3
                            stAnchor = FileFormat.GirderGroupHatch.Teichaku.St.U3
                    End Select
                Else
                    Select Case posUnits
                        Case 1
                            stAnchor = FileFormat.GirderGroupHatch.Teichaku.St.D1
                        Case 2
                            stAnchor = FileFormat.GirderGroupHatch.Teichaku.St.D2
                        Case 3
                            stAnchor = FileFormat.GirderGroupHatch.Teichaku.St.D3
                    End Select
                End If

                ' The end code comes from Teichaku.En with its own KEI threshold, so one bar can
                ' have a start code and no end code, or the reverse.
                If (mainSegs(seg, bar).Kei < FileFormat.GirderGroupHatch.Teichaku.En.KEI) Then
                    enAnchor = 0
                ElseIf (mainSegs(seg, bar).Pos >= 0) Then
                    Select Case posUnits
                        Case 1
                            enAnchor = FileFormat.GirderGroupHatch.Teichaku.En.U1
                        Case 2
                            enAnchor = FileFormat.GirderGroupHatch.Teichaku.En.U2
                        Case 3
                            enAnchor = FileFormat.GirderGroupHatch.Teichaku.En.U3
                    End Select
                Else
                    Select Case posUnits
                        Case 1
                            enAnchor = FileFormat.GirderGroupHatch.Teichaku.En.D1
                        Case 2
                            enAnchor = FileFormat.GirderGroupHatch.Teichaku.En.D2
                        Case 3
                            enAnchor = FileFormat.GirderGroupHatch.Teichaku.En.D3
                    End Select
                End If

                startBent = startBentSaved
                endBent = endBentSaved

#Region "始点側の定着"
                ' Start anchorage runs only for bars without bit 2 and only with a start support
                ' polygon.
                If ((mainSegs(seg, bar).Flg And 2) = 0 And startPoly <> 0) Then
                    useEndPoint = False
                    hit = False
                    If (JobData.PolygonArray(startPoly).LineID = CadLineID.RharID) Then
                        hit = FindPolygonSurfaceHits(polyIndex, poly, 0, mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, mainSegs(0, 0).ENX, mainSegs(0, 0).ENY, mainSegs(0, 0).ENZ, startPoly, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)
                    Else
                        hit = FindNearestPlaneHits(mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, mainSegs(0, 0).ENX, mainSegs(0, 0).ENY, mainSegs(0, 0).ENZ, startPoly, startBracket, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)
                    End If
                    ' The planes are saved so the per-bar refinement below can fall back to them
                    ' when it finds none.
                    savedOuterA = outerA
                    savedOuterB = outerB
                    savedOuterC = outerC
                    savedOuterD = outerD
                    savedInnerA = innerA
                    savedInnerB = innerB
                    savedInnerC = innerC
                    savedInnerD = innerD
                    If (seg = 1) Then
                        ' base is the bar's start and tip its end for all of the start-side work.
                        ' base moves only when the refinement below puts the start onto the outer
                        ' face.
                        baseX = mainSegs(seg, bar).STX
                        baseY = mainSegs(seg, bar).STY
                        baseZ = mainSegs(seg, bar).STZ
                        tipX = mainSegs(seg, bar).ENX
                        tipY = mainSegs(seg, bar).ENY
                        tipZ = mainSegs(seg, bar).ENZ
                        If (Not Detail3D.IsLa2010Mode) Then
                            ' When the bar's own line meets the outer face more than 30 outside
                            ' the bracket box, the support planes are searched again along that
                            ' line. On success, the bar start is moved onto the outer face and the
                            ' bend check is repeated for this bar alone.
                            If (CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, outerA, outerB, outerC, outerD, vecX, vecY, vecZ) <> -1 AndAlso Not IsPointInsideBox(vecX, vecY, vecZ, startBracket, 30)) Then
                                If (Not FindNearestPlaneHits(baseX, baseY, baseZ, tipX, tipY, tipZ, startPoly, startBracket, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)) Then
                                    ' On failure every coefficient is put back from the saved set,
                                    ' so the anchorage continues with the planes found along the
                                    ' girder axis.
                                    outerA = savedOuterA
                                    outerB = savedOuterB
                                    outerC = savedOuterC
                                    outerD = savedOuterD
                                    innerA = savedInnerA
                                    innerB = savedInnerB
                                    innerC = savedInnerC
                                    innerD = savedInnerD
                                ElseIf (CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, outerA, outerB, outerC, outerD, vecX, vecY, vecZ) <> -1) Then
                                    ' The stored start of the bar is changed too, so later reads
                                    ' of this bar's start, including the lap search, use the moved
                                    ' point.
                                    mainSegs(seg, bar).STX = vecX
                                    mainSegs(seg, bar).STY = vecY
                                    mainSegs(seg, bar).STZ = vecZ
                                    baseX = vecX
                                    baseY = vecY
                                    baseZ = vecZ
                                    startBent = True
                                    layMax = mainSegs(seg, bar).Typ Mod 10
                                    If (layMax > 0) Then
                                        offset = upperOffsets(layMax)
                                    Else
                                        offset = lowerOffsets(Math.Abs(layMax))
                                    End If
                                    CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, depthStart - Math.Abs(offset), moveX, moveY, moveZ)
                                    If (startPoly <> 0 AndAlso ClassifyPointInPolygon(startPoly, moveX, moveY) = -1) Then
                                        startBent = False
                                    End If
                                End If
                            End If
                        ElseIf (FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.LeftDeckDepth) Then
                            startBent = False
                        End If

                        ' joined is True when the start was lapped or counted as joined. It only
                        ' keeps the anchorage below from running, and bit 2 is set on this bar
                        ' only by an actual lap.
                        joined = False
                        ' A lap to the start neighbour is not tried when either girder uses CGGSTA
                        ' or CFGSTA, or when there is no start support.
                        If (startDetRec <> 0) Then
                            hit = True
                            If (girderStaFile = "CGGSTA") OrElse (girderStaFile = "CFGSTA") Then
                                hit = False
                            ElseIf (startStaFile = "CGGSTA") OrElse (startStaFile = "CFGSTA") Then
                                hit = False
                            End If
                            If (startPoly = 0) Then
                                hit = False
                            End If
                            If (hit) Then
                                ' The bar direction runs from base, which may be the refined
                                ' start, to the stored end.
                                diffX = mainSegs(seg, bar).ENX - baseX
                                diffY = mainSegs(seg, bar).ENY - baseY
                                diffZ = mainSegs(seg, bar).ENZ - baseZ
                                ' A bar with no plan length (zero length or vertical) counts as
                                ' joined, so it gets neither a lap nor an anchorage here.
                                If (Math.Abs(diffX) < 0.00001 And Math.Abs(diffY) < 0.00001 And Math.Abs(diffZ) < 0.00001) OrElse Math.Sqrt(diffX * diffX + diffY * diffY) < 0.00001 Then
                                    joined = True
                                Else
                                    vecX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                                    vecY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                                    vecZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                                    ' A zero-length girder axis is nudged 0.01 along X (direction
                                    ' 0) or Y (direction 1) so the cross products below stay
                                    ' non-zero.
                                    If (Math.Abs(vecX) < 0.00001 And Math.Abs(vecY) < 0.00001 And Math.Abs(vecZ) < 0.00001) Then
                                        Select Case direction
                                            Case 0
                                                vecX = 0.01
                                            Case 1
                                                vecY = 0.01
                                        End Select
                                    End If
                                    upX = 0
                                    upY = 0
                                    upZ = 1000
                                    ' dir is vertical x axis, which is horizontal and square to
                                    ' the girder. up is then recomputed as axis x dir, so the
                                    ' three form a right-angled frame at the girder start.
                                    dirX = upY * vecZ - upZ * vecY
                                    dirY = upZ * vecX - upX * vecZ
                                    dirZ = upX * vecY - upY * vecX
                                    upX = vecY * dirZ - vecZ * dirY
                                    upY = vecZ * dirX - vecX * dirZ
                                    upZ = vecX * dirY - vecY * dirX
                                    ReDim uvnMatrix(4, 4)
                                    ReDim invMatrix(4, 4)
                                    CoordTool.CalcUVNMatrix(dirX, dirY, dirZ, upX, upY, upZ, mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, uvnMatrix)
                                    ' The start neighbour's last segment is the one whose bars end
                                    ' at this girder's start.
                                    lay = startSegs(0, 0).Kei
                                    ' minDist starts at Double.MaxValue, so the first candidate
                                    ' always becomes the nearest.
                                    nearestIndex = 0
                                    minDist = Double.MaxValue
                                    ' cross is where this bar's line meets the inner face, and
                                    ' every candidate is measured from this point.
                                    CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, innerA, innerB, innerC, innerD, crossX, crossY, crossZ)
                                    For k As Integer = 1 To CInt(startSegs(lay, 0).STX)
                                        ' Candidates are neighbour bars whose end is still free
                                        ' (bit 4 clear) with the same layer and diameter. The one
                                        ' whose crossing with the inner plane lies nearest to this
                                        ' bar's crossing wins, and ties keep the first.
                                        If ((startSegs(lay, k).Flg And 4) = 0 And startSegs(lay, k).Typ Mod 10 = mainSegs(seg, bar).Typ Mod 10 And mainSegs(seg, bar).Kei = startSegs(lay, k).Kei) Then
                                            If (Not useEndPoint) Then
                                                ' Each candidate is taken where its own line crosses
                                                ' the same inner face.
                                                CoordTool.CalcCrossLinePlane(startSegs(lay, k).STX, startSegs(lay, k).STY, startSegs(lay, k).STZ, startSegs(lay, k).ENX, startSegs(lay, k).ENY, startSegs(lay, k).ENZ, innerA, innerB, innerC, innerD, ptX, ptY, ptZ)
                                            Else
                                                ptX = startSegs(lay, k).ENX
                                                ptY = startSegs(lay, k).ENY
                                                ptZ = startSegs(lay, k).ENZ
                                            End If
                                            dist = Math.Sqrt((ptX - crossX) * (ptX - crossX) + (ptY - crossY) * (ptY - crossY) + (ptZ - crossZ) * (ptZ - crossZ))
                                            If (minDist > dist) Then
                                                minDist = dist
                                                nearestIndex = k
                                                nearX = ptX
                                                nearY = ptY
                                                nearZ = ptZ
                                            End If
                                        End If
                                    Next
                                    ' With no candidate, joined stays False and the bar goes on to
                                    ' the anchorage below.
                                    If (nearestIndex > 0) Then
                                        diffX = nearX - baseX
                                        diffY = nearY - baseY
                                        ' The plan difference is measured from this bar's start
                                        ' point, while the height difference is taken from this
                                        ' bar's inner-face crossing.
                                        diffZ = nearZ - crossZ
                                        hit = False
                                        ' A candidate point lying in plan at this bar's start
                                        ' counts as joined, and nothing is drawn.
                                        If (Math.Sqrt(diffX * diffX + diffY * diffY) = 0) Then
                                            joined = True
                                        Else
                                            ' A lap is accepted when the crossings are within 30
                                            ' in plan and the height difference over the plan
                                            ' distance is at most 1/6. For example, 600 in plan
                                            ' with 90 height (0.15) passes, and 120 height (0.2)
                                            ' fails.
                                            If (Math.Sqrt((crossX - nearX) ^ 2 + (crossY - nearY) ^ 2) <= 30 And Math.Abs(diffZ / Math.Sqrt(diffX * diffX + diffY * diffY)) <= 1 / 6) Then
                                                hit = True
                                            End If
                                            If (hit) Then
                                                If (Not useEndPoint) Then
                                                    ' The neighbour bar is extended from its end to the
                                                    ' crossing point only when the two differ by more
                                                    ' than 1e-5. This bar is always drawn from the
                                                    ' crossing back to its start.
                                                    If (Math.Sqrt((nearX - startSegs(lay, nearestIndex).ENX) * (nearX - startSegs(lay, nearestIndex).ENX) + (nearY - startSegs(lay, nearestIndex).ENY) * (nearY - startSegs(lay, nearestIndex).ENY) + (nearZ - startSegs(lay, nearestIndex).ENZ) * (nearZ - startSegs(lay, nearestIndex).ENZ)) > 0.00001) Then
                                                        recCount = UBound(drawings) + 1
                                                        ReDim Preserve drawings(recCount)
                                                        ' The neighbour's extension carries the neighbour's
                                                        ' detail record and ShukinNo, with ShukinPos 1 like
                                                        ' this bar's own record.
                                                        drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = startSegs(lay, nearestIndex).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(startSegs(lay, nearestIndex).Typ) * 100, .PointNum = 2, .Det3DRec = startDetailRec, .ShukinRec = startSegs(lay, nearestIndex).ShukinNo, .ShukinPos = 1}
                                                        drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                                        drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = startSegs(lay, nearestIndex).ENX, .y = startSegs(lay, nearestIndex).ENY, .z = startSegs(lay, nearestIndex).ENZ}
                                                        drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = nearX, .y = nearY, .z = nearZ}
                                                    End If
                                                    recCount = UBound(drawings) + 1
                                                    ReDim Preserve drawings(recCount)
                                                    drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 1}
                                                    drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                                    drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = nearX, .y = nearY, .z = nearZ}
                                                    drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                                                End If
                                                ' Marking both ends keeps this end from being
                                                ' anchored below and keeps the neighbour's end from
                                                ' being lapped again. ApplyShukinFlags writes the
                                                ' neighbour's bit back at the end.
                                                mainSegs(seg, bar).Flg = mainSegs(seg, bar).Flg Or 2
                                                startSegs(lay, nearestIndex).Flg = startSegs(lay, nearestIndex).Flg Or 4
                                                joined = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' A bar that was not lapped is anchored in the support.
                        If (Not joined AndAlso startPoly <> 0) Then
                            ' The anchorage and splice data are fetched for each bar because they
                            ' depend on its diameter, passed as "D" followed by Kei, and on the
                            ' level and STA file.
                            spanIndex = girderZ - 1
                            materialName = ""
                            materialMode = 1
                            ' Mode 1 fills the anchorage values and mode 0 the splice values for
                            ' the bar size. Only anchorData2 and spliceData2 are used, as
                            ' multiples of the diameter.
                            Detail3D.SetRebarMaterialData(spanIndex, girderStaFile, 0, direction, materialMode, materialName, anchorData1, anchorData2, anchorData3, anchorData4, anchorData5, "D" & mainSegs(seg, bar).Kei)
                            materialMode = 0
                            Detail3D.SetRebarMaterialData(spanIndex, girderStaFile, 0, direction, materialMode, materialName, spliceData1, spliceData2, spliceData3, spliceData4, spliceData5, "D" & mainSegs(seg, bar).Kei)
                            btmAnchor = JobData.BuildSettings.Rebar.GBtmAnchor
                            ' The STA file name picks a row of AnchorTable2D, and the span index,
                            ' clamped to 0..Nspz, picks the column. Row 0 holds anchorMode1 and
                            ' anchorMode2. With an unlisted file name, GBtmAnchor stays, and both
                            ' modes keep the values they last had.
                            tableRow = 0
                            Select Case girderStaFile
                                Case "GGGSTA"
                                    tableRow = 1
                                Case "CGGSTA"
                                    tableRow = 2
                                Case "FGGSTA"
                                    tableRow = 3
                                Case "CFGSTA"
                                    tableRow = 4
                                Case "BBBSTA"
                                    tableRow = 5
                                Case "CBBSTA"
                                    tableRow = 6
                                Case "FBBSTA"
                                    tableRow = 7
                                Case "CFBSTA"
                                    tableRow = 8
                            End Select
                            If (tableRow > 0) Then
                                spanCol = spanIndex
                                ' Example: girderZ 1 gives spanIndex 0, and girderZ 0 gives -1,
                                ' which is clamped to 0. With Nspz 5, girderZ 9 gives 8, which is
                                ' clamped to 5.
                                If (spanCol < 0) Then
                                    spanCol = 0
                                End If
                                If (spanCol > JobData.Nspz) Then
                                    spanCol = JobData.Nspz
                                End If
                                btmAnchor = Detail3D.AnchorTable2D(tableRow, spanCol)
                                anchorMode1 = Detail3D.AnchorTable2D(0, 0)
                                anchorMode2 = Detail3D.AnchorTable2D(0, 1)
                            End If

                            needHook = False
                            layMax = mainSegs(seg, bar).Typ Mod 10
                            ' offset is this layer's value from the start layout. Only its
                            ' absolute value is used here, and signedOffset carries the bend side.
                            If (layMax > 0) Then
                                offset = upperOffsets(layMax)
                            Else
                                offset = lowerOffsets(Math.Abs(layMax))
                            End If
                            ' And binds tighter than Or, so a top bar needs a hook unless
                            ' topTeichaku is 0, or it is 1 and the anchor code is 0. A non-zero
                            ' connection flag skips topTeichaku and uses the anchor code alone.
                            ' Bottom bars use btmTeichaku the same way when chihanryoku is 0, and
                            ' otherwise the anchor code alone.
                            If (startConnRec = 0) Then
                                Select Case mainSegs(seg, bar).Typ Mod 10
                                    Case 1, 2, 3
                                        signedOffset = Math.Abs(offset)
                                        ' Example: topTeichaku 1 with stAnchor 0 gives no hook,
                                        ' topTeichaku 1 with stAnchor 2 gives one, and topTeichaku
                                        ' 2 gives one whatever the code, before the veto below.
                                        If (startConnFlag = 0) Then
                                            If Not (topTeichaku = 0 Or topTeichaku = 1 And stAnchor = 0) Then
                                                needHook = True
                                            End If
                                        ElseIf (stAnchor <> 0) Then
                                            needHook = True
                                        End If
                                    Case -1, -2, -3
                                        ' A negative signedOffset bends a bottom bar the other
                                        ' way. It is chosen for anchorMode2 1, or for 2 when
                                        ' btmAnchor is 1, and the connected case below reads
                                        ' anchorMode1 instead.
                                        If (anchorMode2 = 1 Or anchorMode2 = 2 And btmAnchor = 1) Then
                                            signedOffset = -Math.Abs(offset)
                                        Else
                                            signedOffset = Math.Abs(offset)
                                        End If
                                        If (chihanryoku = 0) Then
                                            If Not (btmTeichaku = 0 Or btmTeichaku = 1 And stAnchor = 0) Then
                                                needHook = True
                                            End If
                                        ElseIf (stAnchor <> 0) Then
                                            needHook = True
                                        End If
                                End Select
                            ElseIf (startConnFlag = 0) Then
                                Select Case mainSegs(seg, bar).Typ Mod 10
                                    Case 1, 2, 3
                                        signedOffset = Math.Abs(offset)
                                        If Not (topTeichaku = 0 Or topTeichaku = 1 And stAnchor = 0) Then
                                            needHook = True
                                        End If
                                    Case -1, -2, -3
                                        If (anchorMode1 = 1 Or anchorMode1 = 2 And btmAnchor = 1) Then
                                            signedOffset = -Math.Abs(offset)
                                        Else
                                            signedOffset = Math.Abs(offset)
                                        End If
                                        If (stAnchor <> 0) Then
                                            needHook = True
                                        End If
                                End Select
                            Else
                                ' With a connection record and a non-zero flag, bottom bars bend
                                ' the other way only when btmAnchor is 1, and any bar hooks
                                ' exactly when its anchor code is non-zero.
                                Select Case mainSegs(seg, bar).Typ Mod 10
                                    Case 1, 2, 3
                                        signedOffset = Math.Abs(offset)
                                    Case -1, -2, -3
                                        If (btmAnchor = 1) Then
                                            signedOffset = -Math.Abs(offset)
                                        Else
                                            signedOffset = Math.Abs(offset)
                                        End If
                                End Select
                                If (stAnchor <> 0) Then
                                    needHook = True
                                End If
                            End If
                            ' A zero anchor code for the bar's layer always vetoes the hook,
                            ' whatever was decided above.
                            Select Case mainSegs(seg, bar).Typ Mod 10
                                ' The veto tests the layer's code on the hatch, not stAnchor. A
                                ' bar given stAnchor 0 by the KEI threshold can therefore still
                                ' hook in a branch that consults topTeichaku or btmTeichaku when
                                ' that setting is neither 0 nor 1 and the layer code is non-zero.
                                Case 1
                                    If (FileFormat.GirderGroupHatch.Teichaku.St.U1 = 0) Then needHook = False
                                Case 2
                                    If (FileFormat.GirderGroupHatch.Teichaku.St.U2 = 0) Then needHook = False
                                Case 3
                                    If (FileFormat.GirderGroupHatch.Teichaku.St.U3 = 0) Then needHook = False
                                Case -1
                                    If (FileFormat.GirderGroupHatch.Teichaku.St.D1 = 0) Then needHook = False
                                Case -2
                                    If (FileFormat.GirderGroupHatch.Teichaku.St.D2 = 0) Then needHook = False
                                Case -3
                                    If (FileFormat.GirderGroupHatch.Teichaku.St.D3 = 0) Then needHook = False
                            End Select

                            ' The face distance is measured along the inner plane's horizontal
                            ' normal through the bar start. The hook length is 12 diameters but at
                            ' least three quarters of that distance: D22 gives 264, which is
                            ' raised to 300 for a 400 face distance.
                            If (needHook) Then
                                dirX = innerA
                                dirY = innerB
                                dirZ = 0
                                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, innerA, innerB, innerC, innerD, inner1X, inner1Y, inner1Z)
                                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, outerA, outerB, outerC, outerD, outer1X, outer1Y, outer1Z)
                                faceDistance = Math.Sqrt((inner1X - outer1X) ^ 2 + (inner1Y - outer1Y) ^ 2 + (inner1Z - outer1Z) ^ 2)
                                hookLen = mainSegs(seg, bar).Kei * 12.0
                                If (hookLen < faceDistance * 0.75) Then
                                    hookLen = faceDistance * 0.75
                                End If
                                ' plateType and the six plate values are looked up by diameter.
                                ' They go only to AddGirderWebRecord and AddGirderFlangeRecord,
                                ' with plateData5 and plateData6 passed ahead of the first four.
                                Detail3D.TryGetPlateData(mainSegs(seg, bar).Kei, plateType, plateData1, plateData2, plateData3, plateData4, plateData5, plateData6)
                                ' With the bend allowed, the hook is laid from the bar's own
                                ' points. Otherwise it is laid from the outer-face crossing using
                                ' the inner-face crossing.
                                If (startBent) Then
                                    dirX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                                    dirY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                                    dirZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                                    CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, hookLen, moveX, moveY, moveZ)
                                Else
                                    CoordTool.CalcMove3D(outer1X, outer1Y, outer1Z, outer1X, outer1Y, outer1Z, inner1X, inner1Y, inner1Z, hookLen, moveX, moveY, moveZ)
                                End If
                                recCount = UBound(drawings) + 1
                                ReDim Preserve drawings(recCount)
                                ' ShukinPos 1 tags every record made for this bar's start side,
                                ' and the end side uses 2.
                                drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 1}
                                drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                                drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = moveX, .y = moveY, .z = moveZ}
                                ' Side 1 tells the web and flange helpers this is the start end,
                                ' and the end side passes 2.
                                AddGirderWebRecord(1, detRec, startBent, plateType, baseX, baseY, baseZ, tipX, tipY, tipZ, inner1X, inner1Y, inner1Z, outer1X, outer1Y, outer1Z, hookLen, plateData5, plateData6, plateData1, plateData2, plateData3, plateData4, mainSegs, seg, bar, drawings, recCount, moveX, moveY, moveZ)
                                AddGirderFlangeRecord(1, detRec, startBent, plateType, baseX, baseY, baseZ, tipX, tipY, tipZ, inner1X, inner1Y, inner1Z, outer1X, outer1Y, outer1Z, hookLen, plateData5, plateData6, plateData1, plateData2, plateData3, plateData4, mainSegs, seg, bar, drawings, recCount, moveX, moveY, moveZ)
                            Else
                                ' The offset and signedOffset are worked out again for the bend
                                ' branch by the same rules as in the hook decision, so both
                                ' branches agree on the bend side.
                                layMax = mainSegs(seg, bar).Typ Mod 10
                                If (layMax > 0) Then
                                    offset = upperOffsets(layMax)
                                Else
                                    offset = lowerOffsets(Math.Abs(layMax))
                                End If
                                If (startConnRec = 0) Then
                                    Select Case mainSegs(seg, bar).Typ Mod 10
                                        Case 1, 2, 3
                                            signedOffset = Math.Abs(offset)
                                        Case -1, -2, -3
                                            If (anchorMode2 = 1 Or anchorMode2 = 2 And btmAnchor = 1) Then
                                                signedOffset = -Math.Abs(offset)
                                            Else
                                                signedOffset = Math.Abs(offset)
                                            End If
                                    End Select
                                ElseIf (startConnFlag = 0) Then
                                    Select Case mainSegs(seg, bar).Typ Mod 10
                                        Case 1, 2, 3
                                            signedOffset = Math.Abs(offset)
                                        Case -1, -2, -3
                                            If (anchorMode1 = 1 Or anchorMode1 = 2 And btmAnchor = 1) Then
                                                signedOffset = -Math.Abs(offset)
                                            Else
                                                signedOffset = Math.Abs(offset)
                                            End If
                                    End Select
                                Else
                                    Select Case mainSegs(seg, bar).Typ Mod 10
                                        Case 1, 2, 3
                                            signedOffset = Math.Abs(offset)
                                        Case -1, -2, -3
                                            If (btmAnchor = 1) Then
                                                signedOffset = -Math.Abs(offset)
                                            Else
                                                signedOffset = Math.Abs(offset)
                                            End If
                                    End Select
                                End If
                                ' The bend radius is the spacing factor times diameter / 2, plus
                                ' half a diameter in La2010 mode. Factor 3 with D25 gives 37.5, or
                                ' 50 in La2010 mode.
                                bendRadius = Detail3D.GetBarSpacingFactor(mainSegs(seg, bar).Kei, 1) * mainSegs(seg, bar).Kei / 2
                                If (Detail3D.IsLa2010Mode) Then
                                    bendRadius += mainSegs(seg, bar).Kei / 2
                                End If
                                ' With the bend allowed, the bend plane sits at depth less the
                                ' offset along the bar. Otherwise it is the inner face moved by
                                ' the offset along its normal.
                                If (startBent) Then
                                    dirX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                                    dirY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                                    dirZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                                    CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, depthStart - Val(offset), moveX, moveY, moveZ)
                                Else
                                    dirX = innerA
                                    dirY = innerB
                                    dirZ = 0
                                    CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, innerA, innerB, innerC, innerD, ptX, ptY, ptZ)
                                    CoordTool.CalcMove3D(ptX, ptY, ptZ, 0, 0, 0, innerA, innerB, innerC, offset, moveX, moveY, moveZ)
                                End If
                                If (Detail3D.IsLa2010Mode) Then
                                    anchorLen = laStart * mainSegs(seg, bar).Kei
                                    If (anchorLen < 0.75 * depthStart) Then
                                        anchorLen = 0.75 * depthStart
                                    End If
                                    ' When la times diameter (at least 0.75 of the depth) reaches
                                    ' anchorData2 diameters and ShouldDrawSegment is false, the
                                    ' bar ends straight. The radius becomes 0, the bend plane
                                    ' moves to the anchorage length, and further down only the
                                    ' straight piece is recorded.
                                    If (anchorLen >= mainSegs(seg, bar).Kei * anchorData2 AndAlso Not ShouldDrawSegment(startConnFlag, startConnRec, mainSegs, seg, bar)) Then
                                        bendRadius = 0
                                        dirX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                                        dirY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                                        dirZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                                        CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, anchorLen, moveX, moveY, moveZ)
                                    End If
                                End If
                                ' innerD is reset so that the inner-plane normal passes through
                                ' the bend point, making this plane the bend plane for the rest of
                                ' this bar. The planes are fetched again at the top of the next
                                ' bar, so the change does not carry over.
                                innerD = -(moveX * innerA + moveY * innerB + moveZ * innerC)
                                ' vec is the part of straight down that is square to the bar, (dir
                                ' x down) x dir. For a level bar along X it points to -Z, so a
                                ' positive signedOffset shifts the offset line toward -Z and a
                                ' negative one toward +Z.
                                vecX = 0
                                vecY = 0
                                vecZ = -1000
                                upX = dirY * vecZ - dirZ * vecY
                                upY = dirZ * vecX - dirX * vecZ
                                upZ = dirX * vecY - dirY * vecX
                                vecX = upY * dirZ - upZ * dirY
                                vecY = upZ * dirX - upX * dirZ
                                vecZ = upX * dirY - upY * dirX
                                ' bend is where the bar meets the bend plane. The bar line, moved
                                ' by the radius along vec, meets the same plane at cross2, and leg
                                ' (cross2 - bend) is the direction the tail runs in.
                                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, innerA, innerB, innerC, innerD, bendX, bendY, bendZ)
                                ' Math.Sign(signedOffset) chooses the side the radius is shifted
                                ' to. An offset of exactly 0 gives sign 0, so both shifted points
                                ' stay on the bar line and cross2 coincides with bend.
                                CoordTool.CalcMove3D(bendX, bendY, bendZ, 0, 0, 0, vecX, vecY, vecZ, Math.Sign(signedOffset) * bendRadius, shift1X, shift1Y, shift1Z)
                                CoordTool.CalcMove3D(bendX + dirX, bendY + dirY, bendZ + dirZ, 0, 0, 0, vecX, vecY, vecZ, Math.Sign(signedOffset) * bendRadius, shift2X, shift2Y, shift2Z)
                                CoordTool.CalcCrossLinePlane(shift1X, shift1Y, shift1Z, shift2X, shift2Y, shift2Z, innerA, innerB, innerC, innerD, cross2X, cross2Y, cross2Z)
                                legX = cross2X - bendX
                                legY = cross2Y - bendY
                                legZ = cross2Z - bendZ
                                ' pt lies in the plane of leg and bar and is square to leg. The
                                ' end side takes the opposite cross-product order, which reverses
                                ' pt there.
                                normX = legY * dirZ - legZ * dirY
                                normY = legZ * dirX - legX * dirZ
                                normZ = legX * dirY - legY * dirX
                                ptX = normY * legZ - normZ * legY
                                ptY = normZ * legX - normX * legZ
                                ptZ = normX * legY - normY * legX
                                ' In this branch inner1 and outer1 hold the radius-offset points
                                ' beside bend and cross2. They are not face crossings as in the
                                ' hook branch.
                                CoordTool.CalcMove3D(bendX, bendY, bendZ, 0, 0, 0, ptX, ptY, ptZ, bendRadius, inner1X, inner1Y, inner1Z)
                                CoordTool.CalcMove3D(cross2X, cross2Y, cross2Z, 0, 0, 0, ptX, ptY, ptZ, bendRadius, outer1X, outer1Y, outer1Z)
                                ReDim uvnMatrix(4, 4)
                                ReDim invMatrix(4, 4)
                                ' In a frame on the bar at the bend, the offset bar line and the
                                ' line through inner1 and outer1 cross at the arc centre. arcStart
                                ' is the centre projected onto the bar line through a plane normal
                                ' to dir.
                                CoordTool.CalcUVNMatrix(dirX, dirY, dirZ, vecX, vecY, vecZ, bendX, bendY, bendZ, uvnMatrix)
                                ' invMatrix is the inverse of the bend frame. It is used only
                                ' once, to bring the crossing found in the frame back as centerX
                                ' to centerZ.
                                CoordTool.InverseMatrix(uvnMatrix, invMatrix)
                                CoordTool.Observation(shift1X, shift1Y, shift1Z, uvnMatrix, obs1X, obs1Y, obs1Z)
                                CoordTool.Observation(shift2X, shift2Y, shift2Z, uvnMatrix, obs2X, obs2Y, obs2Z)
                                CoordTool.Observation(inner1X, inner1Y, inner1Z, uvnMatrix, obs3X, obs3Y, obs3Z)
                                CoordTool.Observation(outer1X, outer1Y, outer1Z, uvnMatrix, obs4X, obs4Y, obs4Z)
                                ' CalcCross works in two dimensions. Only the frame X and Y of the
                                ' four points are used, and the crossing is mapped back with a
                                ' frame Z of 0.
                                CoordTool.CalcCross(obs1X, obs1Y, obs2X, obs2Y, obs3X, obs3Y, obs4X, obs4Y, moveX, moveY)
                                CoordTool.Observation(moveX, moveY, 0, invMatrix, centerX, centerY, centerZ)
                                planeOffset = -(centerX * dirX + centerY * dirY + centerZ * dirZ)
                                CoordTool.CalcCrossLinePlane(bendX, bendY, bendZ, bendX + dirX, bendY + dirY, bendZ + dirZ, dirX, dirY, dirZ, planeOffset, arcStartX, arcStartY, arcStartZ)
                                ' This is the straight part from the bar start to the start of the
                                ' arc. For a straight La2010 anchorage it is the whole bar end.
                                recCount = UBound(drawings) + 1
                                ReDim Preserve drawings(recCount)
                                drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 1}
                                drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                                drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = arcStartX, .y = arcStartY, .z = arcStartZ}

                                ' anchored repeats the straight-anchorage test made above, with
                                ' the same anchorLen, diameter and anchorData2.
                                anchored = False
                                If (Detail3D.IsLa2010Mode) Then
                                    anchorLen = laStart * mainSegs(seg, bar).Kei
                                    If (anchorLen < 0.75 * depthStart) Then
                                        anchorLen = 0.75 * depthStart
                                    End If
                                    ' A straight La2010 anchorage marks this end done, and no arc
                                    ' or tail is recorded.
                                    If (anchorLen >= mainSegs(seg, bar).Kei * anchorData2 AndAlso Not ShouldDrawSegment(startConnFlag, startConnRec, mainSegs, seg, bar)) Then
                                        mainSegs(seg, bar).Flg = mainSegs(seg, bar).Flg Or 2
                                        anchored = True
                                    End If
                                End If
                                ' The tail length starts from spliceData2 diameters less the
                                ' straight part already drawn, and it does not go below 0. For
                                ' example, D25 with 40 gives 1000, and a straight part of 300
                                ' leaves 700.
                                If (Not anchored) Then
                                    remainLen = mainSegs(seg, bar).Kei * spliceData2
                                    ' minDist is reused here for the length of the straight part
                                    ' already recorded, from base to arcStart.
                                    minDist = Math.Sqrt((baseX - arcStartX) ^ 2 + (baseY - arcStartY) ^ 2 + (baseZ - arcStartZ) ^ 2)
                                    If (minDist >= remainLen) Then
                                        remainLen = 0
                                    Else
                                        remainLen -= minDist
                                    End If
                                    recCount = UBound(drawings) + 1
                                    ReDim Preserve drawings(recCount)
                                    ' The three-point record is appended before its Angle is
                                    ' known. Angle is set on this same index once the sweep has
                                    ' been measured.
                                    drawings(recCount) = New DetailDrawing With {.Kind = 12, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 3, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 1}
                                    drawings(recCount).Points = New CoordTool.Point3D(3) {}
                                    drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = centerX, .y = centerY, .z = centerZ}
                                    ' The second point is row 3 of the frame matrix built at the
                                    ' bend, recorded with the centre and the arc start.
                                    drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = uvnMatrix(3, 1), .y = uvnMatrix(3, 2), .z = uvnMatrix(3, 3)}
                                    drawings(recCount).Points(3) = New CoordTool.Point3D With {.x = arcStartX, .y = arcStartY, .z = arcStartZ}
                                    ' arcEnd is the centre projected onto the leg line through a
                                    ' plane normal to leg.
                                    arcValue = -(centerX * legX + centerY * legY + centerZ * legZ)
                                    CoordTool.CalcCrossLinePlane(bendX, bendY, bendZ, cross2X, cross2Y, cross2Z, legX, legY, legZ, arcValue, arcEndX, arcEndY, arcEndZ)
                                    ' uvnMatrix is rebuilt at the centre without being cleared.
                                    ' This comes after row 3 of the bend frame was copied into the
                                    ' record, so that copy keeps the bend frame's values.
                                    CoordTool.CalcUVNMatrix(dirX, dirY, dirZ, vecX, vecY, vecZ, centerX, centerY, centerZ, uvnMatrix)
                                    CoordTool.Observation(arcStartX, arcStartY, arcStartZ, uvnMatrix, loc1X, loc1Y, loc1Z)
                                    CoordTool.Observation(arcEndX, arcEndY, arcEndZ, uvnMatrix, loc2X, loc2Y, loc2Z)
                                    ' The sign picks the sweep routine. The end side swaps the two
                                    ' angle routines for the same sign, because its pt is
                                    ' reversed.
                                    If (Math.Sign(signedOffset) = 1) Then
                                        CalcAngleDifference(loc1X, loc1Y, loc2X, loc2Y, arcValue)
                                    Else
                                        CalcAngleSpan(loc1X, loc1Y, loc2X, loc2Y, arcValue)
                                    End If
                                    ' arcValue is converted from radians to degrees, so pi / 2 is
                                    ' stored as 90.
                                    drawings(recCount).Angle = 180 * arcValue / Math.PI
                                    ' Outside La2010 mode, coverFactor 10 is passed to
                                    ' CalcSegmentLoad, and nothing is taken off remainLen.
                                    coverFactor = 10
                                    If (Detail3D.IsLa2010Mode) Then
                                        coverFactor = Detail3D.DefaultCoverSetting
                                        ' In La2010 mode the cover (DefaultCoverSetting diameters)
                                        ' and a quarter circle of diameter (factor + 1) times the
                                        ' bar diameter are taken off first. Factor 3 with D25
                                        ' takes off 4 x 25 x pi / 4, about 78.5, for the arc.
                                        remainLen -= coverFactor * mainSegs(seg, bar).Kei
                                        remainLen -= (Detail3D.GetBarSpacingFactor(mainSegs(seg, bar).Kei, 1) + 1) * mainSegs(seg, bar).Kei * Math.PI / 4
                                        ' remainLen may be negative after the two deductions, and
                                        ' CalcSegmentLoadStrict receives it as it is.
                                        tailLen = CalcSegmentLoadStrict(startConnFlag, startConnRec, seg, bar, mainSegs, remainLen, anchorData2, coverFactor)
                                    Else
                                        tailLen = CalcSegmentLoad(startConnFlag, startConnRec, seg, bar, mainSegs, remainLen, anchorData2, coverFactor)
                                    End If
                                    ' The tail runs from the end of the arc along leg.
                                    CoordTool.CalcMove3D(arcEndX, arcEndY, arcEndZ, 0, 0, 0, legX, legY, legZ, tailLen, tailX, tailY, tailZ)
                                    recCount = UBound(drawings) + 1
                                    ReDim Preserve drawings(recCount)
                                    drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 1}
                                    drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                    drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = arcEndX, .y = arcEndY, .z = arcEndZ}
                                    drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = tailX, .y = tailY, .z = tailZ}
                                    ' Bit 2 is set only after the tail record, so this start is
                                    ' not anchored again.
                                    mainSegs(seg, bar).Flg = mainSegs(seg, bar).Flg Or 2
                                End If
                            End If
                        End If
                    Else
                        ' At the start of an inner segment, the bar is joined to the previous
                        ' segment instead of a support.
                        lay = seg - 1
                        ' Outside the TypeRC "D" block, lay stays the segment just before. That
                        ' block sets the same values for segments 2 and 3.
                        linked = False
                        If (FileFormat.GirderGroupSettings.TypeRC = "D") AndAlso (seg = 2 Or seg = 3) Then
                            segSX = mainSegs(seg, bar).STX
                            segSY = mainSegs(seg, bar).STY
                            segSZ = mainSegs(seg, bar).STZ
                            segEX = mainSegs(seg, bar).ENX
                            segEY = mainSegs(seg, bar).ENY
                            segEZ = mainSegs(seg, bar).ENZ
                            If (seg = 3) Then
                                lay = 2
                            ElseIf (seg = 2) Then
                                lay = 1
                            End If
                            ' For TypeRC "D" at segments 2 and 3, a start not covered by the solid
                            ' faces is pulled 20 along the bar in plan. If
                            ' RestoreShukinFromSegment then succeeds, no joint is drawn.
                            If (Not CheckSolidFaceCoverage(-1, lay, segSX, segSY, segSZ, segEX, segEY, segEZ, poly)) Then
                                CoordTool.CalcMove(segSX, segSY, segSX, segSY, segEX, segEY, 20, resX, resY)
                                ' Only the plan X and Y of the stored start change, and Z stays.
                                ' The move is kept even when RestoreShukinFromSegment then fails.
                                mainSegs(seg, bar).STX = resX
                                mainSegs(seg, bar).STY = resY
                                If (RestoreShukinFromSegment(detRec, seg, bar, mainSegs)) Then
                                    linked = True
                                End If
                            End If
                        End If
                        If (Not linked) Then
                            ' The first previous-segment bar of the same diameter with a free end
                            ' at this start (within 1e-5) decides the outcome. If it is parallel,
                            ' or its Qmat row 3 points the same way, the bar is continuous.
                            ' Otherwise the search stops there.
                            For k As Integer = 1 To CInt(mainSegs(lay, 0).STX)
                                ' A match needs bit 4 clear on the previous bar, the same
                                ' diameter, and its end within 1e-5 of this start on each axis.
                                ' The layer is not compared.
                                If ((mainSegs(lay, k).Flg And 4) = 0 And mainSegs(seg, bar).Kei = mainSegs(lay, k).Kei) AndAlso (Math.Abs(mainSegs(seg, bar).STX - mainSegs(lay, k).ENX) < 0.00001 And Math.Abs(mainSegs(seg, bar).STY - mainSegs(lay, k).ENY) < 0.00001 And Math.Abs(mainSegs(seg, bar).STZ - mainSegs(lay, k).ENZ) < 0.00001) Then
                                    If (AreSegmentsParallel(mainSegs(seg, bar), mainSegs(lay, k))) Then
                                        ' A parallel pair sets bit 4 on the previous bar's end and
                                        ' counts this start as linked, so no lap record is drawn
                                        ' for it.
                                        mainSegs(lay, k).Flg = mainSegs(lay, k).Flg Or 4
                                        linked = True
                                        Exit For
                                    End If
                                    ' Example: rows (0, 0, 1) and (0, 0, 2) give a dot product of
                                    ' 2, which equals 1 times 2, so they pass. Rows (0, 0, 1) and
                                    ' (0, 1, 0) give 0 against 1, and the search stops.
                                    dotProduct = mainSegs(seg, bar).Qmat(3, 1) * mainSegs(lay, k).Qmat(3, 1) + mainSegs(seg, bar).Qmat(3, 2) * mainSegs(lay, k).Qmat(3, 2) + mainSegs(seg, bar).Qmat(3, 3) * mainSegs(lay, k).Qmat(3, 3)
                                    lenA = Math.Sqrt(mainSegs(seg, bar).Qmat(3, 1) * mainSegs(seg, bar).Qmat(3, 1) + mainSegs(seg, bar).Qmat(3, 2) * mainSegs(seg, bar).Qmat(3, 2) + mainSegs(seg, bar).Qmat(3, 3) * mainSegs(seg, bar).Qmat(3, 3))
                                    lenB = Math.Sqrt(mainSegs(lay, k).Qmat(3, 1) * mainSegs(lay, k).Qmat(3, 1) + mainSegs(lay, k).Qmat(3, 2) * mainSegs(lay, k).Qmat(3, 2) + mainSegs(lay, k).Qmat(3, 3) * mainSegs(lay, k).Qmat(3, 3))
                                    If Not (Math.Abs(dotProduct - lenA * lenB) < 0.00001) Then
                                        Exit For
                                    End If
                                    mainSegs(lay, k).Flg = mainSegs(lay, k).Flg Or 4
                                    linked = True
                                    Exit For
                                End If
                            Next
                        End If
                        If (Not linked) Then
                            spanIndex = girderZ - 1
                            materialName = ""
                            materialMode = 1
                            Detail3D.SetRebarMaterialData(spanIndex, girderStaFile, 0, direction, materialMode, materialName, anchorData1, anchorData2, anchorData3, anchorData4, anchorData5, "D" & mainSegs(seg, bar).Kei)
                            materialMode = 0
                            Detail3D.SetRebarMaterialData(spanIndex, girderStaFile, 0, direction, materialMode, materialName, spliceData1, spliceData2, spliceData3, spliceData4, spliceData5, "D" & mainSegs(seg, bar).Kei)
                            ' hit decides whether the record is appended. Only the negative-cutoff
                            ' case below clears it.
                            hit = True
                            ' The default lap is anchorData2 + 5 diameters.
                            hookLen = mainSegs(seg, bar).Kei * (anchorData2 + 5)
                            ' Segments other than 2 and 3 keep the default anchorData2 + 5
                            ' diameters.
                            Select Case seg
                                Case 2
                                    ' Segment 2 bottom bars, where the left and centre width or
                                    ' deck depth differ, keep the default length. They stop at the
                                    ' visibility plane instead when IsAborted is set, with hookLen
                                    ' -1 marking that. All other bars get 20 diameters.
                                    If (Not (FileFormat.GirderGroupSettings.LeftBottomWidth = FileFormat.GirderGroupSettings.CenterBottomWidth) Or Not (FileFormat.GirderGroupSettings.LeftDeckDepth = FileFormat.GirderGroupSettings.CenterDeckDepth)) AndAlso Math.Sign(mainSegs(seg, bar).Typ Mod 10) = -1 Then
                                        If (Detail3D.IsAborted) Then
                                            CoordTool.CalcCrossLinePlane(mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, planeA, planeB, planeC, planeD, resX, resY, resZ)
                                            hookLen = -1
                                        End If
                                    Else
                                        ' For example, D25 gives 500.
                                        hookLen = mainSegs(seg, bar).Kei * 20.0
                                    End If
                                Case 3
                                    ' Segment 3 with the right side differing from the centre:
                                    ' TypeRC "D" gives 0, and bottom bars keep that, or the
                                    ' default length, or stop at the visibility plane.
                                    If (Not (FileFormat.GirderGroupSettings.RightBottomWidth = FileFormat.GirderGroupSettings.CenterBottomWidth) Or Not (FileFormat.GirderGroupSettings.RightDeckDepth = FileFormat.GirderGroupSettings.CenterDeckDepth)) Then
                                        ' For a top bar this 0 is only temporary. The bar falls
                                        ' through to the test below, where it is replaced by -1 or
                                        ' by the 15-diameter rule.
                                        If (FileFormat.GirderGroupSettings.TypeRC = "D") Then
                                            hookLen = 0
                                        End If
                                        If (Math.Sign(mainSegs(seg, bar).Typ Mod 10) = -1) Then
                                            If (Detail3D.IsAborted) Then
                                                CoordTool.CalcCrossLinePlane(mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, planeA, planeB, planeC, planeD, resX, resY, resZ)
                                                hookLen = -1
                                            End If
                                            Exit Select
                                        End If
                                    End If
                                    ' Top bars always reach this point. Bottom bars reach it only
                                    ' when the right side matches the centre in both width and
                                    ' deck depth.
                                    If (Detail3D.IsAborted) Then
                                        CoordTool.CalcCrossLinePlane(mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, planeA, planeB, planeC, planeD, resX, resY, resZ)
                                        hookLen = -1
                                    Else
                                        ' Otherwise the length is 15 diameters, plus width/4 less
                                        ' RightLengthRc when RightLengthRc is non-zero and that
                                        ' difference is positive. A positive cutoffEnd then
                                        ' replaces it with cutoffEnd - width/4. Example with D25:
                                        ' 375, and width 800 with RightLengthRc 150 adds 50 to
                                        ' give 425. cutoffEnd 120 gives -80, so the bar start is
                                        ' shifted by -80 along the bar and nothing is drawn.
                                        hookLen = mainSegs(seg, bar).Kei * 15.0
                                        If (FileFormat.GirderGroupSettings.RightLengthRc <> 0 AndAlso sectionWidth / 4 - FileFormat.GirderGroupSettings.RightLengthRc > 0) Then
                                            hookLen += sectionWidth / 4 - FileFormat.GirderGroupSettings.RightLengthRc
                                        End If
                                        If (hookLen > 0 AndAlso cutoffEnd > 0) Then
                                            hookLen = cutoffEnd - sectionWidth / 4
                                            If (hookLen < 0) Then
                                                CoordTool.CalcMove3D(mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, hookLen, resX, resY, resZ)
                                                mainSegs(seg, bar).STX = resX
                                                mainSegs(seg, bar).STY = resY
                                                mainSegs(seg, bar).STZ = resZ
                                                hit = False
                                            End If
                                        End If
                                    End If
                            End Select
                            If (hit) Then
                                recCount = UBound(drawings) + 1
                                ReDim Preserve drawings(recCount)
                                ' The record starts at the bar's stored start. When the
                                ' negative-cutoff branch moved that start, hit is False and
                                ' nothing is appended.
                                drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 1}
                                drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = mainSegs(seg, bar).STX, .y = mainSegs(seg, bar).STY, .z = mainSegs(seg, bar).STZ}
                                ' -1 from the branches above means the end point is the crossing
                                ' with the visibility plane.
                                If (Detail3D.IsAborted And hookLen = -1) Then
                                    drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = resX, .y = resY, .z = resZ}
                                Else
                                    CoordTool.CalcMove3D(mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, hookLen, resX, resY, resZ)
                                    drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = resX, .y = resY, .z = resZ}
                                End If
                            End If
                        End If
                        ' Bit 2 is set even when nothing was drawn, so this end is not visited
                        ' again.
                        mainSegs(seg, bar).Flg = mainSegs(seg, bar).Flg Or 2
                    End If
                End If
#End Region

#Region "終点側の定着"
                ' The end side mirrors the start side. It uses the end neighbour's first segment,
                ' bit 4 for this bar and bit 2 for the neighbour, and Continue For in place of the
                ' joined flag.
                If ((mainSegs(seg, bar).Flg And 4) = 0 And endPoly <> 0) Then
                    useEndPoint = False
                    hit = False
                    If (JobData.PolygonArray(endPoly).LineID = CadLineID.RharID) Then
                        hit = FindPolygonSurfaceHits(polyIndex, poly, 1, mainSegs(0, 0).ENX, mainSegs(0, 0).ENY, mainSegs(0, 0).ENZ, mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, endPoly, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)
                    Else
                        hit = FindNearestPlaneHits(mainSegs(0, 0).ENX, mainSegs(0, 0).ENY, mainSegs(0, 0).ENZ, mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, endPoly, endBracket, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)
                    End If
                    savedOuterA = outerA
                    savedOuterB = outerB
                    savedOuterC = outerC
                    savedOuterD = outerD
                    savedInnerA = innerA
                    savedInnerB = innerB
                    savedInnerC = innerC
                    savedInnerD = innerD
                    ' Only the last segment's ends anchor into the end support. Ends of earlier
                    ' segments go to the joint with the next segment.
                    If (seg = mainSegs(0, 0).Kei) Then
                        ' base is the bar's end and tip its start, so every distance below runs
                        ' from the end back into the girder.
                        baseX = mainSegs(seg, bar).ENX
                        baseY = mainSegs(seg, bar).ENY
                        baseZ = mainSegs(seg, bar).ENZ
                        tipX = mainSegs(seg, bar).STX
                        tipY = mainSegs(seg, bar).STY
                        tipZ = mainSegs(seg, bar).STZ
                        If (Not Detail3D.IsLa2010Mode) Then
                            If (CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, outerA, outerB, outerC, outerD, vecX, vecY, vecZ) <> -1 AndAlso Not IsPointInsideBox(vecX, vecY, vecZ, endBracket, 30)) Then
                                If (Not FindNearestPlaneHits(baseX, baseY, baseZ, tipX, tipY, tipZ, endPoly, endBracket, outerA, outerB, outerC, outerD, innerA, innerB, innerC, innerD)) Then
                                    outerA = savedOuterA
                                    outerB = savedOuterB
                                    outerC = savedOuterC
                                    outerD = savedOuterD
                                    innerA = savedInnerA
                                    innerB = savedInnerB
                                    innerC = savedInnerC
                                    innerD = savedInnerD
                                ElseIf (CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, outerA, outerB, outerC, outerD, vecX, vecY, vecZ) <> -1) Then
                                    mainSegs(seg, bar).ENX = vecX
                                    mainSegs(seg, bar).ENY = vecY
                                    mainSegs(seg, bar).ENZ = vecZ
                                    baseX = vecX
                                    baseY = vecY
                                    baseZ = vecZ
                                    endBent = True
                                    layMax = mainSegs(seg, bar).Typ Mod 10
                                    If (layMax > 0) Then
                                        offset = endUpperOffsets(layMax)
                                    Else
                                        offset = endLowerOffsets(Math.Abs(layMax))
                                    End If
                                    CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, depthEnd - Math.Abs(offset), moveX, moveY, moveZ)
                                    If (endPoly <> 0 AndAlso ClassifyPointInPolygon(Math.Abs(endPoly), moveX, moveY) = -1) Then
                                        endBent = False
                                    End If
                                End If
                            End If
                        ElseIf (FileFormat.GirderGroupSettings.CenterDeckDepth <> FileFormat.GirderGroupSettings.RightDeckDepth) Then
                            endBent = False
                        End If

                        ' The end lap needs endDetRec, neither girder on CGGSTA or CFGSTA, and an
                        ' end support.
                        If (endDetRec <> 0) Then
                            hit = True
                            If (girderStaFile = "CGGSTA") OrElse (girderStaFile = "CFGSTA") Then
                                hit = False
                            ElseIf (endStaFile = "CGGSTA") OrElse (endStaFile = "CFGSTA") Then
                                hit = False
                            End If
                            If (endPoly = 0) Then
                                hit = False
                            End If
                            If (hit) Then
                                ' diff runs from the stored start to base, the same line as on the
                                ' start side but reversed.
                                diffX = baseX - mainSegs(seg, bar).STX
                                diffY = baseY - mainSegs(seg, bar).STY
                                diffZ = baseZ - mainSegs(seg, bar).STZ
                                If (Math.Abs(diffX) < 0.00001 And Math.Abs(diffY) < 0.00001 And Math.Abs(diffZ) < 0.00001) OrElse Math.Sqrt(diffX * diffX + diffY * diffY) < 0.00001 Then
                                    ' Continue For moves straight to the next bar. The end side is
                                    ' the last step, so this skips only the rest of the end
                                    ' processing, and no flag is set.
                                    Continue For
                                End If
                                vecX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                                vecY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                                vecZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                                If (Math.Abs(vecX) < 0.00001 And Math.Abs(vecY) < 0.00001 And Math.Abs(vecZ) < 0.00001) Then
                                    Select Case direction
                                        Case 0
                                            vecX = 0.01
                                        Case 1
                                            vecY = 0.01
                                    End Select
                                End If
                                upX = 0
                                upY = 0
                                upZ = 1000
                                dirX = upY * vecZ - upZ * vecY
                                dirY = upZ * vecX - upX * vecZ
                                dirZ = upX * vecY - upY * vecX
                                upX = vecY * dirZ - vecZ * dirY
                                upY = vecZ * dirX - vecX * dirZ
                                upZ = vecX * dirY - vecY * dirX
                                ReDim uvnMatrix(4, 4)
                                ReDim invMatrix(4, 4)
                                CoordTool.CalcUVNMatrix(dirX, dirY, dirZ, upX, upY, upZ, mainSegs(0, 0).STX, mainSegs(0, 0).STY, mainSegs(0, 0).STZ, uvnMatrix)
                                ' The end neighbour's first segment is the one whose bars start at
                                ' this girder's end.
                                lay = 1
                                nearestIndex = 0
                                minDist = Double.MaxValue
                                ' cross is this bar's crossing with the inner face. Candidates
                                ' from the end neighbour's first segment are measured from it.
                                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, innerA, innerB, innerC, innerD, crossX, crossY, crossZ)
                                For k As Integer = 1 To CInt(endSegs(lay, 0).STX)
                                    ' Candidates are end-neighbour bars whose start is still free
                                    ' (bit 2 clear) with the same layer and diameter.
                                    If ((endSegs(lay, k).Flg And 2) = 0 And endSegs(lay, k).Typ Mod 10 = mainSegs(seg, bar).Typ Mod 10 And mainSegs(seg, bar).Kei = endSegs(lay, k).Kei) Then
                                        If (Not useEndPoint) Then
                                            CoordTool.CalcCrossLinePlane(endSegs(lay, k).STX, endSegs(lay, k).STY, endSegs(lay, k).STZ, endSegs(lay, k).ENX, endSegs(lay, k).ENY, endSegs(lay, k).ENZ, innerA, innerB, innerC, innerD, ptX, ptY, ptZ)
                                        Else
                                            ptX = endSegs(lay, k).STX
                                            ptY = endSegs(lay, k).STY
                                            ptZ = endSegs(lay, k).STZ
                                        End If
                                        dist = Math.Sqrt((ptX - crossX) * (ptX - crossX) + (ptY - crossY) * (ptY - crossY) + (ptZ - crossZ) * (ptZ - crossZ))
                                        If (minDist > dist) Then
                                            minDist = dist
                                            nearestIndex = k
                                            nearX = ptX
                                            nearY = ptY
                                            nearZ = ptZ
                                        End If
                                    End If
                                Next
                                ' With no candidate, the bar goes on to the end anchorage below.
                                If (nearestIndex > 0) Then
                                    diffX = nearX - baseX
                                    diffY = nearY - baseY
                                    diffZ = nearZ - crossZ
                                    hit = False
                                    If (Math.Sqrt(diffX * diffX + diffY * diffY) = 0) Then
                                        Continue For
                                    End If
                                    ' The same 30 plan and 1/6 slope limits as the start-side lap
                                    ' apply.
                                    If (Math.Sqrt((crossX - nearX) ^ 2 + (crossY - nearY) ^ 2) <= 30 And Math.Abs(diffZ / Math.Sqrt(diffX * diffX + diffY * diffY)) <= 1 / 6) Then
                                        hit = True
                                    End If
                                    If (hit) Then
                                        If (Not useEndPoint) Then
                                            ' The neighbour's extension runs from the neighbour's
                                            ' start to the crossing and carries the end
                                            ' neighbour's detail record with ShukinPos 2.
                                            If (Math.Sqrt((nearX - endSegs(lay, nearestIndex).STX) * (nearX - endSegs(lay, nearestIndex).STX) + (nearY - endSegs(lay, nearestIndex).STY) * (nearY - endSegs(lay, nearestIndex).STY) + (nearZ - endSegs(lay, nearestIndex).STZ) * (nearZ - endSegs(lay, nearestIndex).STZ)) > 0.00001) Then
                                                recCount = UBound(drawings) + 1
                                                ReDim Preserve drawings(recCount)
                                                drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = endSegs(lay, nearestIndex).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(endSegs(lay, nearestIndex).Typ) * 100, .PointNum = 2, .Det3DRec = endDetailRec, .ShukinRec = endSegs(lay, nearestIndex).ShukinNo, .ShukinPos = 2}
                                                drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = endSegs(lay, nearestIndex).STX, .y = endSegs(lay, nearestIndex).STY, .z = endSegs(lay, nearestIndex).STZ}
                                                drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = nearX, .y = nearY, .z = nearZ}
                                            End If
                                            recCount = UBound(drawings) + 1
                                            ReDim Preserve drawings(recCount)
                                            ' This bar's lap runs from its end to the crossing,
                                            ' the reverse point order of the start side's record.
                                            drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 2}
                                            drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                            drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                                            drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = nearX, .y = nearY, .z = nearZ}
                                        End If
                                        ' Marking both ends keeps this end from being anchored and
                                        ' the neighbour's start from being lapped again.
                                        mainSegs(seg, bar).Flg = mainSegs(seg, bar).Flg Or 4
                                        endSegs(lay, nearestIndex).Flg = endSegs(lay, nearestIndex).Flg Or 2
                                        Continue For
                                    End If
                                End If
                            End If
                        End If

                        ' There is no joined flag here. Every lap and zero-length case above
                        ' leaves with Continue For, so reaching this point means no lap was made.
                        If (endPoly <> 0) Then
                            spanIndex = girderZ - 1
                            materialName = ""
                            materialMode = 1
                            Detail3D.SetRebarMaterialData(spanIndex, girderStaFile, 0, direction, materialMode, materialName, anchorData1, anchorData2, anchorData3, anchorData4, anchorData5, "D" & mainSegs(seg, bar).Kei)
                            materialMode = 0
                            Detail3D.SetRebarMaterialData(spanIndex, girderStaFile, 0, direction, materialMode, materialName, spliceData1, spliceData2, spliceData3, spliceData4, spliceData5, "D" & mainSegs(seg, bar).Kei)
                            btmAnchor = JobData.BuildSettings.Rebar.GBtmAnchor
                            tableRow = 0
                            Select Case girderStaFile
                                Case "GGGSTA"
                                    tableRow = 1
                                Case "CGGSTA"
                                    tableRow = 2
                                Case "FGGSTA"
                                    tableRow = 3
                                Case "CFGSTA"
                                    tableRow = 4
                                Case "BBBSTA"
                                    tableRow = 5
                                Case "CBBSTA"
                                    tableRow = 6
                                Case "FBBSTA"
                                    tableRow = 7
                                Case "CFBSTA"
                                    tableRow = 8
                            End Select
                            If (tableRow > 0) Then
                                spanCol = spanIndex
                                If (spanCol < 0) Then
                                    spanCol = 0
                                End If
                                If (spanCol > JobData.Nspz) Then
                                    spanCol = JobData.Nspz
                                End If
                                btmAnchor = Detail3D.AnchorTable2D(tableRow, spanCol)
                                anchorMode1 = Detail3D.AnchorTable2D(0, 0)
                                anchorMode2 = Detail3D.AnchorTable2D(0, 1)
                            End If

                            ' The hook rules mirror the start side, with endConnRec, endConnFlag
                            ' and enAnchor in place of the start values.
                            needHook = False
                            layMax = mainSegs(seg, bar).Typ Mod 10
                            If (layMax > 0) Then
                                offset = endUpperOffsets(layMax)
                            Else
                                offset = endLowerOffsets(Math.Abs(layMax))
                            End If
                            If (endConnRec = 0) Then
                                Select Case mainSegs(seg, bar).Typ Mod 10
                                    Case 1, 2, 3
                                        signedOffset = Math.Abs(offset)
                                        If (endConnFlag = 0) Then
                                            If Not (topTeichaku = 0 Or topTeichaku = 1 And enAnchor = 0) Then
                                                needHook = True
                                            End If
                                        ElseIf (enAnchor <> 0) Then
                                            needHook = True
                                        End If
                                    Case -1, -2, -3
                                        If (anchorMode2 = 1 Or anchorMode2 = 2 And btmAnchor = 1) Then
                                            signedOffset = -Math.Abs(offset)
                                        Else
                                            signedOffset = Math.Abs(offset)
                                        End If
                                        If (chihanryoku = 0) Then
                                            If Not (btmTeichaku = 0 Or btmTeichaku = 1 And enAnchor = 0) Then
                                                needHook = True
                                            End If
                                        ElseIf (enAnchor <> 0) Then
                                            needHook = True
                                        End If
                                End Select
                            ElseIf (endConnFlag = 0) Then
                                Select Case mainSegs(seg, bar).Typ Mod 10
                                    Case 1, 2, 3
                                        signedOffset = Math.Abs(offset)
                                        If Not (topTeichaku = 0 Or topTeichaku = 1 And enAnchor = 0) Then
                                            needHook = True
                                        End If
                                    Case -1, -2, -3
                                        If (anchorMode1 = 1 Or anchorMode1 = 2 And btmAnchor = 1) Then
                                            signedOffset = -Math.Abs(offset)
                                        Else
                                            signedOffset = Math.Abs(offset)
                                        End If
                                        If (enAnchor <> 0) Then
                                            needHook = True
                                        End If
                                End Select
                            Else
                                Select Case mainSegs(seg, bar).Typ Mod 10
                                    Case 1, 2, 3
                                        signedOffset = Math.Abs(offset)
                                    Case -1, -2, -3
                                        If (btmAnchor = 1) Then
                                            signedOffset = -Math.Abs(offset)
                                        Else
                                            signedOffset = Math.Abs(offset)
                                        End If
                                End Select
                                If (enAnchor <> 0) Then
                                    needHook = True
                                End If
                            End If
                            Select Case mainSegs(seg, bar).Typ Mod 10
                                Case 1
                                    If (FileFormat.GirderGroupHatch.Teichaku.En.U1 = 0) Then needHook = False
                                Case 2
                                    If (FileFormat.GirderGroupHatch.Teichaku.En.U2 = 0) Then needHook = False
                                Case 3
                                    If (FileFormat.GirderGroupHatch.Teichaku.En.U3 = 0) Then needHook = False
                                Case -1
                                    If (FileFormat.GirderGroupHatch.Teichaku.En.D1 = 0) Then needHook = False
                                Case -2
                                    If (FileFormat.GirderGroupHatch.Teichaku.En.D2 = 0) Then needHook = False
                                Case -3
                                    If (FileFormat.GirderGroupHatch.Teichaku.En.D3 = 0) Then needHook = False
                            End Select

                            ' The end hook measures along the outer plane's horizontal normal,
                            ' where the start side uses the inner plane's.
                            If (needHook) Then
                                dirX = outerA
                                dirY = outerB
                                dirZ = 0
                                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, innerA, innerB, innerC, innerD, inner1X, inner1Y, inner1Z)
                                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, outerA, outerB, outerC, outerD, outer1X, outer1Y, outer1Z)
                                faceDistance = Math.Sqrt((inner1X - outer1X) ^ 2 + (inner1Y - outer1Y) ^ 2 + (inner1Z - outer1Z) ^ 2)
                                hookLen = mainSegs(seg, bar).Kei * 12.0
                                If (hookLen < faceDistance * 0.75) Then
                                    hookLen = faceDistance * 0.75
                                End If
                                Detail3D.TryGetPlateData(mainSegs(seg, bar).Kei, plateType, plateData1, plateData2, plateData3, plateData4, plateData5, plateData6)
                                If (endBent) Then
                                    dirX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                                    dirY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                                    dirZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                                    CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, hookLen, moveX, moveY, moveZ)
                                Else
                                    CoordTool.CalcMove3D(outer1X, outer1Y, outer1Z, outer1X, outer1Y, outer1Z, inner1X, inner1Y, inner1Z, hookLen, moveX, moveY, moveZ)
                                End If
                                ' ShukinPos 2 tags every record made for this bar's end side.
                                recCount = UBound(drawings) + 1
                                ReDim Preserve drawings(recCount)
                                drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 2}
                                drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                                drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = moveX, .y = moveY, .z = moveZ}
                                AddGirderWebRecord(2, detRec, endBent, plateType, baseX, baseY, baseZ, tipX, tipY, tipZ, inner1X, inner1Y, inner1Z, outer1X, outer1Y, outer1Z, hookLen, plateData5, plateData6, plateData1, plateData2, plateData3, plateData4, mainSegs, seg, bar, drawings, recCount, moveX, moveY, moveZ)
                                AddGirderFlangeRecord(2, detRec, endBent, plateType, baseX, baseY, baseZ, tipX, tipY, tipZ, inner1X, inner1Y, inner1Z, outer1X, outer1Y, outer1Z, hookLen, plateData5, plateData6, plateData1, plateData2, plateData3, plateData4, mainSegs, seg, bar, drawings, recCount, moveX, moveY, moveZ)
                            Else
                                ' The end bend repeats the start's construction with depthEnd,
                                ' laEnd and the end connection values. It differs in using the
                                ' outer normal when there is no bend, in the reversed product for
                                ' pt and in the swapped angle routines.
                                bendRadius = Detail3D.GetBarSpacingFactor(mainSegs(seg, bar).Kei, 1) * mainSegs(seg, bar).Kei / 2
                                If (Detail3D.IsLa2010Mode) Then
                                    bendRadius += mainSegs(seg, bar).Kei / 2
                                End If
                                If (endBent) Then
                                    dirX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                                    dirY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                                    dirZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                                    CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, depthEnd - Val(offset), moveX, moveY, moveZ)
                                Else
                                    ' Without a bend, the bend plane is found along the outer
                                    ' plane's horizontal normal and then moved along the inner
                                    ' normal by the offset.
                                    dirX = outerA
                                    dirY = outerB
                                    dirZ = 0
                                    CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, innerA, innerB, innerC, innerD, ptX, ptY, ptZ)
                                    CoordTool.CalcMove3D(ptX, ptY, ptZ, 0, 0, 0, innerA, innerB, innerC, offset, moveX, moveY, moveZ)
                                End If
                                If (Detail3D.IsLa2010Mode) Then
                                    anchorLen = laEnd * mainSegs(seg, bar).Kei
                                    If (anchorLen < 0.75 * depthEnd) Then
                                        anchorLen = 0.75 * depthEnd
                                    End If
                                    If (anchorLen >= mainSegs(seg, bar).Kei * anchorData2 AndAlso Not ShouldDrawSegment(endConnFlag, endConnRec, mainSegs, seg, bar)) Then
                                        bendRadius = 0
                                        dirX = mainSegs(0, 0).ENX - mainSegs(0, 0).STX
                                        dirY = mainSegs(0, 0).ENY - mainSegs(0, 0).STY
                                        dirZ = mainSegs(0, 0).ENZ - mainSegs(0, 0).STZ
                                        CoordTool.CalcMove3D(baseX, baseY, baseZ, tipX, tipY, tipZ, baseX, baseY, baseZ, anchorLen, moveX, moveY, moveZ)
                                    End If
                                End If
                                ' innerD must be reset after the bend point is found and before
                                ' bend is crossed with the plane, because bend is taken on this
                                ' moved plane.
                                innerD = -(moveX * innerA + moveY * innerB + moveZ * innerC)
                                vecX = 0
                                vecY = 0
                                vecZ = -1000
                                upX = dirY * vecZ - dirZ * vecY
                                upY = dirZ * vecX - dirX * vecZ
                                upZ = dirX * vecY - dirY * vecX
                                vecX = upY * dirZ - upZ * dirY
                                vecY = upZ * dirX - upX * dirZ
                                vecZ = upX * dirY - upY * dirX
                                CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, baseX + dirX, baseY + dirY, baseZ + dirZ, innerA, innerB, innerC, innerD, bendX, bendY, bendZ)
                                CoordTool.CalcMove3D(bendX, bendY, bendZ, 0, 0, 0, vecX, vecY, vecZ, Math.Sign(signedOffset) * bendRadius, shift1X, shift1Y, shift1Z)
                                CoordTool.CalcMove3D(bendX + dirX, bendY + dirY, bendZ + dirZ, 0, 0, 0, vecX, vecY, vecZ, Math.Sign(signedOffset) * bendRadius, shift2X, shift2Y, shift2Z)
                                CoordTool.CalcCrossLinePlane(shift1X, shift1Y, shift1Z, shift2X, shift2Y, shift2Z, innerA, innerB, innerC, innerD, cross2X, cross2Y, cross2Z)
                                legX = cross2X - bendX
                                legY = cross2Y - bendY
                                legZ = cross2Z - bendZ
                                normX = legY * dirZ - legZ * dirY
                                normY = legZ * dirX - legX * dirZ
                                normZ = legX * dirY - legY * dirX
                                ptX = legY * normZ - legZ * normY
                                ptY = legZ * normX - legX * normZ
                                ptZ = legX * normY - legY * normX
                                CoordTool.CalcMove3D(bendX, bendY, bendZ, 0, 0, 0, ptX, ptY, ptZ, bendRadius, inner1X, inner1Y, inner1Z)
                                CoordTool.CalcMove3D(cross2X, cross2Y, cross2Z, 0, 0, 0, ptX, ptY, ptZ, bendRadius, outer1X, outer1Y, outer1Z)
                                ReDim uvnMatrix(4, 4)
                                ReDim invMatrix(4, 4)
                                CoordTool.CalcUVNMatrix(dirX, dirY, dirZ, vecX, vecY, vecZ, bendX, bendY, bendZ, uvnMatrix)
                                CoordTool.InverseMatrix(uvnMatrix, invMatrix)
                                CoordTool.Observation(shift1X, shift1Y, shift1Z, uvnMatrix, obs1X, obs1Y, obs1Z)
                                CoordTool.Observation(shift2X, shift2Y, shift2Z, uvnMatrix, obs2X, obs2Y, obs2Z)
                                CoordTool.Observation(inner1X, inner1Y, inner1Z, uvnMatrix, obs3X, obs3Y, obs3Z)
                                CoordTool.Observation(outer1X, outer1Y, outer1Z, uvnMatrix, obs4X, obs4Y, obs4Z)
                                CoordTool.CalcCross(obs1X, obs1Y, obs2X, obs2Y, obs3X, obs3Y, obs4X, obs4Y, moveX, moveY)
                                CoordTool.Observation(moveX, moveY, 0, invMatrix, centerX, centerY, centerZ)
                                planeOffset = -(centerX * dirX + centerY * dirY + centerZ * dirZ)
                                CoordTool.CalcCrossLinePlane(bendX, bendY, bendZ, bendX + dirX, bendY + dirY, bendZ + dirZ, dirX, dirY, dirZ, planeOffset, arcStartX, arcStartY, arcStartZ)
                                recCount = UBound(drawings) + 1
                                ReDim Preserve drawings(recCount)
                                drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 2}
                                drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                                drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = arcStartX, .y = arcStartY, .z = arcStartZ}
                                If (Detail3D.IsLa2010Mode) Then
                                    anchorLen = laEnd * mainSegs(seg, bar).Kei
                                    If (anchorLen < 0.75 * depthEnd) Then
                                        anchorLen = 0.75 * depthEnd
                                    End If
                                    If (anchorLen >= mainSegs(seg, bar).Kei * anchorData2 AndAlso Not ShouldDrawSegment(endConnFlag, endConnRec, mainSegs, seg, bar)) Then
                                        ' A straight La2010 anchorage marks the bar done and skips
                                        ' the arc and tail.
                                        mainSegs(seg, bar).Flg = mainSegs(seg, bar).Flg Or 4
                                        ' Continue For leaves before the three-point record, but
                                        ' the straight record up to arcStart is already in the
                                        ' list.
                                        Continue For
                                    End If
                                End If
                                remainLen = mainSegs(seg, bar).Kei * spliceData2
                                minDist = Math.Sqrt((baseX - arcStartX) ^ 2 + (baseY - arcStartY) ^ 2 + (baseZ - arcStartZ) ^ 2)
                                If (minDist >= remainLen) Then
                                    remainLen = 0
                                Else
                                    remainLen -= minDist
                                End If
                                recCount = UBound(drawings) + 1
                                ReDim Preserve drawings(recCount)
                                drawings(recCount) = New DetailDrawing With {.Kind = 12, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 3, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 2}
                                drawings(recCount).Points = New CoordTool.Point3D(3) {}
                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = centerX, .y = centerY, .z = centerZ}
                                ' As at the start, row 3 is copied into the record before
                                ' uvnMatrix is rebuilt at the centre.
                                drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = uvnMatrix(3, 1), .y = uvnMatrix(3, 2), .z = uvnMatrix(3, 3)}
                                drawings(recCount).Points(3) = New CoordTool.Point3D With {.x = arcStartX, .y = arcStartY, .z = arcStartZ}
                                arcValue = -(centerX * legX + centerY * legY + centerZ * legZ)
                                CoordTool.CalcCrossLinePlane(bendX, bendY, bendZ, cross2X, cross2Y, cross2Z, legX, legY, legZ, arcValue, arcEndX, arcEndY, arcEndZ)
                                CoordTool.CalcUVNMatrix(dirX, dirY, dirZ, vecX, vecY, vecZ, centerX, centerY, centerZ, uvnMatrix)
                                CoordTool.Observation(arcStartX, arcStartY, arcStartZ, uvnMatrix, loc1X, loc1Y, loc1Z)
                                CoordTool.Observation(arcEndX, arcEndY, arcEndZ, uvnMatrix, loc2X, loc2Y, loc2Z)
                                If (Math.Sign(signedOffset) = 1) Then
                                    CalcAngleSpan(loc1X, loc1Y, loc2X, loc2Y, arcValue)
                                Else
                                    CalcAngleDifference(loc1X, loc1Y, loc2X, loc2Y, arcValue)
                                End If
                                drawings(recCount).Angle = 180 * arcValue / Math.PI
                                coverFactor = 10
                                If (Detail3D.IsLa2010Mode) Then
                                    coverFactor = Detail3D.DefaultCoverSetting
                                    remainLen -= coverFactor * mainSegs(seg, bar).Kei
                                    remainLen -= (Detail3D.GetBarSpacingFactor(mainSegs(seg, bar).Kei, 1) + 1) * mainSegs(seg, bar).Kei * Math.PI / 4
                                    tailLen = CalcSegmentLoadStrict(endConnFlag, endConnRec, seg, bar, mainSegs, remainLen, anchorData2, coverFactor)
                                Else
                                    tailLen = CalcSegmentLoad(endConnFlag, endConnRec, seg, bar, mainSegs, remainLen, anchorData2, coverFactor)
                                End If
                                CoordTool.CalcMove3D(arcEndX, arcEndY, arcEndZ, 0, 0, 0, legX, legY, legZ, tailLen, tailX, tailY, tailZ)
                                recCount = UBound(drawings) + 1
                                ReDim Preserve drawings(recCount)
                                drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 2}
                                drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = arcEndX, .y = arcEndY, .z = arcEndZ}
                                drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = tailX, .y = tailY, .z = tailZ}
                                mainSegs(seg, bar).Flg = mainSegs(seg, bar).Flg Or 4
                            End If
                        End If
                    Else
                        ' At the end of an inner segment, the bar is joined to the next segment.
                        lay = seg + 1
                        linked = False
                        ' For TypeRC "D" this applies to the ends of segments 1 and 2, the
                        ' counterpart of the starts of segments 2 and 3.
                        If (FileFormat.GirderGroupSettings.TypeRC = "D") AndAlso (seg = 1 Or seg = 2) Then
                            segSX = mainSegs(seg, bar).STX
                            segSY = mainSegs(seg, bar).STY
                            segSZ = mainSegs(seg, bar).STZ
                            segEX = mainSegs(seg, bar).ENX
                            segEY = mainSegs(seg, bar).ENY
                            segEZ = mainSegs(seg, bar).ENZ
                            If (seg = 1) Then
                                lay = 2
                            ElseIf (seg = 2) Then
                                lay = 3
                            End If
                            ' For TypeRC "D" at segments 1 and 2, an uncovered end is pulled 20
                            ' back along the bar in plan before RestoreShukinFromSegment is tried.
                            If (Not CheckSolidFaceCoverage(1, lay, segSX, segSY, segSZ, segEX, segEY, segEZ, poly)) Then
                                CoordTool.CalcMove(segEX, segEY, segEX, segEY, segSX, segSY, 20, resX, resY)
                                mainSegs(seg, bar).ENX = resX
                                mainSegs(seg, bar).ENY = resY
                                If (RestoreShukinFromSegment(detRec, seg, bar, mainSegs)) Then
                                    linked = True
                                End If
                            End If
                        End If
                        If (Not linked) Then
                            ' The first next-segment bar of the same diameter with a free start at
                            ' this end decides, by the same parallel or same-direction test.
                            For k As Integer = 1 To CInt(mainSegs(lay, 0).STX)
                                ' Candidates need bit 2 clear, the same diameter, and a start
                                ' within 1e-5 of this end. A match gets bit 2, which later keeps
                                ' that segment's start from being processed again.
                                If ((mainSegs(lay, k).Flg And 2) = 0 And mainSegs(seg, bar).Kei = mainSegs(lay, k).Kei) AndAlso (Math.Abs(mainSegs(seg, bar).ENX - mainSegs(lay, k).STX) < 0.00001 And Math.Abs(mainSegs(seg, bar).ENY - mainSegs(lay, k).STY) < 0.00001 And Math.Abs(mainSegs(seg, bar).ENZ - mainSegs(lay, k).STZ) < 0.00001) Then
                                    If (AreSegmentsParallel(mainSegs(seg, bar), mainSegs(lay, k))) Then
                                        mainSegs(lay, k).Flg = mainSegs(lay, k).Flg Or 2
                                        linked = True
                                        Exit For
                                    End If
                                    dotProduct = mainSegs(seg, bar).Qmat(3, 1) * mainSegs(lay, k).Qmat(3, 1) + mainSegs(seg, bar).Qmat(3, 2) * mainSegs(lay, k).Qmat(3, 2) + mainSegs(seg, bar).Qmat(3, 3) * mainSegs(lay, k).Qmat(3, 3)
                                    lenA = Math.Sqrt(mainSegs(seg, bar).Qmat(3, 1) * mainSegs(seg, bar).Qmat(3, 1) + mainSegs(seg, bar).Qmat(3, 2) * mainSegs(seg, bar).Qmat(3, 2) + mainSegs(seg, bar).Qmat(3, 3) * mainSegs(seg, bar).Qmat(3, 3))
                                    lenB = Math.Sqrt(mainSegs(lay, k).Qmat(3, 1) * mainSegs(lay, k).Qmat(3, 1) + mainSegs(lay, k).Qmat(3, 2) * mainSegs(lay, k).Qmat(3, 2) + mainSegs(lay, k).Qmat(3, 3) * mainSegs(lay, k).Qmat(3, 3))
                                    If Not (Math.Abs(dotProduct - lenA * lenB) < 0.00001) Then
                                        Exit For
                                    End If
                                    mainSegs(lay, k).Flg = mainSegs(lay, k).Flg Or 2
                                    linked = True
                                    Exit For
                                End If
                            Next
                        End If
                        If (Not linked) Then
                            spanIndex = girderZ - 1
                            materialName = ""
                            materialMode = 1
                            Detail3D.SetRebarMaterialData(spanIndex, girderStaFile, 0, direction, materialMode, materialName, anchorData1, anchorData2, anchorData3, anchorData4, anchorData5, "D" & mainSegs(seg, bar).Kei)
                            materialMode = 0
                            Detail3D.SetRebarMaterialData(spanIndex, girderStaFile, 0, direction, materialMode, materialName, spliceData1, spliceData2, spliceData3, spliceData4, spliceData5, "D" & mainSegs(seg, bar).Kei)
                            hit = True
                            ' The default lap at an inner end is anchorData2 + 5 diameters, as at
                            ' a start. Segments other than 1 and 2 keep it.
                            hookLen = mainSegs(seg, bar).Kei * (anchorData2 + 5)
                            Select Case seg
                                Case 1
                                    ' Segment 1 end with the left side differing from the centre
                                    ' mirrors the segment 3 start, using LeftLengthRc and
                                    ' cutoffStart.
                                    If (Not (FileFormat.GirderGroupSettings.LeftBottomWidth = FileFormat.GirderGroupSettings.CenterBottomWidth) Or Not (FileFormat.GirderGroupSettings.LeftDeckDepth = FileFormat.GirderGroupSettings.CenterDeckDepth)) Then
                                        If (FileFormat.GirderGroupSettings.TypeRC = "D") Then
                                            hookLen = 0
                                        End If
                                        If (Math.Sign(mainSegs(seg, bar).Typ Mod 10) = -1) Then
                                            If (Detail3D.IsAborted) Then
                                                CoordTool.CalcCrossLinePlane(mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, planeA, planeB, planeC, planeD, resX, resY, resZ)
                                                hookLen = -1
                                            End If
                                            Exit Select
                                        End If
                                    End If
                                    If (Detail3D.IsAborted) Then
                                        CoordTool.CalcCrossLinePlane(mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, planeA, planeB, planeC, planeD, resX, resY, resZ)
                                        hookLen = -1
                                    Else
                                        hookLen = mainSegs(seg, bar).Kei * 15.0
                                        If (FileFormat.GirderGroupSettings.LeftLengthRc <> 0 AndAlso sectionWidth / 4 - FileFormat.GirderGroupSettings.LeftLengthRc > 0) Then
                                            hookLen += sectionWidth / 4 - FileFormat.GirderGroupSettings.LeftLengthRc
                                        End If
                                        ' cutoffStart takes over only when the computed length is
                                        ' positive. The replacement can itself be zero or
                                        ' positive, and it is then drawn as it is.
                                        If (hookLen > 0 AndAlso cutoffStart > 0) Then
                                            hookLen = cutoffStart - sectionWidth / 4
                                            ' A negative length moves the bar end back along the
                                            ' bar, and nothing is drawn.
                                            If (hookLen < 0) Then
                                                CoordTool.CalcMove3D(mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, hookLen, resX, resY, resZ)
                                                mainSegs(seg, bar).ENX = resX
                                                mainSegs(seg, bar).ENY = resY
                                                mainSegs(seg, bar).ENZ = resZ
                                                hit = False
                                            End If
                                        End If
                                    End If
                                ' The end of segment 2 compares the centre with the right side,
                                ' and bottom bars there keep the default or stop at the visibility
                                ' plane.
                                Case 2
                                    If (Not (FileFormat.GirderGroupSettings.CenterBottomWidth = FileFormat.GirderGroupSettings.RightBottomWidth) Or Not (FileFormat.GirderGroupSettings.CenterDeckDepth = FileFormat.GirderGroupSettings.RightDeckDepth)) AndAlso Math.Sign(mainSegs(seg, bar).Typ Mod 10) = -1 Then
                                        If (Detail3D.IsAborted) Then
                                            CoordTool.CalcCrossLinePlane(mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, planeA, planeB, planeC, planeD, resX, resY, resZ)
                                            hookLen = -1
                                        End If
                                    Else
                                        ' For example, D16 gives 320.
                                        hookLen = mainSegs(seg, bar).Kei * 20.0
                                    End If
                            End Select
                            If (hit) Then
                                recCount = UBound(drawings) + 1
                                ReDim Preserve drawings(recCount)
                                drawings(recCount) = New DetailDrawing With {.Kind = 11, .Tkei = mainSegs(seg, bar).Kei, .TekMark = "D", .TekFlag = ComposeTypeCode(mainSegs(seg, bar).Typ) * 100, .PointNum = 2, .Det3DRec = detRec, .ShukinRec = mainSegs(seg, bar).ShukinNo, .ShukinPos = 2}
                                drawings(recCount).Points = New CoordTool.Point3D(2) {}
                                ' The record starts at the bar's stored end. The negative-cutoff
                                ' branch may have moved that end back, but that branch also clears
                                ' hit.
                                drawings(recCount).Points(1) = New CoordTool.Point3D With {.x = mainSegs(seg, bar).ENX, .y = mainSegs(seg, bar).ENY, .z = mainSegs(seg, bar).ENZ}
                                If (Detail3D.IsAborted And hookLen = -1) Then
                                    drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = resX, .y = resY, .z = resZ}
                                Else
                                    CoordTool.CalcMove3D(mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, mainSegs(seg, bar).STX, mainSegs(seg, bar).STY, mainSegs(seg, bar).STZ, mainSegs(seg, bar).ENX, mainSegs(seg, bar).ENY, mainSegs(seg, bar).ENZ, hookLen, resX, resY, resZ)
                                    drawings(recCount).Points(2) = New CoordTool.Point3D With {.x = resX, .y = resY, .z = resZ}
                                End If
                            End If
                        End If
                        ' Bit 4 is set even when nothing was drawn.
                        mainSegs(seg, bar).Flg = mainSegs(seg, bar).Flg Or 4
                    End If
                End If
#End Region
            Next

            ' A segment with no records skips AppendShukinGeometry altogether.
            If (UBound(drawings) > 0) Then
                nutGap = 2
                ' The nut gap is 2 only when PlateNutUse is 2.
                If (JobData.BuildSettings.PlateNutUse <> 2) Then
                    nutGap = 0
                End If
                ' The segment's records and the nut gap go to AppendShukinGeometry once per
                ' segment, after all of its bars are done.
                AppendShukinGeometry(drawings, nutGap)
                ReDim drawings(0)
            End If
        Next

        ' Flags go back to the girder's own detail record and to each neighbour that was actually
        ' matched.
        ApplyShukinFlags(detRec, mainSegs)
        If (startDetRec > 0) Then
            ApplyShukinFlags(startDetRec, startSegs)
        End If
        If (endDetRec > 0) Then
            ApplyShukinFlags(endDetRec, endSegs)
        End If

        ' True is returned for every run that gets past the early checks and the neighbour node
        ' lookups, whether or not anything was drawn.
        CreateGirderDetail = True
    End Function
End Class
End Namespace
