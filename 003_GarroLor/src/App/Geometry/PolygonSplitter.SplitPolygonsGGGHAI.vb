' Trims or extends one 3D member polygon so that its start and end faces meet the polygons
' connected to it, then hands the adjusted copy to the model. SplitPolygons acts only when
' ConnectFlags(5) is set and the member's index appears in crossTargets. It then loads the
' matching GGhai record into the shared FileFormat.GirderGroupHatch, resolves the two nodes and
' the measured data, and jumps to the merge step if any lookup fails. Connected polygons are
' sorted by line ID and side; for each enabled side the nearest crossed side face of an end-face
' candidate is used first, and the RharID planes are the fallback. Moved corners go into the ByRef
' polygon and, when found, into a registered structure polygon; startCross and endCross record the
' chosen partner, and result is merged into the model and returned.
Option Explicit On

Imports GarroLor
Imports SCLib4

Namespace App.Geometry

    Partial Class PolygonSplitter

        '------------------------------------------------------------------------------------
        'GETソリッドシリンダーboxデータ
        Private Shared Function SplitPolygons(ByVal index As Integer, ByRef polygon As FileFormat.Polygon3DArrayxStructure, ByVal crossTargets() As Integer, ByRef startCross() As Integer, ByRef endCross() As Integer) As FileFormat.Polygon3DArrayxStructure()

            ' Holds the entries handed to Poly3D.MergePolygonsIntoModel and returned. Inside the
            ' ConnectFlags(5) branch it is first sized to Poly3D.PolygonCount, then filled from
            ' slot 1 upward, then trimmed to count at JumpTo. Slot 0 is never written and keeps
            ' its default value.
            Dim result() As FileFormat.Polygon3DArrayxStructure = Nothing
            ' Number of filled slots in result, which ends at 0, 1 or 2: one slot for the adjusted
            ' member and one more when a structure polygon was found (structIndex > 0).
            Dim count As Integer = 0
            ' Slack for the X and Y bounding-box test that decides whether a line-plane crossing
            ' lies on a face; Z is never tested. For a face spanning X 100..200, a crossing at X
            ' 200.08 passes and one at X 200.2 fails.
            Dim margin As Double = 0.1
            ' Output slots for the start-side CalcCrossLinePlane calls. Every call reuses them, so
            ' a value is only meaningful right after a call that did not return -1.
            Dim aPx1 As Double, aPx2 As Double, aPx3 As Double
            ' Output slots for the end-side crossings, kept apart from the start-side set.
            Dim aPx21 As Double, aPx22 As Double, aPx23 As Double

            'RC
            If Poly3D.MemberFlags.ConnectFlags(5) Then

                '------------------------------------------------------------------------------------
                '配列の再定義
                ReDim result(Poly3D.PolygonCount)


                '-------------------------------------------------------------
                '交点設定あり
                '交点設定有りを探す
                Dim startDone As Boolean = False
                ' One crossTargets hit sets both flags together, so the two nested checks below
                ' pass or fail as one. Further down the same variables are reused as per-side
                ' "adjusted" markers.
                Dim endDone As Boolean = False

                ' The scan starts at 1, so element 0 of crossTargets is never compared. If index
                ' is absent, the whole adjustment is skipped and only the merge at JumpTo runs,
                ' with count still 0.
                For aa As Integer = 1 To UBound(crossTargets)
                    If crossTargets(aa) = index Then
                        startDone = True
                        endDone = True
                        Exit For
                    End If
                Next aa

                If startDone = True Then
                    If endDone = True Then

                        ' SetPolygonPoint fills these as row-per-solid tables of X, Y and Z.
                        ' Column 0 is a marker: -1 means a cylinder, whose axis ends sit in
                        ' columns 1 and 2. Otherwise columns 1..8 are box corners: 1..4 are moved
                        ' for the start side and 5..8 for the end side, and corner k with corner
                        ' k+4 forms one length edge.
                        Dim solids1(0, 0) As Double
                        Dim solids2(0, 0) As Double
                        Dim solids3(0, 0) As Double
                        ' Same layout for the registered structure polygon. These tables stay 1x1
                        ' unless structIndex > 0, and every use is guarded by that test.
                        Dim h1(0, 0) As Double
                        Dim h2(0, 0) As Double
                        Dim h3(0, 0) As Double

                        ' Tells whether the loop below matched a GGhai record. When it stays
                        ' False, FileFormat.GirderGroupHatch is not reassigned here and the run
                        ' leaves through JumpTo at the node check.
                        Dim hatchFound As Boolean = False
                        'GGHデータセット
                        For aa As Integer = 1 To UBound(Poly3D.AllData.GGhai)
                            ' The first GGhai record whose GroupId equals polygon.HaiRec wins. The
                            ' scan starts at 1 and later records with the same group are ignored.
                            If Poly3D.AllData.GGhai(aa).GroupId = polygon.HaiRec Then
                                ' FileFormat.GirderGroupHatch is shared state read by every later
                                ' lookup in this method: group ID, Fugo, node IDs, the auto flags
                                ' and DeLengRC. It must therefore be set before those lookups run.
                                FileFormat.GirderGroupHatch = SetDataClass.SetGGGhai(Poly3D.AllData.GGhai(aa))
                                hatchFound = True
                                Exit For
                            End If
                        Next aa

                        '構造部材のデータ取得（登録されている場合）
                        Dim SearchLineID() As Integer = {0, 2405}
                        ' SearchPolyData receives the line-ID list {0, 2405}, the hatch group ID
                        ' and the polygon array. A result above 0 is used as an index into
                        ' PolygonArray; 0 turns off every structure-polygon step below.
                        Dim structIndex As Integer = 0
                        ' Every later structIndex > 0 test depends on this single lookup, so
                        ' Kouzou_DATA and h1..h3 are either fully processed or not touched at all.
                        structIndex = SetDataClass.SearchPolyData(SearchLineID, FileFormat.GirderGroupHatch.GroupId, Poly3D.AllData.PolygonArray)

                        '申請部材データ
                        Dim Kouzou_DATA As FileFormat.Polygon3DArrayxStructure = Nothing

                        '符号
                        Dim sFugo As String = RemoveSpaces(FileFormat.GirderGroupHatch.Fugo)

                        'ノードデータセット
                        Dim KND1 As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.SNodeID)
                        ' Exits to the merge step when no GGhai record matched or when the start
                        ' node came back with ID 0. Nothing has been written to polygon at this
                        ' point.
                        If Not hatchFound OrElse KND1.ID = 0 Then GoTo JumpTo

                        Dim KND2 As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.ENodeID)
                        ' A zero end-node ID ends the adjustment the same way, with nothing added
                        ' to result.
                        If KND2.ID = 0 Then GoTo JumpTo

                        'ノード情報取得
                        Dim sx As Integer, sy As Integer, sz As Integer
                        ' GetNodeCoordinates returns the node coordinates as integers through
                        ' ByRef arguments. Only sz and ez are used afterward, to pick the layer
                        ' for the measured-data lookup.
                        Dim ex As Integer, ey As Integer, ez As Integer
                        ' A False return for either node stops the adjustment before any geometry
                        ' is touched.
                        If CalcSub.GetNodeCoordinates(KND1, sx, sy, sz, "", "", "") = False Then GoTo JumpTo
                        If CalcSub.GetNodeCoordinates(KND2, ex, ey, ez, "", "", "") = False Then GoTo JumpTo

                        'GGGIDヒット検索用レイヤー（見込み長さ調査時使用）
                        Dim gNumber As Integer = sz
                        ' gNumber is the lower of the two node Z values: sz 3 and ez 1 give 1, and
                        ' equal values keep sz.
                        If sz > ez Then gNumber = ez
                        'end of ノード情報取得

                        '測ったデータ検索
                        Dim ret As String = ""
                        ' A return of 0 from SetGGGstaData ends the adjustment. ret is passed in
                        ' empty and is not read again in this method.
                        If SetDataClass.SetGGGstaData(FileFormat.GirderGroupHatch, gNumber, sFugo, ret) = 0 Then GoTo JumpTo

                        ' The member's own line, start (Sin_s*) and end (Sin_e*), read from the
                        ' ByRef polygon before any corner moves. Every crossing and distance test
                        ' below is measured along or from this line, so later writes to polygon do
                        ' not shift it.
                        Dim Sin_sx As Double = polygon.SinSx
                        Dim Sin_sy As Double = polygon.SinSy
                        Dim Sin_sz As Double = polygon.SinSz
                        Dim Sin_ex As Double = polygon.SinEx
                        Dim Sin_ey As Double = polygon.SinEy
                        Dim Sin_ez As Double = polygon.SinEz

                        ' p3d1 and p3d2 define the line that is intersected with candidate faces
                        ' in the nearest-face search and with the RharID planes in the fallback.
                        Dim p3d1 As New CoordTool.Point3D(Sin_sx, Sin_sy, Sin_sz)
                        Dim p3d2 As New CoordTool.Point3D(Sin_ex, Sin_ey, Sin_ez)
                        ' Plan direction of the member from start to end, in degrees. It is handed
                        ' to SetCylinderBox so that cylinder candidates are boxed with the same
                        ' orientation as the member.
                        Dim deg1 As Double = CoordTool.PointPointDegree360(Sin_sx, Sin_sy, Sin_ex, Sin_ey)

                        '端部の座標位置の上下を求める
                        '交点設定の座標取得
                        SetDataClass.SetPolygonPoint(polygon, solids1, solids2, solids3)
                        ' Kouzou_DATA is built from the registered structure polygon through
                        ' SetPolygonData. It then receives every corner move the member receives,
                        ' so the two stay aligned at the joint.
                        If structIndex > 0 Then Kouzou_DATA = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(structIndex))  '施工厚表示
                        ' h1..h3 hold the structure polygon's points in the same row layout as
                        ' solids1..3. They are updated alongside solids1..3 and copied into
                        ' Kouzou_DATA at each write-back.
                        If structIndex > 0 Then SetDataClass.SetPolygonPoint(Kouzou_DATA, h1, h2, h3)                 '施工厚表示

                        ' b1 and b2 choose which row of solids1..3 (and of h1..h3) is adjusted on
                        ' each side. Every start-side step uses b1 and every end-side step uses
                        ' b2.
                        Dim b1 As Integer = 0
                        Dim b2 As Integer = 0
                        ' SetLeftRightCounts derives b1 and b2 from solids1, so it must run after
                        ' SetPolygonPoint has filled that table.
                        SetLeftRightCounts(solids1, b1, b2)
                        '交点設定の座標取得 END

                        Dim edS(2) As Integer
                        ' edS, edE and SinS are indexed by the BUI side value 1 or 2, with slot 0
                        ' unused. Each holds one polygon index, and 0 means none. SinE and hSinE
                        ' grow from slot 1, so UBound > 0 means at least one entry.
                        Dim edE(2) As Integer
                        Dim SinS(2) As Integer
                        Dim SinE(0) As Integer
                        Dim hSinE(0) As Integer

                        ' Sorts every connected polygon by its LineID and side. If two connections
                        ' share a category and side, the later one overwrites the earlier in edS,
                        ' edE or SinS, while RharID connections accumulate.
                        For aa As Integer = 1 To UBound(polygon.Connect)
                            Dim connectHaiRec As Integer = polygon.Connect(aa).ConnectHaiRec
                            Dim bui As Integer = polygon.Connect(aa).BUI
                            ' PolygonArray is indexed directly by ConnectHaiRec, so each
                            ' connection record carries a polygon index.
                            Select Case Poly3D.AllData.PolygonArray(connectHaiRec).LineID
                                ' FhasID, NemaID and RhasID partners become the end-face
                                ' candidates searched first, in that order.
                                Case CadLineID.FhasID
                                    edS(bui) = connectHaiRec
                                Case CadLineID.NemaID
                                    edE(bui) = connectHaiRec
                                Case CadLineID.RhasID
                                    SinS(bui) = connectHaiRec
                                Case CadLineID.RharID
                                    ' RharID partners on side 1 feed the start-side fallback and
                                    ' those on side 2 feed the end-side fallback. Any other BUI
                                    ' value is dropped.
                                    If bui = 1 Then
                                        ' ReDim Preserve adds one slot per partner. Index 0 stays
                                        ' 0 and is never read, because the fallback loops start at
                                        ' 1.
                                        ReDim Preserve SinE(UBound(SinE) + 1)
                                        SinE(UBound(SinE)) = connectHaiRec
                                    End If
                                    If bui = 2 Then
                                        ReDim Preserve hSinE(UBound(hSinE) + 1)
                                        hSinE(UBound(hSinE)) = connectHaiRec
                                    End If
                            End Select
                        Next aa

                        '------------------------------------------------------------------------------------
                        'Shinheidomen 処理
                        '------------------------------------------------------------------------------------

                        startDone = False
                        ' From here on the flags mean "this side was adjusted". At least one of
                        ' them must end True for anything to be written to result.
                        endDone = False

                        ' aa = 1 handles the member's start and aa = 2 its end. Any pass that
                        ' gives up jumps to ShinheidomenEnd, which only advances to the next side.
                        For aa As Integer = 1 To 2
                            ' A side is only adjusted when its auto flag is non-zero: AutoFlagS
                            ' for the start, AutoFlagE for the end.
                            If aa = 1 AndAlso FileFormat.GirderGroupHatch.AutoFlagS = 0 Then GoTo ShinheidomenEnd
                            If aa = 2 AndAlso FileFormat.GirderGroupHatch.AutoFlagE = 0 Then GoTo ShinheidomenEnd

                            '長さがRC部材端部じゃない側は飛ばす------------------------------------------------------------------------------------

                            If aa = 1 AndAlso FileFormat.GirderGroupHatch.DeLengRC < 0 Then GoTo ShinheidomenEnd
                            ' The sign of DeLengRC picks the sides. A negative value skips the
                            ' start, a positive value skips the end, and 0 lets both through.
                            ' Example: DeLengRC = -50 leaves only aa = 2.
                            If aa = 2 AndAlso FileFormat.GirderGroupHatch.DeLengRC > 0 Then GoTo ShinheidomenEnd


                            'RC部材端部の該当面のポイントを検索する------------------------------------------------------------------------------------
                            If edS(aa) > 0 Or edE(aa) > 0 Or SinS(aa) > 0 Then

                                ' Nearest-face search state. p3dDE holds the best distance so far
                                ' and stays at Double.MaxValue if no candidate face is crossed,
                                ' which is the test for falling back to the RharID planes.
                                ' p3dDEPlane and p3dDEp keep the winning plane and its polygon
                                ' index.
                                Dim p3dDE As Double = Double.MaxValue                                   '最短距離
                                Dim p3dDEPlane As New CoordTool.Plane3D                                 '受け取る用平面
                                Dim p3dDEp As Integer = 0                                               '線を検索しながら持参する
                                ' Limit on how far a corner may shift, checked after the search.
                                ' It starts just above CalcSub.Tolerance and is only ever raised:
                                ' whenever a candidate becomes the nearest, each edge shift plus
                                ' Tolerance plus 0.00001 can raise it.
                                Dim p3dDEHaNo As Double = CalcSub.Tolerance + 0.00001                   '破壊基準寸法

                                ' Tries the three end-face categories for this side in a fixed
                                ' order. The order only matters for ties, since a later candidate
                                ' replaces the best only when it is strictly nearer.
                                For b As Integer = 1 To 3
                                    ' 0 after the Select means no polygon of this category on this
                                    ' side, and the candidate is skipped.
                                    Dim KouKenHaNo As Integer = 0
                                    Select Case b
                                        Case 1
                                            KouKenHaNo = edS(aa)
                                        Case 2
                                            KouKenHaNo = edE(aa)
                                        Case 3
                                            KouKenHaNo = SinS(aa)
                                    End Select

                                    If KouKenHaNo > 0 Then

                                        '該当面のポイントを取得しながら最短距離のポイントを検索
                                        Dim d1(0, 0) As Double
                                        Dim d2(0, 0) As Double
                                        Dim d3(0, 0) As Double
                                        ' Loads the candidate's points in the same per-solid
                                        ' layout as solids1..3.
                                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(KouKenHaNo), d1, d2, d3)

                                        ' Every solid of the candidate is tested. UBound of the
                                        ' first dimension is the solid count, with row 0 unused.
                                        For bb1 As Integer = 1 To UBound(d1)               '面数回り
                                            ' CyjX(1..8) receives the eight corners of the current
                                            ' solid; slot 0 is unused. It is declared inside the
                                            ' loop, so every solid starts with a fresh array.
                                            Dim CyjX(8) As CoordTool.Point3D
                                            ' For a cylinder (marker -1), the radius is in column
                                            ' 0 of the second array and the axis ends are in
                                            ' columns 1 and 2. SetCylinderBox turns it into an
                                            ' eight-corner box oriented by deg1, so the same face
                                            ' tests apply.
                                            If d1(bb1, 0) = -1 Then
                                                Dim Radius As Double = d2(bb1, 0)
                                                Dim XYZ1 As New CoordTool.Point3D(d1(bb1, 1), d2(bb1, 1), d3(bb1, 1))
                                                Dim XYZ2 As New CoordTool.Point3D(d1(bb1, 2), d2(bb1, 2), d3(bb1, 2))
                                                CalcSub.SetCylinderBox(XYZ1, XYZ2, Radius, deg1, CyjX)
                                            Else
                                                ' A box solid copies its eight corners directly from
                                                ' columns 1..8.
                                                For bb2 As Integer = 1 To 8                             '線数回り
                                                    CyjX(bb2) = New CoordTool.Point3D(d1(bb1, bb2), d2(bb1, bb2), d3(bb1, bb2))
                                                Next bb2
                                            End If

                                            ' The four side faces of the box, each joining an edge
                                            ' of corners 1..4 to the matching edge of 5..8:
                                            ' (1,2,6,5), (2,3,7,6), (3,4,8,7) and (4,1,5,8). The
                                            ' faces made only of corners 1..4 or only of 5..8 are
                                            ' not tested.
                                            For bb2 As Integer = 1 To 4
                                                Dim Ct1 As Integer, Ct2 As Integer, Ct5 As Integer, Ct6 As Integer
                                                Select Case bb2     '各面の線本数回り
                                                    Case 1
                                                        Ct1 = 1
                                                        Ct2 = 2
                                                        Ct5 = 6
                                                        Ct6 = 5
                                                    Case 2
                                                        Ct1 = 2
                                                        Ct2 = 3
                                                        Ct5 = 7
                                                        Ct6 = 6
                                                    Case 3
                                                        Ct1 = 3
                                                        Ct2 = 4
                                                        Ct5 = 8
                                                        Ct6 = 7
                                                    Case 4
                                                        Ct1 = 4
                                                        Ct2 = 1
                                                        Ct5 = 5
                                                        Ct6 = 8
                                                End Select

                                                ' Bounding box of the face's four corners, with no
                                                ' extra growth (second argument 0). Only its X and Y
                                                ' limits are used, each widened by margin.
                                                Dim p3dMM As New CoordTool.BoundingBox3D            '面の上下左右前後の最大最小値
                                                CoordTool.MinMax3D(CyjX(Ct1), 0, p3dMM)
                                                CoordTool.MinMax3D(CyjX(Ct2), 0, p3dMM)
                                                CoordTool.MinMax3D(CyjX(Ct5), 0, p3dMM)
                                                CoordTool.MinMax3D(CyjX(Ct6), 0, p3dMM)

                                                'L_PP「ラインと面の交点」にセットする
                                                Dim p3dP1 As New CoordTool.Plane3D(CyjX(Ct1), CyjX(Ct2), CyjX(Ct5))
                                                ' The plane is built from three of the four corners
                                                ' (Ct1, Ct2, Ct5). Ct6 only widens the bounding box.
                                                Dim p3dPP As New CoordTool.Point3D
                                                ' A return of -1 from CalcCrossLinePlane skips the
                                                ' face. Otherwise the crossing counts only if it
                                                ' lies within the face's X/Y limits plus margin.
                                                If CoordTool.CalcCrossLinePlane(p3d1, p3d2, p3dP1, p3dPP) <> -1 _
                                                    AndAlso p3dMM.Xmin - margin <= p3dPP.x AndAlso p3dPP.x <= p3dMM.Xmax + margin _
                                                    AndAlso p3dMM.Ymin - margin <= p3dPP.y AndAlso p3dPP.y <= p3dMM.Ymax + margin Then

                                                    ' Distance is measured from the opposite end of the
                                                    ' member, and the smallest wins. For the start side
                                                    ' that is p3d2, for the end side p3d1. Example: a
                                                    ' member from X 0 to X 1000 with start-side
                                                    ' crossings at X 0 and X 300 gives 1000 and 700, so
                                                    ' the face at X 300 is chosen.
                                                    Dim DS As Double = 0
                                                    Dim DE As Double = 0
                                                    If aa = 1 Then
                                                        DS = CoordTool.PointPointDist3D(p3d2, p3dPP)    '部材長さの向き判定
                                                        DE = CoordTool.PointPointDist3D(p3d1, p3dPP)    '部材長さの向き判定
                                                    Else
                                                        DS = CoordTool.PointPointDist3D(p3d1, p3dPP)    '部材長さの向き判定
                                                        DE = CoordTool.PointPointDist3D(p3d2, p3dPP)    '部材長さの向き判定
                                                    End If
                                                    ' Only a strictly smaller distance replaces the
                                                    ' best, so between equal distances the first face
                                                    ' found is kept. p3dDE, the plane and the polygon
                                                    ' index always change together.
                                                    If p3dDE > DS Then
                                                        p3dDE = DS
                                                        ' The plane is stored as a new Plane3D built from
                                                        ' the winner's normal and offset, so later reuse of
                                                        ' p3dP1 in the loop cannot alter it.
                                                        p3dDEPlane = New CoordTool.Plane3D(p3dP1.NormalX, p3dP1.NormalY, p3dP1.NormalZ, p3dP1.Offset)
                                                        p3dDEp = KouKenHaNo


                                                        ' Each time a face becomes the nearest, the member's
                                                        ' own edges on this side are intersected with its
                                                        ' plane to measure how far each corner would move.
                                                        ' p3dPP is reused as the output of these crossings.
                                                        If aa = 1 Then
                                                            '交点との厚さチェック
                                                            If CInt(solids1(b1, 0)) = -1 Then
                                                                ' Cylinder row: the single axis line from column 1
                                                                ' to column 2 gives the only shift.
                                                                Dim pp1 As New CoordTool.Point3D(solids1(b1, 1), solids2(b1, 1), solids3(b1, 1))
                                                                Dim pp2 As New CoordTool.Point3D(solids1(b1, 2), solids2(b1, 2), solids3(b1, 2))
                                                                If CoordTool.CalcCrossLinePlane(pp1, pp2, p3dP1, p3dPP) <> -1 Then
                                                                    ' On the start side the shift is measured from the
                                                                    ' edge's start-side point pp1; the end side uses
                                                                    ' pp2. Example, taking Tolerance as 1: edge shifts
                                                                    ' of 120 and 130 raise p3dDEHaNo to 131.00001.
                                                                    DE = CoordTool.PointPointDist3D(pp1, p3dPP) + CalcSub.Tolerance
                                                                    If p3dDEHaNo < DE Then p3dDEHaNo = DE + 0.00001
                                                                End If
                                                            Else
                                                                ' Box row: each of the four length edges (k to k+4)
                                                                ' that crosses the plane may raise the limit, so the
                                                                ' limit follows the largest shift.
                                                                For aa3 As Integer = 1 To 4      '各面の線本数回り
                                                                    Dim pp1 As New CoordTool.Point3D(solids1(b1, aa3), solids2(b1, aa3), solids3(b1, aa3))
                                                                    Dim pp2 As New CoordTool.Point3D(solids1(b1, aa3 + 4), solids2(b1, aa3 + 4), solids3(b1, aa3 + 4))
                                                                    If CoordTool.CalcCrossLinePlane(pp1, pp2, p3dP1, p3dPP) <> -1 Then
                                                                        DE = CoordTool.PointPointDist3D(pp1, p3dPP) + CalcSub.Tolerance
                                                                        If p3dDEHaNo < DE Then p3dDEHaNo = DE + 0.00001
                                                                    End If
                                                                Next aa3
                                                            End If
                                                        Else
                                                            ' Mirror of the start-side measurement on row b2,
                                                            ' with each shift measured from the end-side point
                                                            ' of the edge.
                                                            If CInt(solids1(b2, 0)) = -1 Then
                                                                Dim pp1 As New CoordTool.Point3D(solids1(b2, 1), solids2(b2, 1), solids3(b2, 1))
                                                                Dim pp2 As New CoordTool.Point3D(solids1(b2, 2), solids2(b2, 2), solids3(b2, 2))
                                                                If CoordTool.CalcCrossLinePlane(pp1, pp2, p3dP1, p3dPP) <> -1 Then
                                                                    DE = CoordTool.PointPointDist3D(pp2, p3dPP) + CalcSub.Tolerance
                                                                    If p3dDEHaNo < DE Then p3dDEHaNo = DE + 0.00001
                                                                End If
                                                            Else
                                                                For aa3 As Integer = 1 To 4      '各面の線本数回り
                                                                    Dim pp1 As New CoordTool.Point3D(solids1(b2, aa3), solids2(b2, aa3), solids3(b2, aa3))
                                                                    Dim pp2 As New CoordTool.Point3D(solids1(b2, aa3 + 4), solids2(b2, aa3 + 4), solids3(b2, aa3 + 4))
                                                                    If CoordTool.CalcCrossLinePlane(pp1, pp2, p3dP1, p3dPP) <> -1 Then
                                                                        DE = CoordTool.PointPointDist3D(pp2, p3dPP) + CalcSub.Tolerance
                                                                        If p3dDEHaNo < DE Then p3dDEHaNo = DE + 0.00001
                                                                    End If
                                                                Next aa3
                                                            End If
                                                        End If
                                                    End If

                                                End If
                                            Next bb2    '各面の線本数回り
                                        Next bb1        '面数回り
                                    End If
                                Next b

                                ' p3dDE still at Double.MaxValue means no candidate face was
                                ' crossed within its limits. The side then drops through to the
                                ' RharID fallback below.
                                If p3dDE < Double.MaxValue Then   '見つかった場合

                                    ' kak is the polygon that owns the winning face. It is reused
                                    ' for the corner refinement and stored negated in startCross
                                    ' or endCross.
                                    Dim kak As Integer = p3dDEp
                                    ' Plane coefficients passed to the scalar overload of
                                    ' CalcCrossLinePlane below.
                                    Dim pA As Double = p3dDEPlane.NormalX
                                    Dim pB As Double = p3dDEPlane.NormalY
                                    Dim pC As Double = p3dDEPlane.NormalZ
                                    Dim pD As Double = p3dDEPlane.Offset
                                    '操作部材のコーナー位置を求める
                                    If aa = 1 Then
                                        ' Start side. A cylinder moves only its axis start (column
                                        ' 1) onto the plane, while a box moves each of corners
                                        ' 1..4 along its length edge. A failed crossing (-1)
                                        ' leaves that point where it was.
                                        If CInt(solids1(b1, 0)) = -1 Then
                                            '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                            If CoordTool.CalcCrossLinePlane(solids1(b1, 1), solids2(b1, 1), solids3(b1, 1), solids1(b1, 2), solids2(b1, 2), solids3(b1, 2), pA, pB, pC, pD, aPx1, aPx2, aPx3) <> -1 Then
                                                solids1(b1, 1) = aPx1
                                                solids2(b1, 1) = aPx2
                                                solids3(b1, 1) = aPx3
                                            End If
                                        Else
                                            '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                            For aa8 As Integer = 1 To 4
                                                ' Each corner k slides along the edge from corner k
                                                ' to corner k+4, so the start face moves while the
                                                ' end corners stay fixed.
                                                If CoordTool.CalcCrossLinePlane(solids1(b1, aa8), solids2(b1, aa8), solids3(b1, aa8), solids1(b1, aa8 + 4), solids2(b1, aa8 + 4), solids3(b1, aa8 + 4), pA, pB, pC, pD, aPx1, aPx2, aPx3) <> -1 Then
                                                    solids1(b1, aa8) = aPx1
                                                    solids2(b1, aa8) = aPx2
                                                    solids3(b1, aa8) = aPx3
                                                End If
                                            Next aa8
                                        End If

                                        '破壊面のチェックをする
                                        If CInt(solids1(b1, 0)) = -1 Then
                                            ' Compares the untouched polygon point with its moved
                                            ' copy. polygon has not been written yet, so on
                                            ' failure the jump leaves polygon and startDone
                                            ' unchanged and also skips the RharID fallback.
                                            If CoordTool.PointPointDist3D(polygon.Solids(b1).Points(1).x, polygon.Solids(b1).Points(1).y, polygon.Solids(b1).Points(1).z, solids1(b1, 1), solids2(b1, 1), solids3(b1, 1)) <= p3dDEHaNo Then

                                            Else
                                                GoTo ShinheidomenEnd  '破壊面を越える場合は、ここで終了
                                            End If
                                        Else
                                            For aa8 As Integer = 3 To 4      '各面の線本数回り
                                                ' Only box corners 3 and 4 are checked against the
                                                ' limit; corners 1 and 2 move without this test.
                                                If CoordTool.PointPointDist3D(polygon.Solids(b1).Points(aa8).x, polygon.Solids(b1).Points(aa8).y, polygon.Solids(b1).Points(aa8).z, solids1(b1, aa8), solids2(b1, aa8), solids3(b1, aa8)) <= p3dDEHaNo Then

                                                Else
                                                    GoTo ShinheidomenEnd  '破壊面を越える場合は、ここで終了
                                                End If
                                            Next aa8
                                        End If

                                        ' Write-back happens only after the shift check has
                                        ' passed. In the cylinder case, the structure polygon's
                                        ' axis start gets the same plane crossing, and polygon
                                        ' points 1..4 are copied from row b1.
                                        If CInt(solids1(b1, 0)) = -1 Then
                                            If structIndex > 0 Then
                                                '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                                If CoordTool.CalcCrossLinePlane(h1(b1, 1), h2(b1, 1), h3(b1, 1), h1(b1, 2), h2(b1, 2), h3(b1, 2), pA, pB, pC, pD, aPx1, aPx2, aPx3) <> -1 Then
                                                    h1(b1, 1) = aPx1
                                                    h2(b1, 1) = aPx2
                                                    h3(b1, 1) = aPx3
                                                End If
                                            End If
                                            For aa8 As Integer = 1 To 4
                                                '面の座標展開
                                                polygon.Solids(b1).Points(aa8).x = solids1(b1, aa8)
                                                polygon.Solids(b1).Points(aa8).y = solids2(b1, aa8)
                                                polygon.Solids(b1).Points(aa8).z = solids3(b1, aa8)
                                            Next aa8
                                            ' In the cylinder case the structure polygon receives
                                            ' only point 1, matching the single axis point moved
                                            ' above.
                                            If structIndex > 0 Then
                                                Kouzou_DATA.Solids(b1).Points(1).x = h1(b1, 1)
                                                Kouzou_DATA.Solids(b1).Points(1).y = h2(b1, 1)
                                                Kouzou_DATA.Solids(b1).Points(1).z = h3(b1, 1)
                                            End If
                                        Else
                                            ' Box case: the structure polygon's four start-side
                                            ' edges are cut by the same plane before the face
                                            ' refinement below.
                                            If structIndex > 0 Then
                                                For aa8 As Integer = 1 To 4
                                                    '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                                    If CoordTool.CalcCrossLinePlane(h1(b1, aa8), h2(b1, aa8), h3(b1, aa8), h1(b1, aa8 + 4), h2(b1, aa8 + 4), h3(b1, aa8 + 4), pA, pB, pC, pD, aPx1, aPx2, aPx3) <> -1 Then
                                                        h1(b1, aa8) = aPx1
                                                        h2(b1, aa8) = aPx2
                                                        h3(b1, aa8) = aPx3
                                                    End If
                                                Next aa8
                                            End If

                                            '面チェック
                                            Dim i2(0, 0) As Double
                                            ' Face refinement: corners already placed on the
                                            ' winning plane are pushed again onto the nearest side
                                            ' face of polygon kak, one solid at a time.
                                            Dim i3(0, 0) As Double
                                            Dim i4(0, 0) As Double
                                            ' kak's points are loaded again because the CyjX boxes
                                            ' built during the search were local to that loop.
                                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(kak), i2, i3, i4)

                                            ' kak's solids are handled in order, and each starts
                                            ' from the corners left by the previous one, so a
                                            ' later solid can move a corner again.
                                            For bb1 As Integer = 1 To UBound(i2)               '面数回り
                                                Dim CyjX(8) As CoordTool.Point3D

                                                ' Cylinders in kak are boxed with deg1 exactly as in
                                                ' the search, so both passes test the same faces.
                                                If i2(bb1, 0) = -1 Then
                                                    Dim Radius As Double = i3(bb1, 0)
                                                    Dim XYZ1 As New CoordTool.Point3D(i2(bb1, 1), i3(bb1, 1), i4(bb1, 1))
                                                    Dim XYZ2 As New CoordTool.Point3D(i2(bb1, 2), i3(bb1, 2), i4(bb1, 2))
                                                    CalcSub.SetCylinderBox(XYZ1, XYZ2, Radius, deg1, CyjX)
                                                Else
                                                    For bb2 As Integer = 1 To 8                             '線数回り
                                                        CyjX(bb2) = New CoordTool.Point3D(i2(bb1, bb2), i3(bb1, bb2), i4(bb1, bb2))
                                                    Next bb2
                                                End If

                                                ' For each length edge k, the line from the current
                                                ' corner k (p41) to corner k+4 (p42) is intersected
                                                ' with the four side faces. The crossing nearest p42
                                                ' replaces corner k.
                                                For bb2 As Integer = 1 To 4        'kake
                                                    '測った長さの始点、終点
                                                    Dim p41 As New CoordTool.Point3D(solids1(b1, bb2), solids2(b1, bb2), solids3(b1, bb2))              '始点
                                                    Dim p42 As New CoordTool.Point3D(solids1(b1, bb2 + 4), solids2(b1, bb2 + 4), solids3(b1, bb2 + 4))  '終点
                                                    ' Reset for every edge, so each corner picks its own
                                                    ' nearest face.
                                                    p3dDE = Double.MaxValue                                                                             '最短距離
                                                    ' The default is the current corner, so an edge that
                                                    ' crosses no face within the limits keeps its
                                                    ' position.
                                                    Dim p43 As New CoordTool.Point3D(p41)                                                               '戻りを始点客戻す


                                                    For bb3 As Integer = 1 To 4      '各面の線本数回り
                                                        Dim Ct1 As Integer, Ct2 As Integer, Ct5 As Integer, Ct6 As Integer
                                                        Select Case bb3
                                                            Case 1
                                                                Ct1 = 1
                                                                Ct2 = 2
                                                                Ct5 = 6
                                                                Ct6 = 5
                                                            Case 2
                                                                Ct1 = 2
                                                                Ct2 = 3
                                                                Ct5 = 7
                                                                Ct6 = 6
                                                            Case 3
                                                                Ct1 = 3
                                                                Ct2 = 4
                                                                Ct5 = 8
                                                                Ct6 = 7
                                                            Case 4
                                                                Ct1 = 4
                                                                Ct2 = 1
                                                                Ct5 = 5
                                                                Ct6 = 8
                                                        End Select
                                                        '最短距離の交点を求める（連続する面の法線とを求める）
                                                        Dim p3dMM As New CoordTool.BoundingBox3D            '面の上下左右前後の最大最小値
                                                        ' Here the bounding box is grown by 0.000001 before
                                                        ' margin is added, unlike in the search above.
                                                        CoordTool.MinMax3D(CyjX(Ct1), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                        CoordTool.MinMax3D(CyjX(Ct2), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                        CoordTool.MinMax3D(CyjX(Ct5), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                        CoordTool.MinMax3D(CyjX(Ct6), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                        Dim p3dP1 As New CoordTool.Plane3D(CyjX(Ct1), CyjX(Ct2), CyjX(Ct5))
                                                        Dim p3dPP As New CoordTool.Point3D
                                                        If CoordTool.CalcCrossLinePlane(p41, p42, p3dP1, p3dPP) <> -1 _
                                                            AndAlso p3dMM.Xmin - margin <= p3dPP.x AndAlso p3dPP.x <= p3dMM.Xmax + margin _
                                                            AndAlso p3dMM.Ymin - margin <= p3dPP.y AndAlso p3dPP.y <= p3dMM.Ymax + margin Then
                                                            ' The crossing nearest the fixed end corner wins,
                                                            ' the same rule as in the search. A strict
                                                            ' comparison keeps the first face on ties.
                                                            Dim DS As Double = CoordTool.PointPointDist3D(p42, p3dPP)    '部材長さの向き判定
                                                            If p3dDE > DS Then
                                                                p3dDE = DS
                                                                p43 = New CoordTool.Point3D(p3dPP)                        '戻りをコピー
                                                            End If
                                                        End If
                                                    Next bb3

                                                    ' Written back into solids1..3 so that the next
                                                    ' solid of kak starts from this corner.
                                                    solids1(b1, bb2) = p43.x
                                                    solids2(b1, bb2) = p43.y
                                                    solids3(b1, bb2) = p43.z
                                                Next bb2    'kake

                                                '表面点
                                                If structIndex > 0 Then
                                                    ' Same refinement for the structure polygon's start
                                                    ' corners in h1..h3, using the CyjX box of the
                                                    ' current kak solid.
                                                    For bb2 As Integer = 1 To 4        'kake
                                                        '測った長さの始点、終点
                                                        Dim p41 As New CoordTool.Point3D(h1(b1, bb2), h2(b1, bb2), h3(b1, bb2))                  '始点
                                                        ' h corner k+4 is the fixed end of the edge, and
                                                        ' distances are measured from it.
                                                        Dim p42 As New CoordTool.Point3D(h1(b1, bb2 + 4), h2(b1, bb2 + 4), h3(b1, bb2 + 4))      '終点
                                                        p3dDE = Double.MaxValue                                                                     '最短距離
                                                        ' The default is the current h corner, which is kept
                                                        ' when no face is crossed.
                                                        Dim p43 As New CoordTool.Point3D(p41)                                                       '戻りを始点客戻す

                                                        For bb3 As Integer = 1 To 4      '各面の線本数回り
                                                            Dim Ct1 As Integer, Ct2 As Integer, Ct5 As Integer, Ct6 As Integer
                                                            Select Case bb3
                                                                Case 1
                                                                    Ct1 = 1
                                                                    Ct2 = 2
                                                                    Ct5 = 6
                                                                    Ct6 = 5
                                                                Case 2
                                                                    Ct1 = 2
                                                                    Ct2 = 3
                                                                    Ct5 = 7
                                                                    Ct6 = 6
                                                                Case 3
                                                                    Ct1 = 3
                                                                    Ct2 = 4
                                                                    Ct5 = 8
                                                                    Ct6 = 7
                                                                Case 4
                                                                    Ct1 = 4
                                                                    Ct2 = 1
                                                                    Ct5 = 5
                                                                    Ct6 = 8
                                                            End Select
                                                            '最短距離の交点を求める（連続する面の法線とを求める）
                                                            Dim p3dMM As New CoordTool.BoundingBox3D            '面の上下左右前後の最大最小値
                                                            CoordTool.MinMax3D(CyjX(Ct1), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                            CoordTool.MinMax3D(CyjX(Ct2), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                            CoordTool.MinMax3D(CyjX(Ct5), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                            CoordTool.MinMax3D(CyjX(Ct6), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                            Dim p3dP1 As New CoordTool.Plane3D(CyjX(Ct1), CyjX(Ct2), CyjX(Ct5))
                                                            Dim p3dPP As New CoordTool.Point3D
                                                            If CoordTool.CalcCrossLinePlane(p41, p42, p3dP1, p3dPP) <> -1 _
                                                                AndAlso p3dMM.Xmin - margin <= p3dPP.x AndAlso p3dPP.x <= p3dMM.Xmax + margin _
                                                                AndAlso p3dMM.Ymin - margin <= p3dPP.y AndAlso p3dPP.y <= p3dMM.Ymax + margin Then

                                                                ' Nearest to the fixed h end corner wins; ties keep
                                                                ' the first face found.
                                                                Dim DS As Double = CoordTool.PointPointDist3D(p42, p3dPP)    '部材長さの向き判定
                                                                If p3dDE > DS Then
                                                                    p3dDE = DS
                                                                    p43 = New CoordTool.Point3D(p3dPP)                        '戻りをコピー
                                                                End If

                                                            End If
                                                        Next bb3

                                                        '見込み長さの座標コピー
                                                        h1(b1, bb2) = p43.x
                                                        ' Stored back so that later kak solids refine from
                                                        ' this point.
                                                        h2(b1, bb2) = p43.y
                                                        h3(b1, bb2) = p43.z
                                                    Next bb2    'kake
                                                End If

                                            Next bb1        '面数回り

                                            '面の座標展開
                                            polygon.Solids(b1).Points(1).x = solids1(b1, 1)
                                            ' Only after all kak solids are processed are corners
                                            ' 1..4 copied into polygon. Corners 5..8 are not
                                            ' touched by the start side.
                                            polygon.Solids(b1).Points(1).y = solids2(b1, 1)
                                            polygon.Solids(b1).Points(1).z = solids3(b1, 1)
                                            polygon.Solids(b1).Points(2).x = solids1(b1, 2)
                                            polygon.Solids(b1).Points(2).y = solids2(b1, 2)
                                            polygon.Solids(b1).Points(2).z = solids3(b1, 2)
                                            polygon.Solids(b1).Points(3).x = solids1(b1, 3)
                                            polygon.Solids(b1).Points(3).y = solids2(b1, 3)
                                            polygon.Solids(b1).Points(3).z = solids3(b1, 3)
                                            polygon.Solids(b1).Points(4).x = solids1(b1, 4)
                                            polygon.Solids(b1).Points(4).y = solids2(b1, 4)
                                            polygon.Solids(b1).Points(4).z = solids3(b1, 4)
                                            ' The structure polygon receives the same four start
                                            ' corners when one was found.
                                            If structIndex > 0 Then
                                                Kouzou_DATA.Solids(b1).Points(1).x = h1(b1, 1)
                                                Kouzou_DATA.Solids(b1).Points(1).y = h2(b1, 1)
                                                Kouzou_DATA.Solids(b1).Points(1).z = h3(b1, 1)
                                                Kouzou_DATA.Solids(b1).Points(2).x = h1(b1, 2)
                                                Kouzou_DATA.Solids(b1).Points(2).y = h2(b1, 2)
                                                Kouzou_DATA.Solids(b1).Points(2).z = h3(b1, 2)
                                                Kouzou_DATA.Solids(b1).Points(3).x = h1(b1, 3)
                                                Kouzou_DATA.Solids(b1).Points(3).y = h2(b1, 3)
                                                Kouzou_DATA.Solids(b1).Points(3).z = h3(b1, 3)
                                                Kouzou_DATA.Solids(b1).Points(4).x = h1(b1, 4)
                                                Kouzou_DATA.Solids(b1).Points(4).y = h2(b1, 4)
                                                Kouzou_DATA.Solids(b1).Points(4).z = h3(b1, 4)
                                            End If
                                        End If

                                        ' Marks the start as adjusted so that result gets its
                                        ' entries after the loop.
                                        startDone = True

                                        ' A negative entry records a face-search partner. The
                                        ' fallback below only runs while the entry is 0 or more,
                                        ' so a negative entry keeps it off. Example: kak 37 is
                                        ' stored as -37.
                                        startCross(index) = -kak     '該当部材の交点の情報はマイナスで登録
                                        ' Skips the RharID fallback for this side, because the
                                        ' face search has already placed it.
                                        GoTo ShinheidomenEnd
                                    Else
                                        ' End-side mirror. A cylinder moves its axis end (column
                                        ' 2) onto the plane along the axis from column 1, and a
                                        ' box moves corners 5..8 along the edges from corners
                                        ' 1..4.
                                        If CInt(solids1(b2, 0)) = -1 Then
                                            '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                            If CoordTool.CalcCrossLinePlane(solids1(b2, 1), solids2(b2, 1), solids3(b2, 1), solids1(b2, 2), solids2(b2, 2), solids3(b2, 2), pA, pB, pC, pD, aPx21, aPx22, aPx23) <> -1 Then
                                                ' The end side writes through aPx21..aPx23, so the
                                                ' start-side outputs stay as they were.
                                                solids1(b2, 2) = aPx21
                                                solids2(b2, 2) = aPx22
                                                solids3(b2, 2) = aPx23
                                            End If
                                        Else
                                            '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                            For aa8 As Integer = 5 To 8
                                                ' Corner k+4 slides along the edge from corner k, so
                                                ' the start corners stay fixed.
                                                If CoordTool.CalcCrossLinePlane(solids1(b2, aa8 - 4), solids2(b2, aa8 - 4), solids3(b2, aa8 - 4), solids1(b2, aa8), solids2(b2, aa8), solids3(b2, aa8), pA, pB, pC, pD, aPx21, aPx22, aPx23) <> -1 Then
                                                    solids1(b2, aa8) = aPx21
                                                    solids2(b2, aa8) = aPx22
                                                    solids3(b2, aa8) = aPx23
                                                End If
                                            Next aa8
                                        End If

                                        '破壊面のチェックをする
                                        If CInt(solids1(b2, 0)) = -1 Then
                                            ' End-side limit check. For a cylinder, point 2 is
                                            ' compared with its moved copy; for a box, only
                                            ' corners 7 and 8 are. Failure leaves polygon and
                                            ' endDone unchanged.
                                            If CoordTool.PointPointDist3D(polygon.Solids(b2).Points(2).x, polygon.Solids(b2).Points(2).y, polygon.Solids(b2).Points(2).z, solids1(b2, 2), solids2(b2, 2), solids3(b2, 2)) <= p3dDEHaNo Then

                                            Else
                                                GoTo ShinheidomenEnd  '破壊面を越える場合は、ここで終了
                                            End If
                                        Else
                                            For aa8 As Integer = 7 To 8      '各面の線本数回り
                                                ' Corners 5 and 6 move without this test.
                                                If CoordTool.PointPointDist3D(polygon.Solids(b2).Points(aa8).x, polygon.Solids(b2).Points(aa8).y, polygon.Solids(b2).Points(aa8).z, solids1(b2, aa8), solids2(b2, aa8), solids3(b2, aa8)) <= p3dDEHaNo Then

                                                Else
                                                    GoTo ShinheidomenEnd  '破壊面を越える場合は、ここで終了
                                                End If
                                            Next aa8
                                        End If

                                        ' Cylinder case on the end side: the structure polygon's
                                        ' axis crossing is computed into h row b2, column 1, and
                                        ' then written to its point 2.
                                        If CInt(solids1(b2, 0)) = -1 Then
                                            If structIndex > 0 Then      '施工厚さ登録の場合
                                                '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                                If CoordTool.CalcCrossLinePlane(h1(b2, 1), h2(b2, 1), h3(b2, 1), h1(b2, 2), h2(b2, 2), h3(b2, 2), pA, pB, pC, pD, aPx21, aPx22, aPx23) <> -1 Then
                                                    h1(b2, 1) = aPx21
                                                    h2(b2, 1) = aPx22
                                                    h3(b2, 1) = aPx23
                                                End If
                                            End If

                                            '面の座標展開
                                            For aa8 As Integer = 1 To 4
                                                ' Polygon points 1..4 are copied from row b2, which
                                                ' carries the moved axis end in column 2.
                                                polygon.Solids(b2).Points(aa8).x = solids1(b2, aa8)
                                                polygon.Solids(b2).Points(aa8).y = solids2(b2, aa8)
                                                polygon.Solids(b2).Points(aa8).z = solids3(b2, aa8)
                                            Next aa8
                                            If structIndex > 0 Then '施工厚表示
                                                Kouzou_DATA.Solids(b2).Points(2).x = h1(b2, 1)
                                                Kouzou_DATA.Solids(b2).Points(2).y = h2(b2, 1)
                                                Kouzou_DATA.Solids(b2).Points(2).z = h3(b2, 1)
                                            End If
                                        Else
                                            ' Box case: the structure polygon's end corners 5..8
                                            ' are cut by the same plane along the edges from
                                            ' corners 1..4.
                                            If structIndex > 0 Then      '施工厚さ登録の場合
                                                For aa8 As Integer = 5 To 8        '各面の線本数回り
                                                    '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                                    If CoordTool.CalcCrossLinePlane(h1(b2, aa8 - 4), h2(b2, aa8 - 4), h3(b2, aa8 - 4), h1(b2, aa8), h2(b2, aa8), h3(b2, aa8), pA, pB, pC, pD, aPx21, aPx22, aPx23) <> -1 Then
                                                        h1(b2, aa8) = aPx21
                                                        h2(b2, aa8) = aPx22
                                                        h3(b2, aa8) = aPx23
                                                    End If
                                                Next aa8
                                            End If

                                            ' Face refinement for the end side against kak. It
                                            ' mirrors the start side with the roles of the two
                                            ' corner sets swapped.
                                            Dim i2(0, 0) As Double
                                            Dim i3(0, 0) As Double
                                            Dim i4(0, 0) As Double
                                            SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(kak), i2, i3, i4)

                                            ' As on the start side, each kak solid refines the
                                            ' corners left by the previous one.
                                            For bb5 As Integer = 1 To UBound(i2)               '面数回り
                                                Dim CyjX(8) As CoordTool.Point3D

                                                ' Cylinders in kak are boxed with deg1, as in the
                                                ' search.
                                                If i2(bb5, 0) = -1 Then
                                                    Dim Radius As Double = i3(bb5, 0)
                                                    Dim XYZ1 As New CoordTool.Point3D(i2(bb5, 1), i3(bb5, 1), i4(bb5, 1))
                                                    Dim XYZ2 As New CoordTool.Point3D(i2(bb5, 2), i3(bb5, 2), i4(bb5, 2))
                                                    CalcSub.SetCylinderBox(XYZ1, XYZ2, Radius, deg1, CyjX)
                                                Else
                                                    For bb2 As Integer = 1 To 8                 '線数回り
                                                        CyjX(bb2) = New CoordTool.Point3D(i2(bb5, bb2), i3(bb5, bb2), i4(bb5, bb2))
                                                    Next bb2
                                                End If

                                                ' Here p41 is end corner k+4 and p42 is start corner
                                                ' k, so the crossing nearest the fixed start corner
                                                ' replaces corner k+4.
                                                For bb2 As Integer = 1 To 4        'kake
                                                    '測った長さの終点、始点
                                                    Dim p41 As New CoordTool.Point3D(solids1(b2, bb2 + 4), solids2(b2, bb2 + 4), solids3(b2, bb2 + 4))  '終点
                                                    Dim p42 As New CoordTool.Point3D(solids1(b2, bb2), solids2(b2, bb2), solids3(b2, bb2))              '始点
                                                    p3dDE = Double.MaxValue                                                                             '最短距離
                                                    ' The default is the current end corner, which is
                                                    ' kept when the edge crosses no face within the
                                                    ' limits.
                                                    Dim p43 As New CoordTool.Point3D(p41)                                                               '戻りを終点客戻す
                                                    For bb3 As Integer = 1 To 4      '各面の線本数回り
                                                        Dim Ct1 As Integer, Ct2 As Integer, Ct5 As Integer, Ct6 As Integer
                                                        Select Case bb3
                                                            Case 1
                                                                Ct1 = 1
                                                                Ct2 = 2
                                                                Ct5 = 6
                                                                Ct6 = 5
                                                            Case 2
                                                                Ct1 = 2
                                                                Ct2 = 3
                                                                Ct5 = 7
                                                                Ct6 = 6
                                                            Case 3
                                                                Ct1 = 3
                                                                Ct2 = 4
                                                                Ct5 = 8
                                                                Ct6 = 7
                                                            Case 4
                                                                Ct1 = 4
                                                                Ct2 = 1
                                                                Ct5 = 5
                                                                Ct6 = 8
                                                        End Select

                                                        '最短距離の交点を求める（連続する面の法線とを求める）
                                                        Dim p3dMM As New CoordTool.BoundingBox3D            '面の上下左右前後の最大最小値
                                                        CoordTool.MinMax3D(CyjX(Ct1), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                        CoordTool.MinMax3D(CyjX(Ct2), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                        CoordTool.MinMax3D(CyjX(Ct5), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                        CoordTool.MinMax3D(CyjX(Ct6), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                        Dim p3dP1 As New CoordTool.Plane3D(CyjX(Ct1), CyjX(Ct2), CyjX(Ct5))
                                                        Dim p3dPP As New CoordTool.Point3D
                                                        If CoordTool.CalcCrossLinePlane(p41, p42, p3dP1, p3dPP) <> -1 _
                                                            AndAlso p3dMM.Xmin - margin <= p3dPP.x AndAlso p3dPP.x <= p3dMM.Xmax + margin _
                                                            AndAlso p3dMM.Ymin - margin <= p3dPP.y AndAlso p3dPP.y <= p3dMM.Ymax + margin Then

                                                            ' Nearest to the start corner wins; ties keep the
                                                            ' first face found.
                                                            Dim DE As Double = CoordTool.PointPointDist3D(p42, p3dPP)    '部材長さの向き判定
                                                            If p3dDE > DE Then
                                                                p3dDE = DE
                                                                p43 = New CoordTool.Point3D(p3dPP)                        '戻りをコピー
                                                            End If

                                                        End If
                                                    Next bb3

                                                    ' Stored back so that the next kak solid starts from
                                                    ' the refined end corner.
                                                    solids1(b2, bb2 + 4) = p43.x
                                                    solids2(b2, bb2 + 4) = p43.y
                                                    solids3(b2, bb2 + 4) = p43.z
                                                Next bb2    'kake

                                                'h1、h2、h3 の座標展開
                                                If structIndex > 0 Then      '施工厚さ登録の場合
                                                    '表面点
                                                    For bb2 As Integer = 1 To 4        'kake
                                                        '測った長さの終点、始点
                                                        Dim p41 As New CoordTool.Point3D(h1(b2, bb2 + 4), h2(b2, bb2 + 4), h3(b2, bb2 + 4))      '終点
                                                        ' Same refinement for the structure polygon's end
                                                        ' corners, with distances measured from its start
                                                        ' corner k.
                                                        Dim p42 As New CoordTool.Point3D(h1(b2, bb2), h2(b2, bb2), h3(b2, bb2))                  '始点
                                                        p3dDE = Double.MaxValue                                                                                         '最短距離
                                                        ' The default is the current h end corner, which is
                                                        ' kept when no face is crossed.
                                                        Dim p43 As New CoordTool.Point3D(p41)                                                                           '戻りを終点客戻す
                                                        For bb3 As Integer = 1 To 4      '各面の線本数回り
                                                            Dim Ct1 As Integer, Ct2 As Integer, Ct5 As Integer, Ct6 As Integer
                                                            Select Case bb3
                                                                Case 1
                                                                    Ct1 = 1
                                                                    Ct2 = 2
                                                                    Ct5 = 6
                                                                    Ct6 = 5
                                                                Case 2
                                                                    Ct1 = 2
                                                                    Ct2 = 3
                                                                    Ct5 = 7
                                                                    Ct6 = 6
                                                                Case 3
                                                                    Ct1 = 3
                                                                    Ct2 = 4
                                                                    Ct5 = 8
                                                                    Ct6 = 7
                                                                Case 4
                                                                    Ct1 = 4
                                                                    Ct2 = 1
                                                                    Ct5 = 5
                                                                    Ct6 = 8
                                                            End Select

                                                            '最短距離の交点を求める（連続する面の法線とを求める）
                                                            Dim p3dMM As New CoordTool.BoundingBox3D            '面の上下左右前後の最大最小値
                                                            CoordTool.MinMax3D(CyjX(Ct1), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                            CoordTool.MinMax3D(CyjX(Ct2), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                            CoordTool.MinMax3D(CyjX(Ct5), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                            CoordTool.MinMax3D(CyjX(Ct6), 0.000001, p3dMM)     '面の上下左右前の最大最小値を求める
                                                            Dim p3dP1 As New CoordTool.Plane3D(CyjX(Ct1), CyjX(Ct2), CyjX(Ct5))
                                                            Dim p3dPP As New CoordTool.Point3D
                                                            If CoordTool.CalcCrossLinePlane(p41, p42, p3dP1, p3dPP) <> -1 _
                                                                AndAlso p3dMM.Xmin - margin <= p3dPP.x AndAlso p3dPP.x <= p3dMM.Xmax + margin _
                                                                AndAlso p3dMM.Ymin - margin <= p3dPP.y AndAlso p3dPP.y <= p3dMM.Ymax + margin Then
                                                                Dim DS As Double = CoordTool.PointPointDist3D(p42, p3dPP)    '部材長さの向き判定
                                                                If p3dDE > DS Then
                                                                    p3dDE = DS
                                                                    p43 = New CoordTool.Point3D(p3dPP)                        '戻りをコピー
                                                                End If
                                                            End If
                                                        Next bb3
                                                        '見込み長さの座標コピー
                                                        h1(b2, bb2 + 4) = p43.x
                                                        ' Stored back in h row b2 for the next kak solid.
                                                        h2(b2, bb2 + 4) = p43.y
                                                        h3(b2, bb2 + 4) = p43.z
                                                    Next bb2    'kake
                                                End If
                                            Next bb5        '面数回り

                                            ' Only corners 5..8 are copied back on the end side.
                                            ' Corners 1..4 keep whatever the start side wrote.
                                            polygon.Solids(b2).Points(5).x = solids1(b2, 5)
                                            polygon.Solids(b2).Points(5).y = solids2(b2, 5)
                                            polygon.Solids(b2).Points(5).z = solids3(b2, 5)
                                            polygon.Solids(b2).Points(6).x = solids1(b2, 6)
                                            polygon.Solids(b2).Points(6).y = solids2(b2, 6)
                                            polygon.Solids(b2).Points(6).z = solids3(b2, 6)
                                            polygon.Solids(b2).Points(7).x = solids1(b2, 7)
                                            polygon.Solids(b2).Points(7).y = solids2(b2, 7)
                                            polygon.Solids(b2).Points(7).z = solids3(b2, 7)
                                            polygon.Solids(b2).Points(8).x = solids1(b2, 8)
                                            polygon.Solids(b2).Points(8).y = solids2(b2, 8)
                                            polygon.Solids(b2).Points(8).z = solids3(b2, 8)
                                            ' The structure polygon receives the same four end
                                            ' corners when one was found.
                                            If structIndex > 0 Then      '施工厚さ登録の場合
                                                Kouzou_DATA.Solids(b2).Points(5).x = h1(b2, 5)
                                                Kouzou_DATA.Solids(b2).Points(5).y = h2(b2, 5)
                                                Kouzou_DATA.Solids(b2).Points(5).z = h3(b2, 5)
                                                Kouzou_DATA.Solids(b2).Points(6).x = h1(b2, 6)
                                                Kouzou_DATA.Solids(b2).Points(6).y = h2(b2, 6)
                                                Kouzou_DATA.Solids(b2).Points(6).z = h3(b2, 6)
                                                Kouzou_DATA.Solids(b2).Points(7).x = h1(b2, 7)
                                                Kouzou_DATA.Solids(b2).Points(7).y = h2(b2, 7)
                                                Kouzou_DATA.Solids(b2).Points(7).z = h3(b2, 7)
                                                Kouzou_DATA.Solids(b2).Points(8).x = h1(b2, 8)
                                                Kouzou_DATA.Solids(b2).Points(8).y = h2(b2, 8)
                                                Kouzou_DATA.Solids(b2).Points(8).z = h3(b2, 8)
                                            End If
                                        End If

                                        ' Marks the end as adjusted.
                                        endDone = True

                                        ' A negative value marks a face-search partner and keeps
                                        ' the end-side fallback off while the entry stays below 0.
                                        endCross(index) = -kak     '該当部材の交点の情報はマイナスで登録
                                        ' Skips the end-side RharID fallback.
                                        GoTo ShinheidomenEnd

                                    End If

                                End If
                            End If

                            '---------------------------------------------------
                            '中にポイントを持つ面を取得する
                            '平面法線を持つ線の両端の上下を求める -----------------------------------------------------------
                            If aa = 1 AndAlso startDone = False AndAlso UBound(SinE) > 0 AndAlso startCross(index) >= 0 Then

                                ' Start-side fallback. It is reached when the face search had no
                                ' candidates or crossed nothing, the start is not yet done, at
                                ' least one side-1 RharID partner exists, and startCross(index) is
                                ' not negative. The plane whose crossing lies farthest from the
                                ' member's end point is chosen.
                                Dim p3dPP As New CoordTool.Plane3D                                  'パラメータプレーンを求める
                                ' Starts at Double.MinValue and tracks the largest distance, so
                                ' any crossing replaces it.
                                Dim p3dDE As Double = Double.MinValue                               '最短距離

                                ' p3dDE and p3dPP are shared across all partners, so the result is
                                ' the best plane over every qualifying partner.
                                For bb1 As Integer = 1 To UBound(SinE)                              '連続しているすべての平面を検索

                                    '線の座標取得（測って）
                                    Dim s1 As Double = Poly3D.AllData.PolygonArray(SinE(bb1)).SinSx
                                    ' Start and end of the partner's own line, used to decide
                                    ' whether the partner touches the member's start.
                                    Dim s2 As Double = Poly3D.AllData.PolygonArray(SinE(bb1)).SinSy
                                    Dim s3 As Double = Poly3D.AllData.PolygonArray(SinE(bb1)).SinSz
                                    Dim e1 As Double = Poly3D.AllData.PolygonArray(SinE(bb1)).SinEx
                                    Dim e2 As Double = Poly3D.AllData.PolygonArray(SinE(bb1)).SinEy
                                    Dim e3 As Double = Poly3D.AllData.PolygonArray(SinE(bb1)).SinEz

                                    Dim sinP1(0, 0) As Double
                                    Dim sinP2(0, 0) As Double
                                    Dim sinP3(0, 0) As Double
                                    ' Partner corners in the per-solid layout. Only the solid f1
                                    ' chosen below is read.
                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(SinE(bb1)), sinP1, sinP2, sinP3)

                                    '測った始点と終点どっちに点があるかチェック（検索線を振り向けるため)
                                    Dim sin_flag As Boolean = False
                                    ' A partner qualifies when one of its ends lies within
                                    ' Tolerance of the member's start and its plan direction makes
                                    ' 45 to 135 degrees with the member. If the member touches the
                                    ' partner's end, the partner direction is taken from end to
                                    ' start. Example: an angle of -100 gives |100| and qualifies;
                                    ' 30 does not.
                                    If CoordTool.PointPointDist3D(Sin_sx, Sin_sy, Sin_sz, s1, s2, s3) <= CalcSub.Tolerance _
                                        Then

                                        '角度が平行である場合のみ採用する
                                        Dim sin_deg As Double = Math.Abs(CoordTool.LineLineDegree(Sin_sx, Sin_sy, Sin_ex, Sin_ey, s1, s2, e1, e2))
                                        If 45 <= sin_deg And sin_deg <= 135 Then
                                            sin_flag = True
                                        End If

                                    ElseIf CoordTool.PointPointDist3D(Sin_sx, Sin_sy, Sin_sz, e1, e2, e3) <= CalcSub.Tolerance Then

                                        '角度が平行である場合のみ採用する
                                        Dim sin_deg As Double = Math.Abs(CoordTool.LineLineDegree(Sin_sx, Sin_sy, Sin_ex, Sin_ey, e1, e2, s1, s2))
                                        If 45 <= sin_deg And sin_deg <= 135 Then
                                            sin_flag = True
                                        End If
                                    End If

                                    ' Only qualifying partners contribute planes.
                                    If sin_flag = True Then

                                        '例えば、もし、下方にポイントのある三辺面が２面存在した場合は、距離の近い方を採用する ------------
                                        Dim f1 As Integer = 1       '２面以上ある場合はNo１取消
                                        ' Picks the partner solid whose point 1 is nearest the
                                        ' member start in plan (X and Y only). f1 stays 1 when the
                                        ' partner has no solids or when the first solid is the
                                        ' nearest.
                                        Dim lDE As Double = Double.MaxValue                         '距離
                                        For bb7 As Integer = 1 To Poly3D.AllData.PolygonArray(SinE(bb1)).SolidNum    '面数回り

                                            ' Strictly nearer only, so the first of two equally
                                            ' near solids is kept.
                                            Dim L1 As Double = CoordTool.PointPointDist(Poly3D.AllData.PolygonArray(SinE(bb1)).Solids(bb7).Points(1).x, Poly3D.AllData.PolygonArray(SinE(bb1)).Solids(bb7).Points(1).y, Sin_sx, Sin_sy)
                                            If lDE > L1 Then
                                                lDE = L1
                                                f1 = bb7
                                            End If
                                        Next bb7

                                        ' Two planes of solid f1 are tried: one through corners 1,
                                        ' 5 and 8, and one through corners 2, 6 and 7.
                                        Dim kgg As Integer = 1
                                        Do
                                            Dim pp1 As Integer, pp2 As Integer, pp3 As Integer
                                            Select Case kgg     '各面の線本数回り
                                                Case 1
                                                    pp1 = 1
                                                    pp2 = 5
                                                    pp3 = 8
                                                Case 2
                                                    pp1 = 2
                                                    pp2 = 6
                                                    pp3 = 7
                                            End Select

                                            ' 最短線と平面の法線との交点を求める
                                            Dim p3dP1 As New CoordTool.Plane3D(sinP1(f1, pp1), sinP2(f1, pp1), sinP3(f1, pp1), sinP1(f1, pp2), sinP2(f1, pp2), sinP3(f1, pp2), sinP1(f1, pp3), sinP2(f1, pp3), sinP3(f1, pp3))
                                            ' Crossing of the member's line with the candidate
                                            ' plane. A return of -1 skips the plane.
                                            Dim p3dPP2 As New CoordTool.Point3D

                                            '交点を求める
                                            If CoordTool.CalcCrossLinePlane(p3d1, p3d2, p3dP1, p3dPP2) <> -1 Then
                                                ' Distance from the member's end point; the larger
                                                ' wins. Example: a member from X 0 to X 1000 with
                                                ' planes crossed at X 15 and X 40 gives 985 and 960,
                                                ' so the plane at X 15 is chosen.
                                                Dim DE As Double = CoordTool.PointPointDist3D(Sin_ex, Sin_ey, Sin_ez, p3dPP2.x, p3dPP2.y, p3dPP2.z)    '部材長さの向き判定
                                                If p3dDE < DE Then
                                                    p3dDE = DE
                                                    ' A fresh Plane3D built from the winner's
                                                    ' coefficients, so the next p3dP1 does not change
                                                    ' it.
                                                    p3dPP = New CoordTool.Plane3D(p3dP1.NormalX, p3dP1.NormalY, p3dP1.NormalZ, p3dP1.Offset)
                                                    ' The partner index is stored, positive, with each
                                                    ' new best plane, so the entry ends holding the
                                                    ' partner of the final winner.
                                                    startCross(index) = SinE(bb1)        'シン面を登録　施工根幹で使用する
                                                End If

                                            End If
                                            ' kgg takes only the values 1 and 2, so each of the
                                            ' two planes is tried once.
                                            kgg += 1
                                        Loop Until kgg > 2

                                    End If

                                Next bb1

                                ' Double.MinValue means no qualifying plane was crossed, and the
                                ' start stays as it is.
                                If p3dDE > Double.MinValue Then
                                    Dim pA As Double = p3dPP.NormalX
                                    Dim pB As Double = p3dPP.NormalY
                                    Dim pC As Double = p3dPP.NormalZ
                                    Dim pD As Double = p3dPP.Offset
                                    ' Unlike the face search, points here are written straight
                                    ' into polygon, without going through solids1..3 and without a
                                    ' shift check. A cylinder moves point 1 along its axis; a box
                                    ' moves points 1..4 along its length edges.
                                    If CInt(solids1(b1, 0)) = -1 Then
                                        '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                        If CoordTool.CalcCrossLinePlane(solids1(b1, 1), solids2(b1, 1), solids3(b1, 1), solids1(b1, 2), solids2(b1, 2), solids3(b1, 2), pA, pB, pC, pD, aPx1, aPx2, aPx3) <> -1 Then
                                            polygon.Solids(b1).Points(1).x = aPx1
                                            polygon.Solids(b1).Points(1).y = aPx2
                                            polygon.Solids(b1).Points(1).z = aPx3
                                        End If
                                        ' The structure polygon's matching start point is cut by
                                        ' the same plane when one was found.
                                        If structIndex > 0 Then      '施工厚さ登録の場合
                                            If CoordTool.CalcCrossLinePlane(h1(b1, 1), h2(b1, 1), h3(b1, 1), h1(b1, 2), h2(b1, 2), h3(b1, 2), pA, pB, pC, pD, aPx1, aPx2, aPx3) <> -1 Then
                                                Kouzou_DATA.Solids(b1).Points(1).x = aPx1
                                                Kouzou_DATA.Solids(b1).Points(1).y = aPx2
                                                Kouzou_DATA.Solids(b1).Points(1).z = aPx3
                                            End If
                                        End If
                                    Else
                                        ' Each corner k slides along the edge from k to k+4 onto
                                        ' the chosen plane. A -1 return leaves that corner
                                        ' unchanged.
                                        For aa8 As Integer = 1 To 4      '各面の線本数回り
                                            '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                            If CoordTool.CalcCrossLinePlane(solids1(b1, aa8), solids2(b1, aa8), solids3(b1, aa8), solids1(b1, aa8 + 4), solids2(b1, aa8 + 4), solids3(b1, aa8 + 4), pA, pB, pC, pD, aPx1, aPx2, aPx3) <> -1 Then
                                                polygon.Solids(b1).Points(aa8).x = aPx1
                                                polygon.Solids(b1).Points(aa8).y = aPx2
                                                polygon.Solids(b1).Points(aa8).z = aPx3
                                            End If
                                        Next

                                        ' The structure polygon's four start corners receive the
                                        ' same cut.
                                        If structIndex > 0 Then      '施工厚さ登録の場合
                                            For aa8 As Integer = 1 To 4      '各面の線本数回り
                                                '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                                If CoordTool.CalcCrossLinePlane(h1(b1, aa8), h2(b1, aa8), h3(b1, aa8), h1(b1, aa8 + 4), h2(b1, aa8 + 4), h3(b1, aa8 + 4), pA, pB, pC, pD, aPx1, aPx2, aPx3) <> -1 Then
                                                    Kouzou_DATA.Solids(b1).Points(aa8).x = aPx1
                                                    Kouzou_DATA.Solids(b1).Points(aa8).y = aPx2
                                                    Kouzou_DATA.Solids(b1).Points(aa8).z = aPx3
                                                End If
                                            Next aa8
                                        End If
                                    End If

                                    ' Marks the start as adjusted. The jump that follows only
                                    ' advances to the end side.
                                    startDone = True
                                    GoTo ShinheidomenEnd


                                End If
                            End If

                            ' End-side fallback, the mirror of the start side. Partners come from
                            ' hSinE, the touch test uses the member's end point, and the plane
                            ' whose crossing lies farthest from the member's start point wins.
                            If aa = 2 AndAlso endDone = False AndAlso UBound(hSinE) > 0 AndAlso endCross(index) >= 0 Then

                                Dim p3dPP As New CoordTool.Plane3D                    'パラメータプレーンを求める
                                ' Starts at Double.MinValue so that any crossing distance is
                                ' larger.
                                Dim p3dDE As Double = Double.MinValue                               '最短距離
                                For bb1 As Integer = 1 To UBound(hSinE)

                                    '線の座標取得（測って）
                                    Dim s1 As Double = Poly3D.AllData.PolygonArray(hSinE(bb1)).SinSx
                                    ' The partner's line ends, used to test whether it touches the
                                    ' member's end.
                                    Dim s2 As Double = Poly3D.AllData.PolygonArray(hSinE(bb1)).SinSy
                                    Dim s3 As Double = Poly3D.AllData.PolygonArray(hSinE(bb1)).SinSz
                                    Dim e1 As Double = Poly3D.AllData.PolygonArray(hSinE(bb1)).SinEx
                                    Dim e2 As Double = Poly3D.AllData.PolygonArray(hSinE(bb1)).SinEy
                                    Dim e3 As Double = Poly3D.AllData.PolygonArray(hSinE(bb1)).SinEz

                                    Dim sinP1(0, 0) As Double
                                    Dim sinP2(0, 0) As Double
                                    Dim sinP3(0, 0) As Double
                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(hSinE(bb1)), sinP1, sinP2, sinP3)

                                    '測った始点と終点どっちに点があるかチェック（検索線を振り向けるため)
                                    Dim sin_flag As Boolean = False
                                    ' Here the member direction runs from end to start, and the
                                    ' partner direction runs outward from the shared point, before
                                    ' the same 45..135 degree test.
                                    If CoordTool.PointPointDist3D(Sin_ex, Sin_ey, Sin_ez, s1, s2, s3) <= CalcSub.Tolerance _
                                        Then

                                        '角度が平行である場合のみ採用する
                                        Dim sin_deg As Double = Math.Abs(CoordTool.LineLineDegree(Sin_ex, Sin_ey, Sin_sx, Sin_sy, s1, s2, e1, e2))
                                        If 45 <= sin_deg And sin_deg <= 135 Then
                                            sin_flag = True
                                        End If

                                    ElseIf CoordTool.PointPointDist3D(Sin_ex, Sin_ey, Sin_ez, e1, e2, e3) <= CalcSub.Tolerance Then

                                        '角度が平行である場合のみ採用する
                                        Dim sin_deg As Double = Math.Abs(CoordTool.LineLineDegree(Sin_ex, Sin_ey, Sin_sx, Sin_sy, e1, e2, s1, s2))
                                        If 45 <= sin_deg And sin_deg <= 135 Then
                                            sin_flag = True
                                        End If
                                    End If

                                    If sin_flag = True Then

                                        '例えば、もし、下方にポイントのある三辺面が２面存在した場合は、距離の近い方を採用する ------------
                                        Dim f1 As Integer = 1       '２面以上ある場合はNo１取消
                                        ' Chooses the partner solid whose point 1 is nearest the
                                        ' member's end point in plan.
                                        Dim lDE As Double = Double.MaxValue                         '距離
                                        For bb7 As Integer = 1 To Poly3D.AllData.PolygonArray(hSinE(bb1)).SolidNum    '面数回り

                                            Dim L1 As Double = CoordTool.PointPointDist(Poly3D.AllData.PolygonArray(hSinE(bb1)).Solids(bb7).Points(1).x, Poly3D.AllData.PolygonArray(hSinE(bb1)).Solids(bb7).Points(1).y, Sin_ex, Sin_ey)
                                            If lDE > L1 Then
                                                lDE = L1
                                                f1 = bb7
                                            End If
                                        Next bb7

                                        ' Tries the same two planes of solid f1 as the start side,
                                        ' through corners 1-5-8 and 2-6-7.
                                        Dim kgg As Integer = 1
                                        Do
                                            Dim pp1 As Integer, pp2 As Integer, pp3 As Integer
                                            Select Case kgg     '各面の線本数回り
                                                Case 1
                                                    pp1 = 1
                                                    pp2 = 5
                                                    pp3 = 8
                                                Case 2
                                                    pp1 = 2
                                                    pp2 = 6
                                                    pp3 = 7
                                            End Select

                                            ' 最短線と平面の法線との交点を求める
                                            Dim p3dP1 As New CoordTool.Plane3D(sinP1(f1, pp1), sinP2(f1, pp1), sinP3(f1, pp1), sinP1(f1, pp2), sinP2(f1, pp2), sinP3(f1, pp2), sinP1(f1, pp3), sinP2(f1, pp3), sinP3(f1, pp3))
                                            Dim p3dPP2 As New CoordTool.Point3D

                                            '交点を求める
                                            If CoordTool.CalcCrossLinePlane(p3d1, p3d2, p3dP1, p3dPP2) <> -1 Then
                                                ' Farthest from the member's start point wins, and
                                                ' endCross(index) follows the partner of each new
                                                ' best plane.
                                                Dim DE As Double = CoordTool.PointPointDist3D(Sin_sx, Sin_sy, Sin_sz, p3dPP2.x, p3dPP2.y, p3dPP2.z)    '部材長さの向き判定
                                                If p3dDE < DE Then
                                                    p3dDE = DE
                                                    p3dPP = New CoordTool.Plane3D(p3dP1.NormalX, p3dP1.NormalY, p3dP1.NormalZ, p3dP1.Offset)
                                                    endCross(index) = hSinE(bb1)        'シン面を登録　施工根幹で使用する
                                                End If
                                            End If
                                            kgg += 1
                                        Loop Until kgg > 2
                                    End If

                                Next bb1

                                ' No qualifying crossing leaves the end unchanged.
                                If p3dDE > Double.MinValue Then

                                    '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                    Dim pA As Double = p3dPP.NormalX
                                    Dim pB As Double = p3dPP.NormalY
                                    Dim pC As Double = p3dPP.NormalZ
                                    Dim pD As Double = p3dPP.Offset

                                    ' A cylinder moves point 2 along its axis from point 1; a box
                                    ' moves points 5..8 along the edges from points 1..4. Both
                                    ' write straight into polygon.
                                    If CInt(solids1(b2, 0)) = -1 Then
                                        '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                        If CoordTool.CalcCrossLinePlane(solids1(b2, 1), solids2(b2, 1), solids3(b2, 1), solids1(b2, 2), solids2(b2, 2), solids3(b2, 2), pA, pB, pC, pD, aPx21, aPx22, aPx23) <> -1 Then
                                            polygon.Solids(b2).Points(2).x = aPx21
                                            polygon.Solids(b2).Points(2).y = aPx22
                                            polygon.Solids(b2).Points(2).z = aPx23
                                        End If

                                        ' The structure polygon receives the same end-side cuts
                                        ' when one was found.
                                        If structIndex > 0 Then '施工厚表示
                                            '施工厚さ登録の場合
                                            If CoordTool.CalcCrossLinePlane(h1(b2, 1), h2(b2, 1), h3(b2, 1), h1(b2, 2), h2(b2, 2), h3(b2, 2), pA, pB, pC, pD, aPx21, aPx22, aPx23) <> -1 Then
                                                Kouzou_DATA.Solids(b2).Points(2).x = aPx21
                                                Kouzou_DATA.Solids(b2).Points(2).y = aPx22
                                                Kouzou_DATA.Solids(b2).Points(2).z = aPx23
                                            End If
                                        End If
                                    Else
                                        For aa8 As Integer = 5 To 8      '各面の線本数回り
                                            '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                            If CoordTool.CalcCrossLinePlane(solids1(b2, aa8 - 4), solids2(b2, aa8 - 4), solids3(b2, aa8 - 4), solids1(b2, aa8), solids2(b2, aa8), solids3(b2, aa8), pA, pB, pC, pD, aPx21, aPx22, aPx23) <> -1 Then
                                                polygon.Solids(b2).Points(aa8).x = aPx21
                                                polygon.Solids(b2).Points(aa8).y = aPx22
                                                polygon.Solids(b2).Points(aa8).z = aPx23
                                            End If
                                        Next aa8

                                        If structIndex > 0 Then '施工厚表示
                                            For aa8 As Integer = 5 To 8      '各面の線本数回り
                                                '施工厚さ登録の場合
                                                '平面と線の交点を求める（連続する面の法線とを求めてその交点求め。）
                                                If CoordTool.CalcCrossLinePlane(h1(b2, aa8 - 4), h2(b2, aa8 - 4), h3(b2, aa8 - 4), h1(b2, aa8), h2(b2, aa8), h3(b2, aa8), pA, pB, pC, pD, aPx21, aPx22, aPx23) <> -1 Then
                                                    Kouzou_DATA.Solids(b2).Points(aa8).x = aPx21
                                                    Kouzou_DATA.Solids(b2).Points(aa8).y = aPx22
                                                    Kouzou_DATA.Solids(b2).Points(aa8).z = aPx23
                                                End If
                                            Next aa8
                                        End If
                                    End If
                                    ' Marks the end as adjusted. This is the last side, so the
                                    ' loop ends here.
                                    endDone = True
                                End If

                            End If

' Target of every per-side early exit. It falls straight into Next aa, so jumping here never skips
' the other side.
ShinheidomenEnd:
                        Next aa     ' For aa As Integer = 1 To 2

                        ' Entries are added only if at least one side moved. The structure entry
                        ' follows the member entry in the next slot.
                        If startDone = True Or endDone = True Then
                            '面数追加
                            count += 1
                            ' result receives the entry that SetPolygonData builds from the
                            ' adjusted polygon. The caller also sees polygon modified, because it
                            ' is passed ByRef.
                            result(count) = SetDataClass.SetPolygonData(polygon)
                            If structIndex > 0 Then
                                count += 1
                                ' Only added when structIndex > 0, so count reaches 2 only in that
                                ' case.
                                result(count) = SetDataClass.SetPolygonData(Kouzou_DATA)
                            End If
                        End If

                    End If
                End If

' Reached after every early exit that follows the crossTargets hit, and directly when index is not
' in crossTargets; in those cases count is still 0.
JumpTo:
                '----------------------------------------------------------------------------------------------------------
                ReDim Preserve result(count)
                ' result is trimmed to count first, so it holds count + 1 slots with slot 0
                ' unused. With count 0 the merge receives a single-slot array, and this same array
                ' is what the function returns.
                Poly3D.MergePolygonsIntoModel(result)

            End If

            ' The result is Nothing when ConnectFlags(5) is not set, and polygon is then left untouched.
            Return result

        End Function

    End Class

End Namespace
