' Gathers the C-channel braces and ordinary braces that overlap a column end at CenterPoint,
' returning them in five parallel 1-based arrays: kind tag, group id, index into the source list,
' start point and end point. The lists are first seeded from CollectPolygonChain or
' CollectPolygonChainByBui according to the GGGFlag bits. Poly3D.AllData.CChai and
' Poly3D.AllData.GGhai are then scanned for further members not already listed. C-channel members
' pass when the column centre lies within the radial extent of their polygon solids around the
' member axis. Ordinary braces pass when an end whose third node coordinate equals SRotate has a
' section footprint that meets the column's.
Option Strict Off
Option Explicit On
Imports SCLib4
Imports SCLib4.SCLibBasic
Imports SCLib4.SCLibData

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' PS picks the left shape (0) or the right shape (any other value) of the column section.
    ''' GGGFlag &amp;HFF means all kinds; bit &amp;H1 selects C-channels and bit &amp;H2 selects
    ''' ordinary braces. GID is the caller's own group and is excluded from the ordinary brace scan.
    ''' </summary>
    Public Shared Sub CollectOverlapCandidates(ByVal S柱 As FileFormat.GGGSTAxStructure, _
        ByVal GID As Integer, ByVal PS As Integer, ByVal PO As FileFormat.KEINODExStructure, ByVal CenterPoint As CoordTool.Point3D, ByRef GGGFName() As String, ByRef GGGID() As Integer, ByRef GGGNo() As Integer, Optional ByVal GGGFlag As Integer = &HFF, Optional ByRef GGGLPoint() As CoordTool.Point3D = Nothing, Optional ByRef GGGRPoint() As CoordTool.Point3D = Nothing)
        Dim SNodeID As Integer, ENodeID As Integer, SRotate As Integer
        Dim CK As Integer, z As Integer
        ' Maxh equals Tolerance and is used as the margin of every box, so the distance tests
        ' below effectively allow Tolerance twice.
        Dim Maxh As Double = Tolerance
        ' The main column section is kept in this clone because S柱 is overwritten with each
        ' brace's section inside the ordinary brace loop.
        Dim S主柱 As FileFormat.GGGSTAxStructure = S柱.Clone
        Dim sa As Integer

        ' Slot 0 of every array is a placeholder, so real entries start at index 1. The five
        ' arrays are always grown together and therefore share one upper bound. The optional point
        ' arrays are recreated here even when the caller passes Nothing.
        ReDim GGGFName(0), GGGID(0), GGGNo(0), GGGLPoint(0), GGGRPoint(0)
        Dim MMxx As New CoordTool.BoundingBox3D
        ' The column box is built around CenterPoint and then stretched downward by the shape
        ' depth. For example, CenterPoint.Z = 3000 and HH = 600 give Zmin = 2400 − Maxh.
        CoordTool.MinMax3D(CenterPoint, Maxh, MMxx)
        If PS = 0 Then
            MMxx.Zmin -= S柱.LShape.HH
        Else
            MMxx.Zmin -= S柱.RShape.HH
        End If

        ' SPoint1 and SPoint2 are the top and bottom of the column span; only their Z values are
        ' used, in the vertical overlap test further down.
        Dim SPoint1 As New CoordTool.Point3D(CenterPoint.X, CenterPoint.Y, CenterPoint.Z)
        Dim SPoint2 As CoordTool.Point3D
        If PS = 0 Then
            SPoint2 = New CoordTool.Point3D(CenterPoint.X, CenterPoint.Y, CenterPoint.Z - S柱.LShape.HH)
        Else
            SPoint2 = New CoordTool.Point3D(CenterPoint.X, CenterPoint.Y, CenterPoint.Z - S柱.RShape.HH)
        End If

        ' 主柱ノード取得
        If GetNodeCoordinates(PO, SNodeID, ENodeID, SRotate) Then

            ' This block runs only when GetNodeCoordinates succeeds on PO; otherwise the arrays
            ' keep just slot 0. Of its three outputs, only SRotate is read later.
            If GGGFlag = &HFF Then
                '全てのCチャンネルブレース検索
                CollectPolygonChain(GID, GGGFName, GGGID, GGGNo, GGGLPoint, GGGRPoint)
            Else
                ' PS + 1 is passed, so a left side becomes 1 and a right side becomes 2.
                If (GGGFlag And &H1) = 1 Then
                    ' Cチャンネルブレース検索
                    CollectPolygonChainByBui(GID, PS + 1, "CCCHAI", GGGFName, GGGID, GGGNo, GGGLPoint, GGGRPoint)
                End If
                If (GGGFlag And &H2) = &H2 Then
                    ' 通常ブレース検索
                    CollectPolygonChainByBui(GID, PS + 1, "GGGHAI", GGGFName, GGGID, GGGNo, GGGLPoint, GGGRPoint)
                End If
            End If

            '組み込んでいるCチャンネルの検索
            If (GGGFlag And &H1) = &H1 Then
                If Poly3D.AllData.CChai IsNot Nothing Then
                    ' CChai is scanned from index 1, consistent with the 1-based arrays used
                    ' throughout.
                    For CK = 1 To UBound(Poly3D.AllData.CChai)
                        ' Groups already collected, either by the seeding calls or earlier
                        ' iterations, are skipped so that no entry is duplicated.
                        If Not ContainsIndex(Poly3D.AllData.CChai(CK).GroupId, GGGID) Then
                            Dim D1 As Boolean = False
                            Dim SPoint As New CoordTool.Point3D
                            Dim EPoint As New CoordTool.Point3D
                            ' SetCCChai writes into the shared FileFormat.ColumnCoreHatch, which
                            ' every following line of this iteration reads.
                            FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(Poly3D.AllData.CChai(CK))
                            If RemoveSpaces(FileFormat.ColumnCoreHatch.Fugo) <> "" Then
                                Dim TNode As FileFormat.KEINODExStructure
                                Dim BNode As FileFormat.KEINODExStructure
                                TNode = GetPolyNode(FileFormat.ColumnCoreHatch.TNodeID)
                                BNode = GetPolyNode(FileFormat.ColumnCoreHatch.BNodeID)
                                Dim GNTx As Integer, GNTy As Integer, GNTz As Integer, GNBx As Integer, GNBy As Integer, GNBz As Integer
                                ' TNode's coordinates go into the GNB variables and BNode's into
                                ' the GNT variables. The level test below relies on this
                                ' assignment.
                                If GetNodeCoordinates(TNode, GNBx, GNBy, GNBz) Then
                                    If GetNodeCoordinates(BNode, GNTx, GNTy, GNTz) Then
                                        ' GPNo comes from MinNodeZ over both node IDs and is the
                                        ' key used for the section lookups that follow.
                                        Dim GPNo As Integer = MinNodeZ(FileFormat.ColumnCoreHatch.BNodeID, FileFormat.ColumnCoreHatch.TNodeID)
                                        sa = SetDataClass.SetCCCstaData(GPNo, RemoveSpaces(FileFormat.ColumnCoreHatch.Fugo))
                                        ' Under Option Strict Off, any nonzero sa counts as True
                                        ' here.
                                        If sa Then
                                            If FileFormat.ColumnCoreSettings.ST <> 1 Then
                                                Dim SetMemberDat As String = ""
                                                SetDataClass.SetBPLstaData(GPNo, RemoveSpaces(FileFormat.ColumnCoreHatch.Fugo), SetMemberDat)
                                                ' The member axis runs from SPoint, the bottom node
                                                ' plus its offset, to EPoint, the top node plus its
                                                ' offset. The same points are stored in the result
                                                ' arrays.
                                                EPoint = New CoordTool.Point3D(TNode.PosiX + FileFormat.ColumnCoreHatch.OffsetRC.TX, TNode.PosiY + FileFormat.ColumnCoreHatch.OffsetRC.TY, TNode.PosiZ + FileFormat.ColumnCoreHatch.OffsetRC.TZ)
                                                SPoint = New CoordTool.Point3D(BNode.PosiX + FileFormat.ColumnCoreHatch.OffsetRC.BX, BNode.PosiY + FileFormat.ColumnCoreHatch.OffsetRC.BY, BNode.PosiZ + FileFormat.ColumnCoreHatch.OffsetRC.BZ)

                                                Dim SearchMaxh As Double = 0#
                                                ' 仮上下範囲
                                                Dim MMx As New CoordTool.BoundingBox3D
                                                ' The member's own polygon is looked up by line kind
                                                ' &HBBA and its group id; only an index above 0 is
                                                ' treated as found.
                                                Dim PolyArrayindex As Integer = SetDataClass.SearchPolyData(New Integer() {0, &HBBA}, FileFormat.ColumnCoreHatch.GroupId, Poly3D.AllData.PolygonArray)
                                                If PolyArrayindex > 0 Then
                                                    For J As Integer = 1 To Poly3D.AllData.PolygonArray(PolyArrayindex).SolidNum
                                                        ' A PointNum of -1 marks a two-point solid whose
                                                        ' PointFlag is used as the radius around Points(1)
                                                        ' and Points(2).
                                                        If Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).PointNum = -1 Then
                                                            Dim Maxh1 As Double = Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).PointFlag
                                                            Dim p1 As New CoordTool.Point3D(Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(1).x, Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(1).y, Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(1).z)
                                                            Dim p2 As New CoordTool.Point3D(Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(2).x, Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(2).y, Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(2).z)
                                                            ' The same MMx is passed on every call, so the box
                                                            ' is built up over all solids and points of the
                                                            ' polygon.
                                                            CoordTool.MinMax3D(p1, Maxh1 + Maxh, MMx)
                                                            CoordTool.MinMax3D(p2, Maxh1 + Maxh, MMx)

                                                            If SearchMaxh < Maxh1 Then
                                                                SearchMaxh = Maxh1
                                                            End If
                                                        Else
                                                            For z = 1 To Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).PointNum
                                                                Dim Point As New CoordTool.Point3D(Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(z).x, Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(z).y, Poly3D.AllData.PolygonArray(PolyArrayindex).Solids(J).Points(z).z)
                                                                ' For a general solid, each vertex's distance from
                                                                ' the member axis serves as its radius.
                                                                Dim Maxh1 As Double = CoordTool.LinePointDist3D(SPoint, EPoint, Point)
                                                                CoordTool.MinMax3D(Point, Maxh1 + Maxh, MMx)

                                                                ' SearchMaxh ends up as the largest radius found.
                                                                ' For example, vertices at 120 and 180 from the axis
                                                                ' give 180, so the centre must lie within 180 +
                                                                ' Tolerance of the axis.
                                                                If SearchMaxh < Maxh1 Then
                                                                    SearchMaxh = Maxh1
                                                                End If
                                                            Next
                                                        End If
                                                    Next
                                                End If
                                                ' The range test is inclusive at both GNTz and GNBz.
                                                If SRotate >= GNTz AndAlso SRotate <= GNBz Then
                                                    ' When SRotate equals GNTz, finding any &HBBA
                                                    ' polygon whose FloorTo equals SRotate and exceeds
                                                    ' its FloorFrom jumps to ToNext with D1 still False.
                                                    ' The member is then not added.
                                                    If SRotate = GNTz Then
                                                        With Poly3D.AllData
                                                            For I As Integer = 1 To UBound(.PolygonArray)
                                                                If (.PolygonArray(I).LineID = &HBBA AndAlso .PolygonArray(I).FloorTo = SRotate) And .PolygonArray(I).FloorTo > .PolygonArray(I).FloorFrom Then
                                                                    GoTo ToNext
                                                                End If
                                                            Next
                                                        End With
                                                    End If
                                                    ' Only X and Y are checked against the member's box;
                                                    ' Z is not tested.
                                                    If Not (CenterPoint.X < MMx.Xmin OrElse CenterPoint.X > MMx.Xmax OrElse CenterPoint.Y < MMx.Ymin OrElse CenterPoint.Y > MMx.Ymax) Then
                                                        ' This is the centre's distance to the member axis,
                                                        ' compared against the largest solid radius plus
                                                        ' Tolerance.
                                                        Dim DD As Double = CoordTool.LinePointDist3D(EPoint, SPoint, CenterPoint)
                                                        If DD <= SearchMaxh + Tolerance Then
                                                            D1 = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
ToNext:
                            If D1 Then
                                ' データ追加
                                ReDim Preserve GGGFName(UBound(GGGFName) + 1), GGGID(UBound(GGGID) + 1), GGGNo(UBound(GGGNo) + 1), GGGLPoint(UBound(GGGLPoint) + 1), GGGRPoint(UBound(GGGRPoint) + 1)
                                GGGFName(UBound(GGGFName)) = "CCCHAI"
                                GGGID(UBound(GGGID)) = Poly3D.AllData.CChai(CK).GroupId
                                ' GGGNo stores the position in CChai, not the group id.
                                GGGNo(UBound(GGGNo)) = CK
                                GGGLPoint(UBound(GGGLPoint)) = SPoint
                                GGGRPoint(UBound(GGGRPoint)) = EPoint
                            End If
                        End If
                    Next
                End If
            End If

            ' Bit &H2 is also set in the default flag &HFF, so this loop runs in that case too.
            If (GGGFlag And &H2) = &H2 Then
                '組み込んでいるGブレースの検索
                Dim GKID As Integer
                Dim RetV As Integer

                If Poly3D.AllData.GGhai IsNot Nothing Then
                    For GK As Integer = 1 To UBound(Poly3D.AllData.GGhai)
                        GKID = Poly3D.AllData.GGhai(GK).GroupId
                        ' The caller's own group is never reported back.
                        If GKID <> GID Then
                            If Not ContainsIndex(GKID, GGGID) Then
                                Dim D1 As Boolean = False
                                Dim SPoint As New CoordTool.Point3D
                                Dim EPoint As New CoordTool.Point3D

                                Dim G斜材 As FileFormat.GGGHAIxStructure = SetDataClass.SetGGGhai(Poly3D.AllData.GGhai(GK))
                                If RemoveSpaces(G斜材.Fugo) <> "" Then

                                    Dim GNode As FileFormat.KEINODExStructure
                                    Dim DNode As FileFormat.KEINODExStructure
                                    Dim GNTx As Integer, GNTy As Integer, GNTz As Integer, GNBx As Integer, GNBy As Integer, GNBz As Integer
                                    ' The start node's coordinates go into the GNB variables and
                                    ' the end node's into the GNT variables. These feed SMNO for
                                    ' each end in the loop below.
                                    GNode = GetPolyNode(G斜材.SNodeID)
                                    DNode = GetPolyNode(G斜材.ENodeID)

                                    If GetNodeCoordinates(GNode, GNBx, GNBy, GNBz) Then
                                        If GetNodeCoordinates(DNode, GNTx, GNTy, GNTz) Then

                                            Dim SMNO As Integer
                                            SMNO = GNBz
                                            If GNBz > GNTz Then SMNO = GNTz
                                            '梁ごとの部材配置検索
                                            Dim retdata As String = ""
                                            Dim GBGPNo As Integer = MinNodeZ(G斜材.SNodeID, G斜材.ENodeID)
                                            ' retdata names the section table that holds this
                                            ' brace, and RetV is the index into that table. A zero
                                            ' RetV skips the brace.
                                            RetV = SetDataClass.SetGGGstaData(G斜材, GBGPNo, RemoveSpaces(G斜材.Fugo), retdata)
                                            If RetV Then
                                                ' If retdata matches none of the cases, S柱 keeps
                                                ' whatever section it held before.
                                                Select Case retdata
                                                    Case "FGGSTA"
                                                        ' 断面検索(床小梁柱用)
                                                        S柱 = JobData.FGGSTA(RetV).Clone
                                                    Case "CFGSTA"
                                                        ' 断面検索（床小梁柱CFCHAI関連用)
                                                        S柱 = JobData.CFGSTA(RetV).Clone
                                                    Case "GGGSTA"
                                                        '  断面検索(端部小梁柱用)
                                                        S柱 = JobData.GGGSTA(RetV).Clone
                                                    Case "CGGSTA"
                                                        ' 断面検索（小梁柱CGCHAI関連用)
                                                        S柱 = JobData.CGGSTA(RetV).Clone
                                                End Select
                                                ' Sections whose StageNumber is 1 jump straight to
                                                ' Item_Continue with D1 False and are not collected.
                                                If S柱.StageNumber = 1 Then GoTo Item_Continue

                                                SPoint = New CoordTool.Point3D(GNode.PosiX + G斜材.OffsetRC.SX, GNode.PosiY + G斜材.OffsetRC.SY, GNode.PosiZ + G斜材.OffsetRC.SZ)
                                                EPoint = New CoordTool.Point3D(DNode.PosiX + G斜材.OffsetRC.EX, DNode.PosiY + G斜材.OffsetRC.EY, DNode.PosiZ + G斜材.OffsetRC.EZ)

                                                ' Pass 0 checks the start end using the left shapes
                                                ' and GNBz. Pass 1 checks the end using the right
                                                ' shapes and GNTz.
                                                For I As Integer = 0 To 1
                                                    Dim h1 As Double = 0#
                                                    Dim h2 As Double = 0#
                                                    Dim MMx As New CoordTool.BoundingBox3D
                                                    Dim W1 As New CoordTool.Point3D
                                                    If I = 0 Then
                                                        h1 = S主柱.LShape.BB
                                                        h2 = S柱.LShape.BB
                                                        W1 = New CoordTool.Point3D(SPoint)
                                                        CoordTool.MinMax3D(W1, Maxh, MMx)
                                                        ' The brace end box is stretched downward by the
                                                        ' brace depth, mirroring how the column box was
                                                        ' built.
                                                        MMx.Zmin -= S柱.LShape.HH
                                                        SMNO = GNBz
                                                    Else
                                                        h1 = S主柱.RShape.BB
                                                        h2 = S柱.RShape.BB
                                                        W1 = New CoordTool.Point3D(EPoint)
                                                        CoordTool.MinMax3D(W1, Maxh, MMx)
                                                        MMx.Zmin -= S柱.RShape.HH
                                                        SMNO = GNTz
                                                    End If
                                                    ' Only an end whose node coordinate equals SRotate
                                                    ' is tested for overlap.
                                                    If SRotate = SMNO Then
                                                        ' The vertical spans must intersect. Each horizontal
                                                        ' box is also widened by its own half-width (h1 for
                                                        ' the column, h2 for the brace) before the extents
                                                        ' are compared.
                                                        If Not (SPoint1.Z < MMx.Zmin OrElse SPoint2.Z > MMx.Zmax OrElse MMxx.Xmin - h1 > MMx.Xmax + h2 OrElse MMxx.Xmax + h1 < MMx.Xmin - h2 OrElse _
                                                        MMxx.Ymin - h1 > MMx.Ymax + h2 OrElse MMxx.Ymax + h1 < MMx.Ymin - h2) Then
                                                            Dim DD As Double = CoordTool.PointPointDist(CenterPoint.X, CenterPoint.Y, W1.X, W1.Y)
                                                            ' With h1 = 400 and h2 = 250, the brace end must lie
                                                            ' within 650 + 2 × Tolerance of the centre in plan.
                                                            If DD <= h1 + h2 + Tolerance + Maxh Then
                                                                D1 = True
                                                                ' One overlapping end is enough, so the other pass
                                                                ' is skipped.
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                End If
Item_Continue:
                                ' Braces skipped by the StageNumber check arrive here with D1
                                ' False.
                                If D1 Then
                                    ' データ追加
                                    ReDim Preserve GGGFName(UBound(GGGFName) + 1), GGGID(UBound(GGGID) + 1), GGGNo(UBound(GGGNo) + 1), GGGLPoint(UBound(GGGLPoint) + 1), GGGRPoint(UBound(GGGRPoint) + 1)
                                    GGGFName(UBound(GGGFName)) = "GGGHAI"
                                    GGGID(UBound(GGGID)) = Poly3D.AllData.GGhai(GK).GroupId
                                    ' GGGNo stores the position in GGhai.
                                    GGGNo(UBound(GGGNo)) = GK
                                    GGGLPoint(UBound(GGGLPoint)) = SPoint
                                    GGGRPoint(UBound(GGGRPoint)) = EPoint
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

End Class
End Namespace
