Option Strict Off
Option Explicit On

Imports SCLib4

Namespace GarroLor
    Partial Public Class DetailColumn

        ''' <summary>
        ''' Builds and writes the rebar elements for one column, one pass per solid. It returns
        ''' False only when a non-FCCHAI column's settings hold no main bars; otherwise it returns
        ''' True even if nothing was written. It overwrites the shared FileFormat settings and
        ''' hatches, _detailStructure and _ribPlate.
        ''' </summary>
        Private Shared Function BuildColumnDetails(ByRef column As FileFormat.Polygon3DArrayxStructure) As Boolean
            ' nodeX, nodeY and nodeZ receive the base node from CalcSub.GetNodeCoordinates, and
            ' topNodeX, topNodeY and topNodeZ receive the head node. They are Integers, so nodeZ
            ' is used as a floor level rather than as a height, and lowerFloor and upperFloor are
            ' derived from it. nodeX, nodeY and lowerFloor are also matched against the Detail3D
            ' progress counters. All three node values are handed to FindNearestSolid and
            ' BuildColumnHoops. When no node resolves, they all stay 0.
            Dim nodeX As Integer = 0, nodeY As Integer = 0, nodeZ As Integer = 0
            Dim topNodeX As Integer = 0, topNodeY As Integer = 0, topNodeZ As Integer = 0
            ' upperFloor and lowerFloor are floor levels, not coordinates. lowerFloor feeds the
            ' bottom hoop lookups, the hoop lookup on the column-top path, the rebar material
            ' lookup and the choice of fine or normal step on the base girder. upperFloor is read
            ' only for the head girder's step and its hoop lookup. Both stay 0 when the nodes
            ' cannot be resolved, and both are compared with JobData.KijyunKAI to pick the step.
            Dim upperFloor As Integer = 0, lowerFloor As Integer = 0
            ' crossX, crossY and crossZ are scratch outputs of CalcMove3D and CalcCrossLinePlane
            ' while each solid's axis end is worked out. planeA to planeD hold the horizontal
            ' plane through the column end point, which closes the last solid of a multi-solid
            ' column.
            Dim crossX, crossY, crossZ As Double
            Dim planeA, planeB, planeC, planeD As Double
            ' girderFound becomes 1 on the first base or head girder matched and is never cleared.
            ' The base path reads it only to decide whether to fall back to FindNearestSolid.
            ' nearestSolid starts at 0, is passed to FindNearestSolid on that fallback, and is
            ' then passed to every AddColumnGeometry call.
            Dim girderFound As Integer = 0, nearestSolid As Integer = 0
            ' spanLength and anchorLength are shared by the base hoop, AddColumnGeometry and the
            ' column-top code. spanLength is reset to 0 for each head joint and becomes -1 when no
            ' head girder is found, and that marker is what AddColumnPlates receives. Wherever
            ' anchorLength is computed in this method, it is the larger of 12 times minBarSize and
            ' spanLength times MinRatio.
            Dim spanLength, anchorLength As Double
            ' hitX, hitY and hitZ hold an axis point on a horizontal plane for the round hoops.
            ' movedX, movedY and movedZ hold a bar point after its XVec shift only. startX and
            ' endX (with their y and z) hold a bar line after both shifts, and farX holds the far
            ' end of a point pair in the head hoop.
            Dim hitX, hitY, hitZ As Double
            Dim movedX, movedY, movedZ As Double
            Dim startX, startY, startZ As Double
            Dim endX, endY, endZ As Double
            ' minBarSize is the smallest Val of any bar Kei in _detailStructure, and 12 times it
            ' is the lower bound for every anchorLength computed here.
            Dim minBarSize As Double
            Dim farX, farY, farZ As Double
            ' bottomGirder indexes JobData.GGhai for the matched base girder. bottomAxis 0
            ' measures girder points on x and 1 measures them on y. bottomSide picks the settings
            ' group: 1 reads LeftStiffener with LTEK, 2 reads CSTP with CTEK, and 3 reads
            ' RightStiffener with RTEK. bottomReverse chooses which half of each girder solid is
            ' kept. bottomCover is scratch that holds first the upper-bar cover and then the
            ' lower-bar cover of each point.
            Dim bottomGirder, bottomAxis, bottomSide As Integer
            Dim bottomReverse As Boolean
            Dim bottomCover As Double
            ' SetRebarMaterialData fills materialValue1 to materialValue5 for each bar. Only
            ' materialValue2 is read afterwards, as an argument to AddColumnGeometry.
            Dim materialValue1, materialValue2, materialValue3, materialValue4, materialValue5 As Double
            ' topGirder, topAxis, topSide, topReverse and topCover play the same roles for the
            ' girder at the head of the solid. The difference is that its direction is taken at
            ' the column end instead of the column start.
            Dim topGirder, topAxis, topSide As Integer
            Dim topReverse As Boolean
            Dim topCover As Double
            Dim hookType, footingHookType As Integer
            Dim lineId, solidNum As Integer
            ' haiFile selects the column kind for the whole method. "FCCHAI" switches the settings
            ' source, forces the anchorage, changes where every hoop lookup takes its key and
            ' pitch, and selects its own footing path and base hoop bottom. staFile starts as the
            ' column's own sta name and is replaced whenever a girder matches.
            Dim haiFile As String
            Dim haiRec, det3DRec As Integer
            Dim staFile As String
            Dim staRec As Integer
            Dim fgoName As String
            Dim sinSx, sinSy, sinSz, sinEx, sinEy, sinEz As Double
            Dim fccFlag As Integer
            ' bottomHoopMark and topHoopMark are built once from BHOOP and THOOP, and the SiguHoop
            ' fallbacks may later shorten them to the count-only form. hoopKei, hoopMark,
            ' hoopPitch and hoopMate hold the hoop chosen at the latest lookup, and each later
            ' lookup overwrites them.
            Dim bottomHoopMark, topHoopMark, hoopKei, hoopMark As String
            Dim hoopPitch As Double
            Dim hoopMate As String = ""
            Dim hoopType, hoopSize As String
            Dim hoopBarSize As Double
            ' teichakuSet becomes True only when both the Top and Bottom anchorage pass the Kind
            ' list and the 0/1 checks together.
            Dim teichakuSet As Boolean
            ' maxZ and minZ are the column's z extent over every solid. They are gathered before
            ' the per-solid loop and passed unchanged to each AddColumnGeometry call.
            Dim maxZ, minZ As Double
            ' centerStart and centerEnd are the two ends of the current solid's axis. They are
            ' recomputed for every solid and feed the quadrant planes, the hoop heights, the round
            ' hoop axis points and BuildColumnHoops.
            Dim centerEndX, centerEndY, centerEndZ As Double
            Dim centerStartX, centerStartY, centerStartZ As Double
            ' faceACenter and faceBCenter are the centroids of points 1 to 4 and points 5 to 8 of
            ' the current solid of a multi-solid column. faceAMinZ and faceBMinZ are the lowest z
            ' of each face.
            Dim faceACenterX, faceACenterY, faceACenterZ As Double
            Dim faceBCenterX, faceBCenterY, faceBCenterZ As Double
            Dim faceAMinZ, faceBMinZ As Double
            ' isRound is True for a solid whose PointNum is -1. It chooses between the single
            ' round hoop element and the four-corner hoop, and it is the first argument of each
            ' slot-0 RebarSegment.
            Dim isRound As Boolean
            ' bottomSegments and topSegments hold one RebarSegment per bar from slot 1 up, and
            ' slot 0 holds a segment built from isRound with two zeros. bottomSegments comes from
            ' this column's bars and topSegments from the column above, and BuildColumnHoops
            ' receives both.
            Dim bottomSegments(), topSegments() As RebarSegment
            ' danFlag holds a bar's MainPointNot. flagHundreds, flagTens and flagOnes are its
            ' digit groups, and the anchor lookups read only these three parts.
            Dim danFlag, flagHundreds, flagTens, flagOnes As Integer
            Dim planeOffset As Double
            ' elements is the output list for one solid, with slot 0 never filled, and
            ' elementCount is its last used index. Every hoop element this method adds is appended
            ' by raising elementCount and resizing with ReDim Preserve.
            Dim elementCount As Integer
            Dim elements() As ColumnElement
            Dim isFirstSolid As Boolean
            ' topFaceZ, topFaceCover and topFaceLimit track the lowest upper corner of the base
            ' girder and that corner less its cover. The bottomFace values track the highest lower
            ' corner plus its cover. The upper and lower limits are the same measures taken over
            ' every kept point, and jointMaxZ and jointMinZ give the full z extent. All of them
            ' are reset for each solid.
            Dim topFaceZ, topFaceCover, topFaceLimit As Double
            Dim bottomFaceZ, bottomFaceCover, bottomFaceLimit As Double
            Dim jointTopZ, jointBottomZ As Double
            Dim upperCover, upperLimit, lowerCover, lowerLimit As Double
            Dim jointMaxZ, jointMinZ As Double
            ' footingPolygon, footingLinkPolygon and adjacentColumn are PolygonArray indexes
            ' returned by FindConnectedPolygon, where 0 means none was found. adjacentColumn is
            ' reused: first for the column below, then for the column above.
            Dim footingPolygon, footingLinkPolygon, adjacentColumn As Integer
            ' anchorValue and topAnchorValue hold the per-bar anchorage from the Teichaku lookups,
            ' where 0 means the bar gets no anchorage.
            Dim anchorValue, topAnchorValue As Integer
            ' minSpan is handed to AddColumnGeometry for every bar. In the base hoop step it
            ' replaces a girder top that was never found.
            Dim minSpan As Double
            Dim hoopCount As Integer = 0
            ' cornerPoints holds the four base hoop corners at indexes 1 to 4, and its element 0
            ' carries the quadrant bit mask instead of a point.
            Dim cornerPoints() As Detail3D.Polygon3DStructure_Dbl
            ' offsetX and offsetY first hold a bar's signed distances from the two section planes.
            ' They are then reused as the outward shift applied to that bar. planeDX and planeDY
            ' are the D terms of those two planes.
            Dim offsetX, offsetY, planeDX, planeDY As Double
            Dim quadrant As Integer
            ' The head values mirror the base face and limit values for the joint at the top of
            ' the solid. They are turned into cover distances before BuildColumnHoops receives
            ' them.
            Dim headTopFaceZ, headTopFaceCover, headTopFaceLimit As Double
            Dim headBottomFaceZ, headBottomFaceCover, headBottomFaceLimit As Double
            Dim headUpperCover, headUpperLimit, headLowerCover, headLowerLimit As Double
            ' adjacentPolygon and adjacentDetail identify the column above: its PolygonArray index
            ' and its DetailArray index.
            Dim adjacentPolygon, adjacentDetail As Integer
            ' innerLevel and baseLevel are fixed offsets below the joint top and are passed to
            ' every AddColumnPlates call. anchorTopZ is the level where the column-top hoop ends.
            Dim innerLevel, baseLevel, anchorTopZ As Double
            ' girderStaFile is the candidate girder polygon's StaFile. Only "FGGSTA", "CFGSTA",
            ' "GGGSTA" and "CGGSTA" can lead to a match, so any other name leaves the candidate
            ' unmatched.
            Dim girderStaFile As String
            ' topNode is resolved only on the non-FCCHAI path, from the hatch's TNodeID.
            Dim topNode As FileFormat.KEINODExStructure
            ' barCount is the main bar total from the column settings. It is checked only for
            ' non-FCCHAI columns.
            Dim barCount As Integer

            ' _detailStructure is a shared field. It is set to a fresh structure here and replaced
            ' by the column's own DetailArray entry before anything reads it, so bar data from an
            ' earlier column does not reach this one.
            _detailStructure = New FileFormat.Detail3DArrayxStructure
            ' The job-wide default anchorage is built from the build settings, with identical
            ' values for Top and Bottom. Val turns a blank or non-numeric setting into 0 before
            ' CInt.
            Dim defaultAnchorage As New FileFormat.CCCHAIxStructure.TEKTEICHAKUxStructure With {
                .Bottom = New FileFormat.CCCHAIxStructure.TEKTEICHAKUxStructure.TEKTEICHAKUxStructureTB With {
                    .Kind = JobData.BuildSettings.Rebar.ColumnTeichaku.MinKei,
                    .UpFirst = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.U(1))),
                    .UpSecond = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.U(2))),
                    .DownFirst = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.D(1))),
                    .DownSecond = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.D(2))),
                    .LeftFirst = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.L(1))),
                    .LeftSecond = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.L(2))),
                    .RightFirst = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.R(1))),
                    .RightSecond = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.R(2))),
                    .Number = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.Cir))
                },
                .Top = New FileFormat.CCCHAIxStructure.TEKTEICHAKUxStructure.TEKTEICHAKUxStructureTB With {
                    .Kind = JobData.BuildSettings.Rebar.ColumnTeichaku.MinKei,
                    .UpFirst = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.U(1))),
                    .UpSecond = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.U(2))),
                    .DownFirst = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.D(1))),
                    .DownSecond = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.D(2))),
                    .LeftFirst = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.L(1))),
                    .LeftSecond = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.L(2))),
                    .RightFirst = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.R(1))),
                    .RightSecond = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.R(2))),
                    .Number = CInt(Val(JobData.BuildSettings.Rebar.ColumnTeichaku.Cir))
                }
            }
            ' Both hook arguments take the same CTopHook setting. They are passed separately only
            ' because AddColumnPlates takes two.
            hookType = JobData.BuildSettings.Rebar.CTopHook
            footingHookType = JobData.BuildSettings.Rebar.CTopHook
            ' The column's record fields are copied into locals. staFile is a local copy, so
            ' replacing it when a girder matches changes what later material lookups and
            ' BuildColumnHoops receive but leaves column.StaFile as it was.
            lineId = column.LineID
            solidNum = column.SolidNum
            haiFile = column.HaiFile
            haiRec = column.HaiRec
            det3DRec = column.Det3DRec
            staFile = column.StaFile
            staRec = column.StaRec
            fgoName = column.FgoName
            ' sinSx to sinSz and sinEx to sinEz are the column's start and end points. A one-solid
            ' column uses them directly as its axis. The start fixes the base girder direction,
            ' the end fixes the head girder direction, and the end z sets the plane that closes
            ' the last solid. Both points go to every GetFaceIntersection call.
            sinSx = column.SinSx
            sinSy = column.SinSy
            sinSz = column.SinSz
            sinEx = column.SinEx
            sinEy = column.SinEy
            sinEz = column.SinEz

            ' All bar data below is read from the column's own Det3DRec entry through
            ' _detailStructure.
            _detailStructure = JobData.DetailArray(det3DRec).Clone
            ' fccFlag is computed once and passed on only to BuildColumnHoops.
            fccFlag = FindPolygonIndex(lineId, haiRec)

            ' FCCHAI columns read their settings from FCCSTA and their hatch through the FC lookup
            ' converted to the CC form. The rest of the method then works on ColumnCoreHatch for
            ' both kinds.
            If haiFile = "FCCHAI" Then
                ' SetFCCsta turns the FCCSTA record into the shared ColumnCoreSettings, which
                ' later hoop lookups read for BHOOP, THOOP, their pitches and DY. The FCCHAI path
                ' never computes barCount, so these settings are not checked for main bars.
                FileFormat.ColumnCoreSettings = SetDataClass.SetFCCsta(JobData.FCCSTA(staRec))
                ' The foundation hatch is kept in FoundationCoreHatch because its NodeID is read
                ' next. ColumnCoreHatch then receives the converted copy, and only that copy has
                ' its anchorage forced below.
                FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(haiRec)
                FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(FileFormat.FoundationCoreHatch)

                ' An FCCHAI hatch carries a single NodeID, so unlike the column path there is no
                ' second node to resolve and no swap.
                Dim footingNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.FoundationCoreHatch.NodeID)
                ' upperFloor is set one above the node level. If the node cannot be resolved, both
                ' floors stay 0.
                If CalcSub.GetNodeCoordinates(footingNode, nodeX, nodeY, nodeZ, "", "", "") Then
                    upperFloor = nodeZ + 1
                    lowerFloor = nodeZ
                End If
                ' FCCHAI anchorage is forced to Kind 41 with all counts 0. This passes the 0/1
                ' check below, so the defaults never replace it, and every anchor lookup for this
                ' kind returns 0.
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.Kind = 41
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.Number = 0
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst = 0
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownSecond = 0
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst = 0
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpSecond = 0
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst = 0
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftSecond = 0
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst = 0
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightSecond = 0

                FileFormat.ColumnCoreHatch.Teichaku.Top.Kind = 41
                FileFormat.ColumnCoreHatch.Teichaku.Top.Number = 0
                FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst = 0
                FileFormat.ColumnCoreHatch.Teichaku.Top.DownSecond = 0
                FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst = 0
                FileFormat.ColumnCoreHatch.Teichaku.Top.UpSecond = 0
                FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst = 0
                FileFormat.ColumnCoreHatch.Teichaku.Top.LeftSecond = 0
                FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst = 0
                FileFormat.ColumnCoreHatch.Teichaku.Top.RightSecond = 0
            Else
                ' Non-FCCHAI columns take their settings from CCCSTA and their hatch from the CC
                ' lookup. That hatch carries separate bottom and top node IDs.
                FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(JobData.CCCSTA(staRec))
                FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(haiRec)

                Dim bottomNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                topNode = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
                ' Both nodes must resolve before any floor is set. If either lookup fails,
                ' upperFloor and lowerFloor stay 0, and the progress match and the step choices
                ' then work with level 0.
                If CalcSub.GetNodeCoordinates(bottomNode, nodeX, nodeY, nodeZ, "", "", "") Then
                    If CalcSub.GetNodeCoordinates(topNode, topNodeX, topNodeY, topNodeZ, "", "", "") Then
                        ' The swap makes nodeZ the lower level whichever order the hatch stores
                        ' its two nodes in.
                        If nodeZ > topNodeZ Then
                            ' All three coordinates are swapped together so each node's x and y
                            ' stay paired with its own level.
                            CoordTool.SwapValue(nodeX, topNodeX)
                            CoordTool.SwapValue(nodeY, topNodeY)
                            CoordTool.SwapValue(nodeZ, topNodeZ)
                        End If
                        ' For example, a bottom node at level 3 and a top node at level 4 give
                        ' upperFloor 4 and lowerFloor 3. Nodes stored as 4 then 3 give the same
                        ' result after the swap.
                        upperFloor = topNodeZ
                        ' If the top node gives level 0, upperFloor is taken as one above the
                        ' bottom.
                        If upperFloor = 0 Then upperFloor = nodeZ + 1
                        lowerFloor = nodeZ
                        If lowerFloor = 0 Then lowerFloor = nodeZ
                    End If
                End If

                ' KEIJYO "0" counts only the x groups of top and bottom bars; any other shape also
                ' counts the y groups. For example, x1futo 4 in both TKIN and BKIN with nothing
                ' else gives 8. A count of 0 ends the method before any geometry is made.
                If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                    barCount = 0
                    barCount += FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.x2hoso
                    barCount += FileFormat.ColumnCoreSettings.BKIN.x1futo + FileFormat.ColumnCoreSettings.BKIN.x1hoso + FileFormat.ColumnCoreSettings.BKIN.x2futo + FileFormat.ColumnCoreSettings.BKIN.x2hoso
                    barCount += FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.xhoso
                    barCount += FileFormat.ColumnCoreSettings.BSIN.xfuto + FileFormat.ColumnCoreSettings.BSIN.xhoso
                Else
                    barCount = 0
                    barCount += FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.x2hoso
                    barCount += FileFormat.ColumnCoreSettings.TKIN.y1futo + FileFormat.ColumnCoreSettings.TKIN.y1hoso + FileFormat.ColumnCoreSettings.TKIN.y2futo + FileFormat.ColumnCoreSettings.TKIN.y2hoso
                    barCount += FileFormat.ColumnCoreSettings.BKIN.x1futo + FileFormat.ColumnCoreSettings.BKIN.x1hoso + FileFormat.ColumnCoreSettings.BKIN.x2futo + FileFormat.ColumnCoreSettings.BKIN.x2hoso
                    barCount += FileFormat.ColumnCoreSettings.BKIN.y1futo + FileFormat.ColumnCoreSettings.BKIN.y1hoso + FileFormat.ColumnCoreSettings.BKIN.y2futo + FileFormat.ColumnCoreSettings.BKIN.y2hoso
                    barCount += FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.xhoso + FileFormat.ColumnCoreSettings.TSIN.yfuto + FileFormat.ColumnCoreSettings.TSIN.yhoso
                    barCount += FileFormat.ColumnCoreSettings.BSIN.xfuto + FileFormat.ColumnCoreSettings.BSIN.xhoso + FileFormat.ColumnCoreSettings.BSIN.yfuto + FileFormat.ColumnCoreSettings.BSIN.yhoso
                End If

                ' The early exit comes after the shared ColumnCoreSettings, ColumnCoreHatch and
                ' _detailStructure have already been replaced. Those fields keep this column's
                ' values even though nothing is written.
                If barCount = 0 Then
                    Return False
                End If
            End If

            ' Each hoop mark is the two-digit XNUM, the two-digit YNUM and TYPS with spaces
            ' removed. For example, 2, 3 and "A" give "0203A".
            bottomHoopMark = Format(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00") & RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.TYPS)
            topHoopMark = Format(FileFormat.ColumnCoreSettings.THOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.THOOP.YNUM, "00") & RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.TYPS)

            ' The hoop chosen here is the one in force before any joint is processed. Its key sets
            ' the first hoopBarSize below, and that value stays until a later hoop lookup replaces
            ' it.
            hoopKei = ""
            hoopMark = ""
            hoopPitch = 0
            hoopMate = ""
            ' On the FCCHAI path this first selection reads BHOOP, the bottom settings, with
            ' BHOOP's own pitch. Other columns try GetSiguHoopInfo first with lowerFloor and flag
            ' 0. Only when it returns False are THOOP's key, topHoopMark, and the build-wide
            ' SiguHoop pitch and material used.
            If haiFile = "FCCHAI" Then
                hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                hoopMark = bottomHoopMark
                hoopPitch = FileFormat.ColumnCoreSettings.BHOOP.PIT
            ElseIf Not SetDataClass.GetSiguHoopInfo(lowerFloor, fgoName, hoopKei, hoopMark, hoopPitch, 0) Then
                hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                hoopMark = topHoopMark
                hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                FillDetailFields("T", hoopKei, hoopMark, hoopPitch, hoopMate)
                ' Both XNUM and YNUM must be above zero for the count-only mark to replace the
                ' full one.
                If FileFormat.ColumnCoreSettings.TSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.TSiguHoop.YNUM > 0 Then
                    ' hoopMark was copied from topHoopMark before this line, so the current
                    ' selection keeps the full mark. The count-only form appears only in later top
                    ' lookups that copy topHoopMark again. For example, XNUM 4 and YNUM 4 give
                    ' "0404".
                    topHoopMark = Format(FileFormat.ColumnCoreSettings.TSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.TSiguHoop.YNUM, "00")
                End If
            End If

            hoopSize = ""
            ' hoopKei is split into its type prefix and numeric size. A size that reads as 0 is
            ' taken as 13 before ToLargerBarSize.
            hoopType = Detail3D.SplitNumericSuffix(hoopKei, hoopSize)
            hoopBarSize = Val(hoopSize)
            ' Val reads a blank or non-numeric size as 0, so a hoop key with no usable size is
            ' treated as 13 here before enlargement.
            If hoopBarSize = 0 Then hoopBarSize = 13
            hoopBarSize = Detail3D.ToLargerBarSize(hoopBarSize)

            ' Both Top and Bottom Kind must be one of the listed values, and every count field
            ' must be 0 or 1. If either side fails, both sides are replaced by the defaults
            ' together.
            teichakuSet = False
            Select Case FileFormat.ColumnCoreHatch.Teichaku.Top.Kind
                Case 10, 13, 16, 19, 22, 25, 29, 32, 35, 38, 41
                    ' Inside each pair, Or compares the field with 0 and with 1. AndAlso chains
                    ' the nine pairs, so the first field outside 0 and 1 ends the test and fails
                    ' the Top side.
                    If (FileFormat.ColumnCoreHatch.Teichaku.Top.Number = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.Number = 1) AndAlso
                        (FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst = 1) AndAlso
                        (FileFormat.ColumnCoreHatch.Teichaku.Top.UpSecond = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.UpSecond = 1) AndAlso
                        (FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst = 1) AndAlso
                        (FileFormat.ColumnCoreHatch.Teichaku.Top.DownSecond = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.DownSecond = 1) AndAlso
                        (FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst = 1) AndAlso
                        (FileFormat.ColumnCoreHatch.Teichaku.Top.LeftSecond = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.LeftSecond = 1) AndAlso
                        (FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst = 1) AndAlso
                        (FileFormat.ColumnCoreHatch.Teichaku.Top.RightSecond = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Top.RightSecond = 1) Then
                        ' Bottom is examined only after Top has passed. If Top fails, Bottom is
                        ' never checked and both sides take the defaults.
                        Select Case FileFormat.ColumnCoreHatch.Teichaku.Bottom.Kind
                            Case 10, 13, 16, 19, 22, 25, 29, 32, 35, 38, 41
                                If (FileFormat.ColumnCoreHatch.Teichaku.Bottom.Number = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.Number = 1) AndAlso
                                    (FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst = 1) AndAlso
                                    (FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpSecond = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpSecond = 1) AndAlso
                                    (FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst = 1) AndAlso
                                    (FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownSecond = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownSecond = 1) AndAlso
                                    (FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst = 1) AndAlso
                                    (FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftSecond = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftSecond = 1) AndAlso
                                    (FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst = 1) AndAlso
                                    (FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightSecond = 0 Or FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightSecond = 1) Then
                                    teichakuSet = True
                                End If
                        End Select
                    End If
            End Select

            If teichakuSet = False Then
                ' Kind is copied along with the counts, so a hatch with valid counts but an
                ' unlisted Kind still ends with the default MinKei. The defaults themselves are
                ' not checked against the Kind list or the 0/1 rule.
                FileFormat.ColumnCoreHatch.Teichaku.Top.Kind = defaultAnchorage.Top.Kind
                FileFormat.ColumnCoreHatch.Teichaku.Top.Number = defaultAnchorage.Top.Number
                FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst = defaultAnchorage.Top.UpFirst
                FileFormat.ColumnCoreHatch.Teichaku.Top.UpSecond = defaultAnchorage.Top.UpSecond
                FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst = defaultAnchorage.Top.DownFirst
                FileFormat.ColumnCoreHatch.Teichaku.Top.DownSecond = defaultAnchorage.Top.DownSecond
                FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst = defaultAnchorage.Top.LeftFirst
                FileFormat.ColumnCoreHatch.Teichaku.Top.LeftSecond = defaultAnchorage.Top.LeftSecond
                FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst = defaultAnchorage.Top.RightFirst
                FileFormat.ColumnCoreHatch.Teichaku.Top.RightSecond = defaultAnchorage.Top.RightSecond
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.Kind = defaultAnchorage.Bottom.Kind
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.Number = defaultAnchorage.Bottom.Number
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst = defaultAnchorage.Bottom.UpFirst
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpSecond = defaultAnchorage.Bottom.UpSecond
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst = defaultAnchorage.Bottom.DownFirst
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownSecond = defaultAnchorage.Bottom.DownSecond
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst = defaultAnchorage.Bottom.LeftFirst
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftSecond = defaultAnchorage.Bottom.LeftSecond
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst = defaultAnchorage.Bottom.RightFirst
                FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightSecond = defaultAnchorage.Bottom.RightSecond
            End If

            'Z range of the column solids
            maxZ = Double.MinValue
            minZ = Double.MaxValue
            ' With solidNum 0, neither solid loop runs, minZ and maxZ keep their starting
            ' extremes, and the method returns True without writing anything.
            For solidIndex As Integer = 1 To solidNum
                ' A round solid (PointNum -1) stores only two points, so only points 1 and 2 are
                ' read. Every other solid is read as eight points.
                If column.Solids(solidIndex).PointNum = -1 Then
                    If maxZ < column.Solids(solidIndex).Points(1).z Then
                        maxZ = column.Solids(solidIndex).Points(1).z
                    End If
                    If minZ > column.Solids(solidIndex).Points(1).z Then
                        minZ = column.Solids(solidIndex).Points(1).z
                    End If
                    If maxZ < column.Solids(solidIndex).Points(2).z Then
                        maxZ = column.Solids(solidIndex).Points(2).z
                    End If
                    If minZ > column.Solids(solidIndex).Points(2).z Then
                        minZ = column.Solids(solidIndex).Points(2).z
                    End If
                Else
                    ' Rectangular solids are read as exactly eight points, whatever their PointNum
                    ' holds.
                    For pointIndex As Integer = 1 To 8
                        If maxZ < column.Solids(solidIndex).Points(pointIndex).z Then
                            maxZ = column.Solids(solidIndex).Points(pointIndex).z
                        End If
                        If minZ > column.Solids(solidIndex).Points(pointIndex).z Then
                            minZ = column.Solids(solidIndex).Points(pointIndex).z
                        End If
                    Next
                End If
            Next

            ' Each pass builds one solid's element list and writes it before the next solid
            ' starts. Only the first solid processes the base joint. The head girder scan and the
            ' column-top or column-above work run for every solid.
            For solid As Integer = 1 To solidNum
                ' A single solid uses the column's own start and end. Otherwise the start is the
                ' centroid of points 1 to 4 and face B is the centroid of points 5 to 8.
                If solidNum = 1 Then
                    centerStartX = sinSx
                    centerStartY = sinSy
                    centerStartZ = sinSz
                    centerEndX = sinEx
                    centerEndY = sinEy
                    centerEndZ = sinEz
                Else
                    ' The centroid accumulators are cleared for every solid because they are
                    ' summed rather than assigned.
                    faceBCenterX = 0
                    faceBCenterY = 0
                    faceBCenterZ = 0
                    faceACenterX = 0
                    faceACenterY = 0
                    faceACenterZ = 0
                    faceAMinZ = Double.MaxValue
                    faceBMinZ = Double.MaxValue
                    ' Points 1 to 4 are taken as face A and points 5 to 8 as face B, and each face
                    ' keeps its own lowest z while being summed.
                    For pointIndex As Integer = 1 To 4
                        faceACenterX += column.Solids(solid).Points(pointIndex).x
                        faceACenterY += column.Solids(solid).Points(pointIndex).y
                        faceACenterZ += column.Solids(solid).Points(pointIndex).z
                        If faceAMinZ > column.Solids(solid).Points(pointIndex).z Then
                            faceAMinZ = column.Solids(solid).Points(pointIndex).z
                        End If
                    Next
                    For pointIndex As Integer = 5 To 8
                        faceBCenterX += column.Solids(solid).Points(pointIndex).x
                        faceBCenterY += column.Solids(solid).Points(pointIndex).y
                        faceBCenterZ += column.Solids(solid).Points(pointIndex).z
                        If faceBMinZ > column.Solids(solid).Points(pointIndex).z Then
                            faceBMinZ = column.Solids(solid).Points(pointIndex).z
                        End If
                    Next
                    ' Dividing each sum by 4 gives the face centroid. For example, face A corners
                    ' at x 0, 600, 600 and 0 give a centre x of 300.
                    faceACenterX /= 4
                    faceACenterY /= 4
                    faceACenterZ /= 4
                    faceBCenterX /= 4
                    faceBCenterY /= 4
                    faceBCenterZ /= 4

                    ' For a non-last solid the axis runs straight up from the face A centroid to
                    ' the lowest corner of face B. For example, centroid z 0 with face B corners
                    ' at 3000 and 3050 gives an end at 3000.
                    If solid < solidNum Then
                        centerStartX = faceACenterX
                        centerStartY = faceACenterY
                        centerStartZ = faceACenterZ
                        CoordTool.CalcMove3D(faceACenterX, faceACenterY, faceACenterZ, 0, 0, 0, 0, 0, 1, faceBMinZ - faceACenterZ, crossX, crossY, crossZ)
                        centerEndX = crossX
                        centerEndY = crossY
                        centerEndZ = crossZ
                    Else
                        ' The last solid starts at its face A centroid like the others. Its end is
                        ' not forced to be vertical above that centroid.
                        centerStartX = faceACenterX
                        centerStartY = faceACenterY
                        centerStartZ = faceACenterZ
                        ' The last solid ends where the line between the two face centroids meets
                        ' the horizontal plane through the column end point.
                        Detail3D.ComputePlaneFromNormal(0, 0, 1, sinEx, sinEy, sinEz, planeA, planeB, planeC, planeD)
                        CoordTool.CalcCrossLinePlane(faceACenterX, faceACenterY, faceACenterZ, faceBCenterX, faceBCenterY, faceBCenterZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ)
                        centerEndX = crossX
                        centerEndY = crossY
                        centerEndZ = crossZ
                    End If
                End If

                ' isRound is set from this solid's PointNum. The column-above branch later
                ' replaces it with the upper column's SectionShape.
                isRound = False
                If column.Solids(solid).PointNum = -1 Then
                    isRound = True
                End If

                'PLATE JUDGE
                ReDim bottomSegments(0)
                ' Slot 0 holds a segment built from isRound and zeros rather than a bar, so bar n
                ' sits in slot n.
                bottomSegments(0) = New RebarSegment(isRound, 0, 0)

                ' One segment is appended per bar of this column's detail. The list is rebuilt for
                ' every solid from the same _detailStructure.
                For shukin As Integer = 1 To _detailStructure.ShukinN
                    ' The next slot is one past the current upper bound, and ReDim Preserve keeps
                    ' the segments already added.
                    Dim segmentIndex As Integer = UBound(bottomSegments) + 1
                    ReDim Preserve bottomSegments(segmentIndex)
                    Dim barKei As String = RemoveSpaces(_detailStructure.Shukins(shukin).Kei)
                    ' Each segment takes MainPoints 1 and 2 as its ends, the bar's main vector,
                    ' and BUI and Rot from the original data. DanFlag comes from MainPointNot, KEI
                    ' is the stripped Kei, and ShukinNo comes from MainPointFlag. Rec is the bar
                    ' index, so it matches the slot.
                    bottomSegments(segmentIndex) = New RebarSegment With {
                        .Sx = _detailStructure.Shukins(shukin).MainPoints(1).x,
                        .Sy = _detailStructure.Shukins(shukin).MainPoints(1).y,
                        .Sz = _detailStructure.Shukins(shukin).MainPoints(1).z,
                        .Ex = _detailStructure.Shukins(shukin).MainPoints(2).x,
                        .Ey = _detailStructure.Shukins(shukin).MainPoints(2).y,
                        .Ez = _detailStructure.Shukins(shukin).MainPoints(2).z,
                        .Vx = _detailStructure.Shukins(shukin).MainVecX,
                        .Vy = _detailStructure.Shukins(shukin).MainVecY,
                        .Vz = _detailStructure.Shukins(shukin).MainVecZ,
                        .BUI = _detailStructure.Shukins(shukin).MainOrgDataBui,
                        .Rot = _detailStructure.Shukins(shukin).MainOrgDataRot,
                        .DanFlag = _detailStructure.Shukins(shukin).MainPointNot,
                        .KEI = barKei,
                        .Det3DRec = det3DRec,
                        .Rec = shukin,
                        .ShukinNo = CInt(_detailStructure.Shukins(shukin).MainPointFlag)}

                    danFlag = bottomSegments(segmentIndex).DanFlag

                    ' A bar whose direction vector is zero in all three components (each under
                    ' 1e-5) takes a section axis instead. Tens digit 1 of DanFlag selects XVec and
                    ' tens digit 2 selects YVec. For example, DanFlag 315 gives (15)\10 = 1, the X
                    ' axis. The sign is set so the vector points toward the plane through StPos
                    ' normal to that axis. A bar lying exactly on that plane, or with any other
                    ' tens digit, keeps its zero vector.
                    If Math.Abs(bottomSegments(segmentIndex).Vx) < 0.00001 And Math.Abs(bottomSegments(segmentIndex).Vy) < 0.00001 And Math.Abs(bottomSegments(segmentIndex).Vz) < 0.00001 Then
                        Select Case (danFlag Mod 100) \ 10
                            Case 1
                                ' planeOffset is the D term of the plane through StPos with normal
                                ' XVec. For example, XVec (1, 0, 0) with StPos x 500 gives -500. A
                                ' bar starting at x 300 is then 200 on the negative side and takes
                                ' +XVec, which points toward the plane.
                                planeOffset = -(_detailStructure.XVec.X * _detailStructure.StPos.X + _detailStructure.XVec.Y * _detailStructure.StPos.Y + _detailStructure.XVec.Z * _detailStructure.StPos.Z)
                                Select Case Math.Sign(CoordTool.PlanePointDist(_detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, planeOffset, bottomSegments(segmentIndex).Sx, bottomSegments(segmentIndex).Sy, bottomSegments(segmentIndex).Sz))
                                    Case -1
                                        bottomSegments(segmentIndex).Vx = _detailStructure.XVec.X
                                        bottomSegments(segmentIndex).Vy = _detailStructure.XVec.Y
                                        bottomSegments(segmentIndex).Vz = _detailStructure.XVec.Z
                                    Case 1
                                        bottomSegments(segmentIndex).Vx = -_detailStructure.XVec.X
                                        bottomSegments(segmentIndex).Vy = -_detailStructure.XVec.Y
                                        bottomSegments(segmentIndex).Vz = -_detailStructure.XVec.Z
                                End Select
                            Case 2
                                ' The Y case works the same way as the X case, with YVec as the
                                ' plane normal and as the replacement direction.
                                planeOffset = -(_detailStructure.YVec.X * _detailStructure.StPos.X + _detailStructure.YVec.Y * _detailStructure.StPos.Y + _detailStructure.YVec.Z * _detailStructure.StPos.Z)
                                Select Case Math.Sign(CoordTool.PlanePointDist(_detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, planeOffset, bottomSegments(segmentIndex).Sx, bottomSegments(segmentIndex).Sy, bottomSegments(segmentIndex).Sz))
                                    Case -1
                                        bottomSegments(segmentIndex).Vx = _detailStructure.YVec.X
                                        bottomSegments(segmentIndex).Vy = _detailStructure.YVec.Y
                                        bottomSegments(segmentIndex).Vz = _detailStructure.YVec.Z
                                    Case 1
                                        bottomSegments(segmentIndex).Vx = -_detailStructure.YVec.X
                                        bottomSegments(segmentIndex).Vy = -_detailStructure.YVec.Y
                                        bottomSegments(segmentIndex).Vz = -_detailStructure.YVec.Z
                                End Select
                        End Select
                    End If
                Next

                ' The element list restarts for every solid. Slot 0 is never filled, so UBound
                ' above zero means at least one element.
                elementCount = 0
                ReDim elements(elementCount)
                isFirstSolid = False

                ' The joint below is processed only for the first solid, or the only one.
                If solidNum = 1 Then
                    isFirstSolid = True
                ElseIf solid = 1 Then
                    isFirstSolid = True
                End If

                ' While Detail3D.IsAborted is set, only the column whose nodeX, nodeY and
                ' lowerFloor match the progress counters keeps its base processing.
                If (Detail3D.IsAborted And Detail3D.ProgressCountA = nodeX And Detail3D.ProgressCountB = nodeY And Detail3D.ProgressCountC = lowerFloor) Or Not Detail3D.IsAborted Then
                    If isFirstSolid Then
                        isFirstSolid = True
                    Else
                        isFirstSolid = False
                    End If
                Else
                    isFirstSolid = False
                End If

                ' jointTopZ at MaxValue and jointBottomZ at MinValue mean no joint was found. The
                ' checks further down test exactly these values.
                topFaceCover = 0
                ' topFaceLimit and upperLimit start at MinValue, and bottomFaceLimit and
                ' lowerLimit start at MaxValue. The first qualifying girder point therefore always
                ' replaces them.
                topFaceLimit = Double.MinValue
                topFaceZ = Double.MaxValue
                bottomFaceCover = 0
                bottomFaceLimit = Double.MaxValue
                bottomFaceZ = Double.MinValue
                jointTopZ = Double.MaxValue
                jointBottomZ = Double.MinValue
                lowerCover = 0
                lowerLimit = Double.MaxValue
                upperCover = 0
                upperLimit = Double.MinValue
                jointMaxZ = Double.MinValue
                jointMinZ = Double.MaxValue

                If isFirstSolid Then
                    footingPolygon = 0
                    ' The frame form is reset with covers of 70 on every first solid, and these
                    ' stay when no footing hatch is found.
                    FileFormat.FrameFormSettings = New FileFormat.FFFSTAxStructure
                    FileFormat.FrameFormHatch = New FileFormat.FFFHAIxStructure
                    FileFormat.FrameFormHatch.Cover.Btm = 70
                    FileFormat.FrameFormHatch.Cover.Top = 70
                    FileFormat.FrameFormHatch.Cover.Com = 70

                    ' footingLinkPolygon stays 0 unless a footing is found. AddColumnGeometry
                    ' receives it together with footingPolygon.
                    footingLinkPolygon = 0
                    ' LineID 2102 never looks for a column below. The base is built here only when
                    ' there is no column with LineID 2302 below.
                    If lineId = 2102 Then
                        ' LineID 2102 never has a column below, so on the first solid it always
                        ' goes through the footing, girder or nearest-solid search.
                        adjacentColumn = 0
                    Else
                        ' The third argument is 2 here and 1 for the column above, in step with
                        ' the base girder scan reading BUI 2 connections and the head scan reading
                        ' BUI 1.
                        adjacentColumn = FindConnectedPolygon(2302, column, 2, "CCCHAI")
                    End If
                    ' When a column lies below, the footing search, girder scan, bar geometry and
                    ' base hoop are all skipped for this solid. The base covers passed to
                    ' BuildColumnHoops then stay at their reset value of 0.
                    If adjacentColumn = 0 Then
                        If haiFile = "FCCHAI" Then
                            ' An FCCHAI base takes only the footing's lowest point. A round
                            ' footing solid adds only its point 1, and jointTopZ is left unset.
                            footingPolygon = FindConnectedPolygon(2002, column, 2, "")
                            If footingPolygon <> 0 Then
                                Dim footingSolidNum As Integer = JobData.PolygonArray(footingPolygon).SolidNum
                                ' jointBottomZ is raised to MaxValue so the loop can take a
                                ' minimum. A footing with no solids leaves it at MaxValue, which
                                ' is not the MinValue marker, so the base work below still runs.
                                jointBottomZ = Double.MaxValue
                                ' The footing link is looked up only after a footing has been
                                ' found.
                                footingLinkPolygon = FindConnectedPolygon(2052, column, 2, "")

                                For footingSolid As Integer = 1 To footingSolidNum
                                    If JobData.PolygonArray(footingPolygon).Solids(footingSolid).PointNum = -1 Then
                                        If jointBottomZ > JobData.PolygonArray(footingPolygon).Solids(footingSolid).Points(1).z Then
                                            jointBottomZ = JobData.PolygonArray(footingPolygon).Solids(footingSolid).Points(1).z
                                        End If
                                    Else
                                        ' Non-round footing solids are read up to their own
                                        ' PointNum, unlike the eight fixed points read for the
                                        ' column.
                                        For pointIndex As Integer = 1 To JobData.PolygonArray(footingPolygon).Solids(footingSolid).PointNum
                                            If jointBottomZ > JobData.PolygonArray(footingPolygon).Solids(footingSolid).Points(pointIndex).z Then
                                                jointBottomZ = JobData.PolygonArray(footingPolygon).Solids(footingSolid).Points(pointIndex).z
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Else
                            footingPolygon = FindConnectedPolygon(2002, column, 2, "")
                            If footingPolygon <> 0 Then
                                ' A non-FCCHAI footing is used only when its GUID has a footing
                                ' hatch. All top values then become the footing top and all bottom
                                ' values become its bottom, and round footing solids are skipped.
                                Dim footingHaiIndex As Integer = SetDataClass.SearchFFFhaiIndex(JobData.PolygonArray(footingPolygon).GUID)
                                ' When the footing's GUID has no hatch, footingPolygon stays set
                                ' but the joint values keep their sentinels. The girder scan is
                                ' skipped because a footing exists. The bar and hoop work is
                                ' skipped because jointBottomZ is still MinValue.
                                If footingHaiIndex > 0 Then
                                    FileFormat.FrameFormHatch = SetDataClass.SetFFFhai(JobData.FFhai(footingHaiIndex))
                                    footingHaiIndex = SetDataClass.SetFFFstaData(JobData.PolygonArray(footingPolygon).FgoName)
                                    footingLinkPolygon = FindConnectedPolygon(2052, column, 2, "")

                                    Dim footingSolidNum As Integer = JobData.PolygonArray(footingPolygon).SolidNum
                                    jointBottomZ = Double.MaxValue
                                    ' jointTopZ starts at MinValue here, the opposite of its
                                    ' no-joint marker, so the loop can take a maximum over the
                                    ' footing points.
                                    jointTopZ = Double.MinValue

                                    For footingSolid As Integer = 1 To footingSolidNum
                                        If JobData.PolygonArray(footingPolygon).Solids(footingSolid).PointNum <> -1 Then
                                            For pointIndex As Integer = 1 To JobData.PolygonArray(footingPolygon).Solids(footingSolid).PointNum
                                                If jointBottomZ > JobData.PolygonArray(footingPolygon).Solids(footingSolid).Points(pointIndex).z Then
                                                    jointBottomZ = JobData.PolygonArray(footingPolygon).Solids(footingSolid).Points(pointIndex).z
                                                End If
                                                If jointTopZ < JobData.PolygonArray(footingPolygon).Solids(footingSolid).Points(pointIndex).z Then
                                                    jointTopZ = JobData.PolygonArray(footingPolygon).Solids(footingSolid).Points(pointIndex).z
                                                End If
                                            Next
                                        End If
                                    Next

                                    topFaceCover = jointTopZ
                                    topFaceLimit = jointTopZ
                                    topFaceZ = jointTopZ
                                    upperCover = jointTopZ
                                    upperLimit = jointTopZ
                                    jointMaxZ = jointTopZ

                                    bottomFaceCover = jointBottomZ
                                    bottomFaceLimit = jointBottomZ
                                    bottomFaceZ = jointBottomZ
                                    lowerCover = jointBottomZ
                                    lowerLimit = jointBottomZ
                                    jointMinZ = jointBottomZ
                                End If
                            End If
                        End If

                        ' With no footing, each connection with BUI 2 whose polygon has LineID
                        ' 2402 is tried as a base girder. It counts only when its StaRec is within
                        ' the bounds of the named sta array and that record's Fugo equals the
                        ' polygon's FgoName.
                        If footingPolygon = 0 Then
                            ' Connections are read from index 1, so slot 0 of Connect is never
                            ' used. A Connect array with only slot 0 runs no pass and leaves
                            ' girderFound unchanged.
                            For connectIndex As Integer = 1 To UBound(column.Connect)
                                If column.Connect(connectIndex).BUI = 2 Then
                                    ' ConnectHaiRec is used directly as an index into
                                    ' JobData.PolygonArray.
                                    Dim girderPolygon As Integer = column.Connect(connectIndex).ConnectHaiRec
                                    Dim girderMatched As Boolean = False
                                    Dim direction As Integer
                                    Dim pointCount As Integer

                                    Select Case JobData.PolygonArray(girderPolygon).LineID
                                        Case CadLineID.RharID
                                            Dim girderSta As Integer = JobData.PolygonArray(girderPolygon).StaRec
                                            ' FindGirderIndex turns the polygon's HaiRec into the
                                            ' JobData.GGhai index. The same index is what
                                            ' GetConnectDirection receives below.
                                            bottomGirder = FindGirderIndex(JobData.PolygonArray(girderPolygon).HaiRec)
                                            ' GirderGroupHatch is replaced for every candidate
                                            ' girder, matched or not. Only the settings clone and
                                            ' staFile wait for the Fugo match.
                                            FileFormat.GirderGroupHatch = JobData.GGhai(bottomGirder).Clone
                                            girderStaFile = JobData.PolygonArray(girderPolygon).StaFile
                                            Select Case girderStaFile
                                                Case "FGGSTA"
                                                    ' The sta record is accepted only when 0 < StaRec ≤
                                                    ' UBound of its table and its Fugo equals the
                                                    ' polygon's FgoName. When either test fails,
                                                    ' girderMatched stays False and the candidate adds
                                                    ' no points.
                                                    If 0 < girderSta And girderSta <= UBound(JobData.FGGSTA) Then
                                                        If JobData.FGGSTA(girderSta).Fugo = JobData.PolygonArray(girderPolygon).FgoName Then
                                                            girderMatched = True
                                                            FileFormat.GirderGroupSettings = JobData.FGGSTA(girderSta).Clone
                                                            ' staFile is overwritten with the girder's sta file
                                                            ' name. From here on it names the girder's sta
                                                            ' table, and that is what SetRebarMaterialData
                                                            ' receives.
                                                            staFile = "FGGSTA"
                                                        End If
                                                    End If
                                                Case "CFGSTA"
                                                    If 0 < girderSta And girderSta <= UBound(JobData.CFGSTA) Then
                                                        If JobData.CFGSTA(girderSta).Fugo = JobData.PolygonArray(girderPolygon).FgoName Then
                                                            girderMatched = True
                                                            FileFormat.GirderGroupSettings = JobData.CFGSTA(girderSta).Clone
                                                            staFile = "CFGSTA"
                                                        End If
                                                    End If
                                                Case "GGGSTA"
                                                    If 0 < girderSta And girderSta <= UBound(JobData.GGGSTA) Then
                                                        If JobData.GGGSTA(girderSta).Fugo = JobData.PolygonArray(girderPolygon).FgoName Then
                                                            girderMatched = True
                                                            FileFormat.GirderGroupSettings = JobData.GGGSTA(girderSta).Clone
                                                            staFile = "GGGSTA"
                                                        End If
                                                    End If
                                                Case "CGGSTA"
                                                    If 0 < girderSta And girderSta <= UBound(JobData.CGGSTA) Then
                                                        If JobData.CGGSTA(girderSta).Fugo = JobData.PolygonArray(girderPolygon).FgoName Then
                                                            girderMatched = True
                                                            FileFormat.GirderGroupSettings = JobData.CGGSTA(girderSta).Clone
                                                            staFile = "CGGSTA"
                                                        End If
                                                    End If
                                            End Select
                                    End Select

                                    If girderMatched Then
                                        girderFound = 1
                                        ' GetConnectDirection returns 1 to 5 for the base girder,
                                        ' using the column start in plan. Axis 0 measures the
                                        ' centroid on x and axis 1 on y. Direction 5 sets only
                                        ' side and reverse, so bottomAxis keeps its earlier value
                                        ' (0 before any match).
                                        direction = GetConnectDirection(sinSx, sinSy, bottomGirder)
                                        Select Case direction
                                            Case 1
                                                ' Directions 1 and 2 measure girder points on x, and
                                                ' 3 and 4 measure them on y. The odd directions read
                                                ' side 3 without reverse, and the even ones read
                                                ' side 1 with reverse.
                                                bottomAxis = 0
                                                bottomSide = 3
                                                bottomReverse = False
                                            Case 2
                                                bottomAxis = 0
                                                bottomSide = 1
                                                bottomReverse = True
                                            Case 3
                                                bottomAxis = 1
                                                bottomSide = 3
                                                bottomReverse = False
                                            Case 4
                                                bottomAxis = 1
                                                bottomSide = 1
                                                bottomReverse = True
                                            Case 5
                                                bottomSide = 2
                                                bottomReverse = True
                                        End Select

                                        ' The shared _ribPlate is refreshed from each matched
                                        ' girder's Kbr and Teichaku flags. After the scan it holds
                                        ' the values of the last girder matched.
                                        _ribPlate.D = CInt(FileFormat.GirderGroupHatch.Kbr.D)
                                        _ribPlate.U = CInt(FileFormat.GirderGroupHatch.Kbr.U)
                                        _ribPlate.L = CInt(FileFormat.GirderGroupHatch.Kbr.L)
                                        _ribPlate.R = CInt(FileFormat.GirderGroupHatch.Kbr.R)
                                        _ribPlate.LteiF = FileFormat.GirderGroupHatch.Teichaku.St.Flag
                                        _ribPlate.RteiF = FileFormat.GirderGroupHatch.Teichaku.En.Flag

                                        ' Each solid of the matched girder is tested on its own,
                                        ' so one girder can contribute points from several solids.
                                        For girderSolid As Integer = 1 To JobData.PolygonArray(girderPolygon).SolidNum
                                            ' The girder solid's PointFlag carries faceKind in its
                                            ' tens digit and faceSide in its hundreds digit. For
                                            ' example, PointFlag 321 gives faceKind 2 and faceSide
                                            ' 3. For faceKind 2 the expected side is overridden by
                                            ' direction: 1 and 3 map to side 2, and 2 and 4 map to
                                            ' side 1.
                                            Dim faceKind As Integer = (CInt(JobData.PolygonArray(girderPolygon).Solids(girderSolid).PointFlag) Mod 100) \ 10
                                            Dim faceSide As Integer = (CInt(JobData.PolygonArray(girderPolygon).Solids(girderSolid).PointFlag) Mod 1000) \ 100
                                            Dim side As Integer = bottomSide
                                            If faceKind = 2 Then
                                                Select Case direction
                                                    Case 1
                                                        side = 2
                                                    Case 2
                                                        side = 1
                                                    Case 3
                                                        side = 2
                                                    Case 4
                                                        side = 1
                                                End Select
                                            End If
                                            ' The point count comes from UBound, so index 0 of
                                            ' Points is never read. The three coordinate arrays
                                            ' are sized to the same bound so that
                                            ' GetFaceIntersection can index them with the same
                                            ' pointIndex.
                                            pointCount = UBound(JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points)
                                            'stirrup face or vertical input
                                            If side = faceSide Or faceKind = 1 Then
                                                Dim centerValue As Double = 0
                                                ' The copies are indexed from 1 like Points, and
                                                ' slot 0 stays at 0.
                                                Dim pointsX(pointCount) As Double
                                                Dim pointsY(pointCount) As Double
                                                Dim pointsZ(pointCount) As Double

                                                ' centerValue sums the chosen-axis coordinate over
                                                ' every point of the solid, before any point is
                                                ' filtered.
                                                For pointIndex As Integer = 1 To pointCount
                                                    If bottomAxis = 0 Then
                                                        centerValue += JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).x
                                                    Else
                                                        centerValue += JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).y
                                                    End If
                                                    pointsX(pointIndex) = JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).x
                                                    pointsY(pointIndex) = JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).y
                                                    pointsZ(pointIndex) = JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).z
                                                Next

                                                ' Only the points on the column side of the solid's
                                                ' centroid along the chosen axis are used. Without
                                                ' reverse, points at or beyond the centroid are
                                                ' kept; with reverse, points at or before it are
                                                ' kept. For example, x values 0, 0, 600, 600 give a
                                                ' centroid of 300, and without reverse only the two
                                                ' 600 points remain.
                                                centerValue /= pointCount

                                                ' This second pass filters against the centroid from
                                                ' the first pass, so both passes must run over the
                                                ' same point range.
                                                For pointIndex As Integer = 1 To pointCount
                                                    If bottomAxis = 0 Then
                                                        If bottomReverse Then
                                                            If centerValue < JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).x Then Continue For
                                                        Else
                                                            If centerValue > JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).x Then Continue For
                                                        End If
                                                    Else
                                                        If bottomReverse Then
                                                            If centerValue < JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).y Then Continue For
                                                        Else
                                                            If centerValue > JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).y Then Continue For
                                                        End If
                                                    End If

                                                    Dim pointZ As Double = JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).z

                                                    ' pointZ is handed to GetFaceIntersection together
                                                    ' with this point's index and the column axis. Every
                                                    ' level and cover comparison below uses pointZ as it
                                                    ' stands after this call.
                                                    GetFaceIntersection(sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, pointIndex, pointsX, pointsY, pointsZ, pointZ)
                                                    ' Points 3, 4, 7 and 8 act as the girder's upper
                                                    ' corners, and jointTopZ keeps the lowest of them.
                                                    ' Points 1, 2, 5 and 6 act as the lower corners, and
                                                    ' jointBottomZ keeps the highest. The joint band is
                                                    ' therefore the overlap of all matched girders.
                                                    Select Case pointIndex
                                                        Case 3, 4, 7, 8
                                                            If jointTopZ > pointZ Then
                                                                jointTopZ = pointZ
                                                            End If
                                                        Case 1, 2, 5, 6
                                                            If jointBottomZ < pointZ Then
                                                                jointBottomZ = pointZ
                                                            End If
                                                    End Select
                                                    ' jointMaxZ and jointMinZ take every kept point
                                                    ' regardless of its index. They span the kept part
                                                    ' of all matched girders and become the joint band
                                                    ' in the thin-band fallback.
                                                    If jointMaxZ < pointZ Then
                                                        jointMaxZ = pointZ
                                                    End If
                                                    If jointMinZ > pointZ Then
                                                        jointMinZ = pointZ
                                                    End If

                                                    ' Cover measured down from the girder's upper bars.
                                                    ' It is the stirrup size (KEI with its first
                                                    ' character dropped, via ToLargerBarSize) plus half
                                                    ' the first-layer bar. If only a second layer is
                                                    ' set, it is the full bar size plus GetRebarDiameter
                                                    ' plus half a bar. The checks run u1futo, u1hoso,
                                                    ' u2futo, u2hoso, and the first positive one wins.
                                                    ' For example, STP "D13" with FKEI "D25" in the
                                                    ' first layer adds 12.5 to the stirrup size.
                                                    Select Case bottomSide
                                                        Case 1
                                                            bottomCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2)))
                                                            ' If none of the four counts is positive, the cover
                                                            ' is only the enlarged stirrup size. In the
                                                            ' second-layer branches, the bar size is added once
                                                            ' in full and once halved, with GetRebarDiameter of
                                                            ' that size between them. For example, FKEI "D25"
                                                            ' gives stirrup + 25 + GetRebarDiameter(25) + 12.5.
                                                            If FileFormat.GirderGroupSettings.LTEK.u1futo > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.LTEK.u1hoso > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.LTEK.u2futo > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.LTEK.u2hoso > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                            End If
                                                        Case 2
                                                            ' Side 2 reads CSTP and CTEK instead of a stiffener
                                                            ' and its TEK group. The rule is otherwise identical
                                                            ' to sides 1 and 3.
                                                            bottomCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2)))
                                                            If FileFormat.GirderGroupSettings.CTEK.u1futo > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.CTEK.u1hoso > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.CTEK.u2futo > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.CTEK.u2hoso > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                            End If
                                                        Case 3
                                                            bottomCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.RightStiffener.KEI, 2)))
                                                            If FileFormat.GirderGroupSettings.RTEK.u1futo > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.RTEK.u1hoso > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.RTEK.u2futo > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.RTEK.u2hoso > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                            End If
                                                    End Select
                                                    ' The rib value U is added on top of the cover for
                                                    ' every point, and it comes from the girder matched
                                                    ' last.
                                                    bottomCover += _ribPlate.U

                                                    ' The top face keeps the lowest upper corner. When
                                                    ' two corners are within 1e-6 of each other, the one
                                                    ' giving the higher limit (pointZ - cover) wins. For
                                                    ' example, pointZ 3000 with cover 60 gives a limit
                                                    ' of 2940.
                                                    Select Case pointIndex
                                                        Case 3, 4, 7, 8
                                                            If topFaceZ > pointZ Then
                                                                topFaceZ = pointZ
                                                                topFaceCover = bottomCover
                                                                topFaceLimit = pointZ - bottomCover
                                                            ElseIf Math.Abs(topFaceZ - pointZ) <= 0.000001 Then
                                                                topFaceZ = pointZ
                                                                If topFaceLimit < pointZ - bottomCover Then
                                                                    topFaceCover = bottomCover
                                                                    topFaceLimit = pointZ - bottomCover
                                                                End If
                                                            End If
                                                    End Select

                                                    ' upperLimit ignores the corner index and keeps the
                                                    ' highest pointZ - cover over every kept point. It
                                                    ' is only the fallback used when the joint band
                                                    ' turns out too thin.
                                                    If upperLimit < pointZ - bottomCover Then
                                                        upperCover = bottomCover
                                                        upperLimit = pointZ - bottomCover
                                                    End If

                                                    ' This is the same cover rule with the lower-bar
                                                    ' counts (d1futo, d1hoso, d2futo, d2hoso), for the
                                                    ' face below the girder.
                                                    Select Case bottomSide
                                                        Case 1
                                                            ' The lower-bar cover restarts from the stirrup
                                                            ' size, so the upper-bar value just used for the top
                                                            ' face does not carry over.
                                                            bottomCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2)))
                                                            If FileFormat.GirderGroupSettings.LTEK.d1futo > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.LTEK.d1hoso > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.LTEK.d2futo > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.LTEK.d2hoso > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                            End If
                                                        Case 2
                                                            bottomCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2)))
                                                            If FileFormat.GirderGroupSettings.CTEK.d1futo > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.CTEK.d1hoso > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.CTEK.d2futo > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.CTEK.d2hoso > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                            End If
                                                        Case 3
                                                            bottomCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.RightStiffener.KEI, 2)))
                                                            If FileFormat.GirderGroupSettings.RTEK.d1futo > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.RTEK.d1hoso > 0 Then
                                                                bottomCover += Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.RTEK.d2futo > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                            ElseIf FileFormat.GirderGroupSettings.RTEK.d2hoso > 0 Then
                                                                bottomCover = bottomCover + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                            End If
                                                    End Select

                                                    ' The lower cover also gets a step that depends on
                                                    ' direction: directions 1 and 2 use the X step, all
                                                    ' others the Y step. The fine variant applies when
                                                    ' lowerFloor is at or below JobData.KijyunKAI.
                                                    If direction = 1 Or direction = 2 Then
                                                        If lowerFloor <= JobData.KijyunKAI Then
                                                            bottomCover += _fineStepX
                                                        Else
                                                            bottomCover += _stepX
                                                        End If
                                                    ElseIf lowerFloor <= JobData.KijyunKAI Then
                                                        bottomCover += _fineStepY
                                                    Else
                                                        bottomCover += _stepY
                                                    End If

                                                    ' The bottom face keeps the highest lower corner. On
                                                    ' a tie within 1e-6, the smaller limit (pointZ +
                                                    ' cover) wins.
                                                    Select Case pointIndex
                                                        Case 1, 2, 5, 6
                                                            If bottomFaceZ < pointZ Then
                                                                bottomFaceZ = pointZ
                                                                bottomFaceCover = bottomCover
                                                                bottomFaceLimit = pointZ + bottomCover
                                                            ElseIf Math.Abs(bottomFaceZ - pointZ) <= 0.000001 Then
                                                                bottomFaceZ = pointZ
                                                                If bottomFaceLimit > pointZ + bottomCover Then
                                                                    bottomFaceCover = bottomCover
                                                                    bottomFaceLimit = pointZ + bottomCover
                                                                End If
                                                            End If
                                                    End Select

                                                    ' lowerLimit keeps the lowest pointZ + cover over
                                                    ' all kept points. After the scan it becomes
                                                    ' bottomFaceLimit in every case.
                                                    If lowerLimit > pointZ + bottomCover Then
                                                        lowerCover = bottomCover
                                                        lowerLimit = pointZ + bottomCover
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If
                            Next

                            ' The bottom hoop is chosen here only when both a girder top and a
                            ' girder bottom were found. The pitch feeds the thin-band check.
                            If jointTopZ <> Double.MaxValue And jointBottomZ <> Double.MinValue Then
                                'BOTTOM
                                hoopMate = ""
                                ' The bottom lookup passes flag 1 to GetSiguHoopInfo, where the
                                ' top lookups pass 0. On FCCHAI it reads BHOOP with its own pitch
                                ' and leaves hoopMate empty.
                                If haiFile = "FCCHAI" Then
                                    hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                                    hoopMark = bottomHoopMark
                                    hoopPitch = FileFormat.ColumnCoreSettings.BHOOP.PIT
                                ElseIf Not SetDataClass.GetSiguHoopInfo(lowerFloor, fgoName, hoopKei, hoopMark, hoopPitch, 1) Then
                                    hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                                    hoopMark = bottomHoopMark
                                    hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                                    hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                                    FillDetailFields("B", hoopKei, hoopMark, hoopPitch, hoopMate)
                                    ' As with the top mark, hoopMark has already copied the full
                                    ' bottomHoopMark. The count-only form shows only in a later
                                    ' bottom lookup.
                                    If FileFormat.ColumnCoreSettings.BSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.BSiguHoop.YNUM > 0 Then
                                        bottomHoopMark = Format(FileFormat.ColumnCoreSettings.BSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BSiguHoop.YNUM, "00")
                                    End If
                                End If

                                ' If the band is inverted, or no taller than one hoop pitch
                                ' (within 1e-5), everything falls back to the full extent over all
                                ' corners and to the all-point covers. For example, bottom 2800,
                                ' top 2900 and pitch 100 give 2900 - 2800 - 100 = 0, which
                                ' triggers the fallback.
                                If jointBottomZ > jointTopZ Or jointTopZ - jointBottomZ - hoopPitch < 0.00001 Then
                                    bottomFaceCover = lowerCover
                                    topFaceCover = upperCover
                                    topFaceLimit = upperLimit
                                    bottomFaceLimit = lowerLimit
                                    jointTopZ = jointMaxZ
                                    jointBottomZ = jointMinZ
                                End If

                                ' Whether or not the fallback ran, the bottom limit and the joint
                                ' bottom are always reset to the lowest values over all kept
                                ' points. This overrides the face-based values set above.
                                bottomFaceLimit = lowerLimit
                                jointBottomZ = jointMinZ
                            End If
                        End If

                        ' When neither a footing nor a girder was found, only LineID 2102 looks up
                        ' the nearest solid to the node, which supplies jointBottomZ.
                        If footingPolygon = 0 And girderFound = 0 Then
                            If lineId = 2102 Then
                                ' The six arrays start as 1×1 two-dimensional arrays and are
                                ' passed to FillPointCoordinates and FindNearestSolid.
                                ' jointBottomZ and nearestSolid go to FindNearestSolid with them.
                                Dim coordsX(0, 0) As Double
                                Dim coordsY(0, 0) As Double
                                Dim coordsZ(0, 0) As Double
                                Dim faceX(0, 0) As Double
                                Dim faceY(0, 0) As Double
                                Dim faceZ(0, 0) As Double

                                FillPointCoordinates(column, coordsX, coordsY, coordsZ)
                                FindNearestSolid(column, nodeX, nodeY, nodeZ, faceX, faceY, faceZ, coordsX, coordsY, coordsZ, jointBottomZ, nearestSolid)
                            End If
                        End If

                        ' The remaining base work needs a bottom level. The cover becomes the
                        ' distance between the bottom limit and the joint bottom; for example,
                        ' limit 150 and bottom 100 give 50.
                        If jointBottomZ <> Double.MinValue Then
                            If bottomFaceLimit <> Double.MaxValue Then
                                bottomFaceCover = Math.Abs(bottomFaceLimit - jointBottomZ)
                            End If
                            ' minSpan starts at MaxValue and is passed to AddColumnGeometry for
                            ' each bar. Its final value is used when no top was found.
                            minSpan = Double.MaxValue

                            ' In bar order, each bar gets its bottom anchorage value, its material
                            ' data and one AddColumnGeometry call.
                            For shukin As Integer = 1 To _detailStructure.ShukinN
                                Dim barKei As String = RemoveSpaces(_detailStructure.Shukins(shukin).Kei)
                                danFlag = _detailStructure.Shukins(shukin).MainPointNot
                                ' DanFlag is split into digit groups: everything from the hundreds
                                ' up times 100, the tens digit times 10, and the ones digit. For
                                ' example, 312 gives 300, 10 and 2, and 1201 gives 1200, 0 and 1.
                                ' The anchor lookup below depends only on these three parts.
                                flagHundreds = (danFlag \ 100) * 100
                                flagTens = ((danFlag - flagHundreds) \ 10) * 10
                                flagOnes = danFlag - flagHundreds - flagTens
                                anchorValue = 0
                                ' A bar whose numeric Kei is below Kind gets no anchorage, and
                                ' neither does a bar with ones digit 8 or 9. Val reads only
                                ' leading digits, so a Kei that does not start with a digit reads
                                ' as 0 and is always below Kind.
                                If CInt(Val(barKei)) < FileFormat.ColumnCoreHatch.Teichaku.Bottom.Kind Then
                                    anchorValue = 0
                                ElseIf flagOnes = 8 Or flagOnes = 9 Then
                                    anchorValue = 0
                                Else
                                    ' Single-side groups: 100 is Down, 400 is Up, 200 is Right and
                                    ' 800 is Left. Ones digit 1 picks the First value, 2 picks the
                                    ' Second, and any other digit leaves 0. Each corner group is
                                    ' the sum of two sides: 300 = Down+Right, 900 = Down+Left, 600
                                    ' = Up+Right, 1200 = Up+Left. Any other group falls back to
                                    ' Number.
                                    Select Case flagHundreds
                                        Case 100
                                            If flagOnes = 1 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst
                                            ElseIf flagOnes = 2 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownSecond
                                            End If
                                        ' For example, danFlag 412 is group 400 with ones digit 2,
                                        ' so it takes UpSecond. 411 takes UpFirst, and 413 leaves
                                        ' 0.
                                        Case 400
                                            If flagOnes = 1 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst
                                            ElseIf flagOnes = 2 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpSecond
                                            End If
                                        Case 200
                                            If flagOnes = 1 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst
                                            ElseIf flagOnes = 2 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightSecond
                                            End If
                                        Case 800
                                            If flagOnes = 1 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst
                                            ElseIf flagOnes = 2 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftSecond
                                            End If
                                        Case 300
                                            If flagOnes = 0 Then
                                                ' For a corner bar, ones digit 0 takes MinPositive
                                                ' of the two First values. Otherwise tens digit 20
                                                ' selects the Down/Up side and tens digit 10 selects
                                                ' the Right/Left side. Any other tens digit leaves
                                                ' 0.
                                                anchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst, FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst)
                                            ElseIf flagTens = 20 Then
                                                ' For example, danFlag 321 is group 300 with tens 20
                                                ' and ones 1, so it takes DownFirst. 311 takes
                                                ' RightFirst, and 320 takes MinPositive of DownFirst
                                                ' and RightFirst.
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst
                                            ElseIf flagTens = 10 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst
                                            End If
                                        Case 900
                                            If flagOnes = 0 Then
                                                anchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst, FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst)
                                            ElseIf flagTens = 20 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.DownFirst
                                            ElseIf flagTens = 10 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst
                                            End If
                                        Case 600
                                            If flagOnes = 0 Then
                                                anchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst, FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst)
                                            ElseIf flagTens = 20 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst
                                            ElseIf flagTens = 10 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.RightFirst
                                            End If
                                        Case 1200
                                            If flagOnes = 0 Then
                                                anchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst, FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst)
                                            ElseIf flagTens = 20 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.UpFirst
                                            ElseIf flagTens = 10 Then
                                                anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.LeftFirst
                                            End If
                                        Case Else
                                            ' Case Else also covers groups with no side at all.
                                            ' For example, danFlag 12 has hundreds group 0, so it
                                            ' takes Number.
                                            anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Bottom.Number
                                    End Select
                                End If

                                ' Material data is looked up per bar with "D" prefixed to its Kei,
                                ' using lowerFloor and the current staFile. Only materialValue2 is
                                ' passed on to AddColumnGeometry.
                                Detail3D.SetRebarMaterialData(lowerFloor, staFile, 0, 0, 1, "", materialValue1, materialValue2, materialValue3, materialValue4, materialValue5, "D" & barKei)
                                ' The hoop code below appends at elementCount + 1 and resizes
                                ' elements to that count. elementCount must therefore match the
                                ' list's upper bound when this call returns.
                                AddColumnGeometry(shukin, anchorValue, footingLinkPolygon, footingPolygon, nearestSolid, minZ, maxZ, centerStartZ, jointTopZ, jointBottomZ, elementCount, elements, barKei, det3DRec, spanLength, anchorLength, materialValue2, minSpan)
                            Next

                            ' The bottom hoop is looked up again because the lookup above runs
                            ' only on the girder path. On the footing path this is the first
                            ' bottom lookup.
                            hoopMate = ""
                            If haiFile = "FCCHAI" Then
                                hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                                hoopMark = bottomHoopMark
                                hoopPitch = FileFormat.ColumnCoreSettings.BHOOP.PIT
                            ElseIf Not SetDataClass.GetSiguHoopInfo(lowerFloor, fgoName, hoopKei, hoopMark, hoopPitch, 1) Then
                                hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                                hoopMark = bottomHoopMark
                                hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                                hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                                FillDetailFields("B", hoopKei, hoopMark, hoopPitch, hoopMate)
                                If FileFormat.ColumnCoreSettings.BSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.BSiguHoop.YNUM > 0 Then
                                    bottomHoopMark = Format(FileFormat.ColumnCoreSettings.BSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BSiguHoop.YNUM, "00")
                                End If
                            End If
                            ' hoopType takes the prefix of the bottom key chosen just above, so
                            ' the base hoop element carries the bottom hoop's type.
                            hoopType = Detail3D.SplitNumericSuffix(hoopKei, hoopSize)
                            ' Here a size reading as 0 is passed to ToLargerBarSize as it is,
                            ' without the 13 default used for the first hoop.
                            hoopBarSize = Detail3D.ToLargerBarSize(Val(hoopSize))

                            ' A round section gets a single hoop element. PointNum holds the
                            ' negated pitch instead of 8. Points 1 and 3 are the axis at the two
                            ' ends, and points 2 and 4 carry DY/2 minus the corner plate M in x
                            ' only.
                            If isRound Then
                                'KEY
                                minBarSize = Double.MaxValue
                                Dim anchorStartZ As Double
                                For shukin As Integer = 1 To _detailStructure.ShukinN
                                    ' Val is used on the raw Kei. It skips blanks but reads a Kei
                                    ' that does not start with a digit as 0. That makes minBarSize
                                    ' 0 and leaves the anchor length to the MinRatio term.
                                    If minBarSize > Val(_detailStructure.Shukins(shukin).Kei) Then
                                        minBarSize = Val(_detailStructure.Shukins(shukin).Kei)
                                    End If
                                Next
                                ' When no girder top was found, jointTopZ is replaced by the
                                ' minSpan value left by AddColumnGeometry.
                                If Math.Abs(jointTopZ - Double.MaxValue) < 0.00001 Then
                                    jointTopZ = minSpan
                                End If
                                spanLength = jointTopZ - jointBottomZ
                                ' For example, a smallest bar of 22 gives 264, unless spanLength
                                ' times MinRatio is larger.
                                anchorLength = 12 * minBarSize
                                If anchorLength < spanLength * MinRatio Then
                                    anchorLength = spanLength * MinRatio
                                End If
                                ' anchorStartZ becomes the z of the round hoop's first point,
                                ' anchorLength below the joint top.
                                anchorStartZ = jointTopZ - anchorLength

                                ' The axis line meets the horizontal plane at the column start
                                ' height, so the hit point is the axis point at the column start.
                                CoordTool.CalcCrossLinePlane(centerEndX, centerEndY, centerEndZ, centerStartX, centerStartY, centerStartZ, 0, 0, 1, -centerStartZ, hitX, hitY, hitZ)

                                ' The round base hoop is appended after the elements added for the
                                ' bars.
                                elementCount += 1
                                ReDim Preserve elements(elementCount)
                                ' In this method CCDanmeFlag 2 marks a base hoop and 1 marks a
                                ' head hoop, and Kind 13 is used for every hoop element. PIT holds
                                ' the pitch rounded to an Integer. Thickness is Val of the raw
                                ' size, not the enlarged hoopBarSize.
                                elements(elementCount) = New ColumnElement With {.CCDanmeFlag = 2, .Kind = 13, .TekMark = hoopType, .PIT = CInt(hoopPitch), .Typ = hoopMark, .Thickness = Val(hoopSize), .PointNum = CInt(-hoopPitch), .Det3DRec = det3DRec, .ShukinRec = 1, .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag), .Mate = hoopMate}
                                ' Points is sized 0 to 8 so that slots 1 to 8 can be filled. Slot
                                ' 0 is not assigned.
                                elements(elementCount).Points = New CoordTool.Point3D(8) {}
                                elements(elementCount).Points(1) = New CoordTool.Point3D With {.x = hitX, .y = hitY, .z = anchorStartZ}
                                elements(elementCount).Points(2) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                                elements(elementCount).Points(3) = New CoordTool.Point3D With {.x = hitX, .y = hitY, .z = hitZ}
                                elements(elementCount).Points(4) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                                elements(elementCount).Points(5) = New CoordTool.Point3D
                                elements(elementCount).Points(6) = New CoordTool.Point3D
                                elements(elementCount).Points(7) = New CoordTool.Point3D
                                elements(elementCount).Points(8) = New CoordTool.Point3D

                                'RING JUDGE
                                hoopCount = CountSegments(Math.Abs(elements(elementCount).Points(1).z - elements(elementCount).Points(3).z), CInt(hoopPitch)) - 1
                                elements(elementCount).HNum = hoopCount
                            Else
                                'KEY
                                minBarSize = Double.MaxValue
                                ' Element 0 of cornerPoints is used as a bit mask rather than a
                                ' point: bits 1, 2, 4 and 8 mark quadrants 1 to 4, and 15 means
                                ' all four corners were found. Only bars with MainOrgDataBui other
                                ' than -1 and a MainPointNot that is a multiple of 100 take part.
                                ' A later bar in the same quadrant overwrites the earlier corner.
                                cornerPoints = New Detail3D.Polygon3DStructure_Dbl(4) {}
                                For shukin As Integer = 1 To _detailStructure.ShukinN
                                    If minBarSize > Val(_detailStructure.Shukins(shukin).Kei) Then
                                        minBarSize = Val(_detailStructure.Shukins(shukin).Kei)
                                    End If
                                    ' Bars with MainOrgDataBui -1, or with a ones or tens digit
                                    ' set in MainPointNot, still count toward minBarSize but
                                    ' cannot supply a corner.
                                    If _detailStructure.Shukins(shukin).MainOrgDataBui <> -1 And _detailStructure.Shukins(shukin).MainPointNot Mod 100 = 0 Then
                                        Dim barKei As String = RemoveSpaces(_detailStructure.Shukins(shukin).Kei)
                                        ' Both planes pass through the column start centre, with
                                        ' XVec and YVec as normals. The signs of a bar's distances
                                        ' from them give its quadrant around the axis.
                                        planeDX = -(_detailStructure.XVec.X * centerStartX + _detailStructure.XVec.Y * centerStartY + _detailStructure.XVec.Z * centerStartZ)
                                        offsetX = CoordTool.PlanePointDist(_detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, planeDX, _detailStructure.Shukins(shukin).MainPoints(1).x, _detailStructure.Shukins(shukin).MainPoints(1).y, _detailStructure.Shukins(shukin).MainPoints(1).z)
                                        planeDY = -(_detailStructure.YVec.X * centerStartX + _detailStructure.YVec.Y * centerStartY + _detailStructure.YVec.Z * centerStartZ)
                                        offsetY = CoordTool.PlanePointDist(_detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, planeDY, _detailStructure.Shukins(shukin).MainPoints(1).x, _detailStructure.Shukins(shukin).MainPoints(1).y, _detailStructure.Shukins(shukin).MainPoints(1).z)
                                        ' The quadrant comes from the signs of the bar's offsets
                                        ' from the planes through the column start centre normal
                                        ' to XVec and YVec: (-,-) is 1, (+,-) is 2, (+,+) is 3 and
                                        ' (-,+) is 4. A bar on either plane gets quadrant 0 and is
                                        ' skipped.
                                        quadrant = 0
                                        Select Case Math.Sign(offsetX)
                                            Case -1
                                                Select Case Math.Sign(offsetY)
                                                    Case -1
                                                        quadrant = 1
                                                    Case 1
                                                        quadrant = 4
                                                End Select
                                            Case 1
                                                Select Case Math.Sign(offsetY)
                                                    Case -1
                                                        quadrant = 2
                                                    Case 1
                                                        quadrant = 3
                                                End Select
                                        End Select

                                        Select Case quadrant
                                            Case 0
                                                Continue For
                                            Case 1
                                                'LEFT BOTTOM
                                                offsetX = -(Detail3D.ToLargerBarSize(Val(barKei)) / 2 + hoopBarSize / 2)
                                                offsetY = -(Detail3D.ToLargerBarSize(Val(barKei)) / 2 + hoopBarSize / 2)
                                                ' The mask is kept in element 0's X as a Double and
                                                ' converted with CInt before each Or, so repeated
                                                ' bars in one quadrant set the same bit only once.
                                                cornerPoints(0).X = CInt(cornerPoints(0).X) Or 1
                                            Case 2
                                                offsetX = Detail3D.ToLargerBarSize(Val(barKei)) / 2 + hoopBarSize / 2
                                                offsetY = -(Detail3D.ToLargerBarSize(Val(barKei)) / 2 + hoopBarSize / 2)
                                                cornerPoints(0).X = CInt(cornerPoints(0).X) Or 2
                                            Case 3
                                                offsetX = Detail3D.ToLargerBarSize(Val(barKei)) / 2 + hoopBarSize / 2
                                                offsetY = Detail3D.ToLargerBarSize(Val(barKei)) / 2 + hoopBarSize / 2
                                                cornerPoints(0).X = CInt(cornerPoints(0).X) Or 4
                                            Case 4
                                                offsetX = -(Detail3D.ToLargerBarSize(Val(barKei)) / 2 + hoopBarSize / 2)
                                                offsetY = Detail3D.ToLargerBarSize(Val(barKei)) / 2 + hoopBarSize / 2
                                                cornerPoints(0).X = CInt(cornerPoints(0).X) Or 8
                                        End Select

                                        'GET HOOP FIRST POS
                                        CoordTool.CalcMove3D(_detailStructure.Shukins(shukin).MainPoints(1).x, _detailStructure.Shukins(shukin).MainPoints(1).y, _detailStructure.Shukins(shukin).MainPoints(1).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, offsetX, movedX, movedY, movedZ)
                                        CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, offsetY, startX, startY, startZ)
                                        'END POINT
                                        CoordTool.CalcMove3D(_detailStructure.Shukins(shukin).MainPoints(2).x, _detailStructure.Shukins(shukin).MainPoints(2).y, _detailStructure.Shukins(shukin).MainPoints(2).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, offsetX, movedX, movedY, movedZ)
                                        CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, offsetY, endX, endY, endZ)
                                        ' The hoop corner is where the shifted bar line crosses
                                        ' the horizontal plane at the column start height.
                                        CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, 0, 0, 1, -centerStartZ, cornerPoints(quadrant).X, cornerPoints(quadrant).Y, cornerPoints(quadrant).Z)
                                    End If
                                Next

                                ' A rectangular bottom hoop is built only when all four quadrants
                                ' have a corner bar. Any missing quadrant means no hoop element
                                ' for this joint.
                                If CInt(cornerPoints(0).X) = 15 Then
                                    ' anchorBottomZ starts at the joint bottom. The FCCHAI branch
                                    ' raises it, and the other branch replaces it outright.
                                    Dim anchorBottomZ As Double = jointBottomZ
                                    ' On the FCCHAI path the hoop bottom is raised from the
                                    ' footing bottom by the bottom cover. When the frame form Type
                                    ' is positive, KUIDep is added as well, or 100 when KUIDep is
                                    ' 0. For example, bottom 0, KUIDep 0 and Btm 70 give 170. With
                                    ' no footing the bottom is unchanged.
                                    If haiFile = "FCCHAI" Then
                                        If footingPolygon <> 0 And FileFormat.FrameFormSettings.Type > 0 Then
                                            If FileFormat.FrameFormSettings.KUIDep = 0 Then
                                                anchorBottomZ = anchorBottomZ + 100 + FileFormat.FrameFormHatch.Cover.Btm
                                            Else
                                                anchorBottomZ = anchorBottomZ + FileFormat.FrameFormSettings.KUIDep + FileFormat.FrameFormHatch.Cover.Btm
                                            End If
                                        ElseIf footingPolygon <> 0 Then
                                            anchorBottomZ += FileFormat.FrameFormHatch.Cover.Btm
                                        End If
                                    Else
                                        'KEY
                                        If Math.Abs(jointTopZ - Double.MaxValue) < 0.00001 Then
                                            jointTopZ = minSpan
                                        End If
                                        ' anchorLength is the larger of 12 times the smallest bar
                                        ' and the span times MinRatio. For example, a smallest bar
                                        ' of 25 gives 300, but if span times MinRatio is 450 then
                                        ' 450 is used. The hoop then starts that far below the
                                        ' joint top.
                                        spanLength = jointTopZ - jointBottomZ
                                        anchorLength = 12 * minBarSize
                                        If anchorLength < spanLength * MinRatio Then
                                            anchorLength = spanLength * MinRatio
                                        End If
                                        anchorBottomZ = jointTopZ - anchorLength
                                    End If

                                    ' The element is added only when the joint bottom lies
                                    ' below the column start. Points 1 to 4 are the corners at
                                    ' the anchor bottom and points 5 to 8 are the same corners
                                    ' at the column start height.
                                    If jointBottomZ < centerStartZ Then
                                        elementCount += 1
                                        ReDim Preserve elements(elementCount)
                                        ' PointNum 8 marks the eight-corner form, in place of the
                                        ' negated pitch stored for round hoops.
                                        elements(elementCount) = New ColumnElement With {.CCDanmeFlag = 2, .Kind = 13, .TekMark = hoopType, .PIT = CInt(hoopPitch), .Typ = hoopMark, .Thickness = Val(hoopSize), .PointNum = 8, .Det3DRec = det3DRec, .ShukinRec = 1, .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag), .Mate = hoopMate}
                                        elements(elementCount).Points = New CoordTool.Point3D(8) {}
                                        ' Corners are taken in quadrant order 1 to 4, which runs
                                        ' (-,-), (+,-), (+,+), (-,+) around the axis, so each
                                        ' level's four points trace the hoop outline in order.
                                        For corner As Integer = 1 To 4
                                            elements(elementCount).Points(corner + 0) = New CoordTool.Point3D With {.x = cornerPoints(corner).X, .y = cornerPoints(corner).Y, .z = anchorBottomZ}
                                            elements(elementCount).Points(corner + 4) = New CoordTool.Point3D With {.x = cornerPoints(corner).X, .y = cornerPoints(corner).Y, .z = centerStartZ}
                                        Next
                                        ' HNum is one less than CountSegments of the hoop
                                        ' height and the integer pitch.
                                        hoopCount = CountSegments(Math.Abs(elements(elementCount).Points(1).z - elements(elementCount).Points(5).z), CInt(hoopPitch)) - 1
                                        elements(elementCount).HNum = hoopCount
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' The top-side extremes are reset for every solid so that base values never leak
                ' into the head joint.
                headTopFaceCover = 0
                headTopFaceLimit = Double.MaxValue
                headTopFaceZ = Double.MaxValue
                headUpperCover = 0
                headUpperLimit = Double.MinValue
                headBottomFaceCover = 0
                headBottomFaceLimit = Double.MinValue
                headBottomFaceZ = Double.MinValue
                headLowerCover = 0
                headLowerLimit = Double.MaxValue
                jointTopZ = Double.MaxValue
                jointBottomZ = Double.MinValue
                jointMaxZ = Double.MinValue
                jointMinZ = Double.MaxValue
                ' spanLength is cleared so that a span from the base step does not reach the
                ' column-top code of the same solid.
                spanLength = 0

                ' The head girder scan runs for every line except 2102, using connections with BUI
                ' 1 and the column end for direction.
                If lineId <> 2102 Then
                    Dim topGirderSta As Integer = 0
                    Dim topDirection As Integer = 0
                    For connectIndex As Integer = 1 To UBound(column.Connect)
                        ' Only connections with BUI 1 are head girder candidates. Each goes
                        ' through the same LineID, sta table and Fugo checks as on the base side.
                        If column.Connect(connectIndex).BUI = 1 Then
                            Dim girderPolygon As Integer = column.Connect(connectIndex).ConnectHaiRec
                            Dim girderMatched As Boolean = False
                            Dim pointCount As Integer

                            Select Case JobData.PolygonArray(girderPolygon).LineID
                                Case CadLineID.RharID
                                    topGirderSta = JobData.PolygonArray(girderPolygon).StaRec
                                    topGirder = FindGirderIndex(JobData.PolygonArray(girderPolygon).HaiRec)
                                    ' As at the base, GirderGroupHatch is replaced for every
                                    ' candidate before the sta check decides whether it matches.
                                    FileFormat.GirderGroupHatch = JobData.GGhai(topGirder).Clone
                                    girderStaFile = JobData.PolygonArray(girderPolygon).StaFile
                                    Select Case girderStaFile
                                        Case "FGGSTA"
                                            If 0 < topGirderSta And topGirderSta <= UBound(JobData.FGGSTA) Then
                                                If JobData.FGGSTA(topGirderSta).Fugo = JobData.PolygonArray(girderPolygon).FgoName Then
                                                    girderMatched = True
                                                    FileFormat.GirderGroupSettings = JobData.FGGSTA(topGirderSta).Clone
                                                    ' As on the base side, staFile is replaced by the
                                                    ' matched girder's sta table name.
                                                    staFile = "FGGSTA"
                                                End If
                                            End If
                                        Case "CFGSTA"
                                            If 0 < topGirderSta And topGirderSta <= UBound(JobData.CFGSTA) Then
                                                If JobData.CFGSTA(topGirderSta).Fugo = JobData.PolygonArray(girderPolygon).FgoName Then
                                                    girderMatched = True
                                                    FileFormat.GirderGroupSettings = JobData.CFGSTA(topGirderSta).Clone
                                                    staFile = "CFGSTA"
                                                End If
                                            End If
                                        Case "GGGSTA"
                                            If 0 < topGirderSta And topGirderSta <= UBound(JobData.GGGSTA) Then
                                                If JobData.GGGSTA(topGirderSta).Fugo = JobData.PolygonArray(girderPolygon).FgoName Then
                                                    girderMatched = True
                                                    FileFormat.GirderGroupSettings = JobData.GGGSTA(topGirderSta).Clone
                                                    staFile = "GGGSTA"
                                                End If
                                            End If
                                        Case "CGGSTA"
                                            If 0 < topGirderSta And topGirderSta <= UBound(JobData.CGGSTA) Then
                                                If JobData.CGGSTA(topGirderSta).Fugo = JobData.PolygonArray(girderPolygon).FgoName Then
                                                    girderMatched = True
                                                    FileFormat.GirderGroupSettings = JobData.CGGSTA(topGirderSta).Clone
                                                    staFile = "CGGSTA"
                                                End If
                                            End If
                                    End Select
                            End Select

                            If girderMatched Then
                                girderFound = 1
                                ' The direction is taken at the column end. Direction 5 leaves
                                ' topAxis at its earlier value.
                                topDirection = GetConnectDirection(sinEx, sinEy, topGirder)
                                Select Case topDirection
                                    ' The head direction maps to axis, side and reverse exactly as
                                    ' the base direction does.
                                    Case 1
                                        topAxis = 0
                                        topSide = 3
                                        topReverse = False
                                    Case 2
                                        topAxis = 0
                                        topSide = 1
                                        topReverse = True
                                    Case 3
                                        topAxis = 1
                                        topSide = 3
                                        topReverse = False
                                    Case 4
                                        topAxis = 1
                                        topSide = 1
                                        topReverse = True
                                    Case 5
                                        topSide = 2
                                        topReverse = True
                                End Select

                                ' The head scan overwrites _ribPlate again, so afterwards it holds
                                ' the values of the last head girder matched.
                                _ribPlate.D = CInt(FileFormat.GirderGroupHatch.Kbr.D)
                                _ribPlate.U = CInt(FileFormat.GirderGroupHatch.Kbr.U)
                                _ribPlate.L = CInt(FileFormat.GirderGroupHatch.Kbr.L)
                                _ribPlate.R = CInt(FileFormat.GirderGroupHatch.Kbr.R)
                                _ribPlate.LteiF = FileFormat.GirderGroupHatch.Teichaku.St.Flag
                                _ribPlate.RteiF = FileFormat.GirderGroupHatch.Teichaku.En.Flag

                                ' The face selection, centroid filter and GetFaceIntersection step
                                ' below repeat the base girder scan using topSide, topAxis and
                                ' topReverse.
                                For girderSolid As Integer = 1 To JobData.PolygonArray(girderPolygon).SolidNum
                                    Dim faceKind As Integer = (CInt(JobData.PolygonArray(girderPolygon).Solids(girderSolid).PointFlag) Mod 100) \ 10
                                    Dim faceSide As Integer = (CInt(JobData.PolygonArray(girderPolygon).Solids(girderSolid).PointFlag) Mod 1000) \ 100
                                    Dim side As Integer = topSide
                                    If faceKind = 2 Then
                                        Select Case topDirection
                                            Case 1
                                                side = 2
                                            Case 2
                                                side = 1
                                            Case 3
                                                side = 2
                                            Case 4
                                                side = 1
                                        End Select
                                    End If
                                    pointCount = UBound(JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points)
                                    'stirrup face or vertical input
                                    If side = faceSide Or faceKind = 1 Then
                                        Dim centerValue As Double = 0
                                        Dim pointsX(pointCount) As Double
                                        Dim pointsY(pointCount) As Double
                                        Dim pointsZ(pointCount) As Double

                                        For pointIndex As Integer = 1 To pointCount
                                            If topAxis = 0 Then
                                                centerValue += JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).x
                                            Else
                                                centerValue += JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).y
                                            End If
                                            pointsX(pointIndex) = JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).x
                                            pointsY(pointIndex) = JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).y
                                            pointsZ(pointIndex) = JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).z
                                        Next

                                        centerValue /= pointCount

                                        For pointIndex As Integer = 1 To pointCount
                                            If topAxis = 0 Then
                                                If topReverse Then
                                                    If centerValue < JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).x Then Continue For
                                                Else
                                                    If centerValue > JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).x Then Continue For
                                                End If
                                            Else
                                                If topReverse Then
                                                    If centerValue < JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).y Then Continue For
                                                Else
                                                    If centerValue > JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).y Then Continue For
                                                End If
                                            End If

                                            Dim pointZ As Double = JobData.PolygonArray(girderPolygon).Solids(girderSolid).Points(pointIndex).z

                                            GetFaceIntersection(sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, pointIndex, pointsX, pointsY, pointsZ, pointZ)
                                            Select Case pointIndex
                                                Case 3, 4, 7, 8
                                                    If jointTopZ > pointZ Then
                                                        jointTopZ = pointZ
                                                    End If
                                                Case 1, 2, 5, 6
                                                    If jointBottomZ < pointZ Then
                                                        jointBottomZ = pointZ
                                                    End If
                                            End Select
                                            If jointMaxZ < pointZ Then
                                                jointMaxZ = pointZ
                                            End If
                                            If jointMinZ > pointZ Then
                                                jointMinZ = pointZ
                                            End If

                                            ' This is the same cover rule as the base girder,
                                            ' applied to the head girder's upper bars.
                                            Select Case topSide
                                                Case 1
                                                    topCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2)))
                                                    If FileFormat.GirderGroupSettings.LTEK.u1futo > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.LTEK.u1hoso > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.LTEK.u2futo > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.LTEK.u2hoso > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                    End If
                                                Case 2
                                                    topCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2)))
                                                    If FileFormat.GirderGroupSettings.CTEK.u1futo > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.CTEK.u1hoso > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.CTEK.u2futo > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.CTEK.u2hoso > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                    End If
                                                Case 3
                                                    topCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.RightStiffener.KEI, 2)))
                                                    If FileFormat.GirderGroupSettings.RTEK.u1futo > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.RTEK.u1hoso > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.RTEK.u2futo > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.RTEK.u2hoso > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                    End If
                                            End Select
                                            ' The head girder's rib value U is added to the
                                            ' upper-bar cover just as at the base.
                                            topCover += _ribPlate.U

                                            Select Case pointIndex
                                                Case 3, 4, 7, 8
                                                    ' headTopFaceZ keeps the lowest upper corner, and
                                                    ' ties within 1e-6 go to the higher pointZ - cover,
                                                    ' as on the base side.
                                                    If headTopFaceZ > pointZ Then
                                                        headTopFaceZ = pointZ
                                                        headTopFaceCover = topCover
                                                        headTopFaceLimit = pointZ - topCover
                                                    ElseIf Math.Abs(headTopFaceZ - pointZ) <= 0.000001 Then
                                                        headTopFaceZ = pointZ
                                                        If headTopFaceLimit < pointZ - topCover Then
                                                            headTopFaceCover = topCover
                                                            headTopFaceLimit = pointZ - topCover
                                                        End If
                                                    End If
                                            End Select

                                            ' headUpperLimit is the highest pointZ - cover over
                                            ' every kept point. It is used only by the thin-band
                                            ' fallback.
                                            If headUpperLimit < pointZ - topCover Then
                                                headUpperCover = topCover
                                                headUpperLimit = pointZ - topCover
                                            End If

                                            Select Case topSide
                                                Case 1
                                                    ' The lower-bar cover restarts from the stirrup size
                                                    ' for the face below the head girder.
                                                    topCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2)))
                                                    If FileFormat.GirderGroupSettings.LTEK.d1futo > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.LTEK.d1hoso > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.LTEK.d2futo > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.LTEK.d2hoso > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                    End If
                                                Case 2
                                                    topCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2)))
                                                    If FileFormat.GirderGroupSettings.CTEK.d1futo > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.CTEK.d1hoso > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.CTEK.d2futo > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.CTEK.d2hoso > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                    End If
                                                Case 3
                                                    topCover = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.RightStiffener.KEI, 2)))
                                                    If FileFormat.GirderGroupSettings.RTEK.d1futo > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.RTEK.d1hoso > 0 Then
                                                        topCover += Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.RTEK.d2futo > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                    ElseIf FileFormat.GirderGroupSettings.RTEK.d2hoso > 0 Then
                                                        topCover = topCover + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                    End If
                                            End Select

                                            ' The step for the head joint depends on upperFloor
                                            ' rather than lowerFloor.
                                            If topDirection = 1 Or topDirection = 2 Then
                                                If upperFloor <= JobData.KijyunKAI Then
                                                    topCover += _fineStepX
                                                Else
                                                    topCover += _stepX
                                                End If
                                            ElseIf upperFloor <= JobData.KijyunKAI Then
                                                topCover += _fineStepY
                                            Else
                                                topCover += _stepY
                                            End If

                                            Select Case pointIndex
                                                Case 1, 2, 5, 6
                                                    ' headBottomFaceZ keeps the highest lower corner,
                                                    ' and ties within 1e-6 go to the smaller pointZ +
                                                    ' cover.
                                                    If headBottomFaceZ < pointZ Then
                                                        headBottomFaceZ = pointZ
                                                        headBottomFaceCover = topCover
                                                        headBottomFaceLimit = pointZ + topCover
                                                    ElseIf Math.Abs(headBottomFaceZ - pointZ) <= 0.000001 Then
                                                        headBottomFaceZ = pointZ
                                                        If headBottomFaceLimit > pointZ + topCover Then
                                                            headBottomFaceCover = topCover
                                                            headBottomFaceLimit = pointZ + topCover
                                                        End If
                                                    End If
                                            End Select

                                            ' headLowerLimit is the lowest pointZ + cover over all
                                            ' kept points, again used only by the fallback.
                                            If headLowerLimit > pointZ + topCover Then
                                                headLowerCover = topCover
                                                headLowerLimit = pointZ + topCover
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next

                    ' The top hoop is chosen only when the head girder gave both levels, and the
                    ' pitch feeds the thin-band check.
                    If jointTopZ <> Double.MaxValue And jointBottomZ <> Double.MinValue Then
                        ' This top hoop lookup uses upperFloor with flag 0, while the lookup on
                        ' the column-top path further down uses lowerFloor.
                        hoopMate = ""
                        If haiFile = "FCCHAI" Then
                            hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                            hoopMark = topHoopMark
                            hoopPitch = FileFormat.ColumnCoreSettings.THOOP.PIT
                        ElseIf Not SetDataClass.GetSiguHoopInfo(upperFloor, fgoName, hoopKei, hoopMark, hoopPitch, 0) Then
                            hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                            hoopMark = topHoopMark
                            hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                            hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                            FillDetailFields("T", hoopKei, hoopMark, hoopPitch, hoopMate)
                            If FileFormat.ColumnCoreSettings.TSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.TSiguHoop.YNUM > 0 Then
                                topHoopMark = Format(FileFormat.ColumnCoreSettings.TSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.TSiguHoop.YNUM, "00")
                            End If
                        End If

                        ' This is the same thin-band fallback as at the base: an inverted band, or
                        ' one no taller than a pitch, uses the full corner extent.
                        If jointBottomZ > jointTopZ Or jointTopZ - jointBottomZ - hoopPitch < 0.00001 Then
                            headBottomFaceCover = headLowerCover
                            headTopFaceCover = headUpperCover
                            headTopFaceLimit = headUpperLimit
                            headBottomFaceLimit = headLowerLimit
                            jointTopZ = jointMaxZ
                            jointBottomZ = jointMinZ
                        End If
                    End If
                End If

                ' A column above with LineID 2302 hands the head joint to BuildColumnHoops.
                ' Without one, top plates and the hoop are built here.
                If lineId = 2102 Then
                    ' LineID 2102 also never looks for a column above, and its head girder scan
                    ' was skipped. It therefore always reaches the column-top branch with no head
                    ' girder, spanLength -1 and the column end as its top.
                    adjacentColumn = 0
                Else
                    adjacentColumn = FindConnectedPolygon(2302, column, 1, "CCCHAI")
                End If
                If adjacentColumn <> 0 Then
                    ' adjacentPolygon keeps the upper column's index for BuildColumnHoops.
                    adjacentPolygon = adjacentColumn
                    ' When a column lies above but the head girder did not give both levels,
                    ' nothing is built at the head for this solid.
                    If jointTopZ <> Double.MaxValue And jointBottomZ <> Double.MinValue Then
                        ' Limits are turned into cover distances from the joint levels, and
                        ' sentinel limits are skipped.
                        If headTopFaceLimit <> Double.MaxValue Then
                            headTopFaceCover = Math.Abs(jointTopZ - headTopFaceLimit)
                        End If
                        If headBottomFaceLimit <> Double.MinValue Then
                            ' For example, headBottomFaceLimit 2650 and jointBottomZ 2600 give a
                            ' cover of 50.
                            headBottomFaceCover = Math.Abs(jointBottomZ - headBottomFaceLimit)
                        End If

                        ' The upper column's bars are read from its own DetailArray entry, not
                        ' from _detailStructure.
                        adjacentDetail = JobData.PolygonArray(adjacentColumn).Det3DRec
                        ' isRound now follows the upper column's SectionShape, which is 1 for
                        ' round.
                        isRound = False
                        If JobData.DetailArray(adjacentDetail).SectionShape = 1 Then
                            isRound = True
                        End If

                        'PLATE JUDGE
                        ReDim topSegments(0)
                        topSegments(0) = New RebarSegment(isRound, 0, 0)

                        For shukin As Integer = 1 To JobData.DetailArray(adjacentDetail).ShukinN
                            Dim segmentIndex As Integer = UBound(topSegments) + 1
                            ReDim Preserve topSegments(segmentIndex)
                            Dim barKei As String = RemoveSpaces(JobData.DetailArray(adjacentDetail).Shukins(shukin).Kei)
                            topSegments(segmentIndex) = New RebarSegment With {
                                .Sx = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainPoints(1).x,
                                .Sy = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainPoints(1).y,
                                .Sz = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainPoints(1).z,
                                .Ex = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainPoints(2).x,
                                .Ey = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainPoints(2).y,
                                .Ez = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainPoints(2).z,
                                .Vx = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainVecX,
                                .Vy = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainVecY,
                                .Vz = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainVecZ,
                                .BUI = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainOrgDataBui,
                                .Rot = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainOrgDataRot,
                                .DanFlag = JobData.DetailArray(adjacentDetail).Shukins(shukin).MainPointNot,
                                .KEI = barKei,
                                .Det3DRec = adjacentDetail,
                                .Rec = shukin,
                                .ShukinNo = CInt(JobData.DetailArray(adjacentDetail).Shukins(shukin).MainPointFlag)}

                            Dim segmentFlag As Integer = topSegments(segmentIndex).DanFlag
                            ' This applies the same zero-vector rule to the bars of the column
                            ' above, using that column's own XVec, YVec and StPos. This keeps both
                            ' segment lists consistent when they are passed to BuildColumnHoops.
                            If Math.Abs(topSegments(segmentIndex).Vx) < 0.00001 And Math.Abs(topSegments(segmentIndex).Vy) < 0.00001 And Math.Abs(topSegments(segmentIndex).Vz) < 0.00001 Then
                                Select Case (segmentFlag Mod 100) \ 10
                                    Case 1
                                        planeOffset = -(JobData.DetailArray(adjacentDetail).XVec.X * JobData.DetailArray(adjacentDetail).StPos.X + JobData.DetailArray(adjacentDetail).XVec.Y * JobData.DetailArray(adjacentDetail).StPos.Y + JobData.DetailArray(adjacentDetail).XVec.Z * JobData.DetailArray(adjacentDetail).StPos.Z)
                                        Select Case Math.Sign(CoordTool.PlanePointDist(JobData.DetailArray(adjacentDetail).XVec.X, JobData.DetailArray(adjacentDetail).XVec.Y, JobData.DetailArray(adjacentDetail).XVec.Z, planeOffset, topSegments(segmentIndex).Sx, topSegments(segmentIndex).Sy, topSegments(segmentIndex).Sz))
                                            Case -1
                                                topSegments(segmentIndex).Vx = JobData.DetailArray(adjacentDetail).XVec.X
                                                topSegments(segmentIndex).Vy = JobData.DetailArray(adjacentDetail).XVec.Y
                                                topSegments(segmentIndex).Vz = JobData.DetailArray(adjacentDetail).XVec.Z
                                            Case 1
                                                topSegments(segmentIndex).Vx = -JobData.DetailArray(adjacentDetail).XVec.X
                                                topSegments(segmentIndex).Vy = -JobData.DetailArray(adjacentDetail).XVec.Y
                                                topSegments(segmentIndex).Vz = -JobData.DetailArray(adjacentDetail).XVec.Z
                                        End Select
                                    Case 2
                                        planeOffset = -(JobData.DetailArray(adjacentDetail).YVec.X * JobData.DetailArray(adjacentDetail).StPos.X + JobData.DetailArray(adjacentDetail).YVec.Y * JobData.DetailArray(adjacentDetail).StPos.Y + JobData.DetailArray(adjacentDetail).YVec.Z * JobData.DetailArray(adjacentDetail).StPos.Z)
                                        Select Case Math.Sign(CoordTool.PlanePointDist(JobData.DetailArray(adjacentDetail).YVec.X, JobData.DetailArray(adjacentDetail).YVec.Y, JobData.DetailArray(adjacentDetail).YVec.Z, planeOffset, topSegments(segmentIndex).Sx, topSegments(segmentIndex).Sy, topSegments(segmentIndex).Sz))
                                            Case -1
                                                topSegments(segmentIndex).Vx = JobData.DetailArray(adjacentDetail).YVec.X
                                                topSegments(segmentIndex).Vy = JobData.DetailArray(adjacentDetail).YVec.Y
                                                topSegments(segmentIndex).Vz = JobData.DetailArray(adjacentDetail).YVec.Z
                                            Case 1
                                                topSegments(segmentIndex).Vx = -JobData.DetailArray(adjacentDetail).YVec.X
                                                topSegments(segmentIndex).Vy = -JobData.DetailArray(adjacentDetail).YVec.Y
                                                topSegments(segmentIndex).Vz = -JobData.DetailArray(adjacentDetail).YVec.Z
                                        End Select
                                End Select
                            End If
                        Next

                        ' BuildColumnHoops receives both segment lists, the node, the joint
                        ' levels, the hoop size, both axis ends and four covers. The base covers
                        ' come from this solid's base step, or are 0 when it did not run. The head
                        ' covers were converted just above. elements and elementCount are passed
                        ' along with them.
                        BuildColumnHoops(column, adjacentDetail, haiFile, bottomSegments, topSegments, elementCount, elements, nodeX, nodeY, nodeZ, fgoName, staFile, fccFlag, adjacentPolygon,
                                         jointTopZ, jointBottomZ, Val(hoopBarSize), centerEndX, centerEndY, centerEndZ,
                                         centerStartX, centerStartY, centerStartZ, -1, topFaceCover, bottomFaceCover, headTopFaceCover, headBottomFaceCover)
                    End If
                Else
                    ' With no top girder, the top is the column end and spanLength is set to -1 as
                    ' a marker for AddColumnPlates. Otherwise the span is the joint height.
                    ' minBarSize is set only in the base-joint hoop step, so for other solids it
                    ' holds its earlier value (0 before any).
                    If Math.Abs(jointTopZ - Double.MaxValue) < 0.00001 Then
                        jointTopZ = centerEndZ
                        spanLength = -1
                        ' jointMaxZ is the plane that the rectangular top hoop's upper corners are
                        ' projected onto.
                        jointMaxZ = jointTopZ - _outerOffset
                    Else
                        spanLength = jointTopZ - jointBottomZ
                        anchorLength = 12 * minBarSize
                        If anchorLength < spanLength * MinRatio Then
                            anchorLength = spanLength * MinRatio
                        End If
                    End If

                    ' Both levels sit a fixed offset below the joint top and are passed to every
                    ' AddColumnPlates call.
                    innerLevel = jointTopZ - _innerOffset
                    baseLevel = jointTopZ - _baseOffset

                    ' hasAnchor starts True and is cleared only when the scan below finds no
                    ' anchored bar.
                    Dim hasAnchor As Boolean = True
                    Dim checkedCount As Integer = 0

                    ' This scan stops at the first bar whose top anchor value is not zero.
                    For shukin As Integer = 1 To _detailStructure.ShukinN
                        ' checkedCount counts the bars looked at, including the anchored bar that
                        ' stops the scan.
                        checkedCount += 1
                        Dim barKei As String = _detailStructure.Shukins(shukin).Kei

                        danFlag = _detailStructure.Shukins(shukin).MainPointNot
                        flagHundreds = (danFlag \ 100) * 100
                        flagTens = ((danFlag - flagHundreds) \ 10) * 10
                        flagOnes = danFlag - flagHundreds - flagTens
                        anchorValue = 0
                        ' After the default replacement, Top.Kind equals Bottom.Kind. The two
                        ' sides can therefore differ only when the hatch's own values passed the
                        ' check.
                        If CInt(Val(barKei)) < FileFormat.ColumnCoreHatch.Teichaku.Top.Kind Then
                            anchorValue = 0
                        ElseIf flagOnes = 8 Or flagOnes = 9 Then
                            anchorValue = 0
                        Else
                            ' This uses the same digit rules as the bottom lookup but reads
                            ' Teichaku.Top. Keep the two tables in step when editing either one.
                            Select Case flagHundreds
                                Case 100
                                    If flagOnes = 1 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf flagOnes = 2 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.DownSecond
                                    End If
                                Case 400
                                    If flagOnes = 1 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf flagOnes = 2 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.UpSecond
                                    End If
                                Case 200
                                    If flagOnes = 1 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    ElseIf flagOnes = 2 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.RightSecond
                                    End If
                                Case 800
                                    If flagOnes = 1 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    ElseIf flagOnes = 2 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftSecond
                                    End If
                                Case 300
                                    If flagOnes = 0 Then
                                        anchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst)
                                    ElseIf flagTens = 20 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf flagTens = 10 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    End If
                                Case 900
                                    If flagOnes = 0 Then
                                        anchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst)
                                    ElseIf flagTens = 20 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf flagTens = 10 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    End If
                                Case 600
                                    If flagOnes = 0 Then
                                        anchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst)
                                    ElseIf flagTens = 20 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf flagTens = 10 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    End If
                                Case 1200
                                    If flagOnes = 0 Then
                                        anchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst)
                                    ElseIf flagTens = 20 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf flagTens = 10 Then
                                        anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    End If
                                Case Else
                                    anchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.Number
                            End Select
                        End If
                        ' Exiting here keeps checkedCount at the position of the first anchored
                        ' bar.
                        If anchorValue <> 0 Then Exit For
                    Next

                    ' With ShukinN 0 the scan does not run, so checkedCount 0 equals ShukinN and
                    ' the test uses whatever anchorValue was left from the base step. For example,
                    ' three bars that all give 0 leave checkedCount 3 and hasAnchor False.
                    If checkedCount = _detailStructure.ShukinN AndAlso anchorValue = 0 Then hasAnchor = False

                    ' FCCHAI always takes the first branch, because its forced Teichaku values
                    ' make every anchor lookup return 0. The other branches place the top at the
                    ' joint bottom plus anchorLength. For example, top 3000 and bottom 2400 (span
                    ' 600) with anchorLength 300 give 2700.
                    If hasAnchor Or haiFile = "FCCHAI" Then
                        If jointTopZ = Double.MaxValue Then
                            jointTopZ = centerEndZ
                        End If
                        ' jointMaxZ is set here to the same level because the rectangular top hoop
                        ' ends on that plane. Without a head girder it was already set to this
                        ' level above; otherwise, outside this branch it keeps the girder scan value.
                        anchorTopZ = jointTopZ - _outerOffset
                        jointMaxZ = jointTopZ - _outerOffset
                    ElseIf Math.Abs(jointTopZ - Double.MaxValue) < 0.00001 Then
                        jointTopZ = centerEndZ
                        spanLength = -1
                        anchorTopZ = jointTopZ - _outerOffset
                    Else
                        anchorLength = 12 * minBarSize
                        If anchorLength < spanLength * MinRatio Then
                            anchorLength = spanLength * MinRatio
                        End If
                        anchorTopZ = jointTopZ - spanLength + anchorLength
                    End If

                    ' Every bar gets its own top anchor value and one AddColumnPlates call,
                    ' whatever the scan above found.
                    For shukin As Integer = 1 To _detailStructure.ShukinN
                        Dim barKei As String = _detailStructure.Shukins(shukin).Kei

                        danFlag = _detailStructure.Shukins(shukin).MainPointNot
                        ' Val skips blanks, so the Kei read here without removing spaces compares
                        ' the same as a stripped one.
                        flagHundreds = (danFlag \ 100) * 100
                        flagTens = ((danFlag - flagHundreds) \ 10) * 10
                        flagOnes = danFlag - flagHundreds - flagTens
                        topAnchorValue = 0
                        If CInt(Val(barKei)) < FileFormat.ColumnCoreHatch.Teichaku.Top.Kind Then
                            topAnchorValue = 0
                        ElseIf flagOnes = 8 Or flagOnes = 9 Then
                            topAnchorValue = 0
                        Else
                            ' This repeats the scan's lookup per bar so that every bar, not just
                            ' the first anchored one, gets its own top anchor value for
                            ' AddColumnPlates.
                            Select Case flagHundreds
                                Case 100
                                    If flagOnes = 1 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf flagOnes = 2 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.DownSecond
                                    End If
                                Case 400
                                    If flagOnes = 1 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf flagOnes = 2 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.UpSecond
                                    End If
                                Case 200
                                    If flagOnes = 1 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    ElseIf flagOnes = 2 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.RightSecond
                                    End If
                                Case 800
                                    If flagOnes = 1 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    ElseIf flagOnes = 2 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftSecond
                                    End If
                                Case 300
                                    If flagOnes = 0 Then
                                        topAnchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst)
                                    ElseIf flagTens = 20 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf flagTens = 10 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    End If
                                Case 900
                                    If flagOnes = 0 Then
                                        topAnchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst)
                                    ElseIf flagTens = 20 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf flagTens = 10 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    End If
                                Case 600
                                    If flagOnes = 0 Then
                                        topAnchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst)
                                    ElseIf flagTens = 20 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf flagTens = 10 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    End If
                                Case 1200
                                    If flagOnes = 0 Then
                                        topAnchorValue = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst)
                                    ElseIf flagTens = 20 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf flagTens = 10 Then
                                        topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    End If
                                Case Else
                                    topAnchorValue = FileFormat.ColumnCoreHatch.Teichaku.Top.Number
                            End Select
                        End If
                        ' AddColumnPlates receives the span marker (-1 with no head girder), the
                        ' joint top, both offset levels and the two hook settings. elements and
                        ' elementCount are passed with them.
                        AddColumnPlates(topAnchorValue, haiFile, shukin, spanLength, jointTopZ, det3DRec, footingHookType, hookType, innerLevel, baseLevel, elementCount, elements)
                    Next

                    'HOOP
                    hoopMate = ""
                    ' This top lookup uses lowerFloor with flag 0. On FCCHAI it reads THOOP and
                    ' its pitch and leaves hoopMate empty.
                    If haiFile = "FCCHAI" Then
                        hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                        hoopMark = topHoopMark
                        hoopPitch = FileFormat.ColumnCoreSettings.THOOP.PIT
                    ElseIf Not SetDataClass.GetSiguHoopInfo(lowerFloor, fgoName, hoopKei, hoopMark, hoopPitch, 0) Then
                        hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                        hoopMark = topHoopMark
                        hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                        hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                        FillDetailFields("T", hoopKei, hoopMark, hoopPitch, hoopMate)
                        If FileFormat.ColumnCoreSettings.TSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.TSiguHoop.YNUM > 0 Then
                            topHoopMark = Format(FileFormat.ColumnCoreSettings.TSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.TSiguHoop.YNUM, "00")
                        End If
                    End If
                    ' The key is split again so that hoopType, hoopSize and hoopBarSize match the
                    ' lookup just made.
                    hoopType = Detail3D.SplitNumericSuffix(hoopKei, hoopSize)
                    hoopBarSize = Detail3D.ToLargerBarSize(Val(hoopSize))

                    ' isRound here is the current solid's own shape, since only the column-above
                    ' branch replaces it.
                    If isRound Then
                        ' The round top hoop runs from the column end centre down to the axis
                        ' point at anchorTopZ.
                        CoordTool.CalcCrossLinePlane(centerEndX, centerEndY, centerEndZ, centerStartX, centerStartY, centerStartZ, 0, 0, 1, -anchorTopZ, hitX, hitY, hitZ)

                        elementCount += 1
                        ReDim Preserve elements(elementCount)
                        ' The round top hoop uses CCDanmeFlag 1 and, like the round base hoop,
                        ' stores the negated pitch in PointNum.
                        elements(elementCount) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 13, .TekMark = hoopType, .PIT = CInt(hoopPitch), .Typ = hoopMark, .Thickness = Val(hoopSize), .PointNum = CInt(-hoopPitch), .Det3DRec = det3DRec, .ShukinRec = 1, .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag), .Mate = hoopMate}
                        elements(elementCount).Points = New CoordTool.Point3D(8) {}
                        ' Point 1 is the column end centre and point 3 is the axis point at
                        ' anchorTopZ. Points 2 and 4 carry DY/2 minus the corner plate M in x
                        ' only.
                        elements(elementCount).Points(1) = New CoordTool.Point3D With {.x = centerEndX, .y = centerEndY, .z = centerEndZ}
                        elements(elementCount).Points(2) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                        elements(elementCount).Points(3) = New CoordTool.Point3D With {.x = hitX, .y = hitY, .z = hitZ}
                        elements(elementCount).Points(4) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                        elements(elementCount).Points(5) = New CoordTool.Point3D
                        elements(elementCount).Points(6) = New CoordTool.Point3D
                        elements(elementCount).Points(7) = New CoordTool.Point3D
                        elements(elementCount).Points(8) = New CoordTool.Point3D

                        'RING JUDGE
                        hoopCount = CountSegments(Math.Abs(elements(elementCount).Points(1).z - elements(elementCount).Points(3).z), CInt(hoopPitch)) - 1
                        elements(elementCount).HNum = hoopCount
                    Else
                        ' For each quadrant, headCorners(q,0) is the shifted start point and (q,1)
                        ' is where the bar line meets the plane at jointMaxZ. headCorners(0,0).X
                        ' is the same four-bit corner mask as in the bottom hoop.
                        Dim headCorners(4, 1) As Detail3D.Polygon3DStructure_Dbl

                        ' The base hoop reads only MainPoints 1 and 2, but here every consecutive
                        ' pair of a bar's main points is tried.
                        For shukin As Integer = 1 To _detailStructure.ShukinN
                            Dim barKei As String = RemoveSpaces(_detailStructure.Shukins(shukin).Kei)

                            ' Every consecutive pair of main points is tried, so a bar with
                            ' several points can set its quadrant more than once, and the last
                            ' pair wins.
                            For pointIndex As Integer = 1 To _detailStructure.Shukins(shukin).MainPointNum - 1
                                ' The bars taken here are those with MainOrgDataBui other than 1
                                ' and a MainPointNot that is a multiple of 100. A bar with
                                ' MainPointNum 1 has no pair and adds nothing.
                                If _detailStructure.Shukins(shukin).MainOrgDataBui <> 1 And _detailStructure.Shukins(shukin).MainPointNot Mod 100 = 0 Then
                                    ' The quadrant planes again pass through the solid's start
                                    ' centre, with XVec and YVec as normals, even though this hoop
                                    ' sits at the head.
                                    planeDX = -(_detailStructure.XVec.X * centerStartX + _detailStructure.XVec.Y * centerStartY + _detailStructure.XVec.Z * centerStartZ)
                                    offsetX = CoordTool.PlanePointDist(_detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, planeDX, _detailStructure.Shukins(shukin).MainPoints(pointIndex).x, _detailStructure.Shukins(shukin).MainPoints(pointIndex).y, _detailStructure.Shukins(shukin).MainPoints(pointIndex).z)
                                    planeDY = -(_detailStructure.YVec.X * centerStartX + _detailStructure.YVec.Y * centerStartY + _detailStructure.YVec.Z * centerStartZ)
                                    offsetY = CoordTool.PlanePointDist(_detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, planeDY, _detailStructure.Shukins(shukin).MainPoints(pointIndex).x, _detailStructure.Shukins(shukin).MainPoints(pointIndex).y, _detailStructure.Shukins(shukin).MainPoints(pointIndex).z)
                                    quadrant = 0
                                    Select Case Math.Sign(offsetX)
                                        Case -1
                                            Select Case Math.Sign(offsetY)
                                                Case -1
                                                    quadrant = 1
                                                Case 1
                                                    quadrant = 4
                                            End Select
                                        Case 1
                                            Select Case Math.Sign(offsetY)
                                                Case -1
                                                    quadrant = 2
                                                Case 1
                                                    quadrant = 3
                                            End Select
                                    End Select

                                    Select Case quadrant
                                        Case 0
                                            Continue For
                                        ' Each quadrant gets the same outward shift of half the
                                        ' enlarged bar plus half the hoop size as the base
                                        ' corners.
                                        Case 1
                                            'LEFT BOTTOM
                                            offsetX = -(Detail3D.ToLargerBarSize(Val(barKei)) / 2 + Val(hoopBarSize) / 2)
                                            offsetY = -(Detail3D.ToLargerBarSize(Val(barKei)) / 2 + Val(hoopBarSize) / 2)
                                            headCorners(0, 0).X = CInt(headCorners(0, 0).X) Or 1
                                        Case 2
                                            offsetX = Detail3D.ToLargerBarSize(Val(barKei)) / 2 + Val(hoopBarSize) / 2
                                            offsetY = -(Detail3D.ToLargerBarSize(Val(barKei)) / 2 + Val(hoopBarSize) / 2)
                                            headCorners(0, 0).X = CInt(headCorners(0, 0).X) Or 2
                                        Case 3
                                            offsetX = Detail3D.ToLargerBarSize(Val(barKei)) / 2 + Val(hoopBarSize) / 2
                                            offsetY = Detail3D.ToLargerBarSize(Val(barKei)) / 2 + Val(hoopBarSize) / 2
                                            headCorners(0, 0).X = CInt(headCorners(0, 0).X) Or 4
                                        Case 4
                                            offsetX = -(Detail3D.ToLargerBarSize(Val(barKei)) / 2 + Val(hoopBarSize) / 2)
                                            offsetY = Detail3D.ToLargerBarSize(Val(barKei)) / 2 + Val(hoopBarSize) / 2
                                            headCorners(0, 0).X = CInt(headCorners(0, 0).X) Or 8
                                    End Select

                                    ' With MainOrgDataBui -1 the later point of the pair is the
                                    ' far end. Otherwise the order is swapped, so the start is
                                    ' always the point kept in place.
                                    Select Case _detailStructure.Shukins(shukin).MainOrgDataBui
                                        Case -1
                                            'NO MOVE FIRST POINT
                                            CoordTool.CalcMove3D(_detailStructure.Shukins(shukin).MainPoints(pointIndex).x, _detailStructure.Shukins(shukin).MainPoints(pointIndex).y, _detailStructure.Shukins(shukin).MainPoints(pointIndex).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, offsetX, movedX, movedY, movedZ)
                                            CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, offsetY, startX, startY, startZ)
                                            'END POINT
                                            CoordTool.CalcMove3D(_detailStructure.Shukins(shukin).MainPoints(pointIndex + 1).x, _detailStructure.Shukins(shukin).MainPoints(pointIndex + 1).y, _detailStructure.Shukins(shukin).MainPoints(pointIndex + 1).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, offsetX, movedX, movedY, movedZ)
                                            CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, offsetY, farX, farY, farZ)
                                        Case Else
                                            'NO MOVE END POINT
                                            CoordTool.CalcMove3D(_detailStructure.Shukins(shukin).MainPoints(pointIndex + 1).x, _detailStructure.Shukins(shukin).MainPoints(pointIndex + 1).y, _detailStructure.Shukins(shukin).MainPoints(pointIndex + 1).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, offsetX, movedX, movedY, movedZ)
                                            CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, offsetY, startX, startY, startZ)
                                            'END POINT
                                            CoordTool.CalcMove3D(_detailStructure.Shukins(shukin).MainPoints(pointIndex).x, _detailStructure.Shukins(shukin).MainPoints(pointIndex).y, _detailStructure.Shukins(shukin).MainPoints(pointIndex).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, offsetX, movedX, movedY, movedZ)
                                            CoordTool.CalcMove3D(movedX, movedY, movedZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, offsetY, farX, farY, farZ)
                                    End Select
                                    ' The upper corner is where the shifted line crosses the
                                    ' horizontal plane at jointMaxZ. The lower corner is the
                                    ' shifted start point itself.
                                    CoordTool.CalcCrossLinePlane(startX, startY, startZ, farX, farY, farZ, 0, 0, 1, -jointMaxZ, endX, endY, endZ)

                                    ' A later pair, or a later bar in the same quadrant,
                                    ' overwrites both layers of that corner.
                                    headCorners(quadrant, 0).X = startX
                                    headCorners(quadrant, 0).Y = startY
                                    headCorners(quadrant, 0).Z = startZ

                                    headCorners(quadrant, 1).X = endX
                                    headCorners(quadrant, 1).Y = endY
                                    headCorners(quadrant, 1).Z = endZ
                                End If
                            Next
                        Next

                        ' The top hoop is written only when all four quadrants were filled. Points
                        ' 1 to 4 take the start corners and points 5 to 8 take the corners on the
                        ' top plane.
                        If CInt(headCorners(0, 0).X) = 15 Then
                            elementCount += 1
                            ReDim Preserve elements(elementCount)
                            ' The rectangular top hoop uses CCDanmeFlag 1 and PointNum 8, and like
                            ' every hoop here it takes ShukinNo from bar 1.
                            elements(elementCount) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 13, .TekMark = hoopType, .PIT = CInt(hoopPitch), .Typ = hoopMark, .Thickness = Val(hoopSize), .PointNum = 8, .Det3DRec = det3DRec, .ShukinRec = 1, .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag), .Mate = hoopMate}
                            elements(elementCount).Points = New CoordTool.Point3D(8) {}
                            Dim cornerLayer As Integer
                            For corner As Integer = 1 To 4
                                ' Layer 0 supplies points 1 to 4 and layer 1 supplies points 5 to
                                ' 8, both in quadrant order.
                                cornerLayer = 0
                                elements(elementCount).Points(corner + 0) = New CoordTool.Point3D With {.x = headCorners(corner, cornerLayer).X, .y = headCorners(corner, cornerLayer).Y, .z = headCorners(corner, cornerLayer).Z}
                                cornerLayer = 1
                                elements(elementCount).Points(corner + 4) = New CoordTool.Point3D With {.x = headCorners(corner, cornerLayer).X, .y = headCorners(corner, cornerLayer).Y, .z = headCorners(corner, cornerLayer).Z}
                            Next
                            'RING JUDGE
                            hoopCount = CountSegments(Math.Abs(elements(elementCount).Points(1).z - elements(elementCount).Points(5).z), CInt(hoopPitch)) - 1
                            elements(elementCount).HNum = hoopCount
                        End If
                    End If
                End If

                ' Records are written only when this solid produced an element. The nut value is 2
                ' only when PlateNutUse is 2, and 0 otherwise.
                If UBound(elements) > 0 Then
                    ' nutValue goes to WriteDetailRecords with first argument 1 and this solid's
                    ' element list.
                    Dim nutValue As Double = 2
                    If JobData.BuildSettings.PlateNutUse <> 2 Then
                        nutValue = 0
                    End If
                    WriteDetailRecords(1, elements, nutValue)
                    ' Clearing the list keeps one solid's elements out of the next solid's write.
                    ReDim elements(0)
                End If
            Next

            ' True is returned even when no solid produced an element.
            Return True
        End Function

    End Class
End Namespace
