' Builds 3D solids for placement drawings and draws their edges or section outlines into the
' Simple and Detail parts of a PolyDataArrangeDraw. ArrangeWindowWallDraw picks a hatch and
' settings record by HaiFile and stores them in shared FileFormat fields. It then resolves the
' bottom and top nodes, expands the 2D solid records through BuildCoordinateTable, and draws both
' the expanded and the raw solids. ArrangeDiaphragmDraw draws stored solids as they are, and
' ArrangeSteelDiaphragmDraw turns each two-point record into a box capped perpendicular to its
' axis. BuildBodySolids reads the same shared ColumnCoreHatch and ColumnCoreSettings state, so
' those must be filled before it runs; it writes main and secondary solids into its two ByRef
' structures.
Imports GarroLor
Imports GarroLor.CalcSub
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Imports GarroLor.GraphTool
Imports GarroLor.Poly3D
Imports GarroLor.SetDataClass

Namespace App.Geometry
    Partial Friend Class PolygonBuilder2

#Region "立体配置組み立て"

#Region "PP配置データのソリッドを取得する"
        ''' <summary>
        ''' PP配置データのソリッドを取得する
        ''' </summary>
        Friend Shared Function ArrangeWindowWallDraw(ByVal CCHpis As Polygon3DArrayxStructure, ByVal flname As String, ByVal ZPlane As Plane3D) As PolyDataArrangeDraw

            ' Collects the drawn output; it is returned empty when either node cannot be resolved.
            Dim PDAD As New PolyDataArrangeDraw

            Dim KEINOD1 As KEINODExStructure
            Dim j1 As Integer, j2 As Integer, j3 As Integer, j4 As Integer, j5 As Integer, j6 As Integer

            '注目するハイ情報から配置データを取得する
            With CCHpis
                ' Only "CCCHAI" and "PPPHAI" load records; any other HaiFile leaves the shared
                ' FileFormat fields as an earlier call set them.
                Select Case .HaiFile
                    Case "CCCHAI"
                        FileFormat.ColumnCoreHatch = SetCCChai(CalcSub.GetCChaiByGid(.HaiRec))
                        FileFormat.ColumnCoreSettings = SetCCCsta(JobData.CCCSTA(.StaRec))
                    Case "PPPHAI"
                        FileFormat.PilePlanHatch = SetPPPhai(CalcSub.GetPPTHaiByGid(.HaiRec))
                        FileFormat.ColumnCoreSettings = SetPPPsta(JobData.PPPSTA(.StaRec))
                        ' The pile-plan branch copies node IDs and Fugo into ColumnCoreHatch, so
                        ' the code below reads one set of fields for both record kinds.
                        FileFormat.ColumnCoreHatch.BNodeID = FileFormat.PilePlanHatch.BNodeID
                        FileFormat.ColumnCoreHatch.TNodeID = FileFormat.PilePlanHatch.TNodeID
                        FileFormat.ColumnCoreHatch.Fugo = FileFormat.PilePlanHatch.Fugo
                End Select
            End With

            ' The bottom node comes from BNodeID and the top node from TNodeID; both are resolved
            ' before either is checked.
            Dim KEINOD0 As KEINODExStructure = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)

            KEINOD1 = CalcSub.GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)

            Dim STRflags1 As String = ""
            Dim STRflags2 As String = ""
            Dim STRflags3 As String = ""

            ' When GetNodeCoordinates returns False for either node, nothing is drawn and PDAD
            ' comes back empty.
            If GetNodeCoordinates(KEINOD0, j1, j2, j3, STRflags1, STRflags2, STRflags3) Then

                Dim wkKEINOD1 As KEINODExStructure = KEINOD1

                ' The flags are cleared again before the top node is read, and this call passes
                ' them in the reverse order from the bottom-node call; keep that order when
                ' editing.
                STRflags3 = "" : STRflags2 = "" : STRflags1 = ""
                If GetNodeCoordinates(wkKEINOD1, j4, j5, j6, STRflags3, STRflags2, STRflags1) Then

                    ' Orders the two coordinate triples so the first holds the smaller third
                    ' value; for example, j3 = 10 and j6 = 5 swap all three pairs.
                    If j3 > j6 Then
                        SwapValue(j1, j4)
                        SwapValue(j2, j5)
                        SwapValue(j3, j6)
                    End If

                    ' The symbol is passed on with spaces removed, together with the lower Z of
                    ' the two nodes from MinNodeZ.
                    Dim WKstr As String = SCLib4.RemoveSpaces(FileFormat.ColumnCoreHatch.Fugo)
                    SetCJJstaData(SetCJJpos())
                    Dim fg As String = ""
                    SetBPLstaData(MinNodeZ(FileFormat.ColumnCoreHatch.BNodeID, FileFormat.ColumnCoreHatch.TNodeID), WKstr, fg)
                    ''4.4　立体配置の作成
                    ''4.4.1　2D情報による3D立体の作成
                    Dim Solid2Ds(,), Solid2Dpiv(,), Solid2Dzoku(,) As Double

                    ' Row and column 0 are reserved. Column 0 of Solid2Ds holds PointNum, column 0
                    ' of Solid2Dpiv holds PointFlag, and columns 1–8 hold the point coordinates
                    ' split by axis. A solid with more than eight points would overflow these
                    ' rows.
                    ReDim Solid2Ds(UBound(CCHpis.Solids), 8)
                    ReDim Solid2Dpiv(UBound(CCHpis.Solids), 8)
                    ReDim Solid2Dzoku(UBound(CCHpis.Solids), 8)

                    Dim i As Integer, j As Integer

                    ' Solids element 0 is skipped, matching the 1-based solid lists built in
                    ' BuildBodySolids.
                    For i = 1 To UBound(CCHpis.Solids)

                        Solid2Ds(i, 0) = CCHpis.Solids(i).PointNum
                        Solid2Dpiv(i, 0) = CCHpis.Solids(i).PointFlag

                        For j = 1 To UBound(CCHpis.Solids(i).Points)
                            Solid2Ds(i, j) = CCHpis.Solids(i).Points(j).x
                            Solid2Dpiv(i, j) = CCHpis.Solids(i).Points(j).y
                            Solid2Dzoku(i, j) = CCHpis.Solids(i).Points(j).z
                        Next j
                    Next i

                    Dim SolidPx(,), SolidPy(,), SolidPz(,) As Double

                    ' The arrays start as single cells and BuildCoordinateTable fills them; its
                    ' result rows are read from index 1 onward.
                    ReDim SolidPx(0, 0)
                    ReDim SolidPy(0, 0)
                    ReDim SolidPz(0, 0)

                    BuildCoordinateTable(Solid2Ds, Solid2Dpiv, Solid2Dzoku, SolidPx, SolidPy, SolidPz)

                    For i = 1 To UBound(SolidPx)

                        ' A PointNum of -1 marks a cylinder record. Points 1 and 2 are the axis
                        ' ends, and column 0 of the Y table carries the radius from PointFlag,
                        ' which BuildBodySolids sets to half of DY.
                        If SolidPx(i, 0) = -1 Then
                            Dim wksolid(8) As Point3D
                            Dim NS As Point3D = New Point3D(SolidPx(i, 1), SolidPy(i, 1), SolidPz(i, 1))
                            Dim NE As Point3D = New Point3D(SolidPx(i, 2), SolidPy(i, 2), SolidPz(i, 2))
                            Dim pryday As Double = SolidPy(i, 0)
                            ' SetCylinderBox turns the axis and radius into eight box corners in
                            ' wksolid.
                            SetCylinderBox(NS, NE,
                                           pryday, wksolid)
                            ' Plane (0,0,1,-z) is the horizontal plane at height z, so the caps
                            ' are flattened onto the start and end heights. The trailing 0 and 1
                            ' pair with the start corners 1–4 and the end corners 5–8.
                            ProjectPointsToPlane(wksolid, New Plane3D((0), (0), (1), -NS.Z), 0)
                            ProjectPointsToPlane(wksolid, New Plane3D((0), (0), (1), -NE.Z), 1)
                            ' Cylinders are drawn as a section outline cut by ZPlane into the
                            ' Simple part.
                            DrawSectionOutline(flname, ZPlane, CCHpis.LineID, CCHpis.Solids(i), wksolid, PDAD.Simple, False)

                        Else
                            '平面体のポリライン住所を計算する
                            Dim Solid1 As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            ' Other records are treated as eight-corner solids and their edges are
                            ' drawn directly; the loop reads exactly eight columns.
                            For j = 1 To 8

                                Solid1.Points(j).x = SolidPx(i, j)
                                Solid1.Points(j).y = SolidPy(i, j)
                                Solid1.Points(j).z = SolidPz(i, j)

                            Next j


                            DrawSolidEdges(flname, Solid1, PDAD.Simple)

                        End If

                    Next i

                    ' The second pass uses the raw 2D tables instead of the BuildCoordinateTable
                    ' output and draws into Detail, so Simple and Detail can differ for the same
                    ' input.
                    For i = 1 To UBound(Solid2Ds)

                        If Solid2Ds(i, 0) = -1 Then
                            Dim wksolid(8) As Point3D
                            Dim NS As Point3D = New Point3D(Solid2Ds(i, 1), Solid2Dpiv(i, 1), Solid2Dzoku(i, 1))
                            Dim NE As Point3D = New Point3D(Solid2Ds(i, 2), Solid2Dpiv(i, 2), Solid2Dzoku(i, 2))
                            Dim pryday As Double = Solid2Dpiv(i, 0)
                            SetCylinderBox(NS, NE,
                                           pryday, wksolid)
                            ProjectPointsToPlane(wksolid, New Plane3D((0), (0), (1), -NS.Z), 0)
                            ProjectPointsToPlane(wksolid, New Plane3D((0), (0), (1), -NE.Z), 1)
                            DrawSectionOutline(flname, ZPlane, CCHpis.LineID, CCHpis.Solids(i), wksolid, PDAD.Detail, False)
                        Else
                            '平面体のポリライン住所を計算する
                            Dim Solid1 As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For j = 1 To 8

                                Solid1.Points(j).x = Solid2Ds(i, j)
                                Solid1.Points(j).y = Solid2Dpiv(i, j)
                                Solid1.Points(j).z = Solid2Dzoku(i, j)
                            Next j
                            DrawSolidEdges(flname, Solid1, PDAD.Detail)
                        End If
                    Next i

                End If
            End If

            ' Returned with only the parts drawn above filled; the node lookups can leave it
            ' empty.
            Return PDAD

        End Function
#End Region

#Region "直方体配置データのソリッドを取得する"
        ''' <summary>
        ''' CCH直方体配置データのソリッドを取得する
        ''' </summary>
        Friend Shared Function ArrangeDiaphragmDraw(ByVal CCHpis As Polygon3DArrayxStructure,
                                           ByVal flname As String,
                                           ByVal ZPlane As Plane3D) As PolyDataArrangeDraw

            ' Every solid is drawn unchanged into both Simple and Detail; with SolidNum 0 the
            ' result is empty.
            Dim PDAD As New PolyDataArrangeDraw

            ' Solids are read from index 1 through SolidNum, so SolidNum must not exceed the upper
            ' bound of Solids.
            For i As Integer = 1 To CCHpis.SolidNum

                DrawSolidEdges(flname, CCHpis.Solids(i), PDAD.Simple)
                DrawSolidEdges(flname, CCHpis.Solids(i), PDAD.Detail)

            Next i

            Return PDAD

        End Function
#End Region

#Region "円柱体配置データのソリッドを取得する"
        ''' <summary>
        ''' 円柱体配置データのソリッドを取得する
        ''' </summary>
        Friend Shared Function ArrangeSteelDiaphragmDraw(ByVal CCHpis As Polygon3DArrayxStructure, ByVal flname As String,
                                               ByVal ZPlane As Plane3D) As PolyDataArrangeDraw

            Dim PDAD As New PolyDataArrangeDraw

            ' Each record is treated as a cylinder: points 1 and 2 are the axis ends and PointFlag
            ' is the radius.
            For i As Integer = 1 To CCHpis.SolidNum
                '円柱体内部に必要な直方体を算出する
                Dim wksolid(8) As Point3D
                Dim NS As Point3D = New Point3D(CCHpis.Solids(i).Points(1).x, CCHpis.Solids(i).Points(1).y, CCHpis.Solids(i).Points(1).z)
                Dim NE As Point3D = New Point3D(CCHpis.Solids(i).Points(2).x, CCHpis.Solids(i).Points(2).y, CCHpis.Solids(i).Points(2).z)
                ' The radius comes from PointFlag, in the same form BuildBodySolids writes for
                ' cylinders (half of DY).
                Dim pryday As Double = CCHpis.Solids(i).PointFlag
                SetCylinderBox(NS, NE,
                               pryday, wksolid)
                Dim NVx As Double, NVy As Double, NVz As Double
                ' KeiVec gives the direction from NS to NE. Used as the plane normal below, it
                ' makes both caps perpendicular to the axis, unlike the horizontal caps in
                ' ArrangeWindowWallDraw.
                KeiVec(NS.X, NS.Y, NS.Z, NE.X, NE.Y, NE.Z, NVx, NVy, NVz)
                ProjectPointsToPlane(wksolid, New Plane3D(NS.X, NS.Y, NS.Z, NVx, NVy, NVz), 0)
                ProjectPointsToPlane(wksolid, New Plane3D(NE.X, NE.Y, NE.Z, NVx, NVy, NVz), 1)
                ' The same box feeds both parts, so Simple and Detail get identical outlines.
                DrawSectionOutline(flname, ZPlane, CCHpis.LineID, CCHpis.Solids(i), wksolid, PDAD.Simple, False)
                DrawSectionOutline(flname, ZPlane, CCHpis.LineID, CCHpis.Solids(i), wksolid, PDAD.Detail, False)
            Next i

            Return PDAD

        End Function
#End Region

#Region "CCH配置データのソリッドを取得する"
        ''' <summary>
        ''' CCH配置データのソリッドを取得する
        ''' </summary>
        Private Shared Sub BuildBodySolids(ByVal KEINOD0 As KEINODExStructure,
                                             ByVal KEINOD1 As KEINODExStructure,
                                             ByRef CCHpis As Polygon3DArrayxStructure,
                                             ByRef CCHpisBase As Polygon3DArrayxStructure)

            ' BotVec and TopVec keep the raw node positions, while KEINODS and KEINODE receive the
            ' positions shifted by the offsets.
            Dim BotVec As New Point3D
            Dim TopVec As New Point3D

            Dim KEINODS As New Point3D
            Dim KEINODE As New Point3D

            Dim BVec As Vector3D
            Dim MVec As Vector3D
            Dim TVec As Vector3D

            ' Each list holds an unused element 0, and solids are appended from index 1, so UBound
            ' equals the number of solids. For example, one cylinder gives UBound 1 and SolidNum
            ' 1.
            Dim Solid1(0) As Polygon3DArrayxStructure.Polygon3DSolid
            Dim Solid2(0) As Polygon3DArrayxStructure.Polygon3DSolid

            Dim ComponentNum As Integer
            Dim i As Integer
            Solid1(0) = New Polygon3DArrayxStructure.Polygon3DSolid
            Solid2(0) = New Polygon3DArrayxStructure.Polygon3DSolid

            '節点内の成分を取出す。
            BotVec.X = KEINOD0.PosiX
            TopVec.X = KEINOD1.PosiX

            BotVec.Y = KEINOD0.PosiY
            TopVec.Y = KEINOD1.PosiY

            BotVec.Z = KEINOD0.PosiZ
            TopVec.Z = KEINOD1.PosiZ

            ' Start and end get their own offsets, so the member axis can shift and tilt relative
            ' to the node line.
            KEINODS.X = BotVec.X + ColumnCoreHatch.OffsetRC.BX
            KEINODE.X = TopVec.X + ColumnCoreHatch.OffsetRC.TX

            KEINODS.Y = BotVec.Y + ColumnCoreHatch.OffsetRC.BY
            KEINODE.Y = TopVec.Y + ColumnCoreHatch.OffsetRC.TY

            KEINODS.Z = BotVec.Z + ColumnCoreHatch.OffsetRC.BZ
            KEINODE.Z = TopVec.Z + ColumnCoreHatch.OffsetRC.TZ

            ' Keeps the start end lower in Z, and swaps the raw positions too so they still pair
            ' with their ends.
            If KEINODS.Z > KEINODE.Z Then
                SwapValue(KEINODS.X, KEINODE.X)
                SwapValue(BotVec.X, TopVec.X)
                SwapValue(KEINODS.Y, KEINODE.Y)
                SwapValue(BotVec.Y, TopVec.Y)
                SwapValue(KEINODS.Z, KEINODE.Z)
                SwapValue(BotVec.Z, TopVec.Z)
            End If

            ' A zero-length axis leaves CCHpis and CCHpisBase untouched, with no Sin coordinates
            ' or solids written.
            If PointPointDist3D(KEINODS, KEINODE) < 0.000001 Then Exit Sub

            ' KEIJYO "0" builds cylinder records (PointNum -1) holding the axis ends, with two
            ' (0,0,1) vectors in points 3 and 4. Any other value builds rotated rectangular
            ' prisms.
            If ColumnCoreSettings.KEIJYO = "0" Then
                ReDim Preserve Solid1(UBound(Solid1) + 1)

                Solid1(1) = New Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = ColumnCoreSettings.DY / 2}
                With Solid1(1)
                    With .Points(1)
                        .x = KEINODS.X : .y = KEINODS.Y : .z = KEINODS.Z
                    End With
                    With .Points(2)
                        .x = KEINODE.X : .y = KEINODE.Y : .z = KEINODE.Z
                    End With
                    With .Points(3)
                        .x = 0 : .y = 0 : .z = 1
                    End With
                    With .Points(4)
                        .x = 0 : .y = 0 : .z = 1
                    End With
                End With

                ' With a positive MW, a second, larger cylinder goes to CCHpisBase. For example,
                ' DY = 600 and MW = 50 give radius 350 and Buzai2 = 700.
                If ColumnCoreHatch.Thickness.MW > 0 Then

                    CCHpisBase.Buzai2 = ColumnCoreSettings.DY + ColumnCoreHatch.Thickness.MW * 2
                    ReDim Preserve Solid2(UBound(Solid2) + 1)
                    Solid2(1) = New Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = ColumnCoreSettings.DY / 2 + ColumnCoreHatch.Thickness.MW}
                    With Solid2(1)
                        With .Points(1)
                            .x = KEINODS.X : .y = KEINODS.Y : .z = KEINODS.Z
                        End With
                        With .Points(2)
                            .x = KEINODE.X : .y = KEINODE.Y : .z = KEINODE.Z
                        End With
                        With .Points(3)
                            .x = 0 : .y = 0 : .z = 1
                        End With
                        With .Points(4)
                            .x = 0 : .y = 0 : .z = 1
                        End With
                    End With
                End If
            Else

                BVec = New Vector3D
                MVec = New Vector3D
                TVec = New Vector3D

                ' ComputeOrthoFrame derives two cross-section axes, BVec and MVec, from the member
                ' axis; the rectangle corners are laid out along them.
                ComputeOrthoFrame(KEINODS, KEINODE, BVec, MVec, TVec)

                Dim WorkPoly3D0(8) As Point3D

                For i = 0 To 8
                    WorkPoly3D0(i) = New Point3D
                Next

                ' Half widths, so the corners sit symmetrically about the axis; DX = 800 gives
                ' ±400.
                Dim DX As Double = ColumnCoreSettings.DX / 2
                Dim DY As Double = ColumnCoreSettings.DY / 2

                Dim WorkPosX As Double
                Dim WorkPosY As Double
                Dim WorkPosZ As Double
                ' Pass 0 fills start corners 1–4 and pass 1 fills end corners 5–8. Both use the
                ' same corner order (-DX,-DY), (DX,-DY), (DX,DY), (-DX,DY), so corner k and corner
                ' k+4 form a lengthwise edge.
                For ComponentNum = 0 To 1
                    Select Case ComponentNum
                        Case 0 : WorkPosX = KEINODS.X : WorkPosY = KEINODS.Y : WorkPosZ = KEINODS.Z
                        Case 1 : WorkPosX = KEINODE.X : WorkPosY = KEINODE.Y : WorkPosZ = KEINODE.Z
                    End Select

                    TransformPointByRotations(WorkPosX, WorkPosY, WorkPosZ,
                       -DX, -DY,
                       BVec.X, BVec.Y, BVec.Z,
                       MVec.X, MVec.Y, MVec.Z,
                       WorkPoly3D0(1 + ComponentNum * 4).X, WorkPoly3D0(1 + ComponentNum * 4).Y, WorkPoly3D0(1 + ComponentNum * 4).Z)
                    TransformPointByRotations(WorkPosX, WorkPosY, WorkPosZ,
                       DX, -DY,
                       BVec.X, BVec.Y, BVec.Z,
                       MVec.X, MVec.Y, MVec.Z,
                       WorkPoly3D0(2 + ComponentNum * 4).X, WorkPoly3D0(2 + ComponentNum * 4).Y, WorkPoly3D0(2 + ComponentNum * 4).Z)

                    TransformPointByRotations(WorkPosX, WorkPosY, WorkPosZ,
                       DX, DY,
                       BVec.X, BVec.Y, BVec.Z,
                       MVec.X, MVec.Y, MVec.Z,
                       WorkPoly3D0(3 + ComponentNum * 4).X, WorkPoly3D0(3 + ComponentNum * 4).Y, WorkPoly3D0(3 + ComponentNum * 4).Z)

                    TransformPointByRotations(WorkPosX, WorkPosY, WorkPosZ,
                       -DX,
                       DY,
                       BVec.X, BVec.Y, BVec.Z,
                       MVec.X, MVec.Y, MVec.Z,
                       WorkPoly3D0(4 + ComponentNum * 4).X, WorkPoly3D0(4 + ComponentNum * 4).Y, WorkPoly3D0(4 + ComponentNum * 4).Z)
                Next ComponentNum

                ' Rotates all eight corners about the axis NS–NE by AngleRC, after the rectangle
                ' has been placed in the unrotated frame.
                For i = 1 To 8
                    Dim WorkPoint As New Point3D
                    AxisRotate(WorkPoly3D0(i),
                               KEINODS,
                               KEINODE,
                               ColumnCoreHatch.AngleRC,
                               WorkPoint)
                    WorkPoly3D0(i).X = WorkPoint.X
                    WorkPoly3D0(i).Y = WorkPoint.Y
                    WorkPoly3D0(i).Z = WorkPoint.Z
                Next i

                ' Flattens the start and end caps onto horizontal planes at their node heights, so
                ' the prism ends are level rather than square to a sloping axis.
                ProjectPointsToPlane(WorkPoly3D0, New Plane3D((0), (0), (1), -KEINODS.Z), 0)
                ProjectPointsToPlane(WorkPoly3D0, New Plane3D((0), (0), (1), -KEINODE.Z), 1)
                ' The outer prism becomes Solid1 and ends up in CCHpis.
                AppendSolid(WorkPoly3D0, Solid1, 0.0)


                '鉄筋の内側にコンクリートがある場合
                If ColumnCoreHatch.Thickness.LW > 0 Or ColumnCoreHatch.Thickness.DW > 0 Or ColumnCoreHatch.Thickness.RW > 0 Or ColumnCoreHatch.Thickness.UW > 0 Then
                    Dim WorkPoly3DK(8) As Point3D
                    For i = 0 To 8
                        ' Builds a separate copy, so the moves below change only the inset points
                        ' while WorkPoly3D0 keeps the outer corners.
                        WorkPoly3DK(i) = New Point3D(WorkPoly3D0(i).X, WorkPoly3D0(i).Y, WorkPoly3D0(i).Z)
                    Next

                    If ColumnCoreHatch.Thickness.LW > 0 Then
                        ' Every move measures its direction along an edge of the unchanged outer
                        ' box WorkPoly3D0. Moves from several sides on one corner therefore add
                        ' up, and the order of the four blocks does not change the result.
                        CalcMove3D(WorkPoly3DK(1), WorkPoly3D0(2), WorkPoly3D0(1),
                                   ColumnCoreHatch.Thickness.LW, WorkPoly3DK(1))

                        CalcMove3D(WorkPoly3DK(4), WorkPoly3D0(2), WorkPoly3D0(1),
                                   ColumnCoreHatch.Thickness.LW, WorkPoly3DK(4))

                        CalcMove3D(WorkPoly3DK(5), WorkPoly3D0(6), WorkPoly3D0(5),
                                   ColumnCoreHatch.Thickness.LW, WorkPoly3DK(5))

                        CalcMove3D(WorkPoly3DK(8), WorkPoly3D0(6), WorkPoly3D0(5),
                                   ColumnCoreHatch.Thickness.LW, WorkPoly3DK(8))
                    End If

                    If ColumnCoreHatch.Thickness.DW > 0 Then
                        ' Corners 1 and 2 (and 5 and 6) move along the edge toward corners 4 and
                        ' 8, the side opposite the UW inset.
                        CalcMove3D(WorkPoly3DK(1), WorkPoly3D0(4), WorkPoly3D0(1),
                                   ColumnCoreHatch.Thickness.DW, WorkPoly3DK(1))
                        CalcMove3D(WorkPoly3DK(2), WorkPoly3D0(4), WorkPoly3D0(1),
                                   ColumnCoreHatch.Thickness.DW, WorkPoly3DK(2))

                        CalcMove3D(WorkPoly3DK(5), WorkPoly3D0(8), WorkPoly3D0(5),
                                   ColumnCoreHatch.Thickness.DW, WorkPoly3DK(5))
                        CalcMove3D(WorkPoly3DK(6), WorkPoly3D0(8), WorkPoly3D0(5),
                                   ColumnCoreHatch.Thickness.DW, WorkPoly3DK(6))
                    End If

                    If ColumnCoreHatch.Thickness.RW > 0 Then
                        ' Corners 2 and 3 (and 6 and 7) move along the 1–2 edge, the side opposite
                        ' the LW inset.
                        CalcMove3D(WorkPoly3DK(2), WorkPoly3D0(1), WorkPoly3D0(2),
                                   ColumnCoreHatch.Thickness.RW, WorkPoly3DK(2))

                        CalcMove3D(WorkPoly3DK(3), WorkPoly3D0(1), WorkPoly3D0(2),
                                   ColumnCoreHatch.Thickness.RW, WorkPoly3DK(3))

                        CalcMove3D(WorkPoly3DK(6), WorkPoly3D0(5), WorkPoly3D0(6),
                                   ColumnCoreHatch.Thickness.RW, WorkPoly3DK(6))

                        CalcMove3D(WorkPoly3DK(7), WorkPoly3D0(5), WorkPoly3D0(6),
                                   ColumnCoreHatch.Thickness.RW, WorkPoly3DK(7))
                    End If

                    If ColumnCoreHatch.Thickness.UW > 0 Then
                        ' Corners 3 and 4 (and 7 and 8) move along the 1–4 edge, completing the
                        ' four-sided inset.
                        CalcMove3D(WorkPoly3DK(4), WorkPoly3D0(1), WorkPoly3D0(4),
                                   ColumnCoreHatch.Thickness.UW, WorkPoly3DK(4))

                        CalcMove3D(WorkPoly3DK(3), WorkPoly3D0(1), WorkPoly3D0(4),
                                   ColumnCoreHatch.Thickness.UW, WorkPoly3DK(3))

                        CalcMove3D(WorkPoly3DK(8), WorkPoly3D0(5), WorkPoly3D0(8),
                                   ColumnCoreHatch.Thickness.UW, WorkPoly3DK(8))

                        CalcMove3D(WorkPoly3DK(7), WorkPoly3D0(5), WorkPoly3D0(8),
                                   ColumnCoreHatch.Thickness.UW, WorkPoly3DK(7))
                    End If

                    ' The moved corners are flattened again onto the start and end heights, since
                    ' the moves can shift Z on a sloping member.
                    ProjectPointsToPlane(WorkPoly3DK,
                       New Plane3D((0), (0), (1), -KEINODS.Z),
                       0)
                    ProjectPointsToPlane(WorkPoly3DK,
                       New Plane3D((0), (0), (1), -KEINODE.Z),
                       1)
                    AppendSolid(WorkPoly3DK, Solid2, 0.0)

                End If

            End If

            ' Both outputs get the same shifted, Z-ordered axis end points, whatever branch was
            ' taken.
            With CCHpis
                .SinSx = KEINODS.X
                .SinSy = KEINODS.Y
                .SinSz = KEINODS.Z
                .SinEx = KEINODE.X
                .SinEy = KEINODE.Y
                .SinEz = KEINODE.Z

                ' SolidNum is the count of real solids, because element 0 of Solid1 is a
                ' placeholder.
                .SolidNum = UBound(Solid1)
                ReDim .Solids(UBound(Solid1))

                Dim i2 As Integer, j2 As Integer
                For i2 = 1 To UBound(Solid1)
                    '.Solidsにポイントを記録する。
                    .Solids(i2) = New Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = Solid1(i2).PointNum,
                                            .PointFlag = Solid1(i2).PointFlag, .PointNot = Solid1(i2).PointNot}
                    ' Each point array is resized to match its source solid: five elements (0–4)
                    ' for cylinder records and the size AppendSolid produced for prisms.
                    ReDim .Solids(i2).Points(UBound(Solid1(i2).Points))
                    For j2 = 0 To UBound(Solid1(i2).Points)
                        .Solids(i2).Points(j2) =
                                New Polygon3DArrayxStructure.Polygon3DPoint With {.x = Solid1(i2).Points(j2).x, .y = Solid1(i2).Points(j2).y, .z = Solid1(i2).Points(j2).z}
                    Next j2
                Next i2

            End With

            ' CCHpisBase gets the secondary solid. That is the larger cylinder in the cylinder
            ' branch or the inset prism otherwise, and SolidNum 0 when none was built.
            With CCHpisBase
                .SinSx = KEINODS.X
                .SinSy = KEINODS.Y
                .SinSz = KEINODS.Z
                .SinEx = KEINODE.X
                .SinEy = KEINODE.Y
                .SinEz = KEINODE.Z

                .SolidNum = UBound(Solid2)
                ReDim .Solids(UBound(Solid2))

                Dim i3 As Integer, j3 As Integer
                ' When Solid2 holds only its placeholder, this loop does not run and Solids keeps
                ' just element 0.
                For i3 = 1 To UBound(Solid2)
                    .Solids(i3) = New Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = Solid2(i3).PointNum,
                                            .PointFlag = Solid2(i3).PointFlag, .PointNot = Solid2(i3).PointNot}
                    ReDim .Solids(i3).Points(UBound(Solid2(i3).Points))
                    For j3 = 0 To UBound(Solid2(i3).Points)
                        .Solids(i3).Points(j3) =
                                New Polygon3DArrayxStructure.Polygon3DPoint With {.x = Solid2(i3).Points(j3).x, .y = Solid2(i3).Points(j3).y, .z = Solid2(i3).Points(j3).z}
                    Next j3
                Next i3
            End With
        End Sub
#End Region


#End Region
    End Class
End Namespace
