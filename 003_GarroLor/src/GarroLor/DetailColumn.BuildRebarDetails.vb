' Builds the bar and hoop elements for one polygon's detail record, one solid at a time, and
' writes them. It first reads the polygon's links and loads the column-core settings and hatch
' into shared FileFormat fields. Each solid then gets a column segment, a RebarSegment list of its
' main bars, a base zone taken from a footing or from the girders joined below, and a head zone
' taken from the girders joined above. Elements collect in a ColumnElement array that
' WriteDetailRecords receives at the end of each solid; when another polygon is linked above,
' BuildColumnHoops handles the head. Shared fields such as _detailStructure, _ribPlate and the
' FileFormat girder, frame-form and column-core records are set here before the helpers that read
' them run.
Option Strict Off
Option Explicit On

Imports SCLib4

Namespace GarroLor
Partial Public Class DetailColumn

    ''' <summary>
    ''' Takes the polygon record by reference and reads its links, solids and Connect list. Returns
    ''' False only when a row that is not FCCHAI counts no bars in any group of its column-core
    ''' settings, and that return comes before any WriteDetailRecords call. In every other case it
    ''' returns True after the last solid has been processed.
    ''' </summary>
    Private Shared Function BuildRebarDetails(ByRef poly As FileFormat.Polygon3DArrayxStructure) As Boolean
        ' Node coordinates are Integers. Their z values become the levels ccWN and ccbWN, which
        ' select hoop data and material data and are compared with JobData.KijyunKAI to choose
        ' step sizes. The x and y values are matched against the progress counters after an abort.
        Dim bNodeX As Integer, bNodeY As Integer, bNodeZ As Integer
        Dim tNodeX As Integer, tNodeY As Integer, tNodeZ As Integer
        ' ccbWN belongs to the head end and ccWN to the base end. Both stay 0 when node
        ' coordinates cannot be resolved.
        Dim ccbWN As Integer
        Dim ccWN As Integer
        ' A value of 1 makes AddColumnSegments receive hookUp True. It stays 0 for hook setting 0
        ' and for any setting value that no Select case below covers.
        Dim hookFlag As Integer
        Dim mvX As Double, mvY As Double, mvZ As Double
        Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
        Dim isPositive As Boolean
        Dim axisIndex As Integer
        Dim girderSide As Integer
        Dim offset As Double
        Dim crossX As Double, crossY As Double, crossZ As Double
        Dim midX As Double, midY As Double, midZ As Double
        Dim tmpX As Double, tmpY As Double, tmpZ As Double
        Dim startX As Double, startY As Double, startZ As Double
        Dim endX As Double, endY As Double, endZ As Double
        Dim girderIdx As Integer
        ' Only matValue2 from the material lookup goes on, to AddColumnGeometry; the other four
        ' are filled by SetRebarMaterialData alongside it.
        Dim matValue1 As Double, matValue2 As Double, matValue3 As Double, matValue4 As Double, matValue5 As Double
        Dim topGirderIdx As Integer

        Dim ccHook As Integer
        Dim fcHook As Integer
        Dim lineId As Integer
        Dim solidNum As Integer
        Dim haiFile As String
        Dim haiRec As Integer
        Dim det3DRec As Integer
        Dim staFile As String
        Dim staRec As Integer
        Dim fgoName As String
        Dim sinSx As Double, sinSy As Double, sinSz As Double
        Dim sinEx As Double, sinEy As Double, sinEz As Double
        Dim btmHoopMark As String
        Dim topHoopMark As String
        Dim hoopKei As String
        Dim hoopMark As String
        Dim hoopPitch As Double
        Dim hoopMate As String = ""
        Dim tekMark As String
        Dim diaStr As String
        Dim hoopDia As Double
        Dim solidMaxZ As Double
        Dim solidMinZ As Double
        Dim footingIdx As Integer
        Dim hasGirder As Integer
        Dim nearestIdx As Integer
        Dim colEndX As Double, colEndY As Double, colEndZ As Double
        Dim colStX As Double, colStY As Double, colStZ As Double
        Dim face2X As Double, face2Y As Double, face2Z As Double
        Dim face1X As Double, face1Y As Double, face1Z As Double
        Dim face2MinZ As Double, face1MinZ As Double
        Dim isCircle As Boolean
        ' Entry 0 of each list is a header holding the section shape, and the bars fill entries 1
        ' to ShukinN. rebars describes this polygon and upperRebars the polygon linked above.
        Dim rebars() As RebarSegment
        Dim upperRebars() As RebarSegment
        Dim upperOffset As Double
        Dim upperLimit As Double
        Dim minUpperZ As Double
        Dim minLowerOffset As Double
        Dim maxUpperOffset As Double
        Dim maxUpperLimit As Double
        Dim lowerOffset As Double
        Dim minLowerLimit As Double
        Dim maxZ As Double
        Dim minZ As Double
        Dim lowerLimit As Double
        Dim upperZ As Double
        Dim lowerZ As Double
        Dim maxLowerZ As Double
        Dim baseIdx As Integer
        Dim found As Boolean
        Dim targetSide As Integer
        Dim flagTens As Integer
        Dim flagHundreds As Integer
        Dim ptIdx As Integer
        Dim avgCoord As Double
        Dim faceZ As Double
        Dim ptsX() As Double
        Dim ptsY() As Double
        Dim ptsZ() As Double
        Dim ptX(,) As Double
        Dim ptY(,) As Double
        Dim ptZ(,) As Double
        Dim nearX(,) As Double
        Dim nearY(,) As Double
        Dim nearZ(,) As Double
        Dim elemCount As Integer
        ' elems gathers the elements of the current solid and is reset after each write; elemCount
        ' is its last used index.
        Dim elems() As ColumnElement
        ' corners(1..4) hold one base hoop corner per quadrant. corners(0).X is used as a bit set
        ' of the quadrants that received a corner.
        Dim corners() As Detail3D.Polygon3DStructure_Dbl
        ' cornerPairs(q, 0) and cornerPairs(q, 1) hold the start and end of the head corner for
        ' quadrant q. cornerPairs(0, 0).X is the quadrant bit set for the head.
        Dim cornerPairs(,) As Detail3D.Polygon3DStructure_Dbl
        Dim distX As Double, distY As Double, planeDX As Double, planeDY As Double
        Dim quadrant As Integer
        Dim cornerBaseZ As Double
        Dim topUpperOffset As Double
        Dim topUpperLimit As Double
        Dim topMinUpperZ As Double
        Dim topLowerOffset As Double
        Dim topLowerLimit As Double
        Dim topMaxLowerZ As Double
        Dim topMinLowerOffset As Double
        Dim topMaxUpperOffset As Double
        Dim topMaxUpperLimit As Double
        Dim topMinLowerLimit As Double
        Dim polyIndex As Integer
        Dim upperIndex As Integer
        Dim upperDet3DRec As Integer
        Dim innerZ As Double
        Dim baseZ As Double
        Dim hoopNum As Integer = 0
        Dim danFlag As Integer
        Dim upperDanFlag As Integer
        Dim vecD As Double
        Dim doEnd As Boolean
        Dim linkedPoly As Integer
        Dim pointCount As Integer
        Dim hookUp As Boolean

        ' _detailStructure is a shared field read by the helpers called inside the solid loop. The
        ' object created here is replaced by the detail record's Clone a few steps further on.
        _detailStructure = New FileFormat.Detail3DArrayxStructure
        ' Both hook settings are read from the same CTopHook value. fcHook drives the FCCHAI
        ' branch and ccHook the other branch, and AddColumnSegments receives both.
        ccHook = JobData.BuildSettings.Rebar.CTopHook
        fcHook = JobData.BuildSettings.Rebar.CTopHook
        ' These are local copies of the polygon's links. haiFile selects the branch below, the
        ' record numbers index JobData tables, and sinS and sinE are the ends of the column line.
        ' That line serves single-solid segments, girder direction and face intersections.
        lineId = poly.LineID
        solidNum = poly.SolidNum
        haiFile = poly.HaiFile
        haiRec = poly.HaiRec
        det3DRec = poly.Det3DRec
        staFile = poly.StaFile
        staRec = poly.StaRec
        fgoName = poly.FgoName
        sinSx = poly.SinSx
        sinSy = poly.SinSy
        sinSz = poly.SinSz
        sinEx = poly.SinEx
        sinEy = poly.SinEy
        sinEz = poly.SinEz

        ' Every bar list, quadrant test and hoop below reads this detail record through
        ' _detailStructure, so it has to be set before the solid loop starts.
        _detailStructure = JobData.DetailArray(det3DRec).Clone()
        ' polyIndex is used only as an argument to BuildColumnHoops, together with the index of
        ' the polygon linked above.
        polyIndex = FindPolygonIndex(lineId, haiRec)

        ' FCCHAI rows resolve only one node. The head level ccbWN is therefore set one above the
        ' base level, and the bar-count check that can return False is skipped.
        If haiFile = "FCCHAI" Then
            '位置決めタイプ取り出し
            Select Case fcHook
                ' Hook settings 1 and 2 both give hookFlag 1.
                Case 0
                    hookFlag = 0
                Case 1, 2
                    hookFlag = 1
            End Select
            ' ColumnCoreSettings is a shared field that both branches fill. The hoop marks, the
            ' hoop sizes and pitches, the bar counts, and the DY used for circular hoops are all
            ' read from it later.
            FileFormat.ColumnCoreSettings = SetDataClass.SetFCCsta(JobData.FCCSTA(staRec))
            FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(haiRec)
            Dim fcNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.FoundationCoreHatch.NodeID)
            ' When GetNodeCoordinates returns False, bNode, ccWN and ccbWN all stay 0. Example: a
            ' base node with z 3 gives ccWN 3 and ccbWN 4. For FCCHAI rows tNodeX and tNodeY stay
            ' 0, and the head resume check compares the progress counters with those zeros.
            If CalcSub.GetNodeCoordinates(fcNode, bNodeX, bNodeY, bNodeZ, "", "", "") Then
                ccbWN = bNodeZ + 1
                ccWN = bNodeZ
            End If
        Else
            Select Case ccHook
                Case 0
                    hookFlag = 0
                Case 1
                    hookFlag = 1
            End Select
            ' A row that is not FCCHAI loads its settings from CCCSTA and its hatch from the
            ' column-core hatch table, and then resolves both a bottom node and a top node.
            FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(JobData.CCCSTA(staRec))
            FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(haiRec)
            Dim bottomNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
            Dim topNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
            ' Both nodes must resolve; if either call returns False, ccWN and ccbWN stay 0 and no
            ' swap happens.
            If CalcSub.GetNodeCoordinates(bottomNode, bNodeX, bNodeY, bNodeZ, "", "", "") Then
                If CalcSub.GetNodeCoordinates(topNode, tNodeX, tNodeY, tNodeZ, "", "", "") Then
                    ' After the swap the b node is the lower one, so ccWN comes from the lower end
                    ' and ccbWN from the upper end regardless of how the hatch orders them.
                    If bNodeZ > tNodeZ Then  '下端節点の方が上にある場合
                        Call CoordTool.SwapValue(bNodeX, tNodeX)
                        Call CoordTool.SwapValue(bNodeY, tNodeY)
                        Call CoordTool.SwapValue(bNodeZ, tNodeZ)
                    End If

                    ccbWN = tNodeZ
                    ' A head level of 0 is replaced by one above the base level. For example, base
                    ' z 2 with head z 0 gives ccbWN 3.
                    If ccbWN = 0 Then
                        ccbWN = bNodeZ + 1
                    End If

                    ' ccWN is the base node's z, and the zero check leaves it at that same value.
                    ccWN = bNodeZ
                    If ccWN = 0 Then
                        ccWN = bNodeZ
                    End If
                End If
            End If

            Dim barTotal As Integer
            ' KEIJYO "0" counts only the x-direction entries of the four bar groups; any other
            ' value adds the y-direction entries as well. Only whether the sum is zero matters.
            ' For example, x entries 2, 0, 2, 0 in TKIN alone give 4, and the method continues.
            If FileFormat.ColumnCoreSettings.KEIJYO = "0" Then
                barTotal = 0
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.x2hoso)
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.BKIN.x1futo + FileFormat.ColumnCoreSettings.BKIN.x1hoso + FileFormat.ColumnCoreSettings.BKIN.x2futo + FileFormat.ColumnCoreSettings.BKIN.x2hoso)
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.xhoso)
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.BSIN.xfuto + FileFormat.ColumnCoreSettings.BSIN.xhoso)
            Else
                barTotal = 0
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.TKIN.x1futo + FileFormat.ColumnCoreSettings.TKIN.x1hoso + FileFormat.ColumnCoreSettings.TKIN.x2futo + FileFormat.ColumnCoreSettings.TKIN.x2hoso)
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.TKIN.y1futo + FileFormat.ColumnCoreSettings.TKIN.y1hoso + FileFormat.ColumnCoreSettings.TKIN.y2futo + FileFormat.ColumnCoreSettings.TKIN.y2hoso)
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.BKIN.x1futo + FileFormat.ColumnCoreSettings.BKIN.x1hoso + FileFormat.ColumnCoreSettings.BKIN.x2futo + FileFormat.ColumnCoreSettings.BKIN.x2hoso)
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.BKIN.y1futo + FileFormat.ColumnCoreSettings.BKIN.y1hoso + FileFormat.ColumnCoreSettings.BKIN.y2futo + FileFormat.ColumnCoreSettings.BKIN.y2hoso)
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.TSIN.xfuto + FileFormat.ColumnCoreSettings.TSIN.xhoso + FileFormat.ColumnCoreSettings.TSIN.yfuto + FileFormat.ColumnCoreSettings.TSIN.yhoso)
                barTotal = barTotal + (FileFormat.ColumnCoreSettings.BSIN.xfuto + FileFormat.ColumnCoreSettings.BSIN.xhoso + FileFormat.ColumnCoreSettings.BSIN.yfuto + FileFormat.ColumnCoreSettings.BSIN.yhoso)
            End If

            ' A row that counts no bars at all stops here, before the solid loop, so no elements
            ' are built or written for it.
            If barTotal = 0 Then
                BuildRebarDetails = False
                Exit Function
            End If
        End If

        ' Each mark is XNUM as two digits, then YNUM as two digits, then TYPS with its spaces
        ' removed. For example, XNUM 3, YNUM 12 and TYPS "A" give "0312A". Both marks can be
        ' replaced later by the shorter sigu-hoop form.
        btmHoopMark = Format(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00") & RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.TYPS)
        topHoopMark = Format(FileFormat.ColumnCoreSettings.THOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.THOOP.YNUM, "00") & RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.TYPS)

        ' When GetSiguHoopInfo returns True, nothing else is assigned in that branch. The values
        ' used afterwards are then whatever these four variables hold after that call.
        hoopKei = ""
        hoopMark = ""
        hoopPitch = 0
        hoopMate = ""

        If haiFile = "FCCHAI" Then
            hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
            hoopMark = btmHoopMark
            hoopPitch = FileFormat.ColumnCoreSettings.BHOOP.PIT
        ElseIf Not SetDataClass.GetSiguHoopInfo(ccWN, fgoName, hoopKei, hoopMark, hoopPitch, 0) Then
            hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
            hoopMark = topHoopMark
            hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
            hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
            ' FillDetailFields receives "T" together with the fallback size, mark, pitch and
            ' material from the build settings. The base block makes the same call with "B" and
            ' the bottom hoop data.
            Call FillDetailFields("T", hoopKei, hoopMark, hoopPitch, hoopMate)
            ' The replacement keeps only the two counts and drops TYPS, so XNUM 4 and YNUM 4 give
            ' "0404". hoopMark was assigned before this, so only later assignments of topHoopMark
            ' see the new text.
            If FileFormat.ColumnCoreSettings.TSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.TSiguHoop.YNUM > 0 Then
                topHoopMark = Format(FileFormat.ColumnCoreSettings.TSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.TSiguHoop.YNUM, "00")
            End If
        End If

        diaStr = ""
        ' SplitNumericSuffix returns tekMark and leaves the size text in diaStr. Val of an empty
        ' or non-numeric diaStr gives 0, which is replaced by 13 before ToLargerBarSize is
        ' applied.
        tekMark = Detail3D.SplitNumericSuffix(hoopKei, diaStr)
        hoopDia = Val(diaStr)
        If hoopDia = 0 Then
            hoopDia = 13
        End If
        ' Both hoop blocks below recompute hoopDia from their own hoop size without the 13
        ' fallback. The value set here therefore lasts only until one of them runs.
        hoopDia = Detail3D.ToLargerBarSize(hoopDia)

        '柱ソリッドの上下端
        solidMaxZ = Double.MinValue
        solidMinZ = Double.MaxValue
        ' Solids with PointNum -1 are measured by Points(1) and Points(2) only; every other solid
        ' is measured by its eight points. With solidNum 0 the loop is skipped and both values
        ' keep their start extremes. The resulting range goes to AddColumnGeometry.
        For solidIdx As Integer = 1 To solidNum
            If poly.Solids(solidIdx).PointNum = -1 Then
                If solidMaxZ < poly.Solids(solidIdx).Points(1).z Then
                    solidMaxZ = poly.Solids(solidIdx).Points(1).z
                End If
                If solidMinZ > poly.Solids(solidIdx).Points(1).z Then
                    solidMinZ = poly.Solids(solidIdx).Points(1).z
                End If
                If solidMaxZ < poly.Solids(solidIdx).Points(2).z Then
                    solidMaxZ = poly.Solids(solidIdx).Points(2).z
                End If
                If solidMinZ > poly.Solids(solidIdx).Points(2).z Then
                    solidMinZ = poly.Solids(solidIdx).Points(2).z
                End If
            Else
                For ptIdx = 1 To 8
                    If solidMaxZ < poly.Solids(solidIdx).Points(ptIdx).z Then
                        solidMaxZ = poly.Solids(solidIdx).Points(ptIdx).z
                    End If
                    If solidMinZ > poly.Solids(solidIdx).Points(ptIdx).z Then
                        solidMinZ = poly.Solids(solidIdx).Points(ptIdx).z
                    End If
                Next
            End If
        Next

        ' These are set once before the solid loop. footingIdx is cleared again in each base
        ' block. hasGirder is only ever set to 1, and nearestIdx is passed to FindNearestSolid, so
        ' both can carry values from earlier solids into later ones.
        footingIdx = 0
        hasGirder = 0
        nearestIdx = 0

        ' Each pass handles one solid. It fixes the segment from colSt to colEnd, builds the bar
        ' list, runs the base block for the first solid and the head block for the last, and then
        ' writes what it collected.
        For solidNo As Integer = 1 To solidNum
            ' A single solid uses the polygon's own end points sinS and sinE directly as the
            ' segment.
            If solidNum = 1 Then
                colStX = sinSx
                colStY = sinSy
                colStZ = sinSz
                colEndX = sinEx
                colEndY = sinEy
                colEndZ = sinEz
            Else
                face2X = 0
                face2Y = 0
                face2Z = 0
                face1X = 0
                face1Y = 0
                face1Z = 0
                face1MinZ = Double.MaxValue
                face2MinZ = Double.MaxValue
                ' Points 1 to 4 form the first face and points 5 to 8 the second. Each face centre
                ' is the mean of its four points, and each face's lowest z is also kept. Example:
                ' second-face z values 3000, 3000, 3010 and 3010 give face2Z 3005 and face2MinZ
                ' 3000.
                For ptIdx = 1 To 4
                    face1X += poly.Solids(solidNo).Points(ptIdx).x
                    face1Y += poly.Solids(solidNo).Points(ptIdx).y
                    face1Z += poly.Solids(solidNo).Points(ptIdx).z
                    If face1MinZ > poly.Solids(solidNo).Points(ptIdx).z Then
                        face1MinZ = poly.Solids(solidNo).Points(ptIdx).z
                    End If
                Next
                For ptIdx = 5 To 8
                    face2X += poly.Solids(solidNo).Points(ptIdx).x
                    face2Y += poly.Solids(solidNo).Points(ptIdx).y
                    face2Z += poly.Solids(solidNo).Points(ptIdx).z
                    If face2MinZ > poly.Solids(solidNo).Points(ptIdx).z Then
                        face2MinZ = poly.Solids(solidNo).Points(ptIdx).z
                    End If
                Next
                face1X /= 4
                face1Y /= 4
                face1Z /= 4
                face2X /= 4
                face2Y /= 4
                face2Z /= 4
                ' A solid before the last starts at the first-face centre. CalcMove3D is given the
                ' upward vector (0,0,1) and the distance face2MinZ − face1Z. With face1Z 5 and
                ' face2MinZ 3000, that distance is 2995.
                If solidNo < solidNum Then
                    colStX = face1X
                    colStY = face1Y
                    colStZ = face1Z
                    CoordTool.CalcMove3D(face1X, face1Y, face1Z, 0, 0, 0, 0, 0, 1, face2MinZ - face1Z, mvX, mvY, mvZ)
                    colEndX = mvX
                    colEndY = mvY
                    colEndZ = mvZ
                Else
                    ' The last solid ends at CalcCrossLinePlane of the line through both face
                    ' centres with the plane that ComputePlaneFromNormal builds from the normal
                    ' (0,0,1) and the end point sinE.
                    colStX = face1X
                    colStY = face1Y
                    colStZ = face1Z
                    Detail3D.ComputePlaneFromNormal(0, 0, 1, sinEx, sinEy, sinEz, planeA, planeB, planeC, planeD)
                    CoordTool.CalcCrossLinePlane(face1X, face1Y, face1Z, face2X, face2Y, face2Z, planeA, planeB, planeC, planeD, mvX, mvY, mvZ)
                    colEndX = mvX
                    colEndY = mvY
                    colEndZ = mvZ
                End If
            End If

            isCircle = False
            ' A solid with PointNum -1 is treated as circular. The flag goes into the bar list
            ' header and chooses between the circular and four-corner hoop shapes at both ends.
            If poly.Solids(solidNo).PointNum = -1 Then
                isCircle = True
            End If

            '主筋の配置
            ReDim rebars(0)
            ' In Visual Basic, CDbl(True) is -1, so a circular section stores -1 in the header and
            ' any other section stores 0. The bars then follow in the order of
            ' _detailStructure.Shukins.
            rebars(0) = New RebarSegment(CDbl(isCircle), 0.0, 0.0)
            ' Each bar copies its first two main points, its direction vector, its BUI, Rot and
            ' DanFlag from the detail record. Rec keeps its index into Shukins and Det3DRec the
            ' record it came from.
            For shukinNo As Integer = 1 To _detailStructure.ShukinN
                Dim newIdx As Integer = UBound(rebars, 1) + 1
                ReDim Preserve rebars(newIdx)
                Dim kei As String = RemoveSpaces(_detailStructure.Shukins(shukinNo).Kei)
                rebars(newIdx) = New RebarSegment With {
                    .Sx = _detailStructure.Shukins(shukinNo).MainPoints(1).x,
                    .Sy = _detailStructure.Shukins(shukinNo).MainPoints(1).y,
                    .Sz = _detailStructure.Shukins(shukinNo).MainPoints(1).z,
                    .Ex = _detailStructure.Shukins(shukinNo).MainPoints(2).x,
                    .Ey = _detailStructure.Shukins(shukinNo).MainPoints(2).y,
                    .Ez = _detailStructure.Shukins(shukinNo).MainPoints(2).z,
                    .Vx = _detailStructure.Shukins(shukinNo).MainVecX,
                    .Vy = _detailStructure.Shukins(shukinNo).MainVecY,
                    .Vz = _detailStructure.Shukins(shukinNo).MainVecZ,
                    .BUI = _detailStructure.Shukins(shukinNo).MainOrgDataBui,
                    .Rot = _detailStructure.Shukins(shukinNo).MainOrgDataRot,
                    .DanFlag = _detailStructure.Shukins(shukinNo).MainPointNot,
                    .KEI = kei,
                    .Det3DRec = det3DRec,
                    .Rec = shukinNo,
                    .ShukinNo = CInt(_detailStructure.Shukins(shukinNo).MainPointFlag)}
                ' A bar whose vector components are all below 0.00001 in size gets a direction
                ' from the detail axes. The tens digit of DanFlag picks the axis. For DanFlag
                ' 1234, 1234 Mod 100 is 34 and 34 \ 10 is 3; that matches neither case, so the
                ' vector stays zero.
                danFlag = rebars(newIdx).DanFlag
                If Math.Abs(rebars(newIdx).Vx) < 0.00001 And Math.Abs(rebars(newIdx).Vy) < 0.00001 And Math.Abs(rebars(newIdx).Vz) < 0.00001 Then
                    Select Case (danFlag Mod 100) \ 10
                        Case 1
                            ' vecD makes XVec·p + vecD equal zero at StPos, so the plane passes
                            ' through the detail's start position with XVec as its normal. A
                            ' negative result for the bar's start point takes XVec as it is, a
                            ' positive one takes its negation, and zero leaves the zero vector.
                            vecD = -(_detailStructure.XVec.X * _detailStructure.StPos.X + _detailStructure.XVec.Y * _detailStructure.StPos.Y + _detailStructure.XVec.Z * _detailStructure.StPos.Z)
                            Select Case Math.Sign(CoordTool.PlanePointDist(_detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, vecD, rebars(newIdx).Sx, rebars(newIdx).Sy, rebars(newIdx).Sz))
                                Case -1
                                    rebars(newIdx).Vx = _detailStructure.XVec.X
                                    rebars(newIdx).Vy = _detailStructure.XVec.Y
                                    rebars(newIdx).Vz = _detailStructure.XVec.Z
                                Case 1
                                    rebars(newIdx).Vx = -_detailStructure.XVec.X
                                    rebars(newIdx).Vy = -_detailStructure.XVec.Y
                                    rebars(newIdx).Vz = -_detailStructure.XVec.Z
                            End Select
                        Case 2
                            ' This follows the same rule as the x case, using YVec and a plane
                            ' through StPos.
                            vecD = -(_detailStructure.YVec.X * _detailStructure.StPos.X + _detailStructure.YVec.Y * _detailStructure.StPos.Y + _detailStructure.YVec.Z * _detailStructure.StPos.Z)
                            Select Case Math.Sign(CoordTool.PlanePointDist(_detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, vecD, rebars(newIdx).Sx, rebars(newIdx).Sy, rebars(newIdx).Sz))
                                Case -1
                                    rebars(newIdx).Vx = _detailStructure.YVec.X
                                    rebars(newIdx).Vy = _detailStructure.YVec.Y
                                    rebars(newIdx).Vz = _detailStructure.YVec.Z
                                Case 1
                                    rebars(newIdx).Vx = -_detailStructure.YVec.X
                                    rebars(newIdx).Vy = -_detailStructure.YVec.Y
                                    rebars(newIdx).Vz = -_detailStructure.YVec.Z
                            End Select
                    End Select
                End If
            Next

            ' Entry 0 of elems stays empty. Elements are appended from index 1 by growing the
            ' array by one each time, and elemCount always equals the last used index.
            elemCount = 0
            ReDim elems(elemCount)

            '柱脚
            doEnd = False
            ' The base block runs for a single-solid column, or for the first of several solids.
            If solidNum = 1 Then
                doEnd = True
            ElseIf solidNo = 1 Then
                doEnd = True
            End If
            ' And binds tighter than Or, so this reads as (IsAborted And all three counters match)
            ' Or Not IsAborted. Without an abort, every column proceeds. After an abort, only the
            ' column whose base node x and y and level ccWN equal ProgressCountA, B and C keeps
            ' doEnd; the inner If leaves doEnd as it was.
            If Detail3D.IsAborted And Detail3D.ProgressCountA = bNodeX And Detail3D.ProgressCountB = bNodeY And Detail3D.ProgressCountC = ccWN Or Not Detail3D.IsAborted Then
                If doEnd Then
                    doEnd = True
                Else
                    doEnd = False
                End If
            Else
                doEnd = False
            End If

            ' These are the base-window accumulators. The upper values follow the lowest upper
            ' girder face and the lower values the highest lower face. They start at opposite
            ' extremes so the first face seen replaces them, and the max and min variants keep the
            ' widest span for the narrow-window case.
            upperOffset = 0
            upperLimit = Double.MinValue
            minUpperZ = Double.MaxValue
            lowerOffset = 0
            lowerLimit = Double.MaxValue
            maxLowerZ = Double.MinValue
            upperZ = Double.MaxValue
            lowerZ = Double.MinValue
            minLowerOffset = 0
            minLowerLimit = Double.MaxValue
            maxUpperOffset = 0
            maxUpperLimit = Double.MinValue
            maxZ = Double.MinValue
            minZ = Double.MaxValue

            ' When doEnd is False, the whole base block is skipped, including the bar ends and the
            ' base hoop.
            If doEnd Then
                footingIdx = 0
                ' The frame-form settings and hatch are reset for each base, so footing data from
                ' an earlier polygon does not carry over. All three covers default to 70 until a
                ' footing hatch is loaded.
                FileFormat.FrameFormSettings = New FileFormat.FFFSTAxStructure
                FileFormat.FrameFormHatch = New FileFormat.FFFHAIxStructure
                FileFormat.FrameFormHatch.Cover.Btm = 70
                FileFormat.FrameFormHatch.Cover.Top = 70
                FileFormat.FrameFormHatch.Cover.Com = 70
                baseIdx = 0
                ' lineId 2102 never looks for a polygon linked below. Any other lineId searches
                ' with code 2302 on side 2, filtered by "CCCHAI". When such a polygon is found,
                ' everything else in the base block is skipped.
                If lineId = 2102 Then
                    linkedPoly = 0
                Else
                    linkedPoly = FindConnectedPolygon(2302, poly, 2, "CCCHAI")
                End If

                If linkedPoly = 0 Then
                    ' For FCCHAI rows, lowerZ becomes the lowest z of the footing found with code
                    ' 2002. Circular footing solids contribute only Points(1). baseIdx comes from
                    ' code 2052 and is passed to AddColumnGeometry.
                    If haiFile = "FCCHAI" Then
                        footingIdx = FindConnectedPolygon(2002, poly, 2, "")
                        If footingIdx <> 0 Then
                            Dim footSolidNum As Integer = JobData.PolygonArray(footingIdx).SolidNum
                            lowerZ = Double.MaxValue
                            baseIdx = FindConnectedPolygon(2052, poly, 2, "")
                            For fSolid As Integer = 1 To footSolidNum
                                If JobData.PolygonArray(footingIdx).Solids(fSolid).PointNum = -1 Then
                                    If lowerZ > JobData.PolygonArray(footingIdx).Solids(fSolid).Points(1).z Then
                                        lowerZ = JobData.PolygonArray(footingIdx).Solids(fSolid).Points(1).z
                                    End If
                                Else
                                    Dim fPointNum As Integer = JobData.PolygonArray(footingIdx).Solids(fSolid).PointNum
                                    For ptIdx = 1 To fPointNum
                                        If lowerZ > JobData.PolygonArray(footingIdx).Solids(fSolid).Points(ptIdx).z Then
                                            lowerZ = JobData.PolygonArray(footingIdx).Solids(fSolid).Points(ptIdx).z
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Else
                        ' A row that is not FCCHAI uses its footing only when a frame-form hatch
                        ' is found for the footing's GUID. That hatch replaces the defaults set
                        ' above, including the covers.
                        footingIdx = FindConnectedPolygon(2002, poly, 2, "")
                        If footingIdx <> 0 Then
                            Dim ffIdx As Integer = SetDataClass.SearchFFFhaiIndex(JobData.PolygonArray(footingIdx).GUID)
                            ' With ffIdx 0 nothing is seeded and lowerZ keeps Double.MinValue.
                            ' Because footingIdx is not 0, the girder scan is also skipped, so
                            ' this base adds no bar ends or hoop.
                            If ffIdx > 0 Then
                                FileFormat.FrameFormHatch = SetDataClass.SetFFFhai(JobData.FFhai(ffIdx))
                                ffIdx = SetDataClass.SetFFFstaData(JobData.PolygonArray(footingIdx).FgoName)
                                baseIdx = FindConnectedPolygon(2052, poly, 2, "")
                                Dim footSolidNum As Integer = JobData.PolygonArray(footingIdx).SolidNum
                                lowerZ = Double.MaxValue
                                upperZ = Double.MinValue
                                For fSolid As Integer = 1 To footSolidNum
                                    ' Only non-circular footing solids count here, and each
                                    ' contributes all of its points to both lowerZ and upperZ.
                                    If JobData.PolygonArray(footingIdx).Solids(fSolid).PointNum <> -1 Then
                                        Dim fPointNum As Integer = JobData.PolygonArray(footingIdx).Solids(fSolid).PointNum
                                        For ptIdx = 1 To fPointNum
                                            If lowerZ > JobData.PolygonArray(footingIdx).Solids(fSolid).Points(ptIdx).z Then
                                                lowerZ = JobData.PolygonArray(footingIdx).Solids(fSolid).Points(ptIdx).z
                                            End If
                                            If upperZ < JobData.PolygonArray(footingIdx).Solids(fSolid).Points(ptIdx).z Then
                                                upperZ = JobData.PolygonArray(footingIdx).Solids(fSolid).Points(ptIdx).z
                                            End If
                                        Next
                                    End If
                                Next
                                ' The footing's full z range seeds every accumulator: the upper
                                ' values take its top and the lower values its bottom. Example:
                                ' footing z from -1500 to 0 gives upperLimit 0 and lowerLimit
                                ' -1500. lowerOffset is later recomputed as the gap between
                                ' lowerLimit and lowerZ, which here is 0.
                                upperOffset = upperZ
                                upperLimit = upperZ
                                minUpperZ = upperZ
                                maxUpperOffset = upperZ
                                maxUpperLimit = upperZ
                                maxZ = upperZ
                                lowerOffset = lowerZ
                                lowerLimit = lowerZ
                                maxLowerZ = lowerZ
                                minLowerOffset = lowerZ
                                minLowerLimit = lowerZ
                                minZ = lowerZ
                            End If
                        End If
                    End If

                    ' Girders are searched only when no footing index was found.
                    If footingIdx = 0 Then
                        '柱脚に取り付く梁
                        Dim girderStaRec As Integer = 0
                        Dim dirCode As Integer = 0
                        ' At the base, Connect entries with BUI 2 are used. Each must point at a
                        ' polygon whose LineID is CadLineID.RharID and whose settings record
                        ' matches its FgoName.
                        For connNo As Integer = 1 To UBound(poly.Connect, 1)
                            If poly.Connect(connNo).BUI = 2 Then
                                Dim connRec As Integer = poly.Connect(connNo).ConnectHaiRec
                                found = False
                                If JobData.PolygonArray(connRec).LineID = CadLineID.RharID Then
                                    girderStaRec = JobData.PolygonArray(connRec).StaRec
                                    ' The shared GirderGroupHatch is replaced for every RharID
                                    ' connection, whether or not that connection's settings record
                                    ' matches afterwards.
                                    girderIdx = FindGirderIndex(JobData.PolygonArray(connRec).HaiRec)
                                    FileFormat.GirderGroupHatch = JobData.GGhai(girderIdx).Clone()
                                    ' The settings table is chosen by the polygon's StaFile. A
                                    ' record is accepted only when StaRec lies in 1 to UBound of
                                    ' that table and its Fugo equals the polygon's FgoName;
                                    ' AndAlso stops the Fugo read when the index is out of range.
                                    ' On a match, staFile is overwritten, and SetRebarMaterialData
                                    ' and BuildColumnHoops later receive that name.
                                    Select Case JobData.PolygonArray(connRec).StaFile
                                        Case "FGGSTA"
                                            If 0 < girderStaRec And girderStaRec <= UBound(JobData.FGGSTA, 1) AndAlso JobData.FGGSTA(girderStaRec).Fugo = JobData.PolygonArray(connRec).FgoName Then
                                                found = True
                                                FileFormat.GirderGroupSettings = JobData.FGGSTA(girderStaRec).Clone()
                                                staFile = "FGGSTA"
                                            End If
                                        Case "CFGSTA"
                                            If 0 < girderStaRec And girderStaRec <= UBound(JobData.CFGSTA, 1) AndAlso JobData.CFGSTA(girderStaRec).Fugo = JobData.PolygonArray(connRec).FgoName Then
                                                found = True
                                                FileFormat.GirderGroupSettings = JobData.CFGSTA(girderStaRec).Clone()
                                                staFile = "CFGSTA"
                                            End If
                                        Case "GGGSTA"
                                            If 0 < girderStaRec And girderStaRec <= UBound(JobData.GGGSTA, 1) AndAlso JobData.GGGSTA(girderStaRec).Fugo = JobData.PolygonArray(connRec).FgoName Then
                                                found = True
                                                FileFormat.GirderGroupSettings = JobData.GGGSTA(girderStaRec).Clone()
                                                staFile = "GGGSTA"
                                            End If
                                        Case "CGGSTA"
                                            If 0 < girderStaRec And girderStaRec <= UBound(JobData.CGGSTA, 1) AndAlso JobData.CGGSTA(girderStaRec).Fugo = JobData.PolygonArray(connRec).FgoName Then
                                                found = True
                                                FileFormat.GirderGroupSettings = JobData.CGGSTA(girderStaRec).Clone()
                                                staFile = "CGGSTA"
                                            End If
                                    End Select
                                End If

                                ' hasGirder is set here and never cleared inside the solid loop. A
                                ' girder found at any earlier base or head therefore keeps the
                                ' lineId 2102 nearest-solid search from running.
                                If found Then
                                    hasGirder = 1
                                    ' GetConnectDirection classifies the girder from the base
                                    ' point sinS. Codes 1 to 4 set which coordinate the points are
                                    ' split on (0 for x, 1 for y), which side's bar data is used,
                                    ' and which half of the points is kept. Code 5 sets only side
                                    ' 2 and the positive half, leaving axisIndex as it was. Any
                                    ' other code changes none of the three.
                                    dirCode = GetConnectDirection(sinSx, sinSy, girderIdx)
                                    Select Case dirCode
                                        Case 1
                                            axisIndex = 0
                                            girderSide = 3
                                            isPositive = False
                                        Case 2
                                            axisIndex = 0
                                            girderSide = 1
                                            isPositive = True
                                        Case 3
                                            axisIndex = 1
                                            girderSide = 3
                                            isPositive = False
                                        Case 4
                                            axisIndex = 1
                                            girderSide = 1
                                            isPositive = True
                                        Case 5
                                            girderSide = 2
                                            isPositive = True
                                    End Select
                                    ' _ribPlate is a shared field copied from the girder hatch.
                                    ' Its U value is added to every upper bar offset below.
                                    _ribPlate.D = CInt(FileFormat.GirderGroupHatch.Kbr.D)
                                    _ribPlate.U = CInt(FileFormat.GirderGroupHatch.Kbr.U)
                                    _ribPlate.L = CInt(FileFormat.GirderGroupHatch.Kbr.L)
                                    _ribPlate.R = CInt(FileFormat.GirderGroupHatch.Kbr.R)
                                    _ribPlate.LteiF = FileFormat.GirderGroupHatch.Teichaku.St.Flag
                                    _ribPlate.RteiF = FileFormat.GirderGroupHatch.Teichaku.En.Flag
                                    For gSolid As Integer = 1 To JobData.PolygonArray(connRec).SolidNum
                                        ' PointFlag digits decide which girder solids are used.
                                        ' For PointFlag 215, (215 Mod 100) \ 10 gives tens digit 1
                                        ' and (215 Mod 1000) \ 100 gives hundreds digit 2.
                                        flagTens = (CInt(JobData.PolygonArray(connRec).Solids(gSolid).PointFlag) Mod 100) \ 10
                                        flagHundreds = (CInt(JobData.PolygonArray(connRec).Solids(gSolid).PointFlag) Mod 1000) \ 100
                                        targetSide = girderSide
                                        ' With tens digit 2, the side compared is 2 for codes 1
                                        ' and 3 and 1 for codes 2 and 4, while code 5 keeps
                                        ' girderSide. A solid is used when that side equals the
                                        ' hundreds digit or when the tens digit is 1. For example,
                                        ' PointFlag 220 with code 1 compares side 2 with 2 and is
                                        ' used.
                                        If flagTens = 2 Then
                                            If dirCode = 1 Then
                                                targetSide = 2
                                            ElseIf dirCode = 2 Then
                                                targetSide = 1
                                            ElseIf dirCode = 3 Then
                                                targetSide = 2
                                            ElseIf dirCode = 4 Then
                                                targetSide = 1
                                            End If
                                        End If
                                        ' pointCount is the upper bound of the Points array, so
                                        ' index 0 is left out of both the average and the copies.
                                        pointCount = UBound(JobData.PolygonArray(connRec).Solids(gSolid).Points, 1)
                                        If targetSide = flagHundreds Or flagTens = 1 Then
                                            ' The mean of x (axisIndex 0) or y over the solid's
                                            ' points splits them into two halves, and only one
                                            ' half is kept. Example: x values 0, 0, 600 and 600
                                            ' give 300; with isPositive the points at 0 are kept,
                                            ' otherwise those at 600. A point exactly at the mean
                                            ' passes either test.
                                            avgCoord = 0
                                            ReDim ptsX(pointCount)
                                            ReDim ptsY(pointCount)
                                            ReDim ptsZ(pointCount)
                                            For ptIdx = 1 To pointCount
                                                If axisIndex = 0 Then
                                                    avgCoord += JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).x
                                                Else
                                                    avgCoord += JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).y
                                                End If
                                                ptsX(ptIdx) = JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).x
                                                ptsY(ptIdx) = JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).y
                                                ptsZ(ptIdx) = JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).z
                                            Next
                                            avgCoord /= pointCount
                                            For ptIdx = 1 To pointCount
                                                If axisIndex = 0 Then
                                                    If isPositive Then
                                                        If avgCoord < JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).x Then
                                                            Continue For
                                                        End If
                                                    Else
                                                        If avgCoord > JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).x Then
                                                            Continue For
                                                        End If
                                                    End If
                                                Else
                                                    If isPositive Then
                                                        If avgCoord < JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).y Then
                                                            Continue For
                                                        End If
                                                    Else
                                                        If avgCoord > JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).y Then
                                                            Continue For
                                                        End If
                                                    End If
                                                End If

                                                ' faceZ starts as the point's own z. It then goes to
                                                ' GetFaceIntersection along with the column line
                                                ' sinS–sinE, the point index and the copied points,
                                                ' before being compared below.
                                                faceZ = JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).z
                                                GetFaceIntersection(sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, ptIdx, ptsX, ptsY, ptsZ, faceZ)
                                                ' Points 3, 4, 7 and 8 count as upper and 1, 2, 5
                                                ' and 6 as lower. upperZ keeps the lowest upper
                                                ' value and lowerZ the highest lower value, which
                                                ' bounds the opening between girder faces. maxZ and
                                                ' minZ take every kept point and give the wider span
                                                ' used when that opening is too narrow.
                                                Select Case ptIdx
                                                    Case 3, 4, 7, 8
                                                        If upperZ > faceZ Then
                                                            upperZ = faceZ
                                                        End If
                                                    Case 1, 2, 5, 6
                                                        If lowerZ < faceZ Then
                                                            lowerZ = faceZ
                                                        End If
                                                End Select
                                                If maxZ < faceZ Then
                                                    maxZ = faceZ
                                                End If
                                                If minZ > faceZ Then
                                                    minZ = faceZ
                                                End If

                                                '梁上端筋の位置
                                                Select Case girderSide
                                                    ' Side 1 reads the left stiffener and LTEK, side 2
                                                    ' CSTP and CTEK, side 3 the right stiffener and
                                                    ' RTEK; for any other side, offset keeps its
                                                    ' previous value. Mid(text, 2) drops the first
                                                    ' character, so "D25" gives 25. The first non-zero
                                                    ' count decides the rest: futo counts read FKEI and
                                                    ' hoso counts read HKEI.
                                                    Case 1
                                                        offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2)))
                                                        If FileFormat.GirderGroupSettings.LTEK.u1futo > 0 Then
                                                            ' A first-layer count adds half the bar size.
                                                            ' Example: bar 25 over a stiffener of 13 gives
                                                            ' ToLargerBarSize(13) + 12.5, before the rib value
                                                            ' is added.
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.LTEK.u1hoso > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.LTEK.u2futo > 0 Then
                                                            ' A second-layer count adds the bar size,
                                                            ' GetRebarDiameter of that size, and half the size
                                                            ' again, which places the level one bar and one gap
                                                            ' further in than the first layer.
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.LTEK.u2hoso > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                        End If
                                                    Case 2
                                                        offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2)))
                                                        If FileFormat.GirderGroupSettings.CTEK.u1futo > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.CTEK.u1hoso > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.CTEK.u2futo > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.CTEK.u2hoso > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                        End If
                                                    Case 3
                                                        offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.RightStiffener.KEI, 2)))
                                                        If FileFormat.GirderGroupSettings.RTEK.u1futo > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.RTEK.u1hoso > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.RTEK.u2futo > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.RTEK.u2hoso > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                        End If
                                                End Select
                                                ' offset is then measured down from each upper face,
                                                ' so the limit for an upper point is faceZ − offset.
                                                offset += _ribPlate.U
                                                ' A lower upper face replaces the stored level,
                                                ' offset and limit. A face within 0.000001 of the
                                                ' stored level keeps the higher limit, which means
                                                ' the smaller offset. Example: two faces at 3000
                                                ' with offsets 80 and 60 give upperLimit 2940 and
                                                ' upperOffset 60.
                                                Select Case ptIdx
                                                    Case 3, 4, 7, 8
                                                        If minUpperZ > faceZ Then
                                                            minUpperZ = faceZ
                                                            upperOffset = offset
                                                            upperLimit = faceZ - offset
                                                        ElseIf Math.Abs(minUpperZ - faceZ) <= 0.000001 Then
                                                            minUpperZ = faceZ
                                                            If upperLimit < faceZ - offset Then
                                                                upperOffset = offset
                                                                upperLimit = faceZ - offset
                                                            End If
                                                        End If
                                                End Select
                                                ' maxUpperLimit keeps the highest faceZ − offset
                                                ' over every kept point of either group, together
                                                ' with its offset, for the narrow-window case.
                                                If maxUpperLimit < faceZ - offset Then
                                                    maxUpperOffset = offset
                                                    maxUpperLimit = faceZ - offset
                                                End If

                                                '梁下端筋の位置
                                                Select Case girderSide
                                                    ' The lower offset follows the same side and layer
                                                    ' rules using the d1 and d2 counts, and is measured
                                                    ' up from the lower face.
                                                    Case 1
                                                        offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2)))
                                                        If FileFormat.GirderGroupSettings.LTEK.d1futo > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.LTEK.d1hoso > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.LTEK.d2futo > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.LTEK.d2hoso > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                        End If
                                                    Case 2
                                                        offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2)))
                                                        If FileFormat.GirderGroupSettings.CTEK.d1futo > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.CTEK.d1hoso > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.CTEK.d2futo > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.CTEK.d2hoso > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                        End If
                                                    Case 3
                                                        offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.RightStiffener.KEI, 2)))
                                                        If FileFormat.GirderGroupSettings.RTEK.d1futo > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.RTEK.d1hoso > 0 Then
                                                            offset += Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.RTEK.d2futo > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                        ElseIf FileFormat.GirderGroupSettings.RTEK.d2hoso > 0 Then
                                                            offset = offset + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                        End If
                                                End Select
                                                ' A step is added on top. Codes 1 and 2 use the x
                                                ' steps and any other code the y steps; the fine
                                                ' step applies when ccWN is at or below
                                                ' JobData.KijyunKAI. Example: ccWN 2, KijyunKAI 3
                                                ' and code 1 add _fineStepX.
                                                If dirCode = 1 Or dirCode = 2 Then
                                                    If ccWN <= JobData.KijyunKAI Then
                                                        offset += _fineStepX
                                                    Else
                                                        offset += _stepX
                                                    End If
                                                ElseIf ccWN <= JobData.KijyunKAI Then
                                                    offset += _fineStepY
                                                Else
                                                    offset += _stepY
                                                End If
                                                ' A higher lower face replaces the stored level,
                                                ' offset and limit, where the limit is faceZ +
                                                ' offset. On a tie within 0.000001, the smaller
                                                ' limit is kept. Example: faces at 2400 with offsets
                                                ' 80 and 60 give lowerLimit 2460.
                                                Select Case ptIdx
                                                    Case 1, 2, 5, 6
                                                        If maxLowerZ < faceZ Then
                                                            maxLowerZ = faceZ
                                                            lowerOffset = offset
                                                            lowerLimit = faceZ + offset
                                                        ElseIf Math.Abs(maxLowerZ - faceZ) <= 0.000001 Then
                                                            maxLowerZ = faceZ
                                                            If lowerLimit > faceZ + offset Then
                                                                lowerOffset = offset
                                                                lowerLimit = faceZ + offset
                                                            End If
                                                        End If
                                                End Select
                                                ' minLowerLimit keeps the smallest faceZ + offset
                                                ' over every kept point, together with its offset.
                                                If minLowerLimit > faceZ + offset Then
                                                    minLowerOffset = offset
                                                    minLowerLimit = faceZ + offset
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        ' Only when both an upper and a lower face were found is the opening
                        ' checked against the bottom hoop pitch. Example: upperZ 3000, lowerZ 2400
                        ' and pitch 100 leave 500, so the opening stays. With lowerZ 2950 the
                        ' result is −50, and the span minZ to maxZ with the widest limits replaces
                        ' it.
                        If Not (upperZ = Double.MaxValue) And Not (lowerZ = Double.MinValue) Then
                            hoopMate = ""
                            ' Here the hoop data only supplies hoopPitch for the check below. The
                            ' same choice is made again before the base hoop is built.
                            If haiFile = "FCCHAI" Then
                                hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                                hoopMark = btmHoopMark
                                hoopPitch = FileFormat.ColumnCoreSettings.BHOOP.PIT
                            ElseIf Not SetDataClass.GetSiguHoopInfo(ccWN, fgoName, hoopKei, hoopMark, hoopPitch, 1) Then
                                hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                                hoopMark = btmHoopMark
                                hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                                hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                                Call FillDetailFields("B", hoopKei, hoopMark, hoopPitch, hoopMate)
                                If FileFormat.ColumnCoreSettings.BSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.BSiguHoop.YNUM > 0 Then
                                    btmHoopMark = Format(FileFormat.ColumnCoreSettings.BSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BSiguHoop.YNUM, "00")
                                End If
                            End If
                            If lowerZ > upperZ Or upperZ - lowerZ - hoopPitch < 0.00001 Then
                                lowerOffset = minLowerOffset
                                upperOffset = maxUpperOffset
                                upperLimit = maxUpperLimit
                                lowerLimit = minLowerLimit
                                upperZ = maxZ
                                lowerZ = minZ
                            End If
                            ' Whichever branch ran, the lower level ends as minZ and the lower
                            ' limit as minLowerLimit, while the upper values keep the choice made
                            ' above.
                            lowerLimit = minLowerLimit
                            lowerZ = minZ
                        End If
                    End If

                    ' A lineId 2102 polygon with no footing and no girder gets its base from
                    ' FindNearestSolid. That call receives the base node, 0-by-0 point arrays
                    ' filled by FillPointCoordinates, lowerZ and nearestIdx.
                    If footingIdx = 0 And hasGirder = 0 AndAlso lineId = 2102 Then
                        ReDim ptX(0, 0)
                        ReDim ptY(0, 0)
                        ReDim ptZ(0, 0)
                        ReDim nearX(0, 0)
                        ReDim nearY(0, 0)
                        ReDim nearZ(0, 0)
                        FillPointCoordinates(poly, ptX, ptY, ptZ)
                        FindNearestSolid(poly, bNodeX, bNodeY, bNodeZ, nearX, nearY, nearZ, ptX, ptY, ptZ, lowerZ, nearestIdx)
                    End If

                    ' Bar ends and the base hoop are built only when some lower level was found.
                    ' While lowerZ is still Double.MinValue, this solid's base adds no elements.
                    If lowerZ <> Double.MinValue Then
                        If lowerLimit <> Double.MaxValue Then
                            ' lowerOffset becomes the plain gap between limit and level. For
                            ' example, limit 2480 and level 2400 give 80.
                            lowerOffset = Math.Abs(lowerLimit - lowerZ)
                        End If
                        ' Each bar gets a material lookup using level ccWN, the staFile current at
                        ' this point (which a matched girder may have replaced) and its size
                        ' prefixed with "D". AddColumnGeometry then receives elemCount and elems,
                        ' the footing, base and nearest-solid indexes, the solid's z range,
                        ' lowerZ, colStZ and matValue2.
                        For shukinNo As Integer = 1 To _detailStructure.ShukinN
                            Dim kei As String = RemoveSpaces(_detailStructure.Shukins(shukinNo).Kei)
                            Dim matName As String = ""
                            Dim matKind As Integer = 1
                            Detail3D.SetRebarMaterialData(ccWN, staFile, 0, 0, matKind, matName, matValue1, matValue2, matValue3, matValue4, matValue5, "D" & kei)
                            AddColumnGeometry(poly, shukinNo, det3DRec, baseIdx, footingIdx, nearestIdx, solidMinZ, solidMaxZ, lowerZ, colStZ, _detailStructure.Shukins(shukinNo).Kei, matValue2, elemCount, elems)
                        Next

                        ' For the bottom hoop, FCCHAI rows use BHOOP with its own pitch. Other
                        ' rows try GetSiguHoopInfo with ccWN and flag 1, and fall back to the
                        ' BHOOP size, the bottom mark and the build settings' pitch and material,
                        ' which are passed to FillDetailFields with "B".
                        hoopMate = ""
                        If haiFile = "FCCHAI" Then
                            hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                            hoopMark = btmHoopMark
                            hoopPitch = FileFormat.ColumnCoreSettings.BHOOP.PIT
                        ElseIf Not SetDataClass.GetSiguHoopInfo(ccWN, fgoName, hoopKei, hoopMark, hoopPitch, 1) Then
                            hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.KEI)
                            hoopMark = btmHoopMark
                            hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                            hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                            Call FillDetailFields("B", hoopKei, hoopMark, hoopPitch, hoopMate)
                            If FileFormat.ColumnCoreSettings.BSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.BSiguHoop.YNUM > 0 Then
                                btmHoopMark = Format(FileFormat.ColumnCoreSettings.BSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BSiguHoop.YNUM, "00")
                            End If
                        End If
                        ' hoopDia is recomputed from this hoop size without the 13 fallback, so an
                        ' empty size gives ToLargerBarSize(0).
                        tekMark = Detail3D.SplitNumericSuffix(hoopKei, diaStr)
                        hoopDia = Detail3D.ToLargerBarSize(Val(diaStr))

                        ' The circular base hoop is a single element. Point 1 lies at the column
                        ' line's x and y at lowerZ + hoopPitch, and point 3 is where the line
                        ' meets the level colStZ. Points 2 and 4 carry DY / 2 − _cornerPlate.M in
                        ' x, and PointNum holds the negated pitch.
                        If isCircle Then
                            ' The plane coefficients 0, 0, 1, −colStZ follow the a·x + b·y + c·z +
                            ' d form used for vecD, so they describe the level z = colStZ.
                            CoordTool.CalcCrossLinePlane(colEndX, colEndY, colEndZ, colStX, colStY, colStZ, 0, 0, 1, -colStZ, crossX, crossY, crossZ)
                            elemCount = elemCount + 1
                            ReDim Preserve elems(elemCount)
                            elems(elemCount) = New ColumnElement With {
                                .CCDanmeFlag = 2,
                                .Kind = 13,
                                .TekMark = tekMark,
                                .PIT = CInt(hoopPitch),
                                .Typ = hoopMark,
                                .Thickness = Val(diaStr),
                                .PointNum = CInt(-hoopPitch),
                                .Det3DRec = det3DRec,
                                .ShukinRec = 1,
                                .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag),
                                .Mate = hoopMate}
                            elems(elemCount).Points = New CoordTool.Point3D(8) {}
                            elems(elemCount).Points(1) = New CoordTool.Point3D With {.x = crossX, .y = crossY, .z = lowerZ + hoopPitch}
                            elems(elemCount).Points(2) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                            elems(elemCount).Points(3) = New CoordTool.Point3D With {.x = crossX, .y = crossY, .z = crossZ}
                            elems(elemCount).Points(4) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                            elems(elemCount).Points(5) = New CoordTool.Point3D
                            elems(elemCount).Points(6) = New CoordTool.Point3D
                            elems(elemCount).Points(7) = New CoordTool.Point3D
                            elems(elemCount).Points(8) = New CoordTool.Point3D
                            ' HNum is CountSegments of the height between points 1 and 3 at the
                            ' hoop pitch, minus 1. CInt rounds the pitch to the nearest integer,
                            ' sending halves to the even value.
                            hoopNum = CountSegments(Math.Abs(elems(elemCount).Points(1).z - elems(elemCount).Points(3).z), CInt(hoopPitch)) - 1
                            elems(elemCount).HNum = hoopNum
                        Else
                            ' Each quadrant that receives a corner sets its bit in corners(0).X:
                            ' 1, 2, 4 or 8.
                            corners = New Detail3D.Polygon3DStructure_Dbl(4) {}
                            For shukinNo As Integer = 1 To _detailStructure.ShukinN
                                ' Only bars whose BUI is not −1 and whose DanFlag ends in 00 take
                                ' part. For example, DanFlag 300 passes and 310 does not.
                                If Not (_detailStructure.Shukins(shukinNo).MainOrgDataBui = -1) And _detailStructure.Shukins(shukinNo).MainPointNot Mod 100 = 0 Then
                                    Dim keiStr As String = RemoveSpaces(_detailStructure.Shukins(shukinNo).Kei)
                                    ' The bar's first main point is tested against two planes
                                    ' through the column start, with normals XVec and YVec. The
                                    ' signs give the quadrant: x− and y− give 1, x+ and y− give 2,
                                    ' x+ and y+ give 3, and x− and y+ give 4. A zero on either
                                    ' axis gives 0, and that bar is skipped.
                                    planeDX = -(_detailStructure.XVec.X * colStX + _detailStructure.XVec.Y * colStY + _detailStructure.XVec.Z * colStZ)
                                    distX = CoordTool.PlanePointDist(_detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, planeDX, _detailStructure.Shukins(shukinNo).MainPoints(1).x, _detailStructure.Shukins(shukinNo).MainPoints(1).y, _detailStructure.Shukins(shukinNo).MainPoints(1).z)
                                    planeDY = -(_detailStructure.YVec.X * colStX + _detailStructure.YVec.Y * colStY + _detailStructure.YVec.Z * colStZ)
                                    distY = CoordTool.PlanePointDist(_detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, planeDY, _detailStructure.Shukins(shukinNo).MainPoints(1).x, _detailStructure.Shukins(shukinNo).MainPoints(1).y, _detailStructure.Shukins(shukinNo).MainPoints(1).z)
                                    quadrant = 0
                                    Select Case Math.Sign(distX)
                                        Case -1
                                            Select Case Math.Sign(distY)
                                                Case -1
                                                    quadrant = 1
                                                Case 1
                                                    quadrant = 4
                                            End Select
                                        Case 1
                                            Select Case Math.Sign(distY)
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
                                            ' The shift on each axis is half the bar size plus
                                            ' half the hoop size, with the quadrant's signs, so it
                                            ' points away from both planes. For example, a bar
                                            ' that ToLargerBarSize turns into 25 with hoopDia 13
                                            ' gives 12.5 + 6.5 = 19 on each axis.
                                            distX = -(Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + hoopDia / 2)
                                            distY = -(Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + hoopDia / 2)
                                            corners(0).X = CInt(corners(0).X) Or 1
                                        Case 2
                                            distX = Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + hoopDia / 2
                                            distY = -(Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + hoopDia / 2)
                                            corners(0).X = CInt(corners(0).X) Or 2
                                        Case 3
                                            distX = Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + hoopDia / 2
                                            distY = Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + hoopDia / 2
                                            corners(0).X = CInt(corners(0).X) Or 4
                                        Case 4
                                            distX = -(Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + hoopDia / 2)
                                            distY = Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + hoopDia / 2
                                            corners(0).X = CInt(corners(0).X) Or 8
                                    End Select
                                    ' Both main points are moved by distX along XVec and by distY
                                    ' along YVec. The corner is where the moved bar line meets the
                                    ' level colStZ. A later bar in the same quadrant overwrites an
                                    ' earlier corner.
                                    CoordTool.CalcMove3D(_detailStructure.Shukins(shukinNo).MainPoints(1).x, _detailStructure.Shukins(shukinNo).MainPoints(1).y, _detailStructure.Shukins(shukinNo).MainPoints(1).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, distX, tmpX, tmpY, tmpZ)
                                    CoordTool.CalcMove3D(tmpX, tmpY, tmpZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, distY, startX, startY, startZ)
                                    CoordTool.CalcMove3D(_detailStructure.Shukins(shukinNo).MainPoints(2).x, _detailStructure.Shukins(shukinNo).MainPoints(2).y, _detailStructure.Shukins(shukinNo).MainPoints(2).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, distX, tmpX, tmpY, tmpZ)
                                    CoordTool.CalcMove3D(tmpX, tmpY, tmpZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, distY, endX, endY, endZ)
                                    CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, 0, 0, 1, -colStZ, corners(quadrant).X, corners(quadrant).Y, corners(quadrant).Z)
                                End If
                            Next
                            ' A rectangular base hoop is built only when all four quadrants
                            ' received a corner, since 1 + 2 + 4 + 8 = 15.
                            If CInt(corners(0).X) = 15 Then
                                ' The hoop starts above the footing. With a footing whose
                                ' frame-form Type is above 0, KUIDep (or 100 when KUIDep is 0)
                                ' plus the bottom cover is added; with a footing alone, only the
                                ' cover. Example: lowerZ 0, KUIDep 0 and cover 70 give 170.
                                ' Without a footing, the hoop starts at lowerZ.
                                cornerBaseZ = lowerZ
                                If footingIdx <> 0 And FileFormat.FrameFormSettings.Type > 0 Then
                                    If FileFormat.FrameFormSettings.KUIDep = 0 Then
                                        cornerBaseZ = cornerBaseZ + 100 + FileFormat.FrameFormHatch.Cover.Btm
                                    Else
                                        cornerBaseZ = cornerBaseZ + FileFormat.FrameFormSettings.KUIDep + FileFormat.FrameFormHatch.Cover.Btm
                                    End If
                                ElseIf footingIdx <> 0 Then
                                    cornerBaseZ += FileFormat.FrameFormHatch.Cover.Btm
                                End If
                                ' The element is added only when lowerZ is below colStZ. Points 1
                                ' to 4 are the corners at cornerBaseZ and points 5 to 8 the same
                                ' corners at colStZ.
                                If lowerZ < colStZ Then
                                    elemCount = elemCount + 1
                                    ReDim Preserve elems(elemCount)
                                    elems(elemCount) = New ColumnElement With {
                                        .CCDanmeFlag = 2,
                                        .Kind = 13,
                                        .TekMark = tekMark,
                                        .PIT = CInt(hoopPitch),
                                        .Typ = hoopMark,
                                        .Thickness = Val(diaStr),
                                        .PointNum = 8,
                                        .Det3DRec = det3DRec,
                                        .ShukinRec = 1,
                                        .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag),
                                        .Mate = hoopMate}
                                    elems(elemCount).Points = New CoordTool.Point3D(8) {}
                                    For cornerNo As Integer = 1 To 4
                                        elems(elemCount).Points(cornerNo + 0) = New CoordTool.Point3D With {.x = corners(cornerNo).X, .y = corners(cornerNo).Y, .z = cornerBaseZ}
                                        elems(elemCount).Points(cornerNo + 4) = New CoordTool.Point3D With {.x = corners(cornerNo).X, .y = corners(cornerNo).Y, .z = colStZ}
                                    Next
                                    ' HNum uses the height between points 1 and 5, which is colStZ
                                    ' − cornerBaseZ, counted at the rounded pitch, minus 1.
                                    hoopNum = CountSegments(Math.Abs(elems(elemCount).Points(1).z - elems(elemCount).Points(5).z), CInt(hoopPitch)) - 1
                                    elems(elemCount).HNum = hoopNum
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            '柱頭
            doEnd = False
            ' The head block runs for a single solid or for the last solid. Its resume check uses
            ' the head node's x and y and the level ccbWN.
            If solidNum = 1 Then
                doEnd = True
            ElseIf solidNo = solidNum Then
                doEnd = True
            End If
            If Detail3D.IsAborted And Detail3D.ProgressCountA = tNodeX And Detail3D.ProgressCountB = tNodeY And Detail3D.ProgressCountC = ccbWN Or Not Detail3D.IsAborted Then
                If doEnd Then
                    doEnd = True
                Else
                    doEnd = False
                End If
            Else
                doEnd = False
            End If

            ' The head accumulators mirror the base ones. upperZ, lowerZ, maxZ and minZ are shared
            ' with the base block and are reset here, so base values do not reach the head.
            topUpperOffset = 0
            topUpperLimit = Double.MinValue
            topMinUpperZ = Double.MaxValue
            topMaxUpperOffset = 0
            topMaxUpperLimit = Double.MinValue
            topLowerOffset = 0
            topLowerLimit = Double.MaxValue
            topMaxLowerZ = Double.MinValue
            topMinLowerOffset = 0
            topMinLowerLimit = Double.MaxValue
            upperZ = Double.MaxValue
            lowerZ = Double.MinValue
            maxZ = Double.MinValue
            minZ = Double.MaxValue

            ' lineId 2102 never scans for girders at the head, so its top later falls back to
            ' colEndZ.
            If doEnd AndAlso lineId <> 2102 Then
                '柱頭に取り付く梁
                Dim topGirderStaRec As Integer = 0
                Dim topDirCode As Integer = 0
                For connNo As Integer = 1 To UBound(poly.Connect, 1)
                    ' At the head, Connect entries with BUI 1 are used, and the table match and
                    ' staFile overwrite follow the base rules.
                    If poly.Connect(connNo).BUI = 1 Then
                        Dim connRec As Integer = poly.Connect(connNo).ConnectHaiRec
                        found = False
                        If JobData.PolygonArray(connRec).LineID = CadLineID.RharID Then
                            topGirderStaRec = JobData.PolygonArray(connRec).StaRec
                            topGirderIdx = FindGirderIndex(JobData.PolygonArray(connRec).HaiRec)
                            FileFormat.GirderGroupHatch = JobData.GGhai(topGirderIdx).Clone()
                            Select Case JobData.PolygonArray(connRec).StaFile
                                Case "FGGSTA"
                                    If 0 < topGirderStaRec And topGirderStaRec <= UBound(JobData.FGGSTA, 1) AndAlso JobData.FGGSTA(topGirderStaRec).Fugo = JobData.PolygonArray(connRec).FgoName Then
                                        found = True
                                        FileFormat.GirderGroupSettings = JobData.FGGSTA(topGirderStaRec).Clone()
                                        staFile = "FGGSTA"
                                    End If
                                Case "CFGSTA"
                                    If 0 < topGirderStaRec And topGirderStaRec <= UBound(JobData.CFGSTA, 1) AndAlso JobData.CFGSTA(topGirderStaRec).Fugo = JobData.PolygonArray(connRec).FgoName Then
                                        found = True
                                        FileFormat.GirderGroupSettings = JobData.CFGSTA(topGirderStaRec).Clone()
                                        staFile = "CFGSTA"
                                    End If
                                Case "GGGSTA"
                                    If 0 < topGirderStaRec And topGirderStaRec <= UBound(JobData.GGGSTA, 1) AndAlso JobData.GGGSTA(topGirderStaRec).Fugo = JobData.PolygonArray(connRec).FgoName Then
                                        found = True
                                        FileFormat.GirderGroupSettings = JobData.GGGSTA(topGirderStaRec).Clone()
                                        staFile = "GGGSTA"
                                    End If
                                Case "CGGSTA"
                                    If 0 < topGirderStaRec And topGirderStaRec <= UBound(JobData.CGGSTA, 1) AndAlso JobData.CGGSTA(topGirderStaRec).Fugo = JobData.PolygonArray(connRec).FgoName Then
                                        found = True
                                        FileFormat.GirderGroupSettings = JobData.CGGSTA(topGirderStaRec).Clone()
                                        staFile = "CGGSTA"
                                    End If
                            End Select
                        End If

                        If found Then
                            hasGirder = 1
                            ' The direction is classified from the end point sinE, and the codes
                            ' set axisIndex, girderSide and isPositive in the same way as at the
                            ' base.
                            topDirCode = GetConnectDirection(sinEx, sinEy, topGirderIdx)
                            Select Case topDirCode
                                Case 1
                                    axisIndex = 0
                                    girderSide = 3
                                    isPositive = False
                                Case 2
                                    axisIndex = 0
                                    girderSide = 1
                                    isPositive = True
                                Case 3
                                    axisIndex = 1
                                    girderSide = 3
                                    isPositive = False
                                Case 4
                                    axisIndex = 1
                                    girderSide = 1
                                    isPositive = True
                                Case 5
                                    girderSide = 2
                                    isPositive = True
                            End Select
                            ' _ribPlate is overwritten by the head girder's hatch, so its U value
                            ' now comes from the last matched girder above.
                            _ribPlate.D = CInt(FileFormat.GirderGroupHatch.Kbr.D)
                            _ribPlate.U = CInt(FileFormat.GirderGroupHatch.Kbr.U)
                            _ribPlate.L = CInt(FileFormat.GirderGroupHatch.Kbr.L)
                            _ribPlate.R = CInt(FileFormat.GirderGroupHatch.Kbr.R)
                            _ribPlate.LteiF = FileFormat.GirderGroupHatch.Teichaku.St.Flag
                            _ribPlate.RteiF = FileFormat.GirderGroupHatch.Teichaku.En.Flag
                            For gSolid As Integer = 1 To JobData.PolygonArray(connRec).SolidNum
                                ' The same digit rule applies: a solid is used when the chosen
                                ' side equals the hundreds digit or the tens digit is 1.
                                flagTens = (CInt(JobData.PolygonArray(connRec).Solids(gSolid).PointFlag) Mod 100) \ 10
                                flagHundreds = (CInt(JobData.PolygonArray(connRec).Solids(gSolid).PointFlag) Mod 1000) \ 100
                                targetSide = girderSide
                                If flagTens = 2 Then
                                    If topDirCode = 1 Then
                                        targetSide = 2
                                    ElseIf topDirCode = 2 Then
                                        targetSide = 1
                                    ElseIf topDirCode = 3 Then
                                        targetSide = 2
                                    ElseIf topDirCode = 4 Then
                                        targetSide = 1
                                    End If
                                End If
                                ' As at the base, index 0 is left out of the mean and the copies.
                                pointCount = UBound(JobData.PolygonArray(connRec).Solids(gSolid).Points, 1)
                                If targetSide = flagHundreds Or flagTens = 1 Then
                                    avgCoord = 0
                                    ReDim ptsX(pointCount)
                                    ReDim ptsY(pointCount)
                                    ReDim ptsZ(pointCount)
                                    For ptIdx = 1 To pointCount
                                        If axisIndex = 0 Then
                                            avgCoord += JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).x
                                        Else
                                            avgCoord += JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).y
                                        End If
                                        ptsX(ptIdx) = JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).x
                                        ptsY(ptIdx) = JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).y
                                        ptsZ(ptIdx) = JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).z
                                    Next
                                    avgCoord /= pointCount
                                    For ptIdx = 1 To pointCount
                                        If axisIndex = 0 Then
                                            If isPositive Then
                                                If avgCoord < JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).x Then
                                                    Continue For
                                                End If
                                            Else
                                                If avgCoord > JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).x Then
                                                    Continue For
                                                End If
                                            End If
                                        Else
                                            If isPositive Then
                                                If avgCoord < JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).y Then
                                                    Continue For
                                                End If
                                            Else
                                                If avgCoord > JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).y Then
                                                    Continue For
                                                End If
                                            End If
                                        End If

                                        ' faceZ again passes through GetFaceIntersection with the
                                        ' full column line before the upper and lower groups are
                                        ' compared.
                                        faceZ = JobData.PolygonArray(connRec).Solids(gSolid).Points(ptIdx).z
                                        GetFaceIntersection(sinSx, sinSy, sinSz, sinEx, sinEy, sinEz, ptIdx, ptsX, ptsY, ptsZ, faceZ)
                                        Select Case ptIdx
                                            Case 3, 4, 7, 8
                                                If upperZ > faceZ Then
                                                    upperZ = faceZ
                                                End If
                                            Case 1, 2, 5, 6
                                                If lowerZ < faceZ Then
                                                    lowerZ = faceZ
                                                End If
                                        End Select
                                        If maxZ < faceZ Then
                                            maxZ = faceZ
                                        End If
                                        If minZ > faceZ Then
                                            minZ = faceZ
                                        End If

                                        '梁上端筋の位置
                                        Select Case girderSide
                                            Case 1
                                                offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2)))
                                                If FileFormat.GirderGroupSettings.LTEK.u1futo > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.LTEK.u1hoso > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.LTEK.u2futo > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.LTEK.u2hoso > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                End If
                                            Case 2
                                                offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2)))
                                                If FileFormat.GirderGroupSettings.CTEK.u1futo > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.CTEK.u1hoso > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.CTEK.u2futo > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.CTEK.u2hoso > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                End If
                                            Case 3
                                                offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.RightStiffener.KEI, 2)))
                                                If FileFormat.GirderGroupSettings.RTEK.u1futo > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.RTEK.u1hoso > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.RTEK.u2futo > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.RTEK.u2hoso > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                End If
                                        End Select
                                        offset += _ribPlate.U
                                        ' The results go to the top accumulators: the lowest upper
                                        ' face with the higher limit on ties, plus the highest
                                        ' faceZ − offset overall.
                                        Select Case ptIdx
                                            Case 3, 4, 7, 8
                                                If topMinUpperZ > faceZ Then
                                                    topMinUpperZ = faceZ
                                                    topUpperOffset = offset
                                                    topUpperLimit = faceZ - offset
                                                ElseIf Math.Abs(topMinUpperZ - faceZ) <= 0.000001 Then
                                                    topMinUpperZ = faceZ
                                                    If topUpperLimit < faceZ - offset Then
                                                        topUpperOffset = offset
                                                        topUpperLimit = faceZ - offset
                                                    End If
                                                End If
                                        End Select
                                        If topMaxUpperLimit < faceZ - offset Then
                                            topMaxUpperOffset = offset
                                            topMaxUpperLimit = faceZ - offset
                                        End If

                                        '梁下端筋の位置
                                        Select Case girderSide
                                            Case 1
                                                offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.LeftStiffener.KEI, 2)))
                                                If FileFormat.GirderGroupSettings.LTEK.d1futo > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.LTEK.d1hoso > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.LTEK.d2futo > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.LTEK.d2hoso > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.LTEK.HKEI, 2)) / 2
                                                End If
                                            Case 2
                                                offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.CSTP.KEI, 2)))
                                                If FileFormat.GirderGroupSettings.CTEK.d1futo > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.CTEK.d1hoso > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.CTEK.d2futo > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.CTEK.d2hoso > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.CTEK.HKEI, 2)) / 2
                                                End If
                                            Case 3
                                                offset = Detail3D.ToLargerBarSize(Val(Mid(FileFormat.GirderGroupSettings.RightStiffener.KEI, 2)))
                                                If FileFormat.GirderGroupSettings.RTEK.d1futo > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.RTEK.d1hoso > 0 Then
                                                    offset += Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.RTEK.d2futo > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.FKEI, 2)) / 2
                                                ElseIf FileFormat.GirderGroupSettings.RTEK.d2hoso > 0 Then
                                                    offset = offset + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) + GetRebarDiameter(CInt(Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)))) + Val(Mid(FileFormat.GirderGroupSettings.RTEK.HKEI, 2)) / 2
                                                End If
                                        End Select
                                        ' The head steps use ccbWN rather than ccWN, so a head
                                        ' level above JobData.KijyunKAI takes the normal step even
                                        ' when the base level took the fine step.
                                        If topDirCode = 1 Or topDirCode = 2 Then
                                            If ccbWN <= JobData.KijyunKAI Then
                                                offset += _fineStepX
                                            Else
                                                offset += _stepX
                                            End If
                                        ElseIf ccbWN <= JobData.KijyunKAI Then
                                            offset += _fineStepY
                                        Else
                                            offset += _stepY
                                        End If
                                        ' The highest lower face wins with the smaller limit on
                                        ' ties, and topMinLowerLimit keeps the smallest faceZ +
                                        ' offset overall.
                                        Select Case ptIdx
                                            Case 1, 2, 5, 6
                                                If topMaxLowerZ < faceZ Then
                                                    topMaxLowerZ = faceZ
                                                    topLowerOffset = offset
                                                    topLowerLimit = faceZ + offset
                                                ElseIf Math.Abs(topMaxLowerZ - faceZ) <= 0.000001 Then
                                                    topMaxLowerZ = faceZ
                                                    If topLowerLimit > faceZ + offset Then
                                                        topLowerOffset = offset
                                                        topLowerLimit = faceZ + offset
                                                    End If
                                                End If
                                        End Select
                                        If topMinLowerLimit > faceZ + offset Then
                                            topMinLowerOffset = offset
                                            topMinLowerLimit = faceZ + offset
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    End If
                Next

                ' The head opening is checked with the top hoop data: THOOP for FCCHAI rows,
                ' otherwise GetSiguHoopInfo with ccbWN and flag 0 and the "T" fallback. An
                ' inverted or too-narrow opening is replaced by the full span and the widest top
                ' limits; the lower values are not reset afterwards.
                If Not (upperZ = Double.MaxValue) And Not (lowerZ = Double.MinValue) Then
                    hoopMate = ""
                    If haiFile = "FCCHAI" Then
                        hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                        hoopMark = topHoopMark
                        hoopPitch = FileFormat.ColumnCoreSettings.THOOP.PIT
                    ElseIf Not SetDataClass.GetSiguHoopInfo(ccbWN, fgoName, hoopKei, hoopMark, hoopPitch, 0) Then
                        hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                        hoopMark = topHoopMark
                        hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                        hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                        Call FillDetailFields("T", hoopKei, hoopMark, hoopPitch, hoopMate)
                        If FileFormat.ColumnCoreSettings.TSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.TSiguHoop.YNUM > 0 Then
                            topHoopMark = Format(FileFormat.ColumnCoreSettings.TSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.TSiguHoop.YNUM, "00")
                        End If
                    End If
                    If lowerZ > upperZ Or upperZ - lowerZ - hoopPitch < 0.00001 Then
                        topLowerOffset = topMinLowerOffset
                        topUpperOffset = topMaxUpperOffset
                        topUpperLimit = topMaxUpperLimit
                        topLowerLimit = topMinLowerLimit
                        upperZ = maxZ
                        lowerZ = minZ
                    End If
                End If
            End If

            ' Side 1 looks for a polygon linked above, with the same lineId rule as at the base.
            If lineId = 2102 Then
                linkedPoly = 0
            Else
                linkedPoly = FindConnectedPolygon(2302, poly, 1, "CCCHAI")
            End If

            ' With a column linked above, the head hoop and bar ends are not built in this method.
            ' Both bar lists, the levels and all four offsets go to BuildColumnHoops, and elems
            ' is written afterwards.
            If linkedPoly <> 0 Then
                '上階の柱と接続
                upperIndex = linkedPoly
                ' Both levels must be known. Each limit then becomes a distance: upperZ 3000 with
                ' topUpperLimit 2920 gives topUpperOffset 80, and lowerZ 2400 with topLowerLimit
                ' 2480 gives topLowerOffset 80.
                If Not (upperZ = Double.MaxValue) And Not (lowerZ = Double.MinValue) Then
                    If topUpperLimit <> Double.MaxValue Then
                        topUpperOffset = Math.Abs(upperZ - topUpperLimit)
                    End If
                    If topLowerLimit <> Double.MinValue Then
                        topLowerOffset = Math.Abs(lowerZ - topLowerLimit)
                    End If
                    upperDet3DRec = JobData.PolygonArray(linkedPoly).Det3DRec
                    ' isCircle is replaced by the upper record's SectionShape (1 gives True), so
                    ' the header of the upper list describes the polygon above.
                    isCircle = False
                    If JobData.DetailArray(upperDet3DRec).SectionShape = 1 Then
                        isCircle = True
                    End If
                    ' The upper bar list is built from the linked polygon's detail record, with
                    ' the same header entry and zero-vector rule, using that record's XVec, YVec
                    ' and StPos.
                    ReDim upperRebars(0)
                    upperRebars(0) = New RebarSegment(CDbl(isCircle), 0.0, 0.0)
                    For shukinNo As Integer = 1 To JobData.DetailArray(upperDet3DRec).ShukinN
                        Dim newIdx As Integer = UBound(upperRebars, 1) + 1
                        ReDim Preserve upperRebars(newIdx)
                        Dim kei As String = RemoveSpaces(JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).Kei)
                        upperRebars(newIdx) = New RebarSegment With {
                            .Sx = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainPoints(1).x,
                            .Sy = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainPoints(1).y,
                            .Sz = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainPoints(1).z,
                            .Ex = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainPoints(2).x,
                            .Ey = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainPoints(2).y,
                            .Ez = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainPoints(2).z,
                            .Vx = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainVecX,
                            .Vy = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainVecY,
                            .Vz = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainVecZ,
                            .BUI = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainOrgDataBui,
                            .Rot = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainOrgDataRot,
                            .DanFlag = JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainPointNot,
                            .KEI = kei,
                            .Det3DRec = upperDet3DRec,
                            .Rec = shukinNo,
                            .ShukinNo = CInt(JobData.DetailArray(upperDet3DRec).Shukins(shukinNo).MainPointFlag)}
                        upperDanFlag = upperRebars(newIdx).DanFlag
                        If Math.Abs(upperRebars(newIdx).Vx) < 0.00001 And Math.Abs(upperRebars(newIdx).Vy) < 0.00001 And Math.Abs(upperRebars(newIdx).Vz) < 0.00001 Then
                            Select Case (upperDanFlag Mod 100) \ 10
                                Case 1
                                    vecD = -(JobData.DetailArray(upperDet3DRec).XVec.X * JobData.DetailArray(upperDet3DRec).StPos.X + JobData.DetailArray(upperDet3DRec).XVec.Y * JobData.DetailArray(upperDet3DRec).StPos.Y + JobData.DetailArray(upperDet3DRec).XVec.Z * JobData.DetailArray(upperDet3DRec).StPos.Z)
                                    Select Case Math.Sign(CoordTool.PlanePointDist(JobData.DetailArray(upperDet3DRec).XVec.X, JobData.DetailArray(upperDet3DRec).XVec.Y, JobData.DetailArray(upperDet3DRec).XVec.Z, vecD, upperRebars(newIdx).Sx, upperRebars(newIdx).Sy, upperRebars(newIdx).Sz))
                                        Case -1
                                            upperRebars(newIdx).Vx = JobData.DetailArray(upperDet3DRec).XVec.X
                                            upperRebars(newIdx).Vy = JobData.DetailArray(upperDet3DRec).XVec.Y
                                            upperRebars(newIdx).Vz = JobData.DetailArray(upperDet3DRec).XVec.Z
                                        Case 1
                                            upperRebars(newIdx).Vx = -JobData.DetailArray(upperDet3DRec).XVec.X
                                            upperRebars(newIdx).Vy = -JobData.DetailArray(upperDet3DRec).XVec.Y
                                            upperRebars(newIdx).Vz = -JobData.DetailArray(upperDet3DRec).XVec.Z
                                    End Select
                                Case 2
                                    vecD = -(JobData.DetailArray(upperDet3DRec).YVec.X * JobData.DetailArray(upperDet3DRec).StPos.X + JobData.DetailArray(upperDet3DRec).YVec.Y * JobData.DetailArray(upperDet3DRec).StPos.Y + JobData.DetailArray(upperDet3DRec).YVec.Z * JobData.DetailArray(upperDet3DRec).StPos.Z)
                                    Select Case Math.Sign(CoordTool.PlanePointDist(JobData.DetailArray(upperDet3DRec).YVec.X, JobData.DetailArray(upperDet3DRec).YVec.Y, JobData.DetailArray(upperDet3DRec).YVec.Z, vecD, upperRebars(newIdx).Sx, upperRebars(newIdx).Sy, upperRebars(newIdx).Sz))
                                        Case -1
                                            upperRebars(newIdx).Vx = JobData.DetailArray(upperDet3DRec).YVec.X
                                            upperRebars(newIdx).Vy = JobData.DetailArray(upperDet3DRec).YVec.Y
                                            upperRebars(newIdx).Vz = JobData.DetailArray(upperDet3DRec).YVec.Z
                                        Case 1
                                            upperRebars(newIdx).Vx = -JobData.DetailArray(upperDet3DRec).YVec.X
                                            upperRebars(newIdx).Vy = -JobData.DetailArray(upperDet3DRec).YVec.Y
                                            upperRebars(newIdx).Vz = -JobData.DetailArray(upperDet3DRec).YVec.Z
                                    End Select
                            End Select
                        End If
                    Next
                    ' BuildColumnHoops receives both bar lists, the base node, the upper detail
                    ' record, the head opening, the segment ends, −1 and the four offsets. It also
                    ' receives elemCount and elems, which the write step below sends out.
                    BuildColumnHoops(poly, upperDet3DRec, haiFile, rebars, upperRebars, elemCount, elems, bNodeX, bNodeY, bNodeZ, fgoName, staFile, polyIndex, upperIndex, upperZ, lowerZ, Val(hoopDia), colEndX, colEndY, colEndZ, colStX, colStY, colStZ, -1, upperOffset, lowerOffset, topUpperOffset, topLowerOffset)
                End If
            Else
                ' With no polygon above, the top is the segment end colEndZ when no upper face was
                ' found. If any girder point was seen at the head, the top becomes the highest one
                ' (maxZ), with the widest top limit and its offset.
                If upperZ = Double.MaxValue Then
                    upperZ = colEndZ
                End If
                If maxZ <> Double.MinValue Then
                    upperZ = maxZ
                    topUpperOffset = topMaxUpperOffset
                    topUpperLimit = topMaxUpperLimit
                End If
                ' Three levels are measured down from the top using the shared _innerOffset,
                ' _outerOffset and _baseOffset, and maxZ is reused as the level where the head
                ' hoop stops. Example: top 3000 with _outerOffset 50 gives maxZ 2950.
                innerZ = upperZ - _innerOffset
                maxZ = upperZ - _outerOffset
                baseZ = upperZ - _baseOffset
                If hookFlag = 1 Then
                    hookUp = True
                Else
                    hookUp = False
                End If
                ' Each bar gets its head segments from AddColumnSegments, using innerZ, baseZ,
                ' hookUp, both hook settings and the hoop size held at this point.
                For shukinNo As Integer = 1 To _detailStructure.ShukinN
                    AddColumnSegments(haiFile, shukinNo, hookUp, fcHook, ccHook, innerZ, baseZ, hoopKei, det3DRec, elemCount, elems)
                Next

                ' The head hoop data is chosen here with ccWN and flag 0. FCCHAI rows use THOOP
                ' with its own pitch.
                hoopMate = ""
                If haiFile = "FCCHAI" Then
                    hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                    hoopMark = topHoopMark
                    hoopPitch = FileFormat.ColumnCoreSettings.THOOP.PIT
                ElseIf Not SetDataClass.GetSiguHoopInfo(ccWN, fgoName, hoopKei, hoopMark, hoopPitch, 0) Then
                    hoopKei = RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                    hoopMark = topHoopMark
                    hoopPitch = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                    hoopMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                    Call FillDetailFields("T", hoopKei, hoopMark, hoopPitch, hoopMate)
                    If FileFormat.ColumnCoreSettings.TSiguHoop.XNUM > 0 And FileFormat.ColumnCoreSettings.TSiguHoop.YNUM > 0 Then
                        topHoopMark = Format(FileFormat.ColumnCoreSettings.TSiguHoop.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.TSiguHoop.YNUM, "00")
                    End If
                End If
                tekMark = Detail3D.SplitNumericSuffix(hoopKei, diaStr)
                hoopDia = Detail3D.ToLargerBarSize(Val(diaStr))

                ' For the circular head hoop, point 1 is where the column line meets the level
                ' maxZ and point 3 is the segment end colEnd. Both hookFlag branches use that same
                ' level.
                If isCircle Then
                    If hookFlag <> 0 Then
                        CoordTool.CalcCrossLinePlane(colEndX, colEndY, colEndZ, colStX, colStY, colStZ, 0, 0, 1, -maxZ, crossX, crossY, crossZ)
                    Else
                        CoordTool.CalcCrossLinePlane(colEndX, colEndY, colEndZ, colStX, colStY, colStZ, 0, 0, 1, -maxZ, crossX, crossY, crossZ)
                    End If
                    elemCount = elemCount + 1
                    ReDim Preserve elems(elemCount)
                    elems(elemCount) = New ColumnElement With {
                        .CCDanmeFlag = 1,
                        .Kind = 13,
                        .TekMark = tekMark,
                        .PIT = CInt(hoopPitch),
                        .Typ = hoopMark,
                        .Thickness = Val(diaStr),
                        .PointNum = CInt(-hoopPitch),
                        .Det3DRec = det3DRec,
                        .ShukinRec = 1,
                        .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag),
                        .Mate = hoopMate}
                    elems(elemCount).Points = New CoordTool.Point3D(8) {}
                    elems(elemCount).Points(1) = New CoordTool.Point3D With {.x = crossX, .y = crossY, .z = crossZ}
                    elems(elemCount).Points(2) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                    elems(elemCount).Points(3) = New CoordTool.Point3D With {.x = colEndX, .y = colEndY, .z = colEndZ}
                    elems(elemCount).Points(4) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
                    elems(elemCount).Points(5) = New CoordTool.Point3D
                    elems(elemCount).Points(6) = New CoordTool.Point3D
                    elems(elemCount).Points(7) = New CoordTool.Point3D
                    elems(elemCount).Points(8) = New CoordTool.Point3D
                    hoopNum = CountSegments(Math.Abs(elems(elemCount).Points(1).z - elems(elemCount).Points(3).z), CInt(hoopPitch)) - 1
                    elems(elemCount).HNum = hoopNum
                Else
                    ' The head hoop pairs each quadrant's corner at a bar point with its corner at
                    ' the level maxZ.
                    cornerPairs = New Detail3D.Polygon3DStructure_Dbl(4, 1) {}
                    For shukinNo As Integer = 1 To _detailStructure.ShukinN
                        Dim keiStr As String = RemoveSpaces(_detailStructure.Shukins(shukinNo).Kei)
                        ' Every consecutive pair of main points is tried, for bars whose BUI is
                        ' not 1 and whose DanFlag ends in 00. The quadrant comes from the first
                        ' point of the pair, and a later pair or bar in the same quadrant
                        ' overwrites the stored one.
                        For mainPt As Integer = 1 To _detailStructure.Shukins(shukinNo).MainPointNum - 1
                            If Not (_detailStructure.Shukins(shukinNo).MainOrgDataBui = 1) And _detailStructure.Shukins(shukinNo).MainPointNot Mod 100 = 0 Then
                                planeDX = -(_detailStructure.XVec.X * colStX + _detailStructure.XVec.Y * colStY + _detailStructure.XVec.Z * colStZ)
                                distX = CoordTool.PlanePointDist(_detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, planeDX, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).x, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).y, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).z)
                                planeDY = -(_detailStructure.YVec.X * colStX + _detailStructure.YVec.Y * colStY + _detailStructure.YVec.Z * colStZ)
                                distY = CoordTool.PlanePointDist(_detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, planeDY, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).x, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).y, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).z)
                                quadrant = 0
                                Select Case Math.Sign(distX)
                                    Case -1
                                        Select Case Math.Sign(distY)
                                            Case -1
                                                quadrant = 1
                                            Case 1
                                                quadrant = 4
                                        End Select
                                    Case 1
                                        Select Case Math.Sign(distY)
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
                                        ' The corner shift is half the bar size plus half the hoop
                                        ' size, with the quadrant's signs, as at the base.
                                        distX = -(Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + Val(hoopDia) / 2)
                                        distY = -(Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + Val(hoopDia) / 2)
                                        cornerPairs(0, 0).X = CInt(cornerPairs(0, 0).X) Or 1
                                    Case 2
                                        distX = Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + Val(hoopDia) / 2
                                        distY = -(Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + Val(hoopDia) / 2)
                                        cornerPairs(0, 0).X = CInt(cornerPairs(0, 0).X) Or 2
                                    Case 3
                                        distX = Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + Val(hoopDia) / 2
                                        distY = Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + Val(hoopDia) / 2
                                        cornerPairs(0, 0).X = CInt(cornerPairs(0, 0).X) Or 4
                                    Case 4
                                        distX = -(Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + Val(hoopDia) / 2)
                                        distY = Detail3D.ToLargerBarSize(Val(keiStr)) / 2 + Val(hoopDia) / 2
                                        cornerPairs(0, 0).X = CInt(cornerPairs(0, 0).X) Or 8
                                End Select
                                ' BUI −1 keeps the pair's order, with the start at point mainPt
                                ' and the direction point at mainPt + 1; any other BUI swaps them.
                                ' Either way, the end is where the start–direction line meets the
                                ' level maxZ.
                                Dim bui As Integer = _detailStructure.Shukins(shukinNo).MainOrgDataBui
                                If bui = -1 Then
                                    CoordTool.CalcMove3D(_detailStructure.Shukins(shukinNo).MainPoints(mainPt).x, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).y, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, distX, tmpX, tmpY, tmpZ)
                                    CoordTool.CalcMove3D(tmpX, tmpY, tmpZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, distY, startX, startY, startZ)
                                    CoordTool.CalcMove3D(_detailStructure.Shukins(shukinNo).MainPoints(mainPt + 1).x, _detailStructure.Shukins(shukinNo).MainPoints(mainPt + 1).y, _detailStructure.Shukins(shukinNo).MainPoints(mainPt + 1).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, distX, tmpX, tmpY, tmpZ)
                                    CoordTool.CalcMove3D(tmpX, tmpY, tmpZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, distY, midX, midY, midZ)
                                Else
                                    CoordTool.CalcMove3D(_detailStructure.Shukins(shukinNo).MainPoints(mainPt + 1).x, _detailStructure.Shukins(shukinNo).MainPoints(mainPt + 1).y, _detailStructure.Shukins(shukinNo).MainPoints(mainPt + 1).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, distX, tmpX, tmpY, tmpZ)
                                    CoordTool.CalcMove3D(tmpX, tmpY, tmpZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, distY, startX, startY, startZ)
                                    CoordTool.CalcMove3D(_detailStructure.Shukins(shukinNo).MainPoints(mainPt).x, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).y, _detailStructure.Shukins(shukinNo).MainPoints(mainPt).z, 0, 0, 0, _detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, distX, tmpX, tmpY, tmpZ)
                                    CoordTool.CalcMove3D(tmpX, tmpY, tmpZ, 0, 0, 0, _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, distY, midX, midY, midZ)
                                End If
                                If hookFlag <> 0 Then
                                    CoordTool.CalcCrossLinePlane(startX, startY, startZ, midX, midY, midZ, 0, 0, 1, -maxZ, endX, endY, endZ)
                                Else
                                    CoordTool.CalcCrossLinePlane(startX, startY, startZ, midX, midY, midZ, 0, 0, 1, -maxZ, endX, endY, endZ)
                                End If
                                cornerPairs(quadrant, 0).X = startX
                                cornerPairs(quadrant, 0).Y = startY
                                cornerPairs(quadrant, 0).Z = startZ
                                cornerPairs(quadrant, 1).X = endX
                                cornerPairs(quadrant, 1).Y = endY
                                cornerPairs(quadrant, 1).Z = endZ
                            End If
                        Next
                    Next
                    ' All four quadrants must be filled (15). Points 1 to 4 are the starts and
                    ' points 5 to 8 the ends, and HNum uses the height between points 1 and 5.
                    If CInt(cornerPairs(0, 0).X) = 15 Then
                        elemCount = elemCount + 1
                        ReDim Preserve elems(elemCount)
                        elems(elemCount) = New ColumnElement With {
                            .CCDanmeFlag = 1,
                            .Kind = 13,
                            .TekMark = tekMark,
                            .PIT = CInt(hoopPitch),
                            .Typ = hoopMark,
                            .Thickness = Val(diaStr),
                            .PointNum = 8,
                            .Det3DRec = det3DRec,
                            .ShukinRec = 1,
                            .ShukinNo = CInt(_detailStructure.Shukins(1).MainPointFlag),
                            .Mate = hoopMate}
                        elems(elemCount).Points = New CoordTool.Point3D(8) {}
                        Dim pairIdx As Integer
                        For cornerNo As Integer = 1 To 4
                            pairIdx = 0
                            elems(elemCount).Points(cornerNo + 0) = New CoordTool.Point3D With {.x = cornerPairs(cornerNo, pairIdx).X, .y = cornerPairs(cornerNo, pairIdx).Y, .z = cornerPairs(cornerNo, pairIdx).Z}
                            pairIdx = 1
                            elems(elemCount).Points(cornerNo + 4) = New CoordTool.Point3D With {.x = cornerPairs(cornerNo, pairIdx).X, .y = cornerPairs(cornerNo, pairIdx).Y, .z = cornerPairs(cornerNo, pairIdx).Z}
                        Next
                        hoopNum = CountSegments(Math.Abs(elems(elemCount).Points(1).z - elems(elemCount).Points(5).z), CInt(hoopPitch)) - 1
                        elems(elemCount).HNum = hoopNum
                    End If
                End If
            End If

            ' The elements collected for this solid are written once and the array is then reset,
            ' including after BuildColumnHoops. nutFlag is 1 only when PlateNutUse is 2.
            If UBound(elems, 1) > 0 Then
                Dim nutFlag As Double = 1
                If JobData.BuildSettings.PlateNutUse <> 2 Then
                    nutFlag = 0
                End If
                WriteDetailRecords(1, elems, nutFlag)
                ReDim elems(0)
            End If
        Next

        ' This is reached after every solid has been processed, even when no solid produced an
        ' element.
        BuildRebarDetails = True
    End Function
End Class
End Namespace
