' Builds 3D polygon records for the members placed in the NNhai records, and turns one finished
' record into draw data. BuildPolygonArray loads each placement record into the shared
' NodeNameHatch and NodeNameSettings values through SetDataClass. It then creates an inner record
' and an outer record, which CreateCHAI_subFunc fills with solids, and merges the records that
' have solids into the model through Poly3D. CreateCHAI_subFunc and GetShapeType read the same
' shared values, so they must run while the current record and its section data are still loaded.
' CreateDrawData is separate and sends one record's solids to the Simple and Detail draw lists.
Imports GarroLor
Imports GarroLor.FileFormat
Imports GarroLor.CoordTool

Namespace App.Geometry
    Friend Class StructurePolygonBuilder

        '3D用にポリゴンデータを外部公開したい
        Friend Shared Function BuildPolygonArray() As Polygon3DArrayxStructure()
            ' The result is 1-based and element 0 is never filled. It stays Nothing when
            ' HasBaseWrap is off.
            Dim ret As Polygon3DArrayxStructure() = Nothing
            ' step1 is the current upper bound of ret. It grows in blocks of 1000 so ReDim
            ' Preserve does not copy the array on every record.
            Dim step1 As Integer = 1000
            Dim cnt As Integer = 0

            ' Used only for the progress percentage. It equals max2, the loop's upper bound.
            Dim max As Integer = Poly3D.CalcData.NNhai.Length - 1

            ' Building, merging and the final gauge update all happen only when this flag is set.
            ' Otherwise the model is left untouched.
            If (Poly3D.MemberFlags.HasBaseWrap) Then
                ReDim ret(step1)

                Dim ii2 As Integer
                Dim max2 As Integer
                max2 = Poly3D.CalcData.NNhai.Length - 1
                'NNNHAIのレコード数分ループ
                For ii2 = 1 To max2
                    If Poly3D.GaugeEnabled Then
                        ' The percent is the share of records reached. For example, max=200 and
                        ' ii2=50 give CInt(0.25*100) = 25.
                        GarroLor.BasicTool.GaugeProgress.GaugePercent(CInt(ii2 / max * 100), Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.BaseWrapIndex))
                    End If

                    ' NodeNameHatch is shared state, and CreateCHAI_subFunc later reads its
                    ' Offset, Fks and Angle for this same record.
                    NodeNameHatch = SetDataClass.SetNNNhai(Poly3D.CalcData.NNhai(ii2))

                    Dim NODE As KEINODExStructure = CalcSub.GetPolyNode(NodeNameHatch.NodeID) '節点レコード

                    ' An ID of 0 means no node was found for this placement.
                    If NODE.ID = 0 Then Continue For       '節点データが存在しないので無効（処理中断）

                    Dim jj2 As Integer
                    Dim kk2 As Integer
                    Dim stcd2 As Integer
                    '２次元節点データから全てのデータを取得する
                    Dim sKEY2 As String = "", sPKEY2 As String = "", sName2 As String = ""
                    ' stcd2 receives the floor number. It is later used as FloorFrom and as the
                    ' floor filter when searching for supporting members.
                    If (Not CalcSub.GetNodeCoordinates(NODE, jj2, kk2, stcd2, sKEY2, sPKEY2, sName2)) Then Continue For

                    Dim sFugo As String = SCLib4.RemoveSpaces(NodeNameHatch.Fugo)                           '符号
                    ' A blank symbol cannot select a section record, so the placement is skipped.
                    If sFugo = "" Then Continue For

                    '断面レコードを取得
                    Dim NNC_KEY As Integer = SetDataClass.SetNNNstaData(CalcSub.GetNodeZ(NodeNameHatch.NodeID), sFugo)
                    ' A key of 0 means no section matched. The DX check comes after this lookup
                    ' because NodeNameSettings is read as the current section's size, and a
                    ' negative width skips the record.
                    If NNC_KEY = 0 Then Continue For
                    If NodeNameSettings.DX < 0D Then Continue For


                    'Polygon3DArrayStructureに節点情報を出力
                    Dim pa1 As New Polygon3DArrayxStructure With {
                                       .LineID = CadLineID.NemaID,
                                       .HaiFile = "NNNHAI", ' 配置ファイル名
                                       .HaiRec = NodeNameHatch.GID, ' 配置キー
                                       .StaFile = "NNNSTA", '断面ファイル名
                                       .StaRec = NNC_KEY, '断面レコードキー
                                       .JointId = 2201, '符号ID
                                       .FgoName = sFugo, '符号名
                                       .Buzai1 = NodeNameSettings.DX, '幅
                                       .Buzai2 = NodeNameSettings.DY, '高さ
                                       .GUID = NodeNameHatch.GUID, '配置GUID
                                       .ShapeType = GetShapeType(), '形状種別
                                       .FloorFrom = stcd2  '階号
                    }
                    ' pa2 is the outer envelope: widths add the left/right finishes and heights
                    ' add the down/up finishes. For example, DX=600 with LW=RW=50 gives
                    ' Buzai1=700. For a round section, Buzai2 is replaced inside
                    ' CreateCHAI_subFunc.
                    Dim pa2 As New Polygon3DArrayxStructure With {
                                       .LineID = CadLineID.NemaFs,
                                       .HaiFile = "NNNHAI", ' 配置ファイル名
                                       .HaiRec = NodeNameHatch.GID, ' 配置キー
                                       .StaFile = "NNNSTA", '断面ファイル名
                                       .StaRec = NNC_KEY, '断面レコードキー
                                       .JointId = 2201, '符号ID
                                       .FgoName = sFugo, '符号名
                                       .Buzai1 = NodeNameSettings.DX + NodeNameHatch.Fks.LW + NodeNameHatch.Fks.RW, '幅
                                       .Buzai2 = NodeNameSettings.DY + NodeNameHatch.Fks.DW + NodeNameHatch.Fks.UW, '高さ
                                       .GUID = NodeNameHatch.GUID, '配置GUID
                                       .ShapeType = GetShapeType(), '形状種別
                                       .FloorFrom = stcd2  '階号
                    }
                    '高さ、幅計算
                    CreateCHAI_subFunc(NODE, jj2, kk2, stcd2, pa1, pa2)

                    'ポリゴン情報を配列に保存
                    If pa1.SolidNum > 0 Then
                        ' pa1 is stored only when it has solids, and pa2 is checked only inside
                        ' this branch. So an outer record is never stored without its inner one.
                        ' cnt is raised before storing, so the first record lands at index 1.
                        cnt += 1
                        ' For example, storing record 1001 raises step1 from 1000 to 2000 before
                        ' the write.
                        If cnt > step1 Then
                            step1 += 1000
                            ReDim Preserve ret(step1)
                        End If
                        ret(cnt) = pa1.Clone

                        If pa2.SolidNum > 0 Then
                            cnt += 1
                            If cnt > step1 Then
                                step1 += 1000
                                ReDim Preserve ret(step1)
                            End If
                            ret(cnt) = pa2.Clone
                        End If
                    End If
                Next ii2


                ' Trims the spare capacity so UBound(ret) equals the number of stored records.
                ReDim Preserve ret(cnt)

                '----------------------------------------------------------------------
                'モデルへポリゴンデータを反映する
                Poly3D.MergePolygonsIntoModel(ret)

                '----------------------------------------------------------------------
                If Poly3D.GaugeEnabled Then
                    '　100％出力
                    GarroLor.BasicTool.GaugeProgress.GaugePercent(100, Poly3D.MemberFlags.ItemNames(Poly3D.MemberFlags.BaseWrapIndex))
                End If
            End If

            ' Returns Nothing when HasBaseWrap was off; otherwise returns the trimmed array that
            ' was also merged into the model.
            Return ret
        End Function

        ''' <summary>
        '''  ポリゴンデータから描画データを作成する
        ''' </summary>
        ''' <param name="column1">ポリゴンデータ</param>
        ''' <param name="sHaiFileName">配置ファイル名</param>
        ''' <param name="basePlane">基本平面</param>
        Friend Shared Function CreateDrawData(ByVal column1 As Polygon3DArrayxStructure, ByVal sHaiFileName As String, ByVal basePlane As Plane3D) As Poly3D.PolyDataArrangeDraw
            ' Both ret.Simple and ret.Detail are filled by the loop below.
            Dim ret As Poly3D.PolyDataArrangeDraw = New Poly3D.PolyDataArrangeDraw

            ' Solids are 1-based, and a SolidNum of 0 returns empty draw data.
            For ii = 1 To column1.SolidNum
                ' PointNum -1 marks a round solid built by CreateCHAI_subFunc. Points(1) is the
                ' bottom centre, Points(2) the top centre, and PointFlag the radius.
                If column1.Solids(ii).PointNum = -1 Then
                    '円柱のボックスを作成

                    Dim DATA6(8) As Point3D 'ボックス形状を作成
                    '円柱の上面・下面中心座標を作成
                    Dim ptBottom As New Point3D(column1.Solids(ii).Points(1).x, column1.Solids(ii).Points(1).y, column1.Solids(ii).Points(1).z)
                    Dim ptTop As New Point3D(column1.Solids(ii).Points(2).x, column1.Solids(ii).Points(2).y, column1.Solids(ii).Points(2).z)
                    Dim kei As Double = column1.Solids(ii).PointFlag
                    ' Fills DATA6 with the box points that enclose the cylinder of radius kei
                    ' between the two centres.
                    CalcSub.SetCylinderBox(ptBottom, ptTop, kei, DATA6)

                    '上面と底面の法線を求める
                    Dim nx1 As Double, ny1 As Double, nz1 As Double
                    ' The bottom-to-top direction serves as the normal of both end planes; for a
                    ' vertical member it is (0,0,1).
                    KeiVec(ptBottom.x, ptBottom.y, ptBottom.z, ptTop.x, ptTop.y, ptTop.z, nx1, ny1, nz1)
                    '平面へ投影
                    CalcSub.ProjectPointsToPlane(DATA6, New Plane3D(ptBottom.x, ptBottom.y, ptBottom.z, nx1, ny1, nz1), 0)
                    CalcSub.ProjectPointsToPlane(DATA6, New Plane3D(ptTop.x, ptTop.y, ptTop.z, nx1, ny1, nz1), 1)

                    '断面の外形を描画データに振り分ける
                    CalcSub.DrawSectionOutline(sHaiFileName, basePlane, column1.LineID, column1.Solids(ii), DATA6, ret.Simple, False)
                    CalcSub.DrawSectionOutline(sHaiFileName, basePlane, column1.LineID, column1.Solids(ii), DATA6, ret.Detail, False)
                Else

                    'ソリッドの辺を描画データに振り分ける
                    CalcSub.DrawSolidEdges(sHaiFileName, column1.Solids(ii), ret.Simple)
                    CalcSub.DrawSolidEdges(sHaiFileName, column1.Solids(ii), ret.Detail)

                End If
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Fills pa1 with the inner solid and pa2 with the outer solid, plus the axis end points,
        ''' for one placement. The top is the node elevation plus HH. The bottom is the node plus
        ''' Offset.Z, or, when that offset is zero, the top of a supporting member found on the same
        ''' floor. The section is round when DX=0 and DY&gt;0, or a rectangle when DX&gt;0.
        ''' </summary>
        Private Shared Sub CreateCHAI_subFunc(ByVal node As KEINODExStructure,
                                             ByVal jj As Integer, ByVal kk As Integer, ByVal stcd As Integer,
                                             ByRef pa1 As Polygon3DArrayxStructure, ByRef pa2 As Polygon3DArrayxStructure)

            ' These receive the section frame from ComputeOrthoFrame and are used only for the
            ' rectangular section.
            Dim v1 As Vector3D = New Vector3D '計算対象の基本座標
            Dim v2 As Vector3D = New Vector3D '計算対象の基本座標
            Dim v3 As Vector3D = New Vector3D '計算対象の基本座標

            Dim aa3Dd As Point3D = New Point3D, bb3Dd As Point3D = New Point3D, cc3Dd As Point3D = New Point3D

            ' DATA4(0) and DATA5(0) are placeholders so that appended solids start at index 1 and
            ' UBound gives the solid count; a UBound of 0 means no solid.
            Dim DATA4(0) As Polygon3DArrayxStructure.Polygon3DSolid
            DATA4(0) = New Polygon3DArrayxStructure.Polygon3DSolid
            Dim DATA5(0) As Polygon3DArrayxStructure.Polygon3DSolid
            DATA5(0) = New Polygon3DArrayxStructure.Polygon3DSolid

            '一応３Ｄ座標系に直して出力する
            aa3Dd.x = node.PosiX
            aa3Dd.y = node.PosiY
            aa3Dd.z = node.PosiZ
            ' bb3Dd is the bottom centre, taken as the node position plus the hatch offset. cc3Dd
            ' shares its x and y, so the member axis is vertical.
            bb3Dd.x = aa3Dd.x + NodeNameHatch.Offset.X
            cc3Dd.x = bb3Dd.x
            bb3Dd.y = aa3Dd.y + NodeNameHatch.Offset.Y
            cc3Dd.y = bb3Dd.y
            bb3Dd.z = aa3Dd.z + NodeNameHatch.Offset.Z
            ' The top elevation uses the node elevation plus HH and ignores Offset.Z.
            cc3Dd.z = node.PosiZ + NodeNameSettings.HH '上部標高

            Dim sHosoDanmen As String = ""                     '断面形状
            ' When DX=0 and DY<=0, sHosoDanmen stays blank and everything below is skipped.
            ' SolidNum is then never assigned here.
            If NodeNameSettings.DX = 0 And NodeNameSettings.DY > 0 Then
                '2次元断面とみなす
                sHosoDanmen = "0"
            End If
            If NodeNameSettings.DX > 0 Then
                '3次元断面とみなす
                sHosoDanmen = "1"
            End If
            If sHosoDanmen <> "" Then
                ' cc is the bottom elevation, and it defaults to the offset point's z.
                Dim cc As Double = bb3Dd.z

                ' The bottom is searched only when there is no z offset. Search order is FChai,
                ' then FFhai, then GGhai. The first FChai or FFhai match jumps straight to
                ' LINE_EXIT.
                If NodeNameHatch.Offset.Z = 0D Then
                    'オフセット量がない場合、下部の部材から高さを計算

                    Dim ii As Integer
                    'FCHAIファイル読込
                    For ii = 1 To UBound(Poly3D.CalcData.FChai)
                        FoundationCoreHatch = SetDataClass.SetFCChai(Poly3D.CalcData.FChai(ii))
                        ' Only members on the same floor as this placement can support it.
                        If FoundationCoreHatch.Z <> stcd Then Continue For       '階不一致

                        If SetDataClass.SetFCCstaData(SCLib4.RemoveSpaces(FoundationCoreHatch.Fugo)) = 0 Then Continue For

                        Dim NODE2 As KEINODExStructure = CalcSub.GetPolyNode(FoundationCoreHatch.NodeID)
                        Dim x As Double = NODE2.PosiX + FoundationCoreHatch.Offset.X
                        Dim y As Double = NODE2.PosiY + FoundationCoreHatch.Offset.Y

                        ' A square tolerance of half the section size on each axis. For example,
                        ' DX=800 accepts points within 400 in x.
                        If Math.Abs(x - bb3Dd.x) <= ColumnCoreSettings.DX / 2 Then
                            If Math.Abs(y - bb3Dd.y) <= ColumnCoreSettings.DY / 2 Then
                                Dim jj4 As Integer, kk4 As Integer, stcd4 As Integer
                                Dim sKEY4 As String = "", sPKEY4 As String = "", sName4 As String = ""
                                If CalcSub.GetNodeCoordinates(NODE2, jj4, kk4, stcd4, sKEY4, sPKEY4, sName4) Then
                                    Dim TenBB2 As Double = SetDataClass.GetFCCLevel(NODE2, stcd4, FoundationCoreHatch.Level.KKAI, FoundationCoreHatch.Level.KLVL, 0.0#)
                                    Dim ChiHH2 As Double = SetDataClass.GetFCCLevel(NODE2, stcd4, FoundationCoreHatch.Level.KKAI, FoundationCoreHatch.Level.KLVL2, -1000.0#)
                                    ' After the swap, TenBB2 holds the higher of the two levels.
                                    If TenBB2 < ChiHH2 Then SwapValue(TenBB2, ChiHH2)
                                    If Math.Abs(TenBB2 - ChiHH2) <= 0.000001 Then ChiHH2 = TenBB2 - 1000.0#
                                    ' The bottom is set on the member's upper level, measured from
                                    ' its node.
                                    cc = NODE2.PosiZ + TenBB2
                                    GoTo LINE_EXIT
                                End If
                            End If
                        End If
                    Next ii

                    Dim jj2 As Integer
                    For jj2 = 1 To UBound(Poly3D.CalcData.FFhai)
                        FrameFormHatch = SetDataClass.SetFFFhai(Poly3D.CalcData.FFhai(jj2))
                        If FrameFormHatch.Z <> stcd Then Continue For       '階不一致

                        If SetDataClass.SetFFFstaData(SCLib4.RemoveSpaces(FrameFormHatch.Fugo)) = 0 Then Continue For

                        Dim NODE2 As KEINODExStructure = CalcSub.GetPolyNode(FrameFormHatch.NodeID)
                        Dim x As Double = NODE2.PosiX + FrameFormHatch.Offset.X
                        Dim y As Double = NODE2.PosiY + FrameFormHatch.Offset.Y
                        ' Same square test, using the BB1 by BB2 footprint; the bottom becomes
                        ' that member's top at FH1 above its offset node.
                        If Math.Abs(x - bb3Dd.x) <= FrameFormSettings.BB1 / 2 Then
                            If Math.Abs(y - bb3Dd.y) <= FrameFormSettings.BB2 / 2 Then
                                cc = NODE2.PosiZ + FrameFormHatch.Offset.Z + FrameFormSettings.FH1
                                GoTo LINE_EXIT
                            End If
                        End If
                    Next jj2

                    'GGHAIファイル読込
                    Dim BoxCheck1 As Boolean = False
                    ' BoxCheck2 keeps the highest girder level found and starts at MinValue so any
                    ' match replaces it. BoxCheck1 records whether any girder matched, so cc stays
                    ' unchanged when none does.
                    Dim BoxCheck2 As Double = Double.MinValue

                    Dim jj3 As Integer
                    ' Unlike the two loops above, every girder is examined and the highest level
                    ' wins.
                    For jj3 = 1 To UBound(Poly3D.CalcData.GGhai)
                        GirderGroupHatch = SetDataClass.SetGGGhai(Poly3D.CalcData.GGhai(jj3))
                        If GirderGroupHatch.Z <> stcd Then Continue For       '階不一致

                        Dim skoug As String = ""
                        If SetDataClass.SetGGGstaData(GirderGroupHatch, stcd, SCLib4.RemoveSpaces(GirderGroupHatch.Fugo), skoug) = 0 Then Continue For

                        Dim NODE2A As KEINODExStructure = CalcSub.GetPolyNode(GirderGroupHatch.SNodeID)
                        Dim NODE2B As KEINODExStructure = CalcSub.GetPolyNode(GirderGroupHatch.ENodeID)
                        Dim x As Double = NODE2A.PosiX + GirderGroupHatch.OffsetRC.SX
                        Dim y As Double = NODE2A.PosiY + GirderGroupHatch.OffsetRC.SY
                        Dim x2 As Double = NODE2B.PosiX + GirderGroupHatch.OffsetRC.EX
                        Dim y2 As Double = NODE2B.PosiY + GirderGroupHatch.OffsetRC.EY
                        Dim z As Double = NODE2A.PosiZ + GirderGroupHatch.OffsetRC.SZ
                        Dim z2 As Double = NODE2B.PosiZ + GirderGroupHatch.OffsetRC.EZ
                        ' The test is on plan distance only; z is handled below.
                        If Math.Abs(LinePointDist(x, y, x2, y2, bb3Dd.x, bb3Dd.y)) <= GirderGroupSettings.CenterBottomWidth / 2 Then
                            'D点までの当該線分の距離がCBB/2以下である
                            If Math.Abs(z - z2) < 0.00001 Then '-A
                                '高低差のない線分
                                If BoxCheck2 < z Then BoxCheck2 = z
                                BoxCheck1 = True
                            Else '-F
                                Dim px8 As Double = 0, py8 As Double = 0
                                ' CalcVertical returns px8, py8, the foot of the perpendicular
                                ' from the member point to line AB.
                                CalcVertical(bb3Dd.x, bb3Dd.y, x, y, x2, y2, px8, py8)
                                '線分AB
                                Dim l1 As Double = z2 - z    '線分ABの高低差,標高差　
                                Dim l2 As Double = PointPointDist(x, y, x2, y2)      '線分ABの平面距離
                                Dim l3 As Double = PointPointDist(x, y, px8, py8)        '点Aから最近点の平面距離
                                ' A zero plan length would divide by zero below, so the start
                                ' height is used instead.
                                If l2 = 0D Then
                                    If BoxCheck2 < z Then BoxCheck2 = z
                                    BoxCheck1 = True
                                Else
                                    ' l4 is the girder height at the foot of the
                                    ' perpendicular from the column point. For example, z=0,
                                    ' z2=300, l2=6000 and l3=2000 give 2000*300/6000 = 100.
                                    Dim l4 As Double = z + l3 * l1 / l2
                                    If BoxCheck2 < l4 Then BoxCheck2 = l4
                                    BoxCheck1 = True
                                End If
                            End If
                        End If

                        '端点A付近にある場合
                        If Math.Abs(x - bb3Dd.x) <= GirderGroupSettings.CenterBottomWidth / 2 Then
                            ' This endpoint test runs independently of the line test, so a point
                            ' near A still counts even when the line test fails.
                            If Math.Abs(y - bb3Dd.y) <= GirderGroupSettings.CenterBottomWidth / 2 Then
                                If BoxCheck2 < z Then BoxCheck2 = z
                                BoxCheck1 = True
                            End If
                        End If
                        '端点B付近にある場合
                        If Math.Abs(x2 - bb3Dd.x) <= GirderGroupSettings.CenterBottomWidth / 2 Then
                            ' Same square test around end B, which uses B's height z2.
                            If Math.Abs(y2 - bb3Dd.y) <= GirderGroupSettings.CenterBottomWidth / 2 Then
                                If BoxCheck2 < z2 Then BoxCheck2 = z2
                                BoxCheck1 = True
                            End If
                        End If
                    Next jj3
                    ' A girder level replaces the default only when at least one girder matched.
                    If BoxCheck1 = True Then cc = BoxCheck2
                End If

LINE_EXIT:
                ' Reached either by the jumps above or by falling through; cc holds the chosen
                ' bottom elevation.
                bb3Dd.z = cc
                ' Recomputed to the same value that was set above.
                cc3Dd.z = node.PosiZ + NodeNameSettings.HH '上部標高

                If sHosoDanmen = "0" Then
                    '2次元断面とみなす
                    ReDim Preserve DATA4(1)
                    ' A solid with four points, used here at indices 1 to 4.
                    DATA4(1) = New Polygon3DArrayxStructure.Polygon3DSolid(4)
                    DATA4(1).PointNum = -1 '水平面に垂直な円柱断面の場合は-1にする
                    ' For example, DY=600 gives a radius of 300.
                    DATA4(1).PointFlag = NodeNameSettings.DY / 2 '円柱の内外寸法
                    DATA4(1).Points(1).x = bb3Dd.x   '始点
                    DATA4(1).Points(1).y = bb3Dd.y
                    DATA4(1).Points(1).z = bb3Dd.z
                    DATA4(1).Points(2).x = cc3Dd.x   '終点
                    DATA4(1).Points(2).y = cc3Dd.y
                    DATA4(1).Points(2).z = cc3Dd.z
                    DATA4(1).Points(3).x = 0   '始点-終点方向ベクトル
                    DATA4(1).Points(3).y = 0
                    DATA4(1).Points(3).z = 1
                    DATA4(1).Points(4).x = 0   '基本方向ベクトル原則上向き表示
                    DATA4(1).Points(4).y = 0
                    DATA4(1).Points(4).z = 1
                    If NodeNameHatch.Fks.MW > 0 Then
                        ' The outer round solid exists only when MW>0; LW, RW, DW and UW are not
                        ' used for round sections. For example, DY=600 with MW=50 gives Buzai2=700
                        ' and radius 350.
                        pa2.Buzai2 = NodeNameSettings.DY + NodeNameHatch.Fks.MW * 2 '円柱の内外寸法（外枠）
                        ReDim Preserve DATA5(1)
                        DATA5(1) = New Polygon3DArrayxStructure.Polygon3DSolid(4)
                        DATA5(1).PointNum = -1 '水平面に垂直な円柱断面の場合は-1にする
                        DATA5(1).PointFlag = NodeNameSettings.DY / 2 + NodeNameHatch.Fks.MW '円柱の内外寸法
                        DATA5(1).Points(1).x = bb3Dd.x   '始点
                        DATA5(1).Points(1).y = bb3Dd.y
                        DATA5(1).Points(1).z = bb3Dd.z
                        DATA5(1).Points(2).x = cc3Dd.x   '終点
                        DATA5(1).Points(2).y = cc3Dd.y
                        DATA5(1).Points(2).z = cc3Dd.z
                        DATA5(1).Points(3).x = 0   '始点-終点方向ベクトル
                        DATA5(1).Points(3).y = 0
                        DATA5(1).Points(3).z = 1
                        DATA5(1).Points(4).x = 0   '基本方向ベクトル原則上向き表示
                        DATA5(1).Points(4).y = 0
                        DATA5(1).Points(4).z = 1
                    End If
                Else
                    '3次元断面とみなす

                    'ソリッドを作成 ------------------------------------------------------
                    '始点、終点の直線に垂直な単位法線ベクトル
                    CalcSub.ComputeOrthoFrame(bb3Dd, cc3Dd, v1, v2, v3)

                    'basePoints(1 - 8)の配列形式は
                    '  開始1, 開始2, 開始3, 開始4, 終端1, 終端2, 終端3, 終端4
                    Dim basePoints(8) As Point3D
                    ' Index 0 is created too but receives no corner.
                    For kk = 0 To 8
                        basePoints(kk) = New Point3D()
                    Next

                    ' For example, DX=800 places the corners at ±400 along v1.
                    Dim ssx As Double = NodeNameSettings.DX / 2               '断面幅（半分）
                    Dim ssy As Double = NodeNameSettings.DY / 2               '断面高さ（半分）

                    Dim x2 As Double, y2 As Double, z2 As Double
                    ' Pass 0 fills corners 1 to 4 at the bottom and pass 1 fills corners 5 to 8 at
                    ' the top. In both passes the offsets are taken in the order (-,-), (+,-),
                    ' (+,+), (-,+).
                    For tt = 0 To 1
                        Select Case tt
                            Case 0
                                x2 = bb3Dd.x   '始点
                                y2 = bb3Dd.y
                                z2 = bb3Dd.z
                            Case 1
                                x2 = cc3Dd.x   '終点
                                y2 = cc3Dd.y
                                z2 = cc3Dd.z
                        End Select
                        '断面の4隅の点を求める
                        CalcSub.TransformPointByRotations(x2, y2, z2, -ssx, -ssy, v1.x, v1.y, v1.z, v2.x, v2.y, v2.z, basePoints(1 + tt * 4).x, basePoints(1 + tt * 4).y, basePoints(1 + tt * 4).z)   ' 2端点の1
                        CalcSub.TransformPointByRotations(x2, y2, z2, ssx, -ssy, v1.x, v1.y, v1.z, v2.x, v2.y, v2.z, basePoints(2 + tt * 4).x, basePoints(2 + tt * 4).y, basePoints(2 + tt * 4).z)   ' 2端点の2
                        CalcSub.TransformPointByRotations(x2, y2, z2, ssx, ssy, v1.x, v1.y, v1.z, v2.x, v2.y, v2.z, basePoints(3 + tt * 4).x, basePoints(3 + tt * 4).y, basePoints(3 + tt * 4).z)   ' 2端点の3
                        CalcSub.TransformPointByRotations(x2, y2, z2, -ssx, ssy, v1.x, v1.y, v1.z, v2.x, v2.y, v2.z, basePoints(4 + tt * 4).x, basePoints(4 + tt * 4).y, basePoints(4 + tt * 4).z)   ' 2端点の4
                    Next

                    For i = 1 To 8
                        Dim tp As New Point3D()
                        ' Rotates every corner about the member axis by the placement angle; the
                        ' axis end points themselves stay put.
                        AxisRotate(basePoints(i), bb3Dd, cc3Dd, NodeNameHatch.Angle, tp)
                        basePoints(i).x = tp.x
                        basePoints(i).y = tp.y
                        basePoints(i).z = tp.z
                    Next

                    ' Plane3D(0,0,1,-z) is the horizontal plane at that z, so the bottom and top
                    ' corners are flattened onto the exact bottom and top elevations.
                    CalcSub.ProjectPointsToPlane(basePoints, New Plane3D(0.0, 0.0, 1.0, -bb3Dd.z), 0)
                    CalcSub.ProjectPointsToPlane(basePoints, New Plane3D(0.0, 0.0, 1.0, -cc3Dd.z), 1)

                    ' Adds the rectangular box as the inner solid.
                    CalcSub.AppendSolid(basePoints, DATA4, 0D)

                    '付帯部の空間を取り出す
                    'その際、付帯部の寸法がゼロの場合には計算を行わない。
                    If NodeNameHatch.Fks.LW > 0D Or NodeNameHatch.Fks.DW > 0D Or NodeNameHatch.Fks.RW > 0D Or NodeNameHatch.Fks.UW > 0D Then
                        '付帯部が存在する場合
                        Dim basePoints3(8) As Point3D  '付帯部を含む座標点
                        ' basePoints3 is a separate copy, so the shifts below always take their
                        ' directions from the unmoved corners in basePoints. Corner 1, for
                        ' example, is moved by both LW and DW.
                        For i = 0 To 8
                            basePoints3(i) = New Point3D(basePoints(i).x, basePoints(i).y, basePoints(i).z)
                        Next
                        If NodeNameHatch.Fks.LW > 0D Then
                            ' LW shifts the -ssx side (corners 1 and 4 at the bottom, 5 and 8 at
                            ' the top) along the edge that runs from corner 2 toward corner 1.
                            CalcMove3D(basePoints3(1), basePoints(2), basePoints(1), NodeNameHatch.Fks.LW, basePoints3(1))  '1,4
                            CalcMove3D(basePoints3(4), basePoints(2), basePoints(1), NodeNameHatch.Fks.LW, basePoints3(4))
                            CalcMove3D(basePoints3(5), basePoints(6), basePoints(5), NodeNameHatch.Fks.LW, basePoints3(5))  '5,8
                            CalcMove3D(basePoints3(8), basePoints(6), basePoints(5), NodeNameHatch.Fks.LW, basePoints3(8))
                        End If
                        If NodeNameHatch.Fks.DW > 0D Then
                            ' DW shifts the -ssy side (corners 1 and 2, and 5 and 6) along the
                            ' edge that runs from corner 4 toward corner 1.
                            CalcMove3D(basePoints3(1), basePoints(4), basePoints(1), NodeNameHatch.Fks.DW, basePoints3(1))  '1,2
                            CalcMove3D(basePoints3(2), basePoints(4), basePoints(1), NodeNameHatch.Fks.DW, basePoints3(2))
                            CalcMove3D(basePoints3(5), basePoints(8), basePoints(5), NodeNameHatch.Fks.DW, basePoints3(5))  '5,6
                            CalcMove3D(basePoints3(6), basePoints(8), basePoints(5), NodeNameHatch.Fks.DW, basePoints3(6))
                        End If
                        If NodeNameHatch.Fks.RW > 0D Then
                            ' RW shifts the +ssx side (corners 2 and 3, and 6 and 7) along the
                            ' edge that runs from corner 1 toward corner 2.
                            CalcMove3D(basePoints3(2), basePoints(1), basePoints(2), NodeNameHatch.Fks.RW, basePoints3(2))  '2,3
                            CalcMove3D(basePoints3(3), basePoints(1), basePoints(2), NodeNameHatch.Fks.RW, basePoints3(3))
                            CalcMove3D(basePoints3(6), basePoints(5), basePoints(6), NodeNameHatch.Fks.RW, basePoints3(6))  '6,7
                            CalcMove3D(basePoints3(7), basePoints(5), basePoints(6), NodeNameHatch.Fks.RW, basePoints3(7))
                        End If
                        If NodeNameHatch.Fks.UW > 0D Then
                            ' UW shifts the +ssy side (corners 4 and 3, and 8 and 7) along the
                            ' edge that runs from corner 1 toward corner 4.
                            CalcMove3D(basePoints3(4), basePoints(1), basePoints(4), NodeNameHatch.Fks.UW, basePoints3(4))  '4,3
                            CalcMove3D(basePoints3(3), basePoints(1), basePoints(4), NodeNameHatch.Fks.UW, basePoints3(3))
                            CalcMove3D(basePoints3(8), basePoints(5), basePoints(8), NodeNameHatch.Fks.UW, basePoints3(8))  '8,7
                            CalcMove3D(basePoints3(7), basePoints(5), basePoints(8), NodeNameHatch.Fks.UW, basePoints3(7))
                        End If
                        '水平面へ投影
                        CalcSub.ProjectPointsToPlane(basePoints3, New Plane3D(0.0, 0.0, 1.0, -bb3Dd.z), 0)
                        CalcSub.ProjectPointsToPlane(basePoints3, New Plane3D(0.0, 0.0, 1.0, -cc3Dd.z), 1)
                        ' The widened box becomes the outer solid. When all four finish widths are
                        ' zero, DATA5 keeps only its placeholder.
                        CalcSub.AppendSolid(basePoints3, DATA5, 0D)
                    End If
                End If

                ' Both records get the member axis from the bottom point to the top point.
                pa1.SinSx = bb3Dd.x
                pa1.SinSy = bb3Dd.y
                pa1.SinSz = bb3Dd.z
                pa1.SinEx = cc3Dd.x
                pa1.SinEy = cc3Dd.y
                pa1.SinEz = cc3Dd.z
                ' This is 0 when nothing was appended, which makes BuildPolygonArray drop the
                ' record.
                pa1.SolidNum = UBound(DATA4)
                ReDim pa1.Solids(UBound(DATA4))
                For ii = 1 To UBound(DATA4)
                    ' Builds new solid and point objects rather than reusing those in DATA4.
                    pa1.Solids(ii) = New Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = DATA4(ii).PointNum, .PointFlag = DATA4(ii).PointFlag, .PointNot = DATA4(ii).PointNot}
                    ReDim pa1.Solids(ii).Points(UBound(DATA4(ii).Points))
                    ' Points are copied from index 0 up, matching the length of each source array.
                    For jj = 0 To UBound(DATA4(ii).Points)
                        pa1.Solids(ii).Points(jj) = New Polygon3DArrayxStructure.Polygon3DPoint With {.x = DATA4(ii).Points(jj).x, .y = DATA4(ii).Points(jj).y, .z = DATA4(ii).Points(jj).z}
                    Next
                Next

                pa2.SinSx = bb3Dd.x
                pa2.SinSy = bb3Dd.y
                pa2.SinSz = bb3Dd.z
                pa2.SinEx = cc3Dd.x
                pa2.SinEy = cc3Dd.y
                pa2.SinEz = cc3Dd.z
                ' This is 0 when no outer solid was built, so the outer record is not stored.
                pa2.SolidNum = UBound(DATA5)
                ReDim pa2.Solids(UBound(DATA5))
                For ii = 1 To UBound(DATA5)
                    pa2.Solids(ii) = New Polygon3DArrayxStructure.Polygon3DSolid With {.PointNum = DATA5(ii).PointNum, .PointFlag = DATA5(ii).PointFlag, .PointNot = DATA5(ii).PointNot}
                    ReDim pa2.Solids(ii).Points(UBound(DATA5(ii).Points))
                    For jj = 0 To UBound(DATA5(ii).Points)
                        pa2.Solids(ii).Points(jj) = New Polygon3DArrayxStructure.Polygon3DPoint With {.x = DATA5(ii).Points(jj).x, .y = DATA5(ii).Points(jj).y, .z = DATA5(ii).Points(jj).z}
                    Next
                Next
            End If

        End Sub

        ''' <summary>
        ''' Returns 1 for the round case (DX=0) and 0 otherwise. It reads NodeNameSettings, so it
        ''' must be called while the current section is loaded.
        ''' </summary>
        Private Shared Function GetShapeType() As Integer
            Dim ret As Integer = 0
            If NodeNameSettings.DX = 0 Then
                ret = 1
            Else
                ret = 0
            End If
            Return ret
        End Function


    End Class
End Namespace
