' Builds the 3D bar, lap, anchorage and hoop elements where a column's upper and lower bar sets
' meet, appending them to the caller's elements array and returning False only when the core nodes
' of an end polygon cannot be resolved. BuildColumnHoops first reads the two end polygons, the two
' end frames and the hoop size and pitch. It then turns the accepted top and bottom bars into
' CTeityaku records, each holding a position, an extension vector and a local frame. It pairs top
' bars with bottom bars, first by index and then by matching flags and smallest sideways offset,
' and passes pairs to AddHoopElements or draws lap segments itself. Leftover bars get straight,
' plate or bent anchorages, with Tkei set to 0 to mark a bar as used, while points cut from
' flagged bars collect in UPHOOP and decide the shape of the final hoop element. Shared state in
' FileFormat, _cornerPlate and JobData is read throughout and also written.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class DetailColumn

    ''' <summary>
    ''' Element 0 of topBars and bottomBars is read only for its Sx, which picks between handling an
    ''' end from its polygon and handling it from its own bar data; real bars start at index 1.
    ''' hoopSize, startZ and endZ are ByVal, so the values recomputed below stay local, while
    ''' elements and elemIndex are ByRef and grow through ReDim Preserve as elements are appended.
    ''' The result is False only when the RhasID branch cannot resolve both core nodes of an end
    ''' polygon; every other path reaches the final True.
    ''' </summary>
    Private Shared Function BuildColumnHoops(ByRef column As FileFormat.Polygon3DArrayxStructure, ByVal kindCode As Integer, _
                ByVal memberType As String, _
                ByVal topBars() As RebarSegment, ByVal bottomBars() As RebarSegment, _
                ByRef elemIndex As Integer, ByRef elements() As ColumnElement, _
                ByVal index1 As Integer, _
                ByVal index2 As Integer, ByVal gradeNo As Integer, _
                ByVal floorName As String, _
                ByVal gradeName As String, _
                ByVal topIndex As Integer, _
                ByVal bottomIndex As Integer, _
                ByVal topZ As Double, _
                ByVal bottomZ As Double, ByVal hoopSize As Double, _
                ByVal startX As Double, ByVal startY As Double, _
                ByVal startZ As Double, _
                ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, _
                ByVal partCode As Integer, _
                ByVal anchorLen1 As Double, ByVal anchorLen2 As Double, _
                ByVal lapLen1 As Double, ByVal lapLen2 As Double) As Boolean

        ' The s set describes the lower core node and the e set the upper one; in the RhasID
        ' branch the swap below enforces sLevel <= eLevel, and hoopLevel takes sLevel for the hoop
        ' lookups by GetSiguHoopInfo.
        Dim sDanmexg, sDanmeyg, sLevel As Integer
        Dim eDanmexg, eDanmeyg, eLevel As Integer
        Dim hoopLevel As Integer
        ' GetNodeCoordinates fills these three texts; they are cleared before each call because
        ' consecutive calls share them.
        Dim nodeText1, nodeText2, nodeText3 As String

        Dim tg, tw, tnen As Double
        Dim imgLen, tnLen, ansLen As Double
        Dim img As Integer
        Dim flagA, flagB As Integer

        Dim vx, vy, vz As Double
        Dim cvx, cvy, cvz As Double

        ' Index 0 of both arrays holds no bar: its Qmat is an end frame whose third row later
        ' serves as a cutting plane and whose inverse maps hoop corners back to world space. Bar
        ' records are appended from index 1, so UBound equals the number of accepted bars.
        Dim CTeityaku(0) As CTeityakuStructure, OtherCTeityaku(0) As CTeityakuStructure
        ' UPHOOP(0, side).x is a counter of stored points for that side, and entries 1 to 8 hold
        ' each point with its bar size as text in k. Side 0 points are cut with the CTeityaku(0)
        ' plane and side 1 points with the OtherCTeityaku(0) plane; the array has room for eight
        ' points per side.
        Dim UPHOOP(8, 1) As HoopStructure
        ' ComputeFacePlanes fills bd1 only when topBars(0).Sx is 0 and bd2 only when
        ' bottomBars(0).Sx is 0; IsPointInsidePlanes reads them in the anchorage passes.
        Dim bd1 As New PlaneCoefficients, bd2 As New PlaneCoefficients

        Dim sHoopKei, eHoopKei, sMate As String
        Dim Hoop_Nissu As Double
        Dim tWTemp, TCode As String

        Dim TountaSdn, TOSINO, newIndex As Integer
        Dim KKflag As Boolean
        Dim danText As String
        Dim iShukinNo As Integer

        Dim cpn() As String
        Dim cpn2() As Integer
        Dim MKC As Boolean
        Dim k, n As Integer
        Dim pairText, otherText As String
        Dim pairImg, otherImg As Integer
        Dim pairLen, otherLen As Double

        Dim matText As String
        Dim matVal1, anchorFactor, matVal3, matVal4, matVal5 As Double
        Dim hookType, lenA, lenB, jointType As Integer
        Dim jointLen, vecZ As Double
        Dim lapX1, lapY1, lapZ1, lapX2, lapY2, lapZ2 As Double
        Dim extX, extY, extZ As Double
        Dim mainX, mainY, mainZ As Double
        Dim shukinRec, detRec As Integer

        Dim mate As Integer
        Dim skip, straight As Boolean
        Dim anchorLen, baseX, baseY, baseZ, tipX, tipY, tipZ As Double
        Dim p1x, p1y, p1z, p2x, p2y, p2z, p3x, p3y, p3z As Double
        Dim o1x, o1y, o1z, o2x, o2y, o2z, o3x, o3y, o3z, o4x, o4y, o4z As Double
        Dim offset, planeD, rise As Double
        Dim hundreds, tens, ones, teichakuKind As Integer
        Dim barSize, devLen, depth, plateZ As Double
        Dim plateNo As Integer
        Dim plateSize, plateW, plateH, plateZ1, plateZ2, plateT As Double
        Dim centerX, centerY, centerZ As Double
        Dim arcX, arcY, arcZ As Double
        Dim axisX, axisY, axisZ, upX, upY, upZ, sideX, sideY, sideZ As Double
        Dim uvnMat(,) As Double
        Dim startAngle, endAngle, sweep, minTail As Double
        Dim bendR As Double
        Dim pn As Integer

        Dim CMFLAG, IcNum, MNum, topPC As Integer
        Dim tx, ty, tz As Double
        Dim hx, hy, hz As Double
        Dim LAWP, LAPU, corner, hoopSide, ptIdx, lowIdx, highIdx As Integer
        Dim invMat(,) As Double
        Dim originX, originY, originZ As Double
        Dim lx1, ly1, lz1, lx2, ly2, lz2 As Double
        Dim pa, pb, pc, pd As Double

        ' nbdou runs parallel to CTeityaku and keeps each top bar's DanFlag as a whole integer for
        ' the digit split in the top anchorage pass; only the top-bar loop extends it, so bottom
        ' records have no digit code.
        Dim nbdou(0) As Integer

        matText = ""

        ' Qmat is sized 0 to 4 in both dimensions so the reads Qmat(3, 1) to Qmat(3, 4) below stay
        ' inside the array.
        CTeityaku(0).Qmat = New Double(4, 4) {}
        OtherCTeityaku(0).Qmat = New Double(4, 4) {}

        ' Each key joins the two-digit X count, the two-digit Y count and the type with spaces
        ' removed, so XNUM 2 and YNUM 3 give the prefix 0203. The BHOOP key is the fallback type
        ' only in the branch where the top side has four cut points; the THOOP key serves every
        ' other fallback.
        Dim BaseNHoopSAKI As String = Format(FileFormat.ColumnCoreSettings.BHOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.BHOOP.YNUM, "00") & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BHOOP.TYPS)
        Dim BaseNHoopATO As String = Format(FileFormat.ColumnCoreSettings.THOOP.XNUM, "00") & Format(FileFormat.ColumnCoreSettings.THOOP.YNUM, "00") & SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.TYPS)

        ' When element 0 of topBars has Sx = 0, the top end is described from
        ' JobData.PolygonArray(topIndex): its hatch record supplies the values copied into
        ' _cornerPlate, its node supplies hoopLevel, and its faces fill bd1.
        If topBars(0).Sx = 0 Then
            Select Case JobData.PolygonArray(topIndex).LineID
                Case CadLineID.FhasID
                    ' The foundation branch looks up one node only; when it is not found nothing
                    ' fails, hoopLevel keeps its earlier value and the local startZ and endZ are
                    ' left as passed.
                    FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(JobData.PolygonArray(topIndex).HaiRec)
                    _cornerPlate.D = FileFormat.FoundationCoreHatch.Kbr.D
                    _cornerPlate.U = FileFormat.FoundationCoreHatch.Kbr.U
                    _cornerPlate.L = FileFormat.FoundationCoreHatch.Kbr.L
                    _cornerPlate.R = FileFormat.FoundationCoreHatch.Kbr.R
                    _cornerPlate.M = FileFormat.FoundationCoreHatch.Kbr.M
                    Dim BNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.FoundationCoreHatch.NodeID)
                    nodeText1 = "" : nodeText2 = "" : nodeText3 = ""
                    ' On success GetZRange overwrites the local startZ and endZ from the polygon,
                    ' and these later place the hoop axis in the first hoop branch.
                    If CalcSub.GetNodeCoordinates(BNode, sDanmexg, sDanmeyg, sLevel, nodeText1, nodeText2, nodeText3) Then
                        hoopLevel = sLevel
                        GetZRange(JobData.PolygonArray(topIndex), startZ, endZ)
                    End If
                Case CadLineID.RhasID
                    ' The column branch needs both the bottom and the top node of the hatch
                    ' record.
                    FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(JobData.PolygonArray(topIndex).HaiRec)
                    _cornerPlate.D = FileFormat.ColumnCoreHatch.Kbr.D
                    _cornerPlate.U = FileFormat.ColumnCoreHatch.Kbr.U
                    _cornerPlate.L = FileFormat.ColumnCoreHatch.Kbr.L
                    _cornerPlate.R = FileFormat.ColumnCoreHatch.Kbr.R
                    _cornerPlate.M = FileFormat.ColumnCoreHatch.Kbr.M
                    Dim BoTNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                    Dim ToPNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
                    Dim nodesFound As Boolean = True
                    nodeText1 = "" : nodeText2 = "" : nodeText3 = ""
                    If Not CalcSub.GetNodeCoordinates(BoTNode, sDanmexg, sDanmeyg, sLevel, nodeText1, nodeText2, nodeText3) Then
                        nodesFound = False
                    End If
                    nodeText1 = "" : nodeText2 = "" : nodeText3 = ""
                    If Not CalcSub.GetNodeCoordinates(ToPNode, eDanmexg, eDanmeyg, eLevel, nodeText1, nodeText2, nodeText3) Then
                        nodesFound = False
                    End If
                    ' A missing node on either end ends the method with False before any element
                    ' has been appended.
                    If Not nodesFound Then
                        BuildColumnHoops = False
                        Exit Function
                    End If
                    ' Levels are put in ascending order with their grid indices, so levels 5 and 3
                    ' are swapped to give sLevel 3 and eLevel 5 and hoopLevel becomes 3.
                    If sLevel > eLevel Then
                        CoordTool.SwapValue(sDanmexg, eDanmexg)
                        CoordTool.SwapValue(sDanmeyg, eDanmeyg)
                        CoordTool.SwapValue(sLevel, eLevel)
                    End If
                    hoopLevel = sLevel
            End Select
            ' bd1 is read by IsPointInsidePlanes in the bottom-bar anchorage pass.
            ComputeFacePlanes(topIndex, bd1)
        End If
        ' The bottom end repeats the same steps; because both blocks write the same s and e
        ' variables and _cornerPlate, the bottom polygon's values remain when both ends take this
        ' path.
        If bottomBars(0).Sx = 0 Then
            Select Case JobData.PolygonArray(bottomIndex).LineID
                Case CadLineID.FhasID
                    FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(JobData.PolygonArray(bottomIndex).HaiRec)
                    _cornerPlate.D = FileFormat.FoundationCoreHatch.Kbr.D
                    _cornerPlate.U = FileFormat.FoundationCoreHatch.Kbr.U
                    _cornerPlate.L = FileFormat.FoundationCoreHatch.Kbr.L
                    _cornerPlate.R = FileFormat.FoundationCoreHatch.Kbr.R
                    _cornerPlate.M = FileFormat.FoundationCoreHatch.Kbr.M
                    Dim BNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.FoundationCoreHatch.NodeID)
                    nodeText1 = "" : nodeText2 = "" : nodeText3 = ""
                    If CalcSub.GetNodeCoordinates(BNode, sDanmexg, sDanmeyg, sLevel, nodeText1, nodeText2, nodeText3) Then
                        hoopLevel = sLevel
                        GetZRange(JobData.PolygonArray(bottomIndex), startZ, endZ)
                    End If
                Case CadLineID.RhasID
                    FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(JobData.PolygonArray(bottomIndex).HaiRec)
                    _cornerPlate.D = FileFormat.ColumnCoreHatch.Kbr.D
                    _cornerPlate.U = FileFormat.ColumnCoreHatch.Kbr.U
                    _cornerPlate.L = FileFormat.ColumnCoreHatch.Kbr.L
                    _cornerPlate.R = FileFormat.ColumnCoreHatch.Kbr.R
                    _cornerPlate.M = FileFormat.ColumnCoreHatch.Kbr.M
                    Dim BoTNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                    Dim ToPNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
                    Dim nodesFound As Boolean = True
                    nodeText1 = "" : nodeText2 = "" : nodeText3 = ""
                    If Not CalcSub.GetNodeCoordinates(BoTNode, sDanmexg, sDanmeyg, sLevel, nodeText1, nodeText2, nodeText3) Then
                        nodesFound = False
                    End If
                    nodeText1 = "" : nodeText2 = "" : nodeText3 = ""
                    If Not CalcSub.GetNodeCoordinates(ToPNode, eDanmexg, eDanmeyg, eLevel, nodeText1, nodeText2, nodeText3) Then
                        nodesFound = False
                    End If
                    If Not nodesFound Then
                        BuildColumnHoops = False
                        Exit Function
                    End If

                    If sLevel > eLevel Then
                        CoordTool.SwapValue(sDanmexg, eDanmexg)
                        CoordTool.SwapValue(sDanmeyg, eDanmeyg)
                        CoordTool.SwapValue(sLevel, eLevel)
                    End If
                    hoopLevel = sLevel
            End Select
            ' bd2 is read by IsPointInsidePlanes in the top-bar anchorage pass.
            ComputeFacePlanes(bottomIndex, bd2)
        End If

        ' CTeityaku(0).Qmat is built from the current detail's X and Y vectors with its origin at
        ' EdPos, and OtherCTeityaku(0).Qmat from the bottom polygon's detail record with its
        ' origin at StPos. These two frames supply the planes that cut points into UPHOOP and the
        ' coordinates in which the hoop rectangle is measured.
        CoordTool.CalcUVNMatrix(_detailStructure.XVec.X, _detailStructure.XVec.Y, _detailStructure.XVec.Z, _
            _detailStructure.YVec.X, _detailStructure.YVec.Y, _detailStructure.YVec.Z, _
            _detailStructure.EdPos.X, _detailStructure.EdPos.Y, _detailStructure.EdPos.Z, CTeityaku(0).Qmat)

        ' detRec is reused later as a scratch index when a lapped bar's main point is edited, so
        ' the value set here matters only for the second frame.
        detRec = JobData.PolygonArray(bottomIndex).Det3DRec
        CoordTool.CalcUVNMatrix(JobData.DetailArray(detRec).XVec.X, JobData.DetailArray(detRec).XVec.Y, JobData.DetailArray(detRec).XVec.Z, _
            JobData.DetailArray(detRec).YVec.X, JobData.DetailArray(detRec).YVec.Y, JobData.DetailArray(detRec).YVec.Z, _
            JobData.DetailArray(detRec).StPos.X, JobData.DetailArray(detRec).StPos.Y, _
            JobData.DetailArray(detRec).StPos.Z, OtherCTeityaku(0).Qmat)

        ' These are reset so that, for members other than FCCHAI, GetSiguHoopInfo or its fallback
        ' decides them fully; FCCHAI leaves sMate empty.
        sMate = ""
        sHoopKei = "" : eHoopKei = ""
        Hoop_Nissu = 0

        ' FCCHAI members take the diameter text, type key and pitch straight from THOOP. Other
        ' members ask GetSiguHoopInfo with mode 0 by level and floor name, and only when that
        ' fails take THOOP's diameter, the THOOP key, and the build settings' pitch and material,
        ' which are then handed to FillDetailFields with code T.
        If memberType = "FCCHAI" Then
            sHoopKei = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
            eHoopKei = BaseNHoopATO
            Hoop_Nissu = FileFormat.ColumnCoreSettings.THOOP.PIT
        ElseIf Not SetDataClass.GetSiguHoopInfo(hoopLevel, floorName, sHoopKei, eHoopKei, Hoop_Nissu, 0) Then
            '鉄筋径は基準階情報のを使う
            sHoopKei = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
            eHoopKei = BaseNHoopATO
            Hoop_Nissu = JobData.BuildSettings.Rebar.SiguHoop.Pitch
            sMate = JobData.BuildSettings.Rebar.SiguHoop.Mate

            FillDetailFields("T", sHoopKei, eHoopKei, Hoop_Nissu, sMate)
        End If

        ' SplitNumericSuffix returns the non-numeric part as its result and leaves the number in
        ' tWTemp; Val turns it into the size, and a size reading as 0 is replaced by 13 before
        ' ToLargerBarSize converts it.
        tWTemp = ""
        TCode = Detail3D.SplitNumericSuffix(sHoopKei, tWTemp)
        hoopSize = Val(tWTemp)
        If hoopSize = 0 Then hoopSize = 13
        '実際に加工するシーンの寸法に置き換える
        hoopSize = Detail3D.ToLargerBarSize(hoopSize)

        '上端筋
        For TOSINO = 1 To UBound(topBars)
            TountaSdn = 0
            KKflag = False
            tWTemp = ""
            TCode = Detail3D.SplitNumericSuffix(topBars(TOSINO).KEI, tWTemp)
            If topBars(TOSINO).BUI = partCode Or topBars(TOSINO).BUI = 0 Then
                Select Case topBars(TOSINO).BUI
                    Case -1
                        KKflag = True

                        ' CTeityaku, the new record's Qmat and nbdou grow together so the three
                        ' stay index-aligned; the Qmat must exist before CalcUVNMatrix writes into
                        ' it.
                        newIndex = UBound(CTeityaku) + 1
                        ReDim Preserve CTeityaku(newIndex)
                        ReDim Preserve CTeityaku(newIndex).Qmat(4, 4)
                        ReDim Preserve nbdou(newIndex)

                        ' Integer.Parse throws when the numeric part of KEI is not an integer, so
                        ' each accepted bar needs a plain size. Tkei is both the size and the
                        ' unused marker: it is set to 0 once a bar has been lapped or anchored,
                        ' and later passes skip zero sizes.
                        CTeityaku(newIndex).Tkei = Integer.Parse(tWTemp)
                        CTeityaku(newIndex).Det3DRec = topBars(TOSINO).Det3DRec
                        CTeityaku(newIndex).Rec = topBars(TOSINO).Rec
                        CTeityaku(newIndex).TOSI = 0

                        danText = topBars(TOSINO).DanFlag.ToString()
                        iShukinNo = topBars(TOSINO).ShukinNo
                        nbdou(newIndex) = CInt(Val(danText))

                        ' TountaSdn marks a DanFlag ending in 0; without it the Flag is forced to
                        ' 99 below, so Flag Mod 100 = 0 later holds only for DanFlag values ending
                        ' in 00, such as 300, while 320 keeps Flag 20.
                        If Right(danText, 1) = "0" Then TountaSdn = 1
                        ' Flag keeps the last two digits of DanFlag and HOKO the digits above
                        ' them, so 1321 gives Flag 21 and HOKO 13 while nbdou keeps 1321; equal
                        ' HOKO values later decide which bottom bar can be a top bar's mate.
                        CTeityaku(newIndex).OrgFlag = topBars(TOSINO).DanFlag
                        CTeityaku(newIndex).Flag = CTeityaku(newIndex).OrgFlag Mod 100
                        CTeityaku(newIndex).HOKO = topBars(TOSINO).DanFlag \ 100
                        CTeityaku(newIndex).ShukinNo = iShukinNo

                        CTeityaku(newIndex).PosX = topBars(TOSINO).Sx
                        CTeityaku(newIndex).PosY = topBars(TOSINO).Sy
                        CTeityaku(newIndex).PosZ = topBars(TOSINO).Sz

                        CTeityaku(newIndex).VecX = topBars(TOSINO).Sx - topBars(TOSINO).Ex
                        CTeityaku(newIndex).VecY = topBars(TOSINO).Sy - topBars(TOSINO).Ey
                        CTeityaku(newIndex).VecZ = topBars(TOSINO).Sz - topBars(TOSINO).Ez

                    Case Else
                        KKflag = True

                        newIndex = UBound(CTeityaku) + 1
                        ReDim Preserve CTeityaku(newIndex)
                        ReDim Preserve CTeityaku(newIndex).Qmat(4, 4)
                        ReDim Preserve nbdou(newIndex)

                        CTeityaku(newIndex).Tkei = Integer.Parse(tWTemp)
                        CTeityaku(newIndex).Det3DRec = topBars(TOSINO).Det3DRec
                        CTeityaku(newIndex).Rec = topBars(TOSINO).Rec
                        CTeityaku(newIndex).TOSI = 0

                        danText = topBars(TOSINO).DanFlag.ToString()
                        iShukinNo = topBars(TOSINO).ShukinNo
                        nbdou(newIndex) = CInt(Val(danText))

                        If Right(danText, 1) = "0" Then TountaSdn = 1
                        CTeityaku(newIndex).OrgFlag = topBars(TOSINO).DanFlag
                        CTeityaku(newIndex).Flag = topBars(TOSINO).DanFlag Mod 100
                        CTeityaku(newIndex).HOKO = topBars(TOSINO).DanFlag \ 100
                        CTeityaku(newIndex).ShukinNo = iShukinNo

                        ' For a bar from z 0 to z 3000, Pos.z is 3000 and Vec is (0, 0, 3000), so
                        ' the record sits at the upper end and +Vec continues upward.
                        CTeityaku(newIndex).PosX = topBars(TOSINO).Ex
                        CTeityaku(newIndex).PosY = topBars(TOSINO).Ey
                        CTeityaku(newIndex).PosZ = topBars(TOSINO).Ez

                        CTeityaku(newIndex).VecX = topBars(TOSINO).Ex - topBars(TOSINO).Sx
                        CTeityaku(newIndex).VecY = topBars(TOSINO).Ey - topBars(TOSINO).Sy
                        CTeityaku(newIndex).VecZ = topBars(TOSINO).Ez - topBars(TOSINO).Sz

                End Select
            End If

            ' KKflag is true only when this pass accepted the bar; otherwise newIndex would still
            ' name the previous record.
            If KKflag Then
                If TountaSdn <> 1 Then
                    CTeityaku(newIndex).Flag = 99
                End If

                '移動量をセット
                CTeityaku(newIndex).MovX = topBars(TOSINO).Vx
                CTeityaku(newIndex).MovY = topBars(TOSINO).Vy
                CTeityaku(newIndex).MovZ = topBars(TOSINO).Vz

                'UVN座標系の設定
                vx = 1000 : vy = 0 : vz = 0
                cvx = vy * CTeityaku(newIndex).VecZ - vz * CTeityaku(newIndex).VecY     '鉄筋方向と垂直のベクトル(cvx,cvy,cvz)の計算
                cvy = vz * CTeityaku(newIndex).VecX - vx * CTeityaku(newIndex).VecZ
                cvz = vx * CTeityaku(newIndex).VecY - vy * CTeityaku(newIndex).VecX
                ' Flipping cv to a non-negative Y part, and v below to a non-negative X part,
                ' makes the frame independent of which way the bar was drawn.
                If cvy < 0 Then cvx = -cvx : cvy = -cvy : cvz = -cvz
                vx = cvy * CTeityaku(newIndex).VecZ - cvz * CTeityaku(newIndex).VecY
                vy = cvz * CTeityaku(newIndex).VecX - cvx * CTeityaku(newIndex).VecZ
                vz = cvx * CTeityaku(newIndex).VecY - cvy * CTeityaku(newIndex).VecX
                If vx < 0 Then vx = -vx : vy = -vy : vz = -vz
                ' With Pos as origin, Observation of another bar's point in this frame yields tg
                ' and tw as its sideways offset from this bar's axis and tnen as its distance
                ' along the axis, which all the pairing tests below use.
                CoordTool.CalcUVNMatrix(vx, vy, vz, cvx, cvy, cvz, CTeityaku(newIndex).PosX, CTeityaku(newIndex).PosY, CTeityaku(newIndex).PosZ, CTeityaku(newIndex).Qmat)
            End If
        Next
        '下端筋
        For TOSINO = 1 To UBound(bottomBars)
            TountaSdn = 0
            tWTemp = ""
            TCode = Detail3D.SplitNumericSuffix(bottomBars(TOSINO).KEI, tWTemp)
            If bottomBars(TOSINO).BUI <> -1 Then
                newIndex = UBound(OtherCTeityaku) + 1
                ReDim Preserve OtherCTeityaku(newIndex)
                ReDim Preserve OtherCTeityaku(newIndex).Qmat(4, 4)

                ' The same Integer.Parse rule applies: a bottom bar needs a plain integer size in
                ' KEI.
                OtherCTeityaku(newIndex).Tkei = Integer.Parse(tWTemp)
                OtherCTeityaku(newIndex).Det3DRec = bottomBars(TOSINO).Det3DRec
                OtherCTeityaku(newIndex).Rec = bottomBars(TOSINO).Rec
                OtherCTeityaku(newIndex).TOSI = 0

                danText = bottomBars(TOSINO).DanFlag.ToString()
                iShukinNo = bottomBars(TOSINO).ShukinNo
                ' The same Flag rule as for top bars applies: a DanFlag not ending in 0 gets Flag
                ' 99 below.
                If Right(danText, 1) = "0" Then TountaSdn = 1
                OtherCTeityaku(newIndex).OrgFlag = bottomBars(TOSINO).DanFlag
                OtherCTeityaku(newIndex).Flag = bottomBars(TOSINO).DanFlag Mod 100
                OtherCTeityaku(newIndex).HOKO = bottomBars(TOSINO).DanFlag \ 100
                OtherCTeityaku(newIndex).ShukinNo = iShukinNo

                OtherCTeityaku(newIndex).PosX = bottomBars(TOSINO).Sx
                OtherCTeityaku(newIndex).PosY = bottomBars(TOSINO).Sy
                OtherCTeityaku(newIndex).PosZ = bottomBars(TOSINO).Sz

                OtherCTeityaku(newIndex).VecX = bottomBars(TOSINO).Ex - bottomBars(TOSINO).Sx
                OtherCTeityaku(newIndex).VecY = bottomBars(TOSINO).Ey - bottomBars(TOSINO).Sy
                OtherCTeityaku(newIndex).VecZ = bottomBars(TOSINO).Ez - bottomBars(TOSINO).Sz

                If TountaSdn <> 1 Then
                    OtherCTeityaku(newIndex).Flag = 99
                End If

                '移動量をセット
                OtherCTeityaku(newIndex).MovX = bottomBars(TOSINO).Vx
                OtherCTeityaku(newIndex).MovY = bottomBars(TOSINO).Vy
                OtherCTeityaku(newIndex).MovZ = bottomBars(TOSINO).Vz

                'UVN座標系の設定
                vx = 1000 : vy = 0 : vz = 0
                cvx = vy * OtherCTeityaku(newIndex).VecZ - vz * OtherCTeityaku(newIndex).VecY     '鉄筋方向と垂直のベクトル(cvx,cvy,cvz)の計算
                cvy = vz * OtherCTeityaku(newIndex).VecX - vx * OtherCTeityaku(newIndex).VecZ
                cvz = vx * OtherCTeityaku(newIndex).VecY - vy * OtherCTeityaku(newIndex).VecX
                If cvy < 0 Then cvx = -cvx : cvy = -cvy : cvz = -cvz
                vx = cvy * OtherCTeityaku(newIndex).VecZ - cvz * OtherCTeityaku(newIndex).VecY
                vy = cvz * OtherCTeityaku(newIndex).VecX - cvx * OtherCTeityaku(newIndex).VecZ
                vz = cvx * OtherCTeityaku(newIndex).VecY - cvy * OtherCTeityaku(newIndex).VecX
                If vx < 0 Then vx = -vx : vy = -vy : vz = -vz
                CoordTool.CalcUVNMatrix(vx, vy, vz, cvx, cvy, cvz, OtherCTeityaku(newIndex).PosX, OtherCTeityaku(newIndex).PosY, OtherCTeityaku(newIndex).PosZ, OtherCTeityaku(newIndex).Qmat)

            End If

        Next

        ' cpn(k) holds top bar k's partner as the text partner index, sideways offset, axial
        ' distance, and stays empty when unpaired; cpn2(n) becomes 1 once bottom bar n has been
        ' claimed by the flag-match pass.
        ReDim cpn(UBound(CTeityaku))
        ReDim cpn2(UBound(OtherCTeityaku))
        For k = 1 To UBound(CTeityaku) : cpn(k) = "" : Next
        For k = 1 To UBound(OtherCTeityaku) : cpn2(k) = 0 : Next

        '優先順位で最短を算出する
        MKC = True

        ' Index pairing joins top k with bottom k and is dropped as a whole at the first pair that
        ' is outside the joint range, has an axial distance below 0.00001, or whose sideways
        ' offset exceeds one sixth of its axial distance. An offset of 40 at 300 along the axis
        ' gives 0.133 and passes, while 60 at 300 gives 0.2 and cancels every pair.
        If UBound(CTeityaku) = UBound(OtherCTeityaku) Then
            '上下端筋が完全に一致する場合を優先させる
            For k = 1 To UBound(CTeityaku)
                n = k
                If Not IsOutsideJointRange(CTeityaku(k).Tkei, OtherCTeityaku(n).Tkei) Then
                    img = 0
                    CoordTool.Observation(OtherCTeityaku(n).PosX, OtherCTeityaku(n).PosY, OtherCTeityaku(n).PosZ, _
                                CTeityaku(k).Qmat, tg, tw, tnen)
                    imgLen = Math.Sqrt(tg * tg + tw * tw)
                    tnLen = imgLen
                    ansLen = Math.Abs(tnen)
                    img = n
                    If ansLen < 0.00001 Then
                        MKC = False
                        Exit For
                    ElseIf tnLen / ansLen > 1 / 6 Then
                        MKC = False
                        Exit For
                    Else
                        ' The partner index comes first so the later passes can compare partners
                        ' by reading the first field back.
                        cpn(k) = SCLib4.RemoveSpaces(img.ToString()) & "," & SCLib4.RemoveSpaces(tnLen.ToString()) & "," & SCLib4.RemoveSpaces(ansLen.ToString())
                    End If
                Else
                    MKC = False
                    Exit For
                End If
            Next
        Else
            MKC = False
        End If

        ' When index pairing fails, every partial record is cleared and pairing restarts in three
        ' passes.
        If Not MKC Then

            For k = 1 To UBound(CTeityaku)
                cpn(k) = ""
            Next
            For k = 1 To UBound(OtherCTeityaku)
                cpn2(k) = 0
            Next
            ' First pass: a top bar whose DanFlag ends in 00 looks only at the first bottom bar
            ' with the identical DanFlag and stops there whether or not the pair passes. A passing
            ' pair, judged by the same axial and one-sixth tests, is recorded and claims that
            ' bottom bar in cpn2.
            For k = 1 To UBound(CTeityaku)
                If CTeityaku(k).OrgFlag Mod 100 = 0 Then
                    For n = 1 To UBound(OtherCTeityaku)    '相手部材を探す
                        If CTeityaku(k).OrgFlag = OtherCTeityaku(n).OrgFlag Then
                            '距離を測定
                            CoordTool.Observation(OtherCTeityaku(n).PosX, OtherCTeityaku(n).PosY, OtherCTeityaku(n).PosZ, _
                                        CTeityaku(k).Qmat, tg, tw, tnen)
                            imgLen = Math.Sqrt(tg * tg + tw * tw)
                            tnLen = imgLen
                            ansLen = Math.Abs(tnen)
                            img = n
                            If ansLen < 0.00001 Then
                                Exit For
                            ElseIf tnLen / ansLen > 1 / 6 Then
                                Exit For
                            Else
                                cpn(k) = SCLib4.RemoveSpaces(img.ToString()) & "," & SCLib4.RemoveSpaces(tnLen.ToString()) & "," & SCLib4.RemoveSpaces(ansLen.ToString())
                                cpn2(n) = 1
                                Exit For
                            End If
                        End If
                    Next
                End If

            Next
            ' Second pass: an unpaired top bar takes, among unclaimed bottom bars with nonzero
            ' size and TOSI not -1 whose ComputeFlagBits results share a bit, the one with the
            ' smallest sideways offset and a nonzero axial distance. This pass applies no offset
            ' ratio and claims nothing in cpn2, so two top bars can name the same partner.
            For k = 1 To UBound(CTeityaku)
                ' tnLen starts at Double.MaxValue so the first candidate wins, and img stays 0
                ' when no candidate qualifies.
                img = 0 : tnLen = Double.MaxValue
                If cpn(k) = "" Then
                    For n = 1 To UBound(OtherCTeityaku)
                        If cpn2(n) = 0 AndAlso (Not CTeityaku(k).Tkei = 0 And Not OtherCTeityaku(n).Tkei = 0 And Not OtherCTeityaku(n).TOSI = -1) Then
                            flagA = ComputeFlagBits(CTeityaku(k).OrgFlag)
                            flagB = ComputeFlagBits(OtherCTeityaku(n).OrgFlag)

                            If (flagA And flagB) <> 0 Then
                                CoordTool.Observation(OtherCTeityaku(n).PosX, OtherCTeityaku(n).PosY, OtherCTeityaku(n).PosZ, _
                                    CTeityaku(k).Qmat, tg, tw, tnen)
                                imgLen = Math.Sqrt(tg * tg + tw * tw)

                                ' The strict greater-than keeps the earliest bottom bar among
                                ' candidates with equal offsets.
                                If tnLen > imgLen And Math.Abs(tnen) > 0.00001 Then
                                    tnLen = imgLen : ansLen = Math.Abs(tnen)
                                    img = n
                                End If
                            End If
                        End If
                    Next
                    If img > 0 Then
                        cpn(k) = SCLib4.RemoveSpaces(img.ToString()) & "," & SCLib4.RemoveSpaces(tnLen.ToString()) & "," & SCLib4.RemoveSpaces(ansLen.ToString())
                    End If
                End If
            Next

            ' Third pass: when two top bars name the same bottom bar, the one with the larger
            ' offset is cleared. If top 1 at offset 12 and top 3 at offset 8 both name bottom 2, k
            ' = 1 clears nothing and k = 3 clears top 1; on equal offsets the lower k clears the
            ' other first, and the cleared entry is then skipped.
            For k = 1 To UBound(CTeityaku)
                pairText = cpn(k)
                If SCLib4.RemoveSpaces(pairText) <> "" Then
                    ' Successive ExtractDelimitedValue calls read the partner index and then the
                    ' offset from the front of the text.
                    pairImg = CInt(Val(ExtractDelimitedValue(pairText, ",", True, True)))
                    pairLen = Val(ExtractDelimitedValue(pairText, ",", True, True))
                    For n = 1 To UBound(CTeityaku)
                        If k <> n Then
                            otherText = cpn(n)
                            If SCLib4.RemoveSpaces(otherText) <> "" Then
                                otherImg = CInt(Val(ExtractDelimitedValue(otherText, ",", True, True)))
                                otherLen = Val(ExtractDelimitedValue(otherText, ",", True, True))
                                If pairImg = otherImg AndAlso pairLen <= otherLen Then
                                    cpn(n) = ""
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End If

        ' The surviving pairs from either pairing method go to AddHoopElements with the lap
        ' lengths; Val of the text left after the two reads supplies the axial distance.
        For k = 1 To UBound(CTeityaku)
            pairText = cpn(k)
            If SCLib4.RemoveSpaces(pairText) <> "" Then
                pairImg = CInt(Val(ExtractDelimitedValue(pairText, ",", True, True)))
                pairLen = Val(ExtractDelimitedValue(pairText, ",", True, True))
                Dim pairAns As Double = Val(pairText)
                n = k
                img = pairImg
                tnLen = pairLen
                ansLen = pairAns

                AddHoopElements(CTeityaku, OtherCTeityaku, elements, img, n, tnLen, ansLen, UPHOOP, gradeNo, gradeName, lapLen1, lapLen2, floorName)
            End If
        Next

        ' Next, the top bars go to AddHoopElements with the anchorage lengths, paired with the
        ' nearest compatible bottom bar when the top bar still has a size and TOSI is not 1. When
        ' nothing qualifies, img is 0 and tnLen remains Double.MaxValue, and the call is still
        ' made.
        For k = 1 To UBound(CTeityaku)
            img = 0
            tnLen = Double.MaxValue
            If Not CTeityaku(k).Tkei = 0 And Not CTeityaku(k).TOSI = 1 Then
                For n = 1 To UBound(OtherCTeityaku)
                    If Not CTeityaku(k).Tkei = 0 And Not OtherCTeityaku(n).Tkei = 0 And Not OtherCTeityaku(n).TOSI = -1 Then
                        flagA = ComputeFlagBits(CTeityaku(k).OrgFlag)
                        flagB = ComputeFlagBits(OtherCTeityaku(n).OrgFlag)
                        If (flagA And flagB) <> 0 Then
                            CoordTool.Observation(OtherCTeityaku(n).PosX, OtherCTeityaku(n).PosY, OtherCTeityaku(n).PosZ, _
                                        CTeityaku(k).Qmat, tg, tw, tnen)
                            imgLen = Math.Sqrt(tg * tg + tw * tw)
                            If tnLen > imgLen And Math.Abs(tnen) > 0.00001 Then
                                tnLen = imgLen : ansLen = Math.Abs(tnen)
                                img = n
                            End If
                        End If
                    End If
                Next
            End If
            AddHoopElements(CTeityaku, OtherCTeityaku, elements, img, k, tnLen, ansLen, UPHOOP, gradeNo, gradeName, anchorLen1, anchorLen2, floorName)
        Next

        ' Bottom bars are then matched from their own side: the nearest compatible top bar is
        ' measured in the bottom bar's frame, and only an axial distance of exactly 0 is excluded.
        For k = 1 To UBound(OtherCTeityaku)
            img = 0
            tnLen = Double.MaxValue
            If Not OtherCTeityaku(k).Tkei = 0 And Not OtherCTeityaku(k).TOSI = -1 Then
                For n = 1 To UBound(CTeityaku)
                    If Not CTeityaku(n).Tkei = 0 And Not OtherCTeityaku(k).Tkei = 0 And Not CTeityaku(n).TOSI = 1 Then
                        flagA = ComputeFlagBits(CTeityaku(n).OrgFlag)
                        flagB = ComputeFlagBits(OtherCTeityaku(k).OrgFlag)
                        If (flagA And flagB) <> 0 Then
                            CoordTool.Observation(CTeityaku(n).PosX, CTeityaku(n).PosY, CTeityaku(n).PosZ, _
                                        OtherCTeityaku(k).Qmat, tg, tw, tnen)
                            imgLen = Math.Sqrt(tg * tg + tw * tw)
                            If tnLen > imgLen And Not Math.Abs(tnen) = 0 Then
                                tnLen = imgLen : ansLen = Math.Abs(tnen)
                                img = n
                            End If
                        End If
                    End If
                Next
            End If
            If img <> 0 Then
                ' AndAlso binds tighter than OrElse, so the test reads: offset exactly 0, or an
                ' axial distance of at least 0.00001 with an offset no more than one sixth of it.
                If tnLen = 0 OrElse Not ansLen < 0.00001 AndAlso Not tnLen / ansLen > 1 / 6 Then
                    ' The lap becomes three segments: the top bar extended by lapLen2 along its
                    ' Vec, the bottom bar extended by lapLen1 against its Vec and so past its
                    ' start, and the connector between the two extended ends.
                    CoordTool.CalcMove3D(CTeityaku(img).PosX, CTeityaku(img).PosY, CTeityaku(img).PosZ, 0, 0, 0, _
                        CTeityaku(img).VecX, CTeityaku(img).VecY, CTeityaku(img).VecZ, lapLen2, lapX1, lapY1, lapZ1)
                    CoordTool.CalcMove3D(OtherCTeityaku(k).PosX, OtherCTeityaku(k).PosY, OtherCTeityaku(k).PosZ, 0, 0, 0, _
                        OtherCTeityaku(k).VecX, OtherCTeityaku(k).VecY, OtherCTeityaku(k).VecZ, -lapLen1, lapX2, lapY2, lapZ2)

                    elemIndex = UBound(elements) + 1
                    ReDim Preserve elements(elemIndex)
                    ' All three segments carry the top bar's size, detail record and bar
                    ' identifiers, including the piece on the bottom bar's side.
                    elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = CTeityaku(img).Tkei, .TekMark = "D", .PointNum = 2, _
                        .Det3DRec = CTeityaku(img).Det3DRec, .ShukinRec = CTeityaku(img).Rec, .ShukinNo = CTeityaku(img).ShukinNo}
                    ReDim elements(elemIndex).Points(2)
                    elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = CTeityaku(img).PosX, .y = CTeityaku(img).PosY, .z = CTeityaku(img).PosZ}
                    elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = lapX1, .y = lapY1, .z = lapZ1}

                    elemIndex = UBound(elements) + 1
                    ReDim Preserve elements(elemIndex)
                    elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = CTeityaku(img).Tkei, .TekMark = "D", .PointNum = 2, _
                        .Det3DRec = CTeityaku(img).Det3DRec, .ShukinRec = CTeityaku(img).Rec, .ShukinNo = CTeityaku(img).ShukinNo}
                    ReDim elements(elemIndex).Points(2)
                    elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = lapX2, .y = lapY2, .z = lapZ2}
                    elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = OtherCTeityaku(k).PosX, .y = OtherCTeityaku(k).PosY, .z = OtherCTeityaku(k).PosZ}

                    elemIndex = UBound(elements) + 1
                    ReDim Preserve elements(elemIndex)
                    elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = CTeityaku(img).Tkei, .TekMark = "D", .PointNum = 2, _
                        .Det3DRec = CTeityaku(img).Det3DRec, .ShukinRec = CTeityaku(img).Rec, .ShukinNo = CTeityaku(img).ShukinNo}
                    ReDim elements(elemIndex).Points(2)
                    elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = lapX1, .y = lapY1, .z = lapZ1}
                    elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = lapX2, .y = lapY2, .z = lapZ2}

                    ' If either bar's DanFlag ends in 00, the connector just created is cut with
                    ' both end-frame planes and one point per side is appended to UPHOOP; when
                    ' both bars qualify, each side receives two points.
                    If OtherCTeityaku(k).Flag Mod 100 = 0 Then
                        ' The counter is raised first and then used as the slot index, so the
                        ' first stored point lands in entry 1.
                        UPHOOP(0, 0).x = UPHOOP(0, 0).x + 1
                        UPHOOP(CInt(UPHOOP(0, 0).x), 0).k = OtherCTeityaku(k).Tkei.ToString()
                        CoordTool.CalcCrossLinePlane(elements(elemIndex).Points(1).x, elements(elemIndex).Points(1).y, elements(elemIndex).Points(1).z, _
                            elements(elemIndex).Points(2).x, elements(elemIndex).Points(2).y, elements(elemIndex).Points(2).z, _
                            CTeityaku(0).Qmat(3, 1), CTeityaku(0).Qmat(3, 2), CTeityaku(0).Qmat(3, 3), CTeityaku(0).Qmat(3, 4), _
                            UPHOOP(CInt(UPHOOP(0, 0).x), 0).x, UPHOOP(CInt(UPHOOP(0, 0).x), 0).y, UPHOOP(CInt(UPHOOP(0, 0).x), 0).z)
                        UPHOOP(0, 1).x = UPHOOP(0, 1).x + 1
                        UPHOOP(CInt(UPHOOP(0, 1).x), 1).k = OtherCTeityaku(k).Tkei.ToString()
                        CoordTool.CalcCrossLinePlane(elements(elemIndex).Points(1).x, elements(elemIndex).Points(1).y, elements(elemIndex).Points(1).z, _
                            elements(elemIndex).Points(2).x, elements(elemIndex).Points(2).y, elements(elemIndex).Points(2).z, _
                            OtherCTeityaku(0).Qmat(3, 1), OtherCTeityaku(0).Qmat(3, 2), OtherCTeityaku(0).Qmat(3, 3), OtherCTeityaku(0).Qmat(3, 4), _
                            UPHOOP(CInt(UPHOOP(0, 1).x), 1).x, UPHOOP(CInt(UPHOOP(0, 1).x), 1).y, UPHOOP(CInt(UPHOOP(0, 1).x), 1).z)
                    End If
                    If CTeityaku(img).Flag Mod 100 = 0 Then
                        UPHOOP(0, 0).x = UPHOOP(0, 0).x + 1
                        UPHOOP(CInt(UPHOOP(0, 0).x), 0).k = OtherCTeityaku(k).Tkei.ToString()
                        CoordTool.CalcCrossLinePlane(elements(elemIndex).Points(1).x, elements(elemIndex).Points(1).y, elements(elemIndex).Points(1).z, _
                            elements(elemIndex).Points(2).x, elements(elemIndex).Points(2).y, elements(elemIndex).Points(2).z, _
                            CTeityaku(0).Qmat(3, 1), CTeityaku(0).Qmat(3, 2), CTeityaku(0).Qmat(3, 3), CTeityaku(0).Qmat(3, 4), _
                            UPHOOP(CInt(UPHOOP(0, 0).x), 0).x, UPHOOP(CInt(UPHOOP(0, 0).x), 0).y, UPHOOP(CInt(UPHOOP(0, 0).x), 0).z)
                        UPHOOP(0, 1).x = UPHOOP(0, 1).x + 1
                        UPHOOP(CInt(UPHOOP(0, 1).x), 1).k = OtherCTeityaku(k).Tkei.ToString()
                        CoordTool.CalcCrossLinePlane(elements(elemIndex).Points(1).x, elements(elemIndex).Points(1).y, elements(elemIndex).Points(1).z, _
                            elements(elemIndex).Points(2).x, elements(elemIndex).Points(2).y, elements(elemIndex).Points(2).z, _
                            OtherCTeityaku(0).Qmat(3, 1), OtherCTeityaku(0).Qmat(3, 2), OtherCTeityaku(0).Qmat(3, 3), OtherCTeityaku(0).Qmat(3, 4), _
                            UPHOOP(CInt(UPHOOP(0, 1).x), 1).x, UPHOOP(CInt(UPHOOP(0, 1).x), 1).y, UPHOOP(CInt(UPHOOP(0, 1).x), 1).z)
                    End If
                    ' Bars of different sizes get an extra piece on the bottom bar. jointLen is a
                    ' factor times the smaller size, the factor coming from ResolveBarJointType
                    ' inside the joint range and from lenB outside it; for sizes 22 and 25 a
                    ' factor of 40 gives 880.
                    If CTeityaku(img).Tkei <> OtherCTeityaku(k).Tkei Then
                        hookType = 1
                        ComputeHoopLength(gradeNo, gradeName, 0, 0, hookType, CTeityaku(img).Tkei, OtherCTeityaku(k).Tkei, Detail3D.AnchorTable3D, lenA, lenB)
                        If Not IsOutsideJointRange(CTeityaku(img).Tkei, OtherCTeityaku(k).Tkei) Then
                            ResolveBarJointType(CTeityaku(img).Tkei, OtherCTeityaku(k).Tkei, lenA, lenB, jointType)
                            If CTeityaku(img).Tkei < OtherCTeityaku(k).Tkei Then
                                jointLen = jointType * CTeityaku(img).Tkei
                            Else
                                jointLen = jointType * OtherCTeityaku(k).Tkei
                            End If
                        ElseIf CTeityaku(img).Tkei < OtherCTeityaku(k).Tkei Then
                            jointLen = lenB * CTeityaku(img).Tkei
                        Else
                            jointLen = lenB * OtherCTeityaku(k).Tkei
                        End If
                        vecZ = OtherCTeityaku(k).VecZ
                        ' The piece runs from the bottom bar's Pos along its Vec by VecZ / 4 +
                        ' jointLen, so a Vec with z 3200 and jointLen 880 gives a length of 1680.
                        CoordTool.CalcMove3D(OtherCTeityaku(k).PosX, OtherCTeityaku(k).PosY, OtherCTeityaku(k).PosZ, 0, 0, 0, _
                            OtherCTeityaku(k).VecX, OtherCTeityaku(k).VecY, OtherCTeityaku(k).VecZ, vecZ / 4 + jointLen, extX, extY, extZ)

                        elemIndex = UBound(elements) + 1
                        ReDim Preserve elements(elemIndex)
                        elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = CTeityaku(img).Tkei, .TekMark = "D", .PointNum = 2, _
                            .Det3DRec = CTeityaku(img).Det3DRec, .ShukinRec = CTeityaku(img).Rec, .ShukinNo = CTeityaku(img).ShukinNo}
                        ReDim elements(elemIndex).Points(2)
                        elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = OtherCTeityaku(k).PosX, .y = OtherCTeityaku(k).PosY, .z = OtherCTeityaku(k).PosZ}
                        elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = extX, .y = extY, .z = extZ}

                        ' The bottom bar's main point 1 in JobData is moved toward its main point
                        ' 2 by 0.25 × VecZ, so the shared detail data itself changes and any later
                        ' reader of these main points sees the moved point.
                        shukinRec = OtherCTeityaku(k).Rec
                        detRec = OtherCTeityaku(k).Det3DRec
                        CoordTool.CalcMove3D(JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).x, JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).y, JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).z, _
                            JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).x, JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).y, JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).z, _
                            JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(2).x, JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(2).y, JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(2).z, _
                            vecZ * 0.25, mainX, mainY, mainZ)
                        JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).x = mainX
                        JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).y = mainY
                        JobData.DetailArray(detRec).Shukins(shukinRec).MainPoints(1).z = mainZ
                    End If
                    ' Both sizes are set to 0 so the anchorage passes and later searches treat the
                    ' pair as used.
                    CTeityaku(img).Tkei = 0
                    OtherCTeityaku(k).Tkei = 0
                End If
            End If
        Next

        '上端筋の定着
        For k = 1 To UBound(CTeityaku)
            If Not CTeityaku(k).Tkei = 0 And Not CTeityaku(k).TOSI = 1 Then
                skip = False
                For mate = 1 To UBound(OtherCTeityaku)
                    ' The first bottom bar with a size and the same HOKO is the only candidate,
                    ' and it is rejected when its squared plan distance exceeds twice the squared
                    ' half-size difference. With sizes 25 and 22 the limit is (12.5 - 11)² × 2 =
                    ' 4.5, so plan offsets over about 2.12 reject it, and equal sizes accept only
                    ' coincident plan positions.
                    If OtherCTeityaku(mate).Tkei <> 0 AndAlso CTeityaku(k).HOKO = OtherCTeityaku(mate).HOKO Then
                        If (CTeityaku(k).PosX - OtherCTeityaku(mate).PosX) ^ 2 + (CTeityaku(k).PosY - OtherCTeityaku(mate).PosY) ^ 2 > (CTeityaku(k).Tkei / 2 - OtherCTeityaku(mate).Tkei / 2) ^ 2 * 2 Then
                            ' Setting mate to 0 before Exit For records the rejection; finishing
                            ' the loop without a candidate leaves mate one past UBound, which the
                            ' next check turns into 0.
                            mate = 0
                        End If
                        Exit For
                    End If
                Next
                If mate > UBound(OtherCTeityaku) Then mate = 0
                If mate <> 0 Then
                    ' A mate is used only when the top bar is at least as large; a smaller top bar
                    ' with a mate gets no anchorage element and keeps its size.
                    If Not OtherCTeityaku(mate).Tkei = 0 And Not CTeityaku(k).Tkei = 0 And CTeityaku(k).Tkei >= OtherCTeityaku(mate).Tkei Then
                        hookType = 1
                        ComputeHoopLength(gradeNo, gradeName, 0, 0, hookType, OtherCTeityaku(mate).Tkei, CTeityaku(k).Tkei, Detail3D.AnchorTable3D, lenA, lenB)
                        If Not IsOutsideJointRange(OtherCTeityaku(mate).Tkei, CTeityaku(k).Tkei) Then
                            ResolveBarJointType(OtherCTeityaku(mate).Tkei, CTeityaku(k).Tkei, lenA, lenB, jointType)
                            If CTeityaku(k).Tkei < OtherCTeityaku(mate).Tkei Then
                                jointLen = jointType * CTeityaku(k).Tkei
                            Else
                                jointLen = jointType * OtherCTeityaku(mate).Tkei
                            End If
                        ElseIf CTeityaku(k).Tkei < OtherCTeityaku(mate).Tkei Then
                            jointLen = lenB * CTeityaku(k).Tkei
                        Else
                            jointLen = lenB * OtherCTeityaku(mate).Tkei
                        End If
                        vecZ = OtherCTeityaku(mate).VecZ
                        hookType = 1
                        ' anchorLen is the size times the anchorFactor returned by
                        ' SetRebarMaterialData for D followed by the size, so size 25 with a
                        ' factor of 40 gives 1000.
                        Detail3D.SetRebarMaterialData(gradeNo, gradeName, 0, 0, hookType, matText, matVal1, anchorFactor, matVal3, matVal4, matVal5, "D" & CTeityaku(k).Tkei)
                        anchorLen = CTeityaku(k).Tkei * anchorFactor
                        baseX = CTeityaku(k).PosX
                        baseY = CTeityaku(k).PosY
                        baseZ = CTeityaku(k).PosZ
                        CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, CTeityaku(k).VecX, CTeityaku(k).VecY, CTeityaku(k).VecZ, anchorLen, p1x, p1y, p1z)
                        ' p3 is where the line from the base through the full anchorage point
                        ' meets the plane z = topZ.
                        CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, p1x, p1y, p1z, 0, 0, 1, -topZ, p3x, p3y, p3z)
                        ' With a mate, the tip continues past that crossing by VecZ / 4 +
                        ' jointLen, where VecZ is the mate's.
                        CoordTool.CalcMove3D(p3x, p3y, p3z, 0, 0, 0, CTeityaku(k).VecX, CTeityaku(k).VecY, CTeityaku(k).VecZ, vecZ / 4 + jointLen, p2x, p2y, p2z)
                        tipX = p2x
                        tipY = p2y
                        tipZ = p2z
                    Else
                        skip = True
                    End If
                Else
                    ' Without a mate the straight length is the larger of anchorLen and the
                    ' distance to z = topZ plus 400.
                    hookType = 1
                    Detail3D.SetRebarMaterialData(gradeNo, gradeName, 0, 0, hookType, matText, matVal1, anchorFactor, matVal3, matVal4, matVal5, "D" & CTeityaku(k).Tkei)
                    anchorLen = CTeityaku(k).Tkei * anchorFactor
                    baseX = CTeityaku(k).PosX
                    baseY = CTeityaku(k).PosY
                    baseZ = CTeityaku(k).PosZ
                    CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, CTeityaku(k).VecX, CTeityaku(k).VecY, CTeityaku(k).VecZ, anchorLen, p1x, p1y, p1z)
                    CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, p1x, p1y, p1z, 0, 0, 1, -topZ, p3x, p3y, p3z)
                    CoordTool.CalcMove3D(p3x, p3y, p3z, 0, 0, 0, CTeityaku(k).VecX, CTeityaku(k).VecY, CTeityaku(k).VecZ, 400, p2x, p2y, p2z)
                    ' With anchorLen 1000, a base 700 from the crossing along the bar puts p2 at
                    ' 1100 and the tip goes there; a base 500 away gives 900, so the tip stays at
                    ' the full 1000.
                    If Math.Sqrt((p2x - baseX) * (p2x - baseX) + (p2y - baseY) * (p2y - baseY) + (p2z - baseZ) * (p2z - baseZ)) > anchorLen Then
                        tipX = p2x
                        tipY = p2y
                        tipZ = p2z
                    Else
                        tipX = p1x
                        tipY = p1y
                        tipZ = p1z
                    End If
                End If
                ' Flagged top bars, with DanFlag ending in 00, add a hoop reference line: base and
                ' tip are shifted by offset against the signs of MovX and MovY, and the shifted
                ' line is cut with both end-frame planes into UPHOOP.
                If CTeityaku(k).Flag Mod 100 = 0 Then
                    ' offset is half the bar's enlarged size plus half the enlarged size held in
                    ' tWTemp; with MovX 5 and MovY -3 the shift is -offset in X and then +offset
                    ' in Y.
                    offset = Detail3D.ToLargerBarSize(CTeityaku(k).Tkei) / 2 + Detail3D.ToLargerBarSize(Val(tWTemp)) / 2
                    CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, 0 - Math.Sign(CTeityaku(k).MovX), 0, 0, offset, o1x, o1y, o1z)
                    CoordTool.CalcMove3D(o1x, o1y, o1z, 0, 0, 0, 0, 0 - Math.Sign(CTeityaku(k).MovY), 0, offset, o2x, o2y, o2z)
                    CoordTool.CalcMove3D(tipX, tipY, tipZ, 0, 0, 0, 0 - Math.Sign(CTeityaku(k).MovX), 0, 0, offset, o3x, o3y, o3z)
                    CoordTool.CalcMove3D(o3x, o3y, o3z, 0, 0, 0, 0, 0 - Math.Sign(CTeityaku(k).MovY), 0, offset, o4x, o4y, o4z)
                    UPHOOP(0, 0).x = UPHOOP(0, 0).x + 1
                    UPHOOP(CInt(UPHOOP(0, 0).x), 0).k = CTeityaku(k).Tkei.ToString()
                    CoordTool.CalcCrossLinePlane(o2x, o2y, o2z, o4x, o4y, o4z, _
                        CTeityaku(0).Qmat(3, 1), CTeityaku(0).Qmat(3, 2), CTeityaku(0).Qmat(3, 3), CTeityaku(0).Qmat(3, 4), _
                        UPHOOP(CInt(UPHOOP(0, 0).x), 0).x, UPHOOP(CInt(UPHOOP(0, 0).x), 0).y, UPHOOP(CInt(UPHOOP(0, 0).x), 0).z)
                    UPHOOP(0, 1).x = UPHOOP(0, 1).x + 1
                    UPHOOP(CInt(UPHOOP(0, 1).x), 1).k = CTeityaku(k).Tkei.ToString()
                    CoordTool.CalcCrossLinePlane(o2x, o2y, o2z, o4x, o4y, o4z, _
                        OtherCTeityaku(0).Qmat(3, 1), OtherCTeityaku(0).Qmat(3, 2), OtherCTeityaku(0).Qmat(3, 3), OtherCTeityaku(0).Qmat(3, 4), _
                        UPHOOP(CInt(UPHOOP(0, 1).x), 1).x, UPHOOP(CInt(UPHOOP(0, 1).x), 1).y, UPHOOP(CInt(UPHOOP(0, 1).x), 1).z)
                End If
                If Not skip Then
                    straight = False
                    ' When the bottom set has its own bar data, the tip counts as straight if the
                    ' bottom polygon's Sin line meets the plane through the tip perpendicular to
                    ' the bar closer than Solids(1).PointFlag / 2 minus _cornerPlate.M; otherwise
                    ' the tip must pass IsPointInsidePlanes against bd2 with 30.
                    If Not bottomBars(0).Sx = 0 Then
                        planeD = -(CTeityaku(k).VecX * tipX + CTeityaku(k).VecY * tipY + CTeityaku(k).VecZ * tipZ)
                        CoordTool.CalcCrossLinePlane(JobData.PolygonArray(bottomIndex).SinSx, JobData.PolygonArray(bottomIndex).SinSy, JobData.PolygonArray(bottomIndex).SinSz, _
                            JobData.PolygonArray(bottomIndex).SinEx, JobData.PolygonArray(bottomIndex).SinEy, JobData.PolygonArray(bottomIndex).SinEz, _
                            CTeityaku(k).VecX, CTeityaku(k).VecY, CTeityaku(k).VecZ, planeD, p3x, p3y, p3z)
                        ' The hatch lookup refreshes _cornerPlate before the distance test, and in
                        ' the RhasID case also leaves FileFormat.ColumnCoreHatch set for the
                        ' anchorage settings read below.
                        Select Case JobData.PolygonArray(bottomIndex).LineID
                            Case CadLineID.FhasID
                                FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(JobData.PolygonArray(bottomIndex).HaiRec)
                                _cornerPlate.D = FileFormat.FoundationCoreHatch.Kbr.D
                                _cornerPlate.U = FileFormat.FoundationCoreHatch.Kbr.U
                                _cornerPlate.L = FileFormat.FoundationCoreHatch.Kbr.L
                                _cornerPlate.R = FileFormat.FoundationCoreHatch.Kbr.R
                                _cornerPlate.M = FileFormat.FoundationCoreHatch.Kbr.M
                            Case CadLineID.RhasID
                                FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(JobData.PolygonArray(bottomIndex).HaiRec)
                                _cornerPlate.D = FileFormat.ColumnCoreHatch.Kbr.D
                                _cornerPlate.U = FileFormat.ColumnCoreHatch.Kbr.U
                                _cornerPlate.L = FileFormat.ColumnCoreHatch.Kbr.L
                                _cornerPlate.R = FileFormat.ColumnCoreHatch.Kbr.R
                                _cornerPlate.M = FileFormat.ColumnCoreHatch.Kbr.M
                        End Select
                        If Math.Sqrt((p3x - tipX) * (p3x - tipX) + (p3y - tipY) * (p3y - tipY) + (p3z - tipZ) * (p3z - tipZ)) < JobData.PolygonArray(bottomIndex).Solids(1).PointFlag / 2 - _cornerPlate.M Then
                            straight = True
                        End If
                    ElseIf IsPointInsidePlanes(tipX, tipY, tipZ, bd2, 30) Then
                        straight = True
                    End If
                    ' A straight anchorage is a single segment from base to tip.
                    If straight Then
                        elemIndex = UBound(elements) + 1
                        ReDim Preserve elements(elemIndex)
                        elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = CTeityaku(k).Tkei, .TekMark = "D", .PointNum = 2, _
                            .Det3DRec = CTeityaku(k).Det3DRec, .ShukinRec = CTeityaku(k).Rec, .ShukinNo = CTeityaku(k).ShukinNo}
                        ReDim elements(elemIndex).Points(2)
                        elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                        elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = tipX, .y = tipY, .z = tipZ}
                    Else
                        ' nbdou splits into hundreds, tens and ones, for example 1321 gives 1300,
                        ' 20 and 1, and 320 gives 300, 20 and 0. Only exact hundreds values
                        ' matched below select a side; any other value uses Top.EN. A side whose
                        ' ones and tens pick no setting gets a bent hook.
                        teichakuKind = 0
                        hundreds = nbdou(k) \ 100 * 100
                        tens = (nbdou(k) - hundreds) \ 10 * 10
                        ones = nbdou(k) - hundreds - tens
                        ' teichakuKind 0 leads to a bent hook below; sizes below Top.Kind and ones
                        ' digits of 8 or 9 take it whatever the side.
                        If CTeityaku(k).Tkei < FileFormat.ColumnCoreHatch.Teichaku.Top.Kind Then
                            teichakuKind = 0
                        ElseIf ones = 8 OrElse ones = 9 Then
                            teichakuKind = 0
                        Else
                            ' Single-side values choose the first setting with ones 1 and the
                            ' second with ones 2. For the combined values 300, 900, 600 and 1200,
                            ' ones 0 takes MinPositive of the two first settings and otherwise the
                            ' tens digit picks one, so 321 gives DownFirst, 311 gives RightFirst
                            ' and 320 gives MinPositive of DownFirst and RightFirst.
                            Select Case hundreds
                                Case 100
                                    If ones = 1 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf ones = 2 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.DownSecond
                                    End If
                                Case 400
                                    If ones = 1 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf ones = 2 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.UpSecond
                                    End If
                                Case 200
                                    If ones = 1 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    ElseIf ones = 2 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.RightSecond
                                    End If
                                Case 800
                                    If ones = 1 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    ElseIf ones = 2 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftSecond
                                    End If
                                Case 300
                                    If ones = 0 Then
                                        teichakuKind = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst)
                                    ElseIf tens = 20 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf tens = 10 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    End If
                                Case 900
                                    If ones = 0 Then
                                        teichakuKind = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst)
                                    ElseIf tens = 20 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.DownFirst
                                    ElseIf tens = 10 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    End If
                                Case 600
                                    If ones = 0 Then
                                        teichakuKind = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst)
                                    ElseIf tens = 20 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf tens = 10 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.RightFirst
                                    End If
                                Case 1200
                                    If ones = 0 Then
                                        teichakuKind = MinPositive(FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst, FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst)
                                    ElseIf tens = 20 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.UpFirst
                                    ElseIf tens = 10 Then
                                        teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.LeftFirst
                                    End If
                                ' Any other hundreds value, including 0 for codes below 100, uses
                                ' Top.Number.
                                Case Else
                                    teichakuKind = FileFormat.ColumnCoreHatch.Teichaku.Top.Number
                            End Select
                        End If
                        ' A nonzero kind anchors the bar on plates rather than a hook.
                        If teichakuKind <> 0 Then
                            ' CStr of an integer size has no letter part, so TCode falls back to D
                            ' when SplitNumericSuffix returns nothing.
                            TCode = Detail3D.SplitNumericSuffix(CStr(CTeityaku(k).Tkei), tWTemp)
                            If TCode = "" Then TCode = "D"
                            barSize = Val(tWTemp)
                            ' devLen starts at 12 × size and is raised to depth × MinRatio when
                            ' that is larger; plateZ = topZ - depth + devLen equals bottomZ +
                            ' devLen. For size 25 devLen starts at 300, and with topZ 3000 and
                            ' bottomZ 2200 the plates sit at 2200 plus the larger of 300 and 800 ×
                            ' MinRatio.
                            devLen = 12 * CTeityaku(k).Tkei
                            depth = topZ - bottomZ
                            If devLen < depth * MinRatio Then devLen = depth * MinRatio
                            plateZ = topZ - depth + devLen
                            ' TryGetPlateData supplies the plate number and dimensions for this
                            ' size; PlateType is (plateNo + 1) × 10 plus 1 for the first plate and
                            ' plus 2 for the second, so plateNo 2 gives 31 and 32.
                            Detail3D.TryGetPlateData(CTeityaku(k).Tkei, plateNo, plateSize, plateW, plateH, plateZ1, plateZ2, plateT)
                            ' The bar segment stops where its line meets z = plateZ.
                            CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, 0, 0, 1, -plateZ, p3x, p3y, p3z)

                            elemIndex = UBound(elements) + 1
                            ReDim Preserve elements(elemIndex)
                            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = CInt(barSize), .TekMark = TCode, .PointNum = 2, _
                                .Det3DRec = CTeityaku(k).Det3DRec, .ShukinRec = CTeityaku(k).Rec, .ShukinNo = CTeityaku(k).ShukinNo}
                            ReDim elements(elemIndex).Points(2)
                            elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                            elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = p3x, .y = p3y, .z = p3z}

                            elemIndex = UBound(elements) + 1
                            ReDim Preserve elements(elemIndex)
                            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 14, .Thickness = CInt(barSize), .TekMark = TCode, .PointNum = 8, _
                                .Det3DRec = CTeityaku(k).Det3DRec, .PosFlag = _detailStructure.Shukins(CTeityaku(k).Rec).MainPointNot, _
                                .ShukinRec = CTeityaku(k).Rec, .ShukinNo = CTeityaku(k).ShukinNo, .PlateType = (plateNo + 1) * 10 + 1, _
                                .PlateFlag = barSize & ":" & plateSize & "*" & plateW & "*" & plateH & "*" & plateZ1 & "*" & plateZ2 & "*" & plateT}
                            ' PlateFlag carries the bar size followed by the six plate values as
                            ' size:plateSize*plateW*plateH*plateZ1*plateZ2*plateT, and PosFlag
                            ' copies the bar's MainPointNot from the current detail.
                            ReDim elements(elemIndex).Points(8)
                            ' The first plate is a plateW by plateH box centred on the bar line
                            ' between z = plateZ - plateZ2 and z = plateZ - plateZ1; corners 1 to
                            ' 4 and 5 to 8 run (-,-), (+,-), (+,+), (-,+) in world X and Y.
                            CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, 0, 0, 1, -(plateZ - plateZ2), centerX, centerY, centerZ)
                            For pn = 1 To 4
                                Select Case pn
                                    Case 1 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX - plateW / 2, .y = centerY - plateH / 2, .z = centerZ}
                                    Case 2 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX + plateW / 2, .y = centerY - plateH / 2, .z = centerZ}
                                    Case 3 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX + plateW / 2, .y = centerY + plateH / 2, .z = centerZ}
                                    Case 4 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX - plateW / 2, .y = centerY + plateH / 2, .z = centerZ}
                                End Select
                            Next
                            CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, 0, 0, 1, -(plateZ - plateZ1), centerX, centerY, centerZ)
                            For pn = 5 To 8
                                Select Case pn
                                    Case 5 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX - plateW / 2, .y = centerY - plateH / 2, .z = centerZ}
                                    Case 6 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX + plateW / 2, .y = centerY - plateH / 2, .z = centerZ}
                                    Case 7 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX + plateW / 2, .y = centerY + plateH / 2, .z = centerZ}
                                    Case 8 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX - plateW / 2, .y = centerY + plateH / 2, .z = centerZ}
                                End Select
                            Next

                            elemIndex = UBound(elements) + 1
                            ReDim Preserve elements(elemIndex)
                            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 14, .Thickness = CInt(barSize), .TekMark = TCode, .PointNum = 8, _
                                .Det3DRec = CTeityaku(k).Det3DRec, .PosFlag = _detailStructure.Shukins(CTeityaku(k).Rec).MainPointNot, _
                                .ShukinRec = CTeityaku(k).Rec, .ShukinNo = CTeityaku(k).ShukinNo, .PlateType = (plateNo + 1) * 10 + 2, _
                                .PlateFlag = barSize & ":" & plateSize & "*" & plateW & "*" & plateH & "*" & plateZ1 & "*" & plateZ2 & "*" & plateT}
                            ReDim elements(elemIndex).Points(8)
                            ' The second plate is a plateSize square stacked on the first, from z
                            ' = plateZ - plateZ1 up to z = plateZ, with corners in the same order.
                            CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, 0, 0, 1, -(plateZ - plateZ1), centerX, centerY, centerZ)
                            For pn = 1 To 4
                                Select Case pn
                                    Case 1 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX - plateSize / 2, .y = centerY - plateSize / 2, .z = centerZ}
                                    Case 2 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX + plateSize / 2, .y = centerY - plateSize / 2, .z = centerZ}
                                    Case 3 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX + plateSize / 2, .y = centerY + plateSize / 2, .z = centerZ}
                                    Case 4 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX - plateSize / 2, .y = centerY + plateSize / 2, .z = centerZ}
                                End Select
                            Next
                            CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, 0, 0, 1, -plateZ, centerX, centerY, centerZ)
                            For pn = 5 To 8
                                Select Case pn
                                    Case 5 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX - plateSize / 2, .y = centerY - plateSize / 2, .z = centerZ}
                                    Case 6 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX + plateSize / 2, .y = centerY - plateSize / 2, .z = centerZ}
                                    Case 7 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX + plateSize / 2, .y = centerY + plateSize / 2, .z = centerZ}
                                    Case 8 : elements(elemIndex).Points(pn) = New CoordTool.Point3D With {.x = centerX - plateSize / 2, .y = centerY + plateSize / 2, .z = centerZ}
                                End Select
                            Next
                        Else
                            ' Otherwise the bar ends in a bent hook with bendR =
                            ' GetBarSpacingFactor(size, 1) × size / 2, so a factor of 4 and size
                            ' 25 give 50.
                            bendR = Detail3D.GetBarSpacingFactor(CTeityaku(k).Tkei, 1) * CTeityaku(k).Tkei / 2
                            CoordTool.CalcMove3D(tipX, tipY, tipZ, 0, 0, 0, CTeityaku(k).MovX, CTeityaku(k).MovY, CTeityaku(k).MovZ, bendR, p1x, p1y, p1z)
                            CoordTool.CalcMove3D(p1x, p1y, p1z, 0, 0, 0, 0, 0, 1000, bendR, p2x, p2y, p2z)
                            ' rise is bendR plus the vertical part of the bendR step along Mov, so
                            ' for a horizontal Mov it equals bendR.
                            rise = p2z - tipZ
                            ' The straight part ends at z = topZ - bendR - 10 - rise; with bendR
                            ' 50 and a horizontal Mov it stops at topZ - 110.
                            CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, 0, 0, 1, -(topZ - bendR - 10 - rise), p3x, p3y, p3z)

                            elemIndex = UBound(elements) + 1
                            ReDim Preserve elements(elemIndex)
                            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = CTeityaku(k).Tkei, .TekMark = "D", .PointNum = 2, _
                                .Det3DRec = CTeityaku(k).Det3DRec, .ShukinRec = CTeityaku(k).Rec, .ShukinNo = CTeityaku(k).ShukinNo}
                            ReDim elements(elemIndex).Points(2)
                            elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                            elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = p3x, .y = p3y, .z = p3z}
                            ' The straight length just drawn is subtracted, leaving anchorLen for
                            ' the arc and the tail.
                            anchorLen -= Math.Sqrt((p3x - baseX) * (p3x - baseX) + (p3y - baseY) * (p3y - baseY) + (p3z - baseZ) * (p3z - baseZ))

                            elemIndex = UBound(elements) + 1
                            ReDim Preserve elements(elemIndex)
                            ' The arc element stores centre, axis and start point in Points 1 to
                            ' 3, and its sweep in degrees is written into PointNum once known.
                            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 12, .Thickness = CTeityaku(k).Tkei, .TekMark = "D", .PointNum = 0, _
                                .Det3DRec = CTeityaku(k).Det3DRec, .ShukinRec = CTeityaku(k).Rec, .ShukinNo = CTeityaku(k).ShukinNo}
                            ReDim elements(elemIndex).Points(3)
                            ' The centre is the arc start moved bendR along Mov, and the axis is
                            ' Vec × Mov.
                            CoordTool.CalcMove3D(p3x, p3y, p3z, 0, 0, 0, CTeityaku(k).MovX, CTeityaku(k).MovY, CTeityaku(k).MovZ, bendR, arcX, arcY, arcZ)
                            elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = arcX, .y = arcY, .z = arcZ}
                            elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = CTeityaku(k).VecY * CTeityaku(k).MovZ - CTeityaku(k).VecZ * CTeityaku(k).MovY, _
                                .y = CTeityaku(k).VecZ * CTeityaku(k).MovX - CTeityaku(k).VecX * CTeityaku(k).MovZ, _
                                .z = CTeityaku(k).VecX * CTeityaku(k).MovY - CTeityaku(k).VecY * CTeityaku(k).MovX}
                            elements(elemIndex).Points(3) = New CoordTool.Point3D With {.x = p3x, .y = p3y, .z = p3z}
                            ' baseX to baseZ are reused as the arc's end point, bendR straight
                            ' above the centre, which also becomes the start of the tail.
                            CoordTool.CalcMove3D(elements(elemIndex).Points(1).x, elements(elemIndex).Points(1).y, elements(elemIndex).Points(1).z, 0, 0, 0, 0, 0, 1000, bendR, baseX, baseY, baseZ)
                            ' A frame is built around the arc axis: side = up × axis and up = axis
                            ' × side, both perpendicular to the axis, with the centre as origin,
                            ' so the arc's start and end can be read as planar angles.
                            axisX = elements(elemIndex).Points(2).x
                            axisY = elements(elemIndex).Points(2).y
                            axisZ = elements(elemIndex).Points(2).z
                            upX = 0
                            upY = 0
                            upZ = 1000
                            sideX = upY * axisZ - upZ * axisY
                            sideY = upZ * axisX - upX * axisZ
                            sideZ = upX * axisY - upY * axisX
                            upX = axisY * sideZ - axisZ * sideY
                            upY = axisZ * sideX - axisX * sideZ
                            upZ = axisX * sideY - axisY * sideX
                            uvnMat = New Double(4, 4) {}
                            CoordTool.CalcUVNMatrix(sideX, sideY, sideZ, upX, upY, upZ, elements(elemIndex).Points(1).x, elements(elemIndex).Points(1).y, elements(elemIndex).Points(1).z, uvnMat)
                            ' p1 is the arc start and p2 the arc end in that frame.
                            CoordTool.Observation(p3x, p3y, p3z, uvnMat, p1x, p1y, p1z)
                            CoordTool.Observation(baseX, baseY, baseZ, uvnMat, p2x, p2y, p2z)
                            ' The branches turn (x, y) into an angle between -π/4 and 7π/4,
                            ' dividing by the larger coordinate so the ratio stays between -1 and
                            ' 1 and adding π for a negative x or y; a point at the centre gives 0.
                            ' For example (-50, 0) gives π and (0, 50) gives π/2.
                            If Math.Abs(p1x) > Math.Abs(p1y) Then
                                If Math.Abs(p1x) < 0.00001 Then
                                    startAngle = 0
                                Else
                                    startAngle = Math.Atan(p1y / p1x)
                                    If p1x < 0 Then startAngle += Math.PI
                                End If
                            ElseIf Math.Abs(p1y) < 0.00001 Then
                                startAngle = 0
                            Else
                                startAngle = Math.PI / 2 - Math.Atan(p1x / p1y)
                                If p1y < 0 Then startAngle += Math.PI
                            End If
                            If Math.Abs(p2x) > Math.Abs(p2y) Then
                                If Math.Abs(p2x) < 0.00001 Then
                                    endAngle = 0
                                Else
                                    endAngle = Math.Atan(p2y / p2x)
                                    If p2x < 0 Then endAngle += Math.PI
                                End If
                            ElseIf Math.Abs(p2y) < 0.00001 Then
                                endAngle = 0
                            Else
                                endAngle = Math.PI / 2 - Math.Atan(p2x / p2y)
                                If p2y < 0 Then endAngle += Math.PI
                            End If
                            ' The end angle is raised by full turns until it is not below the
                            ' start, so the sweep runs in the positive direction; start π and end
                            ' π/2 give end 5π/2, sweep 3π/2 and PointNum 270.
                            Do While startAngle > endAngle
                                endAngle += 2 * Math.PI
                            Loop
                            sweep = endAngle - startAngle
                            Do While sweep > 2 * Math.PI
                                sweep -= 2 * Math.PI
                            Loop
                            elements(elemIndex).PointNum = CInt(180 * sweep / Math.PI)
                            ' The arc is charged as bendR × 2 × sweep, so bendR 50 and a sweep of
                            ' π/2 remove about 157.1 from anchorLen.
                            anchorLen -= bendR * 2 * sweep
                            ' The tail is at least 10 × size, 250 for size 25, so for a positive
                            ' size the tail below is drawn.
                            minTail = 10 * CTeityaku(k).Tkei
                            If anchorLen < minTail Then anchorLen = minTail
                            If anchorLen > 0 Then
                                ' The tail runs from the arc end along Mov with its Z part
                                ' dropped, keeping it horizontal.
                                CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, CTeityaku(k).MovX, CTeityaku(k).MovY, 0, anchorLen, tipX, tipY, tipZ)
                                elemIndex = UBound(elements) + 1
                                ReDim Preserve elements(elemIndex)
                                elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 11, .Thickness = CTeityaku(k).Tkei, .TekMark = "D", .PointNum = 2, _
                                    .Det3DRec = CTeityaku(k).Det3DRec, .ShukinRec = CTeityaku(k).Rec, .ShukinNo = CTeityaku(k).ShukinNo}
                                ReDim elements(elemIndex).Points(2)
                                elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                                elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = tipX, .y = tipY, .z = tipZ}
                            End If
                        End If
                    End If
                    ' Only a placed anchorage clears Tkei; a bar skipped for having a larger mate
                    ' keeps its size.
                    CTeityaku(k).Tkei = 0
                End If
            End If
        Next

        '下端筋の定着
        For k = 1 To UBound(OtherCTeityaku)
            If Not OtherCTeityaku(k).Tkei = 0 And Not OtherCTeityaku(k).TOSI = -1 Then
                skip = False
                ' The mate search and plan-distance limit are the same as for top bars, now
                ' scanning the top records.
                For mate = 1 To UBound(CTeityaku)
                    If CTeityaku(mate).Tkei <> 0 AndAlso OtherCTeityaku(k).HOKO = CTeityaku(mate).HOKO Then
                        If (CTeityaku(mate).PosX - OtherCTeityaku(k).PosX) ^ 2 + (CTeityaku(mate).PosY - OtherCTeityaku(k).PosY) ^ 2 > (CTeityaku(mate).Tkei / 2 - OtherCTeityaku(k).Tkei / 2) ^ 2 * 2 Then
                            mate = 0
                        End If
                        Exit For
                    End If
                Next
                If mate > UBound(CTeityaku) Then mate = 0
                If mate <> 0 Then
                    If Not OtherCTeityaku(k).Tkei = 0 And Not CTeityaku(mate).Tkei = 0 And OtherCTeityaku(k).Tkei >= CTeityaku(mate).Tkei Then
                        hookType = 1
                        ComputeHoopLength(gradeNo, gradeName, 0, 0, hookType, OtherCTeityaku(k).Tkei, CTeityaku(mate).Tkei, Detail3D.AnchorTable3D, lenA, lenB)
                        If Not IsOutsideJointRange(OtherCTeityaku(k).Tkei, CTeityaku(mate).Tkei) Then
                            ResolveBarJointType(OtherCTeityaku(k).Tkei, CTeityaku(mate).Tkei, lenA, lenB, jointType)
                            If CTeityaku(mate).Tkei < OtherCTeityaku(k).Tkei Then
                                jointLen = jointType * CTeityaku(mate).Tkei
                            Else
                                jointLen = jointType * OtherCTeityaku(k).Tkei
                            End If
                        ElseIf CTeityaku(mate).Tkei < OtherCTeityaku(k).Tkei Then
                            jointLen = lenB * CTeityaku(mate).Tkei
                        Else
                            jointLen = lenB * OtherCTeityaku(k).Tkei
                        End If
                        vecZ = OtherCTeityaku(k).VecZ
                        hookType = 1
                        Detail3D.SetRebarMaterialData(gradeNo, gradeName, 0, 0, hookType, matText, matVal1, anchorFactor, matVal3, matVal4, matVal5, "D" & OtherCTeityaku(k).Tkei)
                        anchorLen = OtherCTeityaku(k).Tkei * anchorFactor
                        baseX = OtherCTeityaku(k).PosX
                        baseY = OtherCTeityaku(k).PosY
                        baseZ = OtherCTeityaku(k).PosZ
                        ' Moving by -anchorLen extends the bar past its start, and p3 is where
                        ' that line meets z = bottomZ.
                        CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, OtherCTeityaku(k).VecX, OtherCTeityaku(k).VecY, OtherCTeityaku(k).VecZ, -anchorLen, p1x, p1y, p1z)
                        CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, p1x, p1y, p1z, 0, 0, 1, -bottomZ, p3x, p3y, p3z)
                        CoordTool.CalcMove3D(p3x, p3y, p3z, 0, 0, 0, OtherCTeityaku(k).VecX, OtherCTeityaku(k).VecY, OtherCTeityaku(k).VecZ, vecZ / 4 + jointLen, p2x, p2y, p2z)
                        tipX = p2x
                        tipY = p2y
                        tipZ = p2z
                    Else
                        skip = True
                    End If
                Else
                    hookType = 1
                    Detail3D.SetRebarMaterialData(gradeNo, gradeName, 0, 0, hookType, matText, matVal1, anchorFactor, matVal3, matVal4, matVal5, "D" & OtherCTeityaku(k).Tkei)
                    anchorLen = OtherCTeityaku(k).Tkei * anchorFactor
                    baseX = OtherCTeityaku(k).PosX
                    baseY = OtherCTeityaku(k).PosY
                    baseZ = OtherCTeityaku(k).PosZ
                    CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, OtherCTeityaku(k).VecX, OtherCTeityaku(k).VecY, OtherCTeityaku(k).VecZ, -anchorLen, p1x, p1y, p1z)
                    CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, p1x, p1y, p1z, 0, 0, 1, -bottomZ, p3x, p3y, p3z)
                    ' The no-mate tip is the farther of the full anchorLen and 400 past the
                    ' crossing at z = bottomZ.
                    CoordTool.CalcMove3D(p3x, p3y, p3z, 0, 0, 0, OtherCTeityaku(k).VecX, OtherCTeityaku(k).VecY, OtherCTeityaku(k).VecZ, -400, p2x, p2y, p2z)
                    If Math.Sqrt((p2x - baseX) * (p2x - baseX) + (p2y - baseY) * (p2y - baseY) + (p2z - baseZ) * (p2z - baseZ)) > anchorLen Then
                        tipX = p2x
                        tipY = p2y
                        tipZ = p2z
                    Else
                        tipX = p1x
                        tipY = p1y
                        tipZ = p1z
                    End If
                End If
                ' Flagged bottom bars add a hoop reference line exactly as flagged top bars do,
                ' with the same offset rule.
                If OtherCTeityaku(k).Flag Mod 100 = 0 Then
                    offset = Detail3D.ToLargerBarSize(OtherCTeityaku(k).Tkei) / 2 + Detail3D.ToLargerBarSize(Val(tWTemp)) / 2
                    CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, 0 - Math.Sign(OtherCTeityaku(k).MovX), 0, 0, offset, o1x, o1y, o1z)
                    CoordTool.CalcMove3D(o1x, o1y, o1z, 0, 0, 0, 0, 0 - Math.Sign(OtherCTeityaku(k).MovY), 0, offset, o2x, o2y, o2z)
                    CoordTool.CalcMove3D(tipX, tipY, tipZ, 0, 0, 0, 0 - Math.Sign(OtherCTeityaku(k).MovX), 0, 0, offset, o3x, o3y, o3z)
                    CoordTool.CalcMove3D(o3x, o3y, o3z, 0, 0, 0, 0, 0 - Math.Sign(OtherCTeityaku(k).MovY), 0, offset, o4x, o4y, o4z)
                    UPHOOP(0, 0).x = UPHOOP(0, 0).x + 1
                    UPHOOP(CInt(UPHOOP(0, 0).x), 0).k = OtherCTeityaku(k).Tkei.ToString()
                    CoordTool.CalcCrossLinePlane(o2x, o2y, o2z, o4x, o4y, o4z, _
                        CTeityaku(0).Qmat(3, 1), CTeityaku(0).Qmat(3, 2), CTeityaku(0).Qmat(3, 3), CTeityaku(0).Qmat(3, 4), _
                        UPHOOP(CInt(UPHOOP(0, 0).x), 0).x, UPHOOP(CInt(UPHOOP(0, 0).x), 0).y, UPHOOP(CInt(UPHOOP(0, 0).x), 0).z)
                    UPHOOP(0, 1).x = UPHOOP(0, 1).x + 1
                    UPHOOP(CInt(UPHOOP(0, 1).x), 1).k = OtherCTeityaku(k).Tkei.ToString()
                    CoordTool.CalcCrossLinePlane(o2x, o2y, o2z, o4x, o4y, o4z, _
                        OtherCTeityaku(0).Qmat(3, 1), OtherCTeityaku(0).Qmat(3, 2), OtherCTeityaku(0).Qmat(3, 3), OtherCTeityaku(0).Qmat(3, 4), _
                        UPHOOP(CInt(UPHOOP(0, 1).x), 1).x, UPHOOP(CInt(UPHOOP(0, 1).x), 1).y, UPHOOP(CInt(UPHOOP(0, 1).x), 1).z)
                End If
                If Not skip Then
                    straight = False
                    ' When the bottom set has its own bar data, the straight test uses the column
                    ' polygon passed in: its Sin line and Buzai2 / 2 minus _cornerPlate.M as the
                    ' limit. Otherwise the tip must pass IsPointInsidePlanes against bd1.
                    If Not bottomBars(0).Sx = 0 Then
                        planeD = -(OtherCTeityaku(k).VecX * tipX + OtherCTeityaku(k).VecY * tipY + OtherCTeityaku(k).VecZ * tipZ)
                        CoordTool.CalcCrossLinePlane(column.SinSx, column.SinSy, column.SinSz, column.SinEx, column.SinEy, column.SinEz, _
                            OtherCTeityaku(k).VecX, OtherCTeityaku(k).VecY, OtherCTeityaku(k).VecZ, planeD, p3x, p3y, p3z)
                        Select Case column.LineID
                            Case CadLineID.FhasID
                                FileFormat.FoundationCoreHatch = SetDataClass.SearchJobDataFCChai(column.HaiRec)
                                _cornerPlate.D = FileFormat.FoundationCoreHatch.Kbr.D
                                _cornerPlate.U = FileFormat.FoundationCoreHatch.Kbr.U
                                _cornerPlate.L = FileFormat.FoundationCoreHatch.Kbr.L
                                _cornerPlate.R = FileFormat.FoundationCoreHatch.Kbr.R
                                _cornerPlate.M = FileFormat.FoundationCoreHatch.Kbr.M
                            Case CadLineID.RhasID
                                FileFormat.ColumnCoreHatch = SetDataClass.SearchJobDataCChai(JobData.PolygonArray(bottomIndex).HaiRec)
                                _cornerPlate.D = FileFormat.ColumnCoreHatch.Kbr.D
                                _cornerPlate.U = FileFormat.ColumnCoreHatch.Kbr.U
                                _cornerPlate.L = FileFormat.ColumnCoreHatch.Kbr.L
                                _cornerPlate.R = FileFormat.ColumnCoreHatch.Kbr.R
                                _cornerPlate.M = FileFormat.ColumnCoreHatch.Kbr.M
                        End Select
                        If Math.Sqrt((p3x - tipX) * (p3x - tipX) + (p3y - tipY) * (p3y - tipY) + (p3z - tipZ) * (p3z - tipZ)) < column.Buzai2 / 2 - _cornerPlate.M Then
                            straight = True
                        End If
                    ElseIf IsPointInsidePlanes(tipX, tipY, tipZ, bd1, 30) Then
                        straight = True
                    End If
                    If straight Then
                        elemIndex = UBound(elements) + 1
                        ReDim Preserve elements(elemIndex)
                        elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 2, .Kind = 11, .Thickness = OtherCTeityaku(k).Tkei, .TekMark = "D", .PointNum = 2, _
                            .Det3DRec = OtherCTeityaku(k).Det3DRec, .ShukinRec = OtherCTeityaku(k).Rec, .ShukinNo = OtherCTeityaku(k).ShukinNo}
                        ReDim elements(elemIndex).Points(2)
                        elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                        elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = tipX, .y = tipY, .z = tipZ}
                    Else
                        ' The bottom hook uses (GetBarSpacingFactor + 1) × size / 2, so a factor
                        ' of 4 and size 25 give 62.5 against 50 for the top hook.
                        bendR = (Detail3D.GetBarSpacingFactor(OtherCTeityaku(k).Tkei, 1) + 1) * OtherCTeityaku(k).Tkei / 2
                        CoordTool.CalcMove3D(tipX, tipY, tipZ, 0, 0, 0, OtherCTeityaku(k).MovX, OtherCTeityaku(k).MovY, OtherCTeityaku(k).MovZ, bendR, p1x, p1y, p1z)
                        ' The hook bends downward: p2 is bendR below p1, so rise is negative,
                        ' -62.5 for a horizontal Mov.
                        CoordTool.CalcMove3D(p1x, p1y, p1z, 0, 0, 0, 0, 0, 1000, -bendR, p2x, p2y, p2z)
                        rise = p2z - tipZ
                        ' The straight part ends at z = bottomZ + bendR + 10 - rise, which is
                        ' bottomZ + 135 for bendR 62.5 and a horizontal Mov.
                        CoordTool.CalcCrossLinePlane(baseX, baseY, baseZ, tipX, tipY, tipZ, 0, 0, 1, -(bottomZ + bendR + 10 - rise), p3x, p3y, p3z)

                        elemIndex = UBound(elements) + 1
                        ReDim Preserve elements(elemIndex)
                        elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 2, .Kind = 11, .Thickness = OtherCTeityaku(k).Tkei, .TekMark = "D", .PointNum = 2, _
                            .Det3DRec = OtherCTeityaku(k).Det3DRec, .ShukinRec = OtherCTeityaku(k).Rec, .ShukinNo = OtherCTeityaku(k).ShukinNo}
                        ReDim elements(elemIndex).Points(2)
                        elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                        elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = p3x, .y = p3y, .z = p3z}
                        anchorLen -= Math.Sqrt((p3x - baseX) * (p3x - baseX) + (p3y - baseY) * (p3y - baseY) + (p3z - baseZ) * (p3z - baseZ))

                        elemIndex = UBound(elements) + 1
                        ReDim Preserve elements(elemIndex)
                        elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 2, .Kind = 12, .Thickness = OtherCTeityaku(k).Tkei, .TekMark = "D", .PointNum = 0, _
                            .Det3DRec = OtherCTeityaku(k).Det3DRec, .ShukinRec = OtherCTeityaku(k).Rec, .ShukinNo = OtherCTeityaku(k).ShukinNo}
                        ReDim elements(elemIndex).Points(3)
                        CoordTool.CalcMove3D(p3x, p3y, p3z, 0, 0, 0, OtherCTeityaku(k).MovX, OtherCTeityaku(k).MovY, OtherCTeityaku(k).MovZ, bendR, arcX, arcY, arcZ)
                        elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = arcX, .y = arcY, .z = arcZ}
                        elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = OtherCTeityaku(k).VecY * OtherCTeityaku(k).MovZ - OtherCTeityaku(k).VecZ * OtherCTeityaku(k).MovY, _
                            .y = OtherCTeityaku(k).VecZ * OtherCTeityaku(k).MovX - OtherCTeityaku(k).VecX * OtherCTeityaku(k).MovZ, _
                            .z = OtherCTeityaku(k).VecX * OtherCTeityaku(k).MovY - OtherCTeityaku(k).VecY * OtherCTeityaku(k).MovX}
                        elements(elemIndex).Points(3) = New CoordTool.Point3D With {.x = p3x, .y = p3y, .z = p3z}
                        ' The arc end lies bendR below the centre and is the start of the tail.
                        CoordTool.CalcMove3D(elements(elemIndex).Points(1).x, elements(elemIndex).Points(1).y, elements(elemIndex).Points(1).z, 0, 0, 0, 0, 0, 1000, -bendR, baseX, baseY, baseZ)
                        axisX = elements(elemIndex).Points(2).x
                        axisY = elements(elemIndex).Points(2).y
                        axisZ = elements(elemIndex).Points(2).z
                        upX = 0
                        upY = 0
                        upZ = 1000
                        sideX = upY * axisZ - upZ * axisY
                        sideY = upZ * axisX - upX * axisZ
                        sideZ = upX * axisY - upY * axisX
                        upX = axisY * sideZ - axisZ * sideY
                        upY = axisZ * sideX - axisX * sideZ
                        upZ = axisX * sideY - axisY * sideX
                        uvnMat = New Double(4, 4) {}
                        CoordTool.CalcUVNMatrix(sideX, sideY, sideZ, upX, upY, upZ, elements(elemIndex).Points(1).x, elements(elemIndex).Points(1).y, elements(elemIndex).Points(1).z, uvnMat)
                        CoordTool.Observation(p3x, p3y, p3z, uvnMat, p1x, p1y, p1z)
                        CoordTool.Observation(baseX, baseY, baseZ, uvnMat, p2x, p2y, p2z)
                        If Math.Abs(p1x) > Math.Abs(p1y) Then
                            If Math.Abs(p1x) < 0.00001 Then
                                startAngle = 0
                            Else
                                startAngle = Math.Atan(p1y / p1x)
                                If p1x < 0 Then startAngle += Math.PI
                            End If
                        ElseIf Math.Abs(p1y) < 0.00001 Then
                            startAngle = 0
                        Else
                            startAngle = Math.PI / 2 - Math.Atan(p1x / p1y)
                            If p1y < 0 Then startAngle += Math.PI
                        End If
                        If Math.Abs(p2x) > Math.Abs(p2y) Then
                            If Math.Abs(p2x) < 0.00001 Then
                                endAngle = 0
                            Else
                                endAngle = Math.Atan(p2y / p2x)
                                If p2x < 0 Then endAngle += Math.PI
                            End If
                        ElseIf Math.Abs(p2y) < 0.00001 Then
                            endAngle = 0
                        Else
                            endAngle = Math.PI / 2 - Math.Atan(p2x / p2y)
                            If p2y < 0 Then endAngle += Math.PI
                        End If
                        ' The end angle is lowered by full turns until it is not above the start,
                        ' so the sweep is negative and PointNum holds negative degrees, for
                        ' example -90 for a quarter turn.
                        Do While startAngle < endAngle
                            endAngle -= 2 * Math.PI
                        Loop
                        sweep = endAngle - startAngle
                        Do While sweep < -2 * Math.PI
                            sweep += 2 * Math.PI
                        Loop
                        elements(elemIndex).PointNum = CInt(180 * sweep / Math.PI)
                        ' The length charge uses the absolute sweep, and no minimum tail is
                        ' applied, so a large arc can leave no tail at all.
                        anchorLen -= bendR * 2 * Math.Abs(sweep)
                        If anchorLen > 0 Then
                            ' The tail runs from the arc end along Mov with its Z part dropped.
                            CoordTool.CalcMove3D(baseX, baseY, baseZ, 0, 0, 0, OtherCTeityaku(k).MovX, OtherCTeityaku(k).MovY, 0, anchorLen, tipX, tipY, tipZ)
                            elemIndex = UBound(elements) + 1
                            ReDim Preserve elements(elemIndex)
                            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 2, .Kind = 11, .Thickness = OtherCTeityaku(k).Tkei, .TekMark = "D", .PointNum = 2, _
                                .Det3DRec = OtherCTeityaku(k).Det3DRec, .ShukinRec = OtherCTeityaku(k).Rec, .ShukinNo = OtherCTeityaku(k).ShukinNo}
                            ReDim elements(elemIndex).Points(2)
                            elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = baseX, .y = baseY, .z = baseZ}
                            elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = tipX, .y = tipY, .z = tipZ}
                        End If
                    End If
                End If
            End If
        Next

        '///////////////////////////////////////////////////////////////////////////////
        ' フープの配置
        '///////////////////////////////////////////////////////////////////////////////
        CMFLAG = JobData.PolygonArray(topIndex).Det3DRec
        ' CMFLAG is the top polygon's detail record and IcNum is fixed at 1; together with MNum
        ' they label whichever hoop element is built below.
        IcNum = 1
        ' MNum reads the first top record, so at least one top bar must have been accepted above.
        MNum = CTeityaku(1).ShukinNo

        ' Both ends with bar data give a hoop along the member axis described by pitch only.
        ' Otherwise eight cut points on both sides give two full rings, four points on the top
        ' side or on the bottom side give a ring copied to the other side's height, and any other
        ' count adds no hoop element.
        If Not topBars(0).Sx = 0 And Not bottomBars(0).Sx = 0 Then
            sMate = ""
            ' GetSiguHoopInfo is asked with mode 1 in this branch and in the top-four branch, and
            ' with mode 0 in the other two.
            If Not SetDataClass.GetSiguHoopInfo(hoopLevel, floorName, sHoopKei, eHoopKei, Hoop_Nissu, 1) Then
                sHoopKei = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                eHoopKei = BaseNHoopATO
                Hoop_Nissu = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                sMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                FillDetailFields("T", sHoopKei, eHoopKei, Hoop_Nissu, sMate)
            End If
            TCode = Detail3D.SplitNumericSuffix(sHoopKei, tWTemp)
            hoopSize = Detail3D.ToLargerBarSize(Val(tWTemp))

            ' tx and ty are where the member line from start to end crosses z = endZ; the hoop
            ' stands on that plan position from bottomZ to topZ.
            CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, 0, 0, 1, -endZ, tx, ty, tz)

            elemIndex = UBound(elements) + 1
            ReDim Preserve elements(elemIndex)
            ' PointNum holds the negative pitch, for example -100 for a pitch of 100, whereas the
            ' other hoop branches store 8 there.
            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 13, .Thickness = Val(tWTemp), .TekMark = TCode, .PIT = CInt(Hoop_Nissu), _
                .Typ = eHoopKei, .PointNum = CInt(-Hoop_Nissu), .Det3DRec = CMFLAG, .ShukinRec = IcNum, .ShukinNo = MNum, .Mate = sMate}
            ReDim elements(elemIndex).Points(8)
            elements(elemIndex).Points(1) = New CoordTool.Point3D With {.x = tx, .y = ty, .z = bottomZ}
            ' Points 2 and 4 carry ColumnCoreSettings.DY / 2 minus _cornerPlate.M in x, and Points
            ' 5 to 8 keep default coordinates.
            elements(elemIndex).Points(2) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
            elements(elemIndex).Points(3) = New CoordTool.Point3D With {.x = tx, .y = ty, .z = topZ}
            elements(elemIndex).Points(4) = New CoordTool.Point3D With {.x = FileFormat.ColumnCoreSettings.DY / 2 - _cornerPlate.M, .y = 0, .z = 0}
            elements(elemIndex).Points(5) = New CoordTool.Point3D()
            elements(elemIndex).Points(6) = New CoordTool.Point3D()
            elements(elemIndex).Points(7) = New CoordTool.Point3D()
            elements(elemIndex).Points(8) = New CoordTool.Point3D()
            ' The height is the z difference of Points 1 and 3, that is topZ - bottomZ in absolute
            ' value.
            tnLen = Math.Abs(elements(elemIndex).Points(1).z - elements(elemIndex).Points(3).z)
            ' HNum is one less than the count CountSegments returns for this height and pitch.
            topPC = CountSegments(tnLen, CInt(Hoop_Nissu)) - 1
            elements(elemIndex).HNum = topPC
        ElseIf UPHOOP(0, 0).x = 8 And UPHOOP(0, 1).x = 8 Then
            ' (0,0,*) ... 左　(1,0,*) ... 右 (2,0,*) ... 上 (3,0,*) ... 下
            Dim Hosu(3, 1, 1) As Double
            ' For each side the eight cut points are read in that side's frame, and the smallest
            ' and largest x and y are kept together with the index of the point that produced
            ' them.
            For LAWP = 0 To 1
                ' Integer.MaxValue and Integer.MinValue seed the search so the first point
                ' replaces all four extremes.
                Hosu(0, 0, LAWP) = Integer.MaxValue
                Hosu(1, 0, LAWP) = Integer.MinValue
                Hosu(2, 0, LAWP) = Integer.MaxValue
                Hosu(3, 0, LAWP) = Integer.MinValue
                For LAPU = 1 To 8
                    Select Case LAWP
                        Case 0 : CoordTool.Observation(UPHOOP(LAPU, LAWP).x, UPHOOP(LAPU, LAWP).y, UPHOOP(LAPU, LAWP).z, CTeityaku(0).Qmat, hx, hy, hz)
                        Case 1 : CoordTool.Observation(UPHOOP(LAPU, LAWP).x, UPHOOP(LAPU, LAWP).y, UPHOOP(LAPU, LAWP).z, OtherCTeityaku(0).Qmat, hx, hy, hz)
                    End Select
                    If Hosu(0, 0, LAWP) > hx Then Hosu(0, 0, LAWP) = hx : Hosu(0, 1, LAWP) = LAPU 'min
                    If Hosu(1, 0, LAWP) < hx Then Hosu(1, 0, LAWP) = hx : Hosu(1, 1, LAWP) = LAPU 'max
                    If Hosu(2, 0, LAWP) > hy Then Hosu(2, 0, LAWP) = hy : Hosu(2, 1, LAWP) = LAPU 'min
                    If Hosu(3, 0, LAWP) < hy Then Hosu(3, 0, LAWP) = hy : Hosu(3, 1, LAWP) = LAPU 'max
                Next
            Next

            sMate = ""
            If Not SetDataClass.GetSiguHoopInfo(hoopLevel, floorName, sHoopKei, eHoopKei, Hoop_Nissu, 0) Then
                sHoopKei = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                eHoopKei = BaseNHoopATO
                Hoop_Nissu = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                sMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                FillDetailFields("T", sHoopKei, eHoopKei, Hoop_Nissu, sMate)
            End If
            TCode = Detail3D.SplitNumericSuffix(sHoopKei, tWTemp)
            hoopSize = Detail3D.ToLargerBarSize(Val(tWTemp))

            elemIndex = UBound(elements) + 1
            ReDim Preserve elements(elemIndex)
            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 13, .Thickness = Val(tWTemp), .TekMark = TCode, .PIT = CInt(Hoop_Nissu), _
                .Typ = eHoopKei, .PointNum = 8, .Det3DRec = CMFLAG, .ShukinRec = IcNum, .ShukinNo = MNum, .Mate = sMate}
            ReDim elements(elemIndex).Points(8)
            For pn = 1 To 8
                elements(elemIndex).Points(pn) = New CoordTool.Point3D()
            Next
            ' Corners 1 to 4 are (min x, min y), (max x, min y), (max x, max y) and (min x, max y)
            ' in the side's frame at N = 0, mapped back to world by the inverse frame matrix. Side
            ' 0 fills Points 1 to 4 and side 1 Points 5 to 8, so points p and p + 4 are the same
            ' corner on the two sides.
            For hoopSide = 0 To 1
                invMat = New Double(4, 4) {}
                Select Case hoopSide
                    Case 0 : CoordTool.InverseMatrix(CTeityaku(0).Qmat, invMat)
                    Case 1 : CoordTool.InverseMatrix(OtherCTeityaku(0).Qmat, invMat)
                End Select
                hoopSize = Detail3D.ToLargerBarSize(Val(tWTemp)) / 2
                For corner = 1 To 4
                    Select Case corner
                        Case 1 : hx = Hosu(0, 0, hoopSide) : hy = Hosu(2, 0, hoopSide)
                        Case 2 : hx = Hosu(1, 0, hoopSide) : hy = Hosu(2, 0, hoopSide)
                        Case 3 : hx = Hosu(1, 0, hoopSide) : hy = Hosu(3, 0, hoopSide)
                        Case 4 : hx = Hosu(0, 0, hoopSide) : hy = Hosu(3, 0, hoopSide)
                    End Select
                    ptIdx = corner + hoopSide * 4
                    CoordTool.Observation(hx, hy, 0, invMat, elements(elemIndex).Points(ptIdx).x, elements(elemIndex).Points(ptIdx).y, elements(elemIndex).Points(ptIdx).z)
                Next
            Next
            ' Each corner pair defines an edge that is cut at z = bottomZ and z = topZ. Its ends
            ' are copied to lx, ly and lz first because the first cut overwrites the low point
            ' while the second cut still needs the original line.
            For pn = 1 To 4
                lowIdx = pn
                highIdx = pn + 4
                lx1 = elements(elemIndex).Points(lowIdx).x
                ly1 = elements(elemIndex).Points(lowIdx).y
                lz1 = elements(elemIndex).Points(lowIdx).z
                lx2 = elements(elemIndex).Points(highIdx).x
                ly2 = elements(elemIndex).Points(highIdx).y
                lz2 = elements(elemIndex).Points(highIdx).z
                ' ComputePlaneFromNormal with normal (0, 0, 1) through (0, 0, z) yields the
                ' horizontal plane at that height in pa to pd.
                Detail3D.ComputePlaneFromNormal(0, 0, 1, 0, 0, bottomZ, pa, pb, pc, pd)
                CoordTool.CalcCrossLinePlane(lx1, ly1, lz1, lx2, ly2, lz2, pa, pb, pc, pd, arcX, arcY, arcZ)
                elements(elemIndex).Points(lowIdx).x = arcX
                elements(elemIndex).Points(lowIdx).y = arcY
                elements(elemIndex).Points(lowIdx).z = arcZ
                Detail3D.ComputePlaneFromNormal(0, 0, 1, 0, 0, topZ, pa, pb, pc, pd)
                CoordTool.CalcCrossLinePlane(lx1, ly1, lz1, lx2, ly2, lz2, pa, pb, pc, pd, arcX, arcY, arcZ)
                elements(elemIndex).Points(highIdx).x = arcX
                elements(elemIndex).Points(highIdx).y = arcY
                elements(elemIndex).Points(highIdx).z = arcZ
            Next
            ' After the cuts, Points 1 and 5 lie at bottomZ and topZ, so the height is their
            ' difference.
            tnLen = Math.Abs(elements(elemIndex).Points(1).z - elements(elemIndex).Points(5).z)
            topPC = CountSegments(tnLen, CInt(Hoop_Nissu)) - 1
            elements(elemIndex).HNum = topPC
        ElseIf UPHOOP(0, 0).x = 4 Then
            ' Only the top side's four points are used, and the rectangle comes from their
            ' extremes in the top frame.
            Dim Hosu(3, 1, 1) As Double
            hoopSide = 0
            For LAPU = 1 To 4
                CoordTool.Observation(UPHOOP(LAPU, hoopSide).x, UPHOOP(LAPU, hoopSide).y, UPHOOP(LAPU, hoopSide).z, CTeityaku(0).Qmat, hx, hy, hz)
                If Hosu(0, 0, hoopSide) > hx Then Hosu(0, 0, hoopSide) = hx : Hosu(0, 1, hoopSide) = LAPU
                If Hosu(1, 0, hoopSide) < hx Then Hosu(1, 0, hoopSide) = hx : Hosu(1, 1, hoopSide) = LAPU
                If Hosu(2, 0, hoopSide) > hy Then Hosu(2, 0, hoopSide) = hy : Hosu(2, 1, hoopSide) = LAPU
                If Hosu(3, 0, hoopSide) < hy Then Hosu(3, 0, hoopSide) = hy : Hosu(3, 1, hoopSide) = LAPU
            Next

            sMate = ""
            ' Here alone the fallback type is the BHOOP key.
            If Not SetDataClass.GetSiguHoopInfo(hoopLevel, floorName, sHoopKei, eHoopKei, Hoop_Nissu, 1) Then
                sHoopKei = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                eHoopKei = BaseNHoopSAKI
                Hoop_Nissu = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                sMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                FillDetailFields("T", sHoopKei, eHoopKei, Hoop_Nissu, sMate)
            End If
            TCode = Detail3D.SplitNumericSuffix(sHoopKei, tWTemp)
            hoopSize = Detail3D.ToLargerBarSize(Val(tWTemp))

            elemIndex = UBound(elements) + 1
            ReDim Preserve elements(elemIndex)
            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 13, .Thickness = Val(tWTemp), .TekMark = TCode, .PIT = CInt(Hoop_Nissu), _
                .Typ = eHoopKei, .PointNum = 8, .Det3DRec = CMFLAG, .ShukinRec = IcNum, .ShukinNo = MNum, .Mate = sMate}
            ReDim elements(elemIndex).Points(8)
            For pn = 1 To 8
                elements(elemIndex).Points(pn) = New CoordTool.Point3D()
            Next
            ' originZ is the height of the bottom frame's origin in world space, found by mapping
            ' the local origin through the inverse of OtherCTeityaku(0).Qmat.
            invMat = New Double(4, 4) {}
            CoordTool.InverseMatrix(OtherCTeityaku(0).Qmat, invMat)
            CoordTool.Observation(0, 0, 0, invMat, originX, originY, originZ)
            ' Both rings use the top frame's inverse and the same four extremes, so the second
            ' ring repeats the first in plan and only its z is replaced by originZ.
            For hoopSide = 0 To 1
                invMat = New Double(4, 4) {}
                CoordTool.InverseMatrix(CTeityaku(0).Qmat, invMat)
                For corner = 1 To 4
                    Select Case corner
                        Case 1 : hx = Hosu(0, 0, 0) : hy = Hosu(2, 0, 0)
                        Case 2 : hx = Hosu(1, 0, 0) : hy = Hosu(2, 0, 0)
                        Case 3 : hx = Hosu(1, 0, 0) : hy = Hosu(3, 0, 0)
                        Case 4 : hx = Hosu(0, 0, 0) : hy = Hosu(3, 0, 0)
                    End Select
                    ptIdx = corner + hoopSide * 4
                    CoordTool.Observation(hx, hy, 0, invMat, elements(elemIndex).Points(ptIdx).x, elements(elemIndex).Points(ptIdx).y, elements(elemIndex).Points(ptIdx).z)
                    If hoopSide = 1 Then
                        elements(elemIndex).Points(ptIdx).z = originZ
                    End If
                Next
            Next
            ' The height is the z difference between the first ring and the ring moved to originZ.
            tnLen = Math.Abs(elements(elemIndex).Points(1).z - elements(elemIndex).Points(5).z)
            topPC = CountSegments(tnLen, CInt(Hoop_Nissu)) - 1
            elements(elemIndex).HNum = topPC
        ElseIf UPHOOP(0, 1).x = 4 Then
            ' Mirror of the previous branch: the bottom side's four points give the rectangle in
            ' the bottom frame, both rings are mapped with that frame's inverse, and the first
            ' ring's z becomes the top frame origin's height.
            Dim Hosu(3, 1, 1) As Double
            hoopSide = 1
            For LAPU = 1 To 4
                CoordTool.Observation(UPHOOP(LAPU, hoopSide).x, UPHOOP(LAPU, hoopSide).y, UPHOOP(LAPU, hoopSide).z, OtherCTeityaku(0).Qmat, hx, hy, hz)
                If Hosu(0, 0, hoopSide) > hx Then Hosu(0, 0, hoopSide) = hx : Hosu(0, 1, hoopSide) = LAPU
                If Hosu(1, 0, hoopSide) < hx Then Hosu(1, 0, hoopSide) = hx : Hosu(1, 1, hoopSide) = LAPU
                If Hosu(2, 0, hoopSide) > hy Then Hosu(2, 0, hoopSide) = hy : Hosu(2, 1, hoopSide) = LAPU
                If Hosu(3, 0, hoopSide) < hy Then Hosu(3, 0, hoopSide) = hy : Hosu(3, 1, hoopSide) = LAPU
            Next

            sMate = ""
            If Not SetDataClass.GetSiguHoopInfo(hoopLevel, floorName, sHoopKei, eHoopKei, Hoop_Nissu, 0) Then
                sHoopKei = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.THOOP.KEI)
                eHoopKei = BaseNHoopATO
                Hoop_Nissu = JobData.BuildSettings.Rebar.SiguHoop.Pitch
                sMate = JobData.BuildSettings.Rebar.SiguHoop.Mate
                FillDetailFields("T", sHoopKei, eHoopKei, Hoop_Nissu, sMate)
            End If
            TCode = Detail3D.SplitNumericSuffix(sHoopKei, tWTemp)
            hoopSize = Detail3D.ToLargerBarSize(Val(tWTemp))

            elemIndex = UBound(elements) + 1
            ReDim Preserve elements(elemIndex)
            elements(elemIndex) = New ColumnElement With {.CCDanmeFlag = 1, .Kind = 13, .Thickness = Val(tWTemp), .TekMark = TCode, .PIT = CInt(Hoop_Nissu), _
                .Typ = eHoopKei, .PointNum = 8, .Det3DRec = CMFLAG, .ShukinRec = IcNum, .ShukinNo = MNum, .Mate = sMate}
            ReDim elements(elemIndex).Points(8)
            For pn = 1 To 8
                elements(elemIndex).Points(pn) = New CoordTool.Point3D()
            Next
            invMat = New Double(4, 4) {}
            CoordTool.InverseMatrix(CTeityaku(0).Qmat, invMat)
            CoordTool.Observation(0, 0, 0, invMat, originX, originY, originZ)
            For hoopSide = 0 To 1
                invMat = New Double(4, 4) {}
                CoordTool.InverseMatrix(OtherCTeityaku(0).Qmat, invMat)
                For corner = 1 To 4
                    Select Case corner
                        Case 1 : hx = Hosu(0, 0, 1) : hy = Hosu(2, 0, 1)
                        Case 2 : hx = Hosu(1, 0, 1) : hy = Hosu(2, 0, 1)
                        Case 3 : hx = Hosu(1, 0, 1) : hy = Hosu(3, 0, 1)
                        Case 4 : hx = Hosu(0, 0, 1) : hy = Hosu(3, 0, 1)
                    End Select
                    ptIdx = corner + hoopSide * 4
                    CoordTool.Observation(hx, hy, 0, invMat, elements(elemIndex).Points(ptIdx).x, elements(elemIndex).Points(ptIdx).y, elements(elemIndex).Points(ptIdx).z)
                    If hoopSide = 0 Then
                        elements(elemIndex).Points(ptIdx).z = originZ
                    End If
                Next
            Next
            tnLen = Math.Abs(elements(elemIndex).Points(1).z - elements(elemIndex).Points(5).z)
            topPC = CountSegments(tnLen, CInt(Hoop_Nissu)) - 1
            elements(elemIndex).HNum = topPC
        End If

        ' True is returned even when no hoop branch matched and the hoop section appended nothing.
        BuildColumnHoops = True

    End Function

End Class
End Namespace
