Imports System.Math
Namespace App.Geometry
Partial Friend Class PolygonSplitter

    '----------------------------------------------------------------------------
    '　機能      : 開口部周りのパラメータを算出する
    '　引数      : targetId:対象番号, poly:対象ポリゴン, targetIds:対象番号一覧
    '　戻り値    : 拡張する鉛直面Struct
    '----------------------------------------------------------------------------

    Private Shared Function BuildAdjustedPolygons(ByVal targetId As Integer, ByRef poly As GarroLor.FileFormat.Polygon3DArrayxStructure, ByVal targetIds() As Integer) As GarroLor.FileFormat.Polygon3DArrayxStructure()

        '   壁に接する窓・戸・シャッター線を取得する
        Dim count As Integer = 0
        ' Returns the opening and fitting polygons whose vertical faces were moved onto the face
        ' crossing the opening's centre line, after merging them into the model. Slot 0 of the
        ' result is always empty.
        Dim adjusted() As GarroLor.FileFormat.Polygon3DArrayxStructure = Nothing
        ' When ConnectFlags(10) is not set, nothing is computed or merged, and the function returns
        ' Nothing.
        If GarroLor.Poly3D.MemberFlags.ConnectFlags(10) = True Then
            ' The array has PolygonCount + 1 slots and is filled from index 1, so index 0 always
            ' stays Nothing.
            adjusted = New GarroLor.FileFormat.Polygon3DArrayxStructure(GarroLor.Poly3D.PolygonCount) {}
            ' hit is declared outside the search loop so it can still be read after the loop and
            ' again deep inside the Corner 4 branch, where it takes on its second meaning.
            Dim hit As Boolean = False

            ' These tables start as 1 by 1 arrays, so SetPolygonPoint is always handed a real
            ' array, never Nothing, for the opening and for the fitting.
            Dim polyX(0, 0) As Double
            Dim polyY(0, 0) As Double
            Dim polyZ(0, 0) As Double
            ' fitX, fitY and fitZ are filled only inside the fittingIndex > 0 branch. Otherwise
            ' they keep their 1 by 1 starting shape.
            Dim fitX(0, 0) As Double
            Dim fitY(0, 0) As Double
            Dim fitZ(0, 0) As Double
            ' Index 0 of targetIds is never checked. At this point hit only gates the work below.
            For n As Integer = 1 To UBound(targetIds)
                ' Only membership counts. A repeated ID behaves like a single one, and a list
                ' whose UBound is 0 never runs the loop and leaves hit False.
                If targetIds(n) = targetId Then
                    hit = True
                    Exit For
                End If
            Next
            ' A targetId that is not listed skips every lookup below. count stays 0, and the flow
            ' goes straight to the trim and merge of the empty array.
            If hit = True Then
                Dim fittingIndex As Integer
                Dim hatchFound As Boolean = False
                ' The XWhai table is read from index 1, matching the 1-based layout used for every
                ' table in this method.
                For k As Integer = 1 To UBound(GarroLor.Poly3D.AllData.XWhai)
                    If GarroLor.Poly3D.AllData.XWhai(k).GroupId = poly.HaiRec Then
                        ' CrossWallHatch is shared state. The first XWhai record whose GID equals
                        ' poly.HaiRec is copied into it, and everything below reads the hatch from
                        ' there.
                        GarroLor.FileFormat.CrossWallHatch = GarroLor.SetDataClass.SetXWWhai(GarroLor.Poly3D.AllData.XWhai(k))
                        ' hatchFound is not tested until the node of hatch point 1 has been
                        ' fetched. The fitting search and the WFugo read below therefore still run
                        ' when no XWhai record matched.
                        hatchFound = True
                        Exit For
                    End If
                Next k
                ' A result above zero means a fitting record exists for the hatch's GID. fitting
                ' is filled only in that case.
                fittingIndex = GarroLor.SetDataClass.SearchPolyData(New Integer() {0, 2605}, GarroLor.FileFormat.CrossWallHatch.GroupId, GarroLor.Poly3D.AllData.PolygonArray)
                ' Besides poly, fitting is the only structure edited here, and its changes leave
                ' this method only through the adjusted array.
                Dim fitting As GarroLor.FileFormat.Polygon3DArrayxStructure
                fitting = Nothing
                '   符号情報を取得
                Dim instK As String = SCLib4.RemoveSpaces(GarroLor.FileFormat.CrossWallHatch.WFugo)
                '   内法寸法指定の場合､通り芯を取得しておく
                Dim airake As GarroLor.FileFormat.KEINODExStructure
                ' aiwall holds the node of hatch point 2 and aiwall2 the node of point 3. Both are
                ' read only for their ID, which must be nonzero before the next lookup runs.
                Dim aiwall As GarroLor.FileFormat.KEINODExStructure
                ' The nodes of hatch points 1, 2, 4 and 3 must all resolve to a nonzero ID.
                ' Otherwise nothing is adjusted for this polygon.
                airake = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.CrossWallHatch.Point(1).NodeID)
                ' The node of point 1 is fetched before hatchFound is tested, so GetPolyNode runs
                ' on whatever CrossWallHatch currently holds, even when this call found no XWhai
                ' record.
                If hatchFound AndAlso airake.ID <> 0 Then
                    ' Each node lookup sits inside the success of the previous one, so a zero ID
                    ' at any point stops the chain before the later nodes are fetched.
                    aiwall = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.CrossWallHatch.Point(2).NodeID)
                    If aiwall.ID <> 0 Then
                        Dim airake2 As GarroLor.FileFormat.KEINODExStructure
                        Dim aiwall2 As GarroLor.FileFormat.KEINODExStructure
                        ' Point 4 is fetched before point 3. A zero ID at point 4 ends the chain
                        ' without point 3 ever being looked up.
                        airake2 = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.CrossWallHatch.Point(4).NodeID)
                        If airake2.ID <> 0 Then
                            aiwall2 = GarroLor.CalcSub.GetPolyNode(GarroLor.FileFormat.CrossWallHatch.Point(3).NodeID)
                            If aiwall2.ID <> 0 Then
                                '   制限機能ADD
                                Dim aiAIh As Integer
                                ' These six integers are passed to GetNodeCoordinates with the
                                ' nodes of points 1 and 4. Only the Boolean each call returns
                                ' decides whether the work goes on.
                                Dim aiBUIh As Integer
                                Dim aiAXz As Integer
                                Dim ajAIh As Integer
                                Dim ajBUIh As Integer
                                Dim ajAXz As Integer
                                '   面芯で拾うかどうか
                                If GarroLor.CalcSub.GetNodeCoordinates(airake, aiAIh, aiBUIh, aiAXz, "", "", "") = True Then
                                    ' Both calls pass three empty strings as their last arguments,
                                    ' and each must return True for the adjustment to continue.
                                    If GarroLor.CalcSub.GetNodeCoordinates(airake2, ajAIh, ajBUIh, ajAXz, "", "", "") = True Then
                                        '   ここまで追加
                                        '   内法寸法から通り芯を求める
                                        Dim wstaName As String = ""
                                        ' A zero result from SetWWWstaData for instK stops the
                                        ' adjustment for this polygon.
                                        Dim wstaResult As Integer = GarroLor.SetDataClass.SetWWWstaData(instK, wstaName)
                                        If wstaResult <> 0 Then
                                            '   内法寸法を延長する線の節点を取得
                                            GarroLor.SetDataClass.SetPolygonPoint(poly, polyX, polyY, polyZ)
                                            '   建具線の節点取得
                                            If fittingIndex > 0 Then
                                                ' The moves below edit fitting, the structure
                                                ' SetPolygonData returns for the record at
                                                ' fittingIndex. It reaches the result only at the
                                                ' store step at the end.
                                                fitting = GarroLor.SetDataClass.SetPolygonData(GarroLor.Poly3D.AllData.PolygonArray(fittingIndex))
                                                ' The fitting's point tables are filled here as
                                                ' well. The edge moves below work on fitting.Solids
                                                ' directly, not on these tables.
                                                GarroLor.SetDataClass.SetPolygonPoint(fitting, fitX, fitY, fitZ)
                                            End If
                                            '   壁芯高さ
                                            If GarroLor.FileFormat.CrossWallHatch.Corner = 4 Then
                                                ' Index 0 of each list is a placeholder that is
                                                ' never read. Entries start at 1, so UBound > 0
                                                ' means at least one line was collected.
                                                Dim Ai_Lineh(0) As Integer
                                                ' Aj_Lineh and its end-side twin collect handles of
                                                ' 2702 faces. Like the Ai lists, they grow by one
                                                ' slot per match.
                                                Dim Aj_Lineh(0) As Integer
                                                Dim Ai_Lineh2(0) As Integer
                                                Dim Aj_Lineh2(0) As Integer
                                                ' Connected polygons are sorted by LineID and BUI.
                                                ' LineID 2402 and 2502 go to the Ai lists and 2702
                                                ' to the Aj lists. BUI 1 fills the start-side lists
                                                ' (Ai_Lineh, Aj_Lineh) and BUI 3 the end-side lists
                                                ' (Ai_Lineh2, Aj_Lineh2). Any other LineID or BUI is
                                                ' ignored. ConnectHaiRec is used directly as an
                                                ' index into PolygonArray.
                                                For i As Integer = 1 To UBound(poly.Connect)
                                                    ' Each ConnectHaiRec must lie within the bounds of
                                                    ' PolygonArray, because the LineID read below uses
                                                    ' it without any check.
                                                    Dim AIh As Integer = poly.Connect(i).ConnectHaiRec
                                                    Dim BUIh As Integer = poly.Connect(i).BUI
                                                    Dim AXz As Integer = GarroLor.Poly3D.AllData.PolygonArray(AIh).LineID
                                                    Select Case AXz
                                                        ' Two LineIDs share the Ai lists, so the look-ahead
                                                        ' below branches on each face's own LineID to find
                                                        ' its paired record.
                                                        Case GarroLor.CadLineID.RharID, GarroLor.CadLineID.RkobID
                                                            If BUIh = 3 Then
                                                                ' Each match grows the list by one slot. A list at
                                                                ' UBound 0 becomes UBound 1 and the handle lands in
                                                                ' index 1; three BUI 3 matches give UBound 3.
                                                                ReDim Preserve Ai_Lineh2(UBound(Ai_Lineh2) + 1)
                                                                Ai_Lineh2(UBound(Ai_Lineh2)) = AIh
                                                            End If
                                                            ' The two BUI checks are separate Ifs, not ElseIf.
                                                            ' Because BUIh holds a single value, at most one of
                                                            ' them fires for a connection.
                                                            If BUIh = 1 Then
                                                                ReDim Preserve Ai_Lineh(UBound(Ai_Lineh) + 1)
                                                                Ai_Lineh(UBound(Ai_Lineh)) = AIh
                                                            End If
                                                        ' A 2702 face is sorted by the same BUI rule as the
                                                        ' Ai faces: 1 for the start side and 3 for the end
                                                        ' side.
                                                        Case GarroLor.CadLineID.SlabID
                                                            If BUIh = 3 Then
                                                                ReDim Preserve Aj_Lineh2(UBound(Aj_Lineh2) + 1)
                                                                Aj_Lineh2(UBound(Aj_Lineh2)) = AIh
                                                            End If
                                                            If BUIh = 1 Then
                                                                ReDim Preserve Aj_Lineh(UBound(Aj_Lineh) + 1)
                                                                Aj_Lineh(UBound(Aj_Lineh)) = AIh
                                                            End If
                                                    End Select
                                                Next
                                                ' From here on hit is reused to record whether
                                                ' either side moved, no longer whether targetId was
                                                ' listed.
                                                hit = False
                                                ' tempBUI decides which sides may move. Bui 1 gives
                                                ' 2, so only the start side below runs. Bui 2 gives
                                                ' 3, so only the end side runs. Any other Bui keeps
                                                ' 1, and both sides may run. Each side also needs
                                                ' its own AutoFlag set.
                                                Dim tempBUI As Integer = 1
                                                '   以上で下端､上端のライン取得を終了する
                                                If GarroLor.FileFormat.CrossWallHatch.BuildingId = 1 Then tempBUI = 2
                                                If GarroLor.FileFormat.CrossWallHatch.BuildingId = 2 Then tempBUI = 3

                                                ' p1 is the midpoint of points 1 and 2 of
                                                ' Solids(SolidNum), and p2 the midpoint of points 4
                                                ' and 3. Every candidate face is crossed with the
                                                ' line p1-p2. For example, points 1 and 2 at x = 0
                                                ' and x = 200 give p1.x = 100. The coordinates are
                                                ' copied as Double values, so later moves of
                                                ' Solids(1) do not shift this probe line, and both
                                                ' sides test against the same line.
                                                Dim mp1 As New GarroLor.CoordTool.Point3D(poly.Solids(poly.SolidNum).Points(1).x, poly.Solids(poly.SolidNum).Points(1).y, poly.Solids(poly.SolidNum).Points(1).z)
                                                ' The probe points come from Solids(SolidNum), while
                                                ' the moves below edit Solids(1) and Solids(2). The
                                                ' probe may therefore be taken from a solid that is
                                                ' itself rebuilt later.
                                                Dim mp2 As New GarroLor.CoordTool.Point3D(poly.Solids(poly.SolidNum).Points(2).x, poly.Solids(poly.SolidNum).Points(2).y, poly.Solids(poly.SolidNum).Points(2).z)
                                                Dim mp3 As New GarroLor.CoordTool.Point3D(poly.Solids(poly.SolidNum).Points(3).x, poly.Solids(poly.SolidNum).Points(3).y, poly.Solids(poly.SolidNum).Points(3).z)
                                                Dim mp4 As New GarroLor.CoordTool.Point3D(poly.Solids(poly.SolidNum).Points(4).x, poly.Solids(poly.SolidNum).Points(4).y, poly.Solids(poly.SolidNum).Points(4).z)
                                                ' As a worked case, point 1 at (0, 0, 0) and point 2
                                                ' at (200, 0, 40) give p1 = (100, 0, 20). p2 is
                                                ' built the same way from points 4 and 3.
                                                Dim p1 As New GarroLor.CoordTool.Point3D((mp1.x + mp2.x) / 2, (mp1.y + mp2.y) / 2, (mp1.z + mp2.z) / 2)
                                                Dim p2 As New GarroLor.CoordTool.Point3D((mp4.x + mp3.x) / 2, (mp4.y + mp3.y) / 2, (mp4.z + mp3.z) / 2)
                                                '   梁と交差する始点側の床/天井高さ以上の柱ラインを取得
                                                '   終点より先に取得する
                                                If GarroLor.FileFormat.CrossWallHatch.Point(1).AutoFlag <> 0 AndAlso tempBUI <> 3 Then
                                                    ' cross_flag, the plane coefficients and the search
                                                    ' variables are local to this block. The end side
                                                    ' below starts its own search with none of these
                                                    ' values carried over.
                                                    Dim cross_flag As Boolean = False
                                                    ' The four coefficients are read only when
                                                    ' cross_flag is True, so their default of 0 never
                                                    ' reaches CalcCrossLinePlane.
                                                    Dim cross_pA1 As Double
                                                    Dim cross_pB1 As Double
                                                    Dim cross_pC As Double
                                                    Dim cross_pD As Double
                                                    ' An empty Ai list skips straight to the 2702
                                                    ' fallback, with cross_flag still False.
                                                    If UBound(Ai_Lineh) > 0 Then
                                                        ' The search starts at Double.MaxValue and keeps
                                                        ' only a smaller meZ, so it picks the candidate face
                                                        ' that crosses the probe line lowest. The comparison
                                                        ' is strict, so when two heights are equal the first
                                                        ' candidate found wins.
                                                        Dim minLength As Double = Double.MaxValue
                                                        ' Every handle in the list is tried with no early
                                                        ' exit, so the work grows with the number of
                                                        ' start-side connections.
                                                        For r As Integer = 1 To UBound(Ai_Lineh)
                                                            ' New 1 by 1 tables are created on each pass of the
                                                            ' loop, before SetPolygonPoint fills them for this
                                                            ' face.
                                                            Dim Xs(0, 0) As Double
                                                            Dim Ys(0, 0) As Double
                                                            Dim Zs(0, 0) As Double
                                                            Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r)), Xs, Ys, Zs)
                                                            ' The bounds check keeps the look-ahead at index + 1
                                                            ' inside PolygonArray. If the next record is the
                                                            ' matching 2405 (after 2402) or 2505 (after 2502)
                                                            ' with the same HaiRec, its points replace the ones
                                                            ' just read. The plane then comes from that paired
                                                            ' record.
                                                            If Ai_Lineh(r) + 1 <= UBound(GarroLor.Poly3D.AllData.PolygonArray) Then
                                                                Select Case GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r)).LineID
                                                                    Case GarroLor.CadLineID.RharID
                                                                        If GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r) + 1).LineID = GarroLor.CadLineID.RharFs AndAlso _
                                                                            GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r) + 1).HaiRec = GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r)).HaiRec Then
                                                                            ' This second SetPolygonPoint call reuses Xs, Ys and
                                                                            ' Zs, so the points just read for the base record
                                                                            ' are discarded when the pair is found.
                                                                            Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r) + 1), Xs, Ys, Zs)
                                                                        End If
                                                                    Case GarroLor.CadLineID.RkobID
                                                                        If GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r) + 1).LineID = GarroLor.CadLineID.RkobFs AndAlso _
                                                                            GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r) + 1).HaiRec = GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r)).HaiRec Then
                                                                            Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh(r) + 1), Xs, Ys, Zs)
                                                                        End If
                                                                End Select
                                                            End If
                                                            ' On the start side the plane comes from columns 3,
                                                            ' 4 and 7 of row 1; the end side uses columns 1, 2
                                                            ' and 5. The Do loop body runs exactly once, because
                                                            ' mX goes from 1 to 2.
                                                            Dim BUIhh As Integer = 3
                                                            Dim BUIhh2 As Integer = 4
                                                            Dim BUIhh3 As Integer = 7
                                                            Dim mX As Integer = 1
                                                            Do
                                                                Dim __pA As Double
                                                                Dim __pB As Double
                                                                Dim __pC As Double
                                                                Dim __pD As Double
                                                                ' This gives the plane coefficients A, B, C and D of
                                                                ' the candidate face from three of its points.
                                                                Call GarroLor.CoordTool.CalcMartinNewell(Xs(mX, BUIhh), Ys(mX, BUIhh), Zs(mX, BUIhh), Xs(mX, BUIhh2), Ys(mX, BUIhh2), Zs(mX, BUIhh2), Xs(mX, BUIhh3), Ys(mX, BUIhh3), Zs(mX, BUIhh3), __pA, __pB, __pC, __pD)
                                                                Dim meX As Double
                                                                Dim meY As Double
                                                                Dim meZ As Double
                                                                ' CalcCrossLinePlane writes the crossing into meX,
                                                                ' meY and meZ. Only meZ is compared, so faces are
                                                                ' ranked purely by the height of their crossing.
                                                                Dim Si1 As Integer = GarroLor.CoordTool.CalcCrossLinePlane(p1.x, p1.y, p1.z, p2.x, p2.y, p2.z, __pA, __pB, __pC, __pD, meX, meY, meZ)
                                                                ' A result of -1 means the probe line gives no
                                                                ' crossing with this face, and the face is skipped.
                                                                ' The winning plane's coefficients are kept in
                                                                ' cross_pA1 to cross_pD for the moves below.
                                                                If Si1 <> -1 AndAlso minLength > meZ Then
                                                                    cross_flag = True
                                                                    cross_pA1 = __pA
                                                                    cross_pB1 = __pB
                                                                    cross_pC = __pC
                                                                    cross_pD = __pD
                                                                    minLength = meZ
                                                                End If
                                                                mX += 1
                                                            Loop Until mX > 1
                                                        Next
                                                    End If
                                                    ' Aj lines (LineID 2702) are tried only when no Ai
                                                    ' line crossed the probe. Ai lines therefore take
                                                    ' priority even when an Aj face would cross lower.
                                                    If UBound(Aj_Lineh) > 0 AndAlso cross_flag = False Then
                                                        ' A fresh minLength starts at Double.MaxValue here.
                                                        ' Nothing needs to carry over, because this block
                                                        ' runs only when the Ai search chose no plane.
                                                        Dim minLength As Double = Double.MaxValue
                                                        For r As Integer = 1 To UBound(Aj_Lineh)
                                                            Dim Xs(0, 0) As Double
                                                            Dim Ys(0, 0) As Double
                                                            Dim Zs(0, 0) As Double
                                                            ' A 2702 face can hold several rows, and each row is
                                                            ' tried as its own plane. The Ai faces, by contrast,
                                                            ' use row 1 only.
                                                            Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(Aj_Lineh(r)), Xs, Ys, Zs)
                                                            ' Rows 1 to UBound(Xs) - 2 are tried. When Buzai2 is
                                                            ' nonzero, only row 1 is used.
                                                            For i As Integer = 1 To UBound(Xs) - 2
                                                                If GarroLor.Poly3D.AllData.PolygonArray(Aj_Lineh(r)).Buzai2 <> 0 And i > 1 Then Exit For
                                                                ' The column offset comes from column 0 of the row,
                                                                ' and CInt rounds half to even. Xs(i, 0) = 4 gives x
                                                                ' = 2 and columns 3, 4, 5. Xs(i, 0) = 5 gives 2.5,
                                                                ' which rounds to 2, so the columns are the same.
                                                                ' Xs(i, 0) = 6 gives x = 3 and columns 4, 5, 6.
                                                                Dim x As Integer = CInt(Xs(i, 0) / 2)
                                                                Dim BUIhh As Integer = x + 1
                                                                Dim BUIhh2 As Integer = x + 2
                                                                Dim BUIhh3 As Integer = x + 3
                                                                Dim __pA As Double
                                                                Dim __pB As Double
                                                                Dim __pC As Double
                                                                Dim __pD As Double
                                                                ' The three columns come from the offset above, so
                                                                ' each row gives its own plane through three
                                                                ' consecutive points.
                                                                Call GarroLor.CoordTool.CalcMartinNewell(Xs(i, BUIhh), Ys(i, BUIhh), Zs(i, BUIhh), Xs(i, BUIhh2), Ys(i, BUIhh2), Zs(i, BUIhh2), Xs(i, BUIhh3), Ys(i, BUIhh3), Zs(i, BUIhh3), __pA, __pB, __pC, __pD)
                                                                Dim meX As Double
                                                                Dim meY As Double
                                                                Dim meZ As Double
                                                                Dim Si1 As Integer = GarroLor.CoordTool.CalcCrossLinePlane(p1.x, p1.y, p1.z, p2.x, p2.y, p2.z, __pA, __pB, __pC, __pD, meX, meY, meZ)
                                                                ' As in the Ai search, a crossing is kept only when
                                                                ' it is strictly lower than the best so far. The
                                                                ' lowest crossing over all rows of all 2702 faces
                                                                ' wins.
                                                                If Si1 <> -1 AndAlso minLength > meZ Then
                                                                    cross_flag = True
                                                                    cross_pA1 = __pA
                                                                    cross_pB1 = __pB
                                                                    cross_pC = __pC
                                                                    cross_pD = __pD
                                                                    minLength = meZ
                                                                End If
                                                            Next i
                                                        Next
                                                    End If

                                                    ' Each of the four edges 1-4, 2-3, 5-8 and 6-7 of
                                                    ' Solids(1) is crossed with the chosen plane. On
                                                    ' this side points 1, 2, 5 and 6 are moved onto the
                                                    ' crossings.
                                                    If cross_flag = True Then
                                                        ' Edge 1-4 is crossed with the chosen plane to give
                                                        ' the new point 1. For example, if the plane were z
                                                        ' = 120 and the edge ran from z = 0 to z = 300 at
                                                        ' fixed x and y, point 1 would move to z = 120.
                                                        Dim mXs1 As Double = poly.Solids(1).Points(1).x
                                                        Dim mYs1 As Double = poly.Solids(1).Points(1).y
                                                        Dim mZs1 As Double = poly.Solids(1).Points(1).z
                                                        Dim meXe1 As Double = poly.Solids(1).Points(4).x
                                                        Dim meYe1 As Double = poly.Solids(1).Points(4).y
                                                        Dim meZe1 As Double = poly.Solids(1).Points(4).z
                                                        Dim meX1 As Double
                                                        Dim meY1 As Double
                                                        Dim meZ1 As Double
                                                        ' If an edge gives -1, its point keeps its position.
                                                        ' The same holds for each edge move below.
                                                        Dim Si1 As Integer = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                        If Si1 <> -1 Then
                                                            poly.Solids(1).Points(1).x = meX1
                                                            poly.Solids(1).Points(1).y = meY1
                                                            poly.Solids(1).Points(1).z = meZ1
                                                        End If


                                                        ' Edge 2-3 is read after point 1 has moved, but
                                                        ' point 1 is not on this edge. The order of the four
                                                        ' moves on this side therefore changes no result.
                                                        mXs1 = poly.Solids(1).Points(2).x
                                                        meXe1 = poly.Solids(1).Points(3).x
                                                        mYs1 = poly.Solids(1).Points(2).y
                                                        meYe1 = poly.Solids(1).Points(3).y
                                                        mZs1 = poly.Solids(1).Points(2).z
                                                        meZe1 = poly.Solids(1).Points(3).z
                                                        Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                        If Si1 <> -1 Then
                                                            poly.Solids(1).Points(2).x = meX1
                                                            poly.Solids(1).Points(2).y = meY1
                                                            poly.Solids(1).Points(2).z = meZ1
                                                        End If

                                                        ' Edge 5-8 is crossed with the same plane, moving
                                                        ' point 5. When all four crossings succeed, the new
                                                        ' points 1, 2, 5 and 6 lie on that one plane.
                                                        mXs1 = poly.Solids(1).Points(5).x
                                                        meXe1 = poly.Solids(1).Points(8).x
                                                        mYs1 = poly.Solids(1).Points(5).y
                                                        meYe1 = poly.Solids(1).Points(8).y
                                                        mZs1 = poly.Solids(1).Points(5).z
                                                        meZe1 = poly.Solids(1).Points(8).z
                                                        Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                        If Si1 <> -1 Then
                                                            poly.Solids(1).Points(5).x = meX1
                                                            poly.Solids(1).Points(5).y = meY1
                                                            poly.Solids(1).Points(5).z = meZ1
                                                        End If

                                                        mXs1 = poly.Solids(1).Points(6).x
                                                        meXe1 = poly.Solids(1).Points(7).x
                                                        mYs1 = poly.Solids(1).Points(6).y
                                                        meYe1 = poly.Solids(1).Points(7).y
                                                        mZs1 = poly.Solids(1).Points(6).z
                                                        meZe1 = poly.Solids(1).Points(7).z
                                                        Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                        If Si1 <> -1 Then
                                                            poly.Solids(1).Points(6).x = meX1
                                                            poly.Solids(1).Points(6).y = meY1
                                                            poly.Solids(1).Points(6).z = meZ1
                                                        End If
                                                        ' Solids(2) points 1 and 2 are rebuilt as the
                                                        ' midpoints of the moved pairs 1/5 and 2/6 of
                                                        ' Solids(1). Without this they would keep their old
                                                        ' position. For example, x = 0 and x = 150 give 75.
                                                        poly.Solids(2).Points(1).x = (poly.Solids(1).Points(1).x + poly.Solids(1).Points(5).x) / 2
                                                        poly.Solids(2).Points(1).y = (poly.Solids(1).Points(1).y + poly.Solids(1).Points(5).y) / 2
                                                        poly.Solids(2).Points(1).z = (poly.Solids(1).Points(1).z + poly.Solids(1).Points(5).z) / 2
                                                        poly.Solids(2).Points(2).x = (poly.Solids(1).Points(2).x + poly.Solids(1).Points(6).x) / 2
                                                        poly.Solids(2).Points(2).y = (poly.Solids(1).Points(2).y + poly.Solids(1).Points(6).y) / 2
                                                        poly.Solids(2).Points(2).z = (poly.Solids(1).Points(2).z + poly.Solids(1).Points(6).z) / 2

                                                        ' When a fitting was found, it gets the same plane
                                                        ' and the same edge moves as the opening, so both
                                                        ' end on that plane. Every use of fitting is guarded
                                                        ' by fittingIndex > 0, because fitting stays Nothing
                                                        ' otherwise.
                                                        If fittingIndex > 0 Then
                                                            ' The fitting's edges are read from the fitting's
                                                            ' own points. Its new points therefore lie on the
                                                            ' chosen plane but along its own edges, not at the
                                                            ' opening's points.
                                                            mXs1 = fitting.Solids(1).Points(1).x
                                                            meXe1 = fitting.Solids(1).Points(4).x
                                                            mYs1 = fitting.Solids(1).Points(1).y
                                                            meYe1 = fitting.Solids(1).Points(4).y
                                                            mZs1 = fitting.Solids(1).Points(1).z
                                                            meZe1 = fitting.Solids(1).Points(4).z
                                                            Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                            If Si1 <> -1 Then
                                                                fitting.Solids(1).Points(1).x = meX1
                                                                fitting.Solids(1).Points(1).y = meY1
                                                                fitting.Solids(1).Points(1).z = meZ1
                                                            End If

                                                            mXs1 = fitting.Solids(1).Points(2).x
                                                            meXe1 = fitting.Solids(1).Points(3).x
                                                            mYs1 = fitting.Solids(1).Points(2).y
                                                            meYe1 = fitting.Solids(1).Points(3).y
                                                            mZs1 = fitting.Solids(1).Points(2).z
                                                            meZe1 = fitting.Solids(1).Points(3).z
                                                            Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                            If Si1 <> -1 Then
                                                                fitting.Solids(1).Points(2).x = meX1
                                                                fitting.Solids(1).Points(2).y = meY1
                                                                fitting.Solids(1).Points(2).z = meZ1
                                                            End If

                                                            mXs1 = fitting.Solids(1).Points(5).x
                                                            meXe1 = fitting.Solids(1).Points(8).x
                                                            mYs1 = fitting.Solids(1).Points(5).y
                                                            meYe1 = fitting.Solids(1).Points(8).y
                                                            mZs1 = fitting.Solids(1).Points(5).z
                                                            meZe1 = fitting.Solids(1).Points(8).z
                                                            Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                            If Si1 <> -1 Then
                                                                fitting.Solids(1).Points(5).x = meX1
                                                                fitting.Solids(1).Points(5).y = meY1
                                                                fitting.Solids(1).Points(5).z = meZ1
                                                            End If

                                                            mXs1 = fitting.Solids(1).Points(6).x
                                                            meXe1 = fitting.Solids(1).Points(7).x
                                                            mYs1 = fitting.Solids(1).Points(6).y
                                                            meYe1 = fitting.Solids(1).Points(7).y
                                                            mZs1 = fitting.Solids(1).Points(6).z
                                                            meZe1 = fitting.Solids(1).Points(7).z
                                                            Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                            If Si1 <> -1 Then
                                                                fitting.Solids(1).Points(6).x = meX1
                                                                fitting.Solids(1).Points(6).y = meY1
                                                                fitting.Solids(1).Points(6).z = meZ1
                                                            End If
                                                            ' The fitting's Solids(2) points 1 and 2 follow its
                                                            ' moved points, exactly as the opening's do.
                                                            fitting.Solids(2).Points(1).x = (fitting.Solids(1).Points(1).x + fitting.Solids(1).Points(5).x) / 2
                                                            fitting.Solids(2).Points(1).y = (fitting.Solids(1).Points(1).y + fitting.Solids(1).Points(5).y) / 2
                                                            fitting.Solids(2).Points(1).z = (fitting.Solids(1).Points(1).z + fitting.Solids(1).Points(5).z) / 2
                                                            fitting.Solids(2).Points(2).x = (fitting.Solids(1).Points(2).x + fitting.Solids(1).Points(6).x) / 2
                                                            fitting.Solids(2).Points(2).y = (fitting.Solids(1).Points(2).y + fitting.Solids(1).Points(6).y) / 2
                                                            fitting.Solids(2).Points(2).z = (fitting.Solids(1).Points(2).z + fitting.Solids(1).Points(6).z) / 2
                                                        End If
                                                        ' hit becomes True only when this side found a
                                                        ' plane. Moving the fitting never sets it on its
                                                        ' own.
                                                        hit = True
                                                    End If
                                                End If
                                                ' The end side needs point 3's AutoFlag set. It runs
                                                ' after the start side, so edge 1-4 is read from
                                                ' point 1 as the start side left it.
                                                If GarroLor.FileFormat.CrossWallHatch.Point(3).AutoFlag <> 0 AndAlso tempBUI <> 2 Then
                                                    ' These are fresh locals again, so cross_flag starts
                                                    ' False on the end side whatever the start side
                                                    ' found.
                                                    Dim cross_flag As Boolean = False
                                                    Dim cross_pA1 As Double
                                                    Dim cross_pB1 As Double
                                                    Dim cross_pC As Double
                                                    Dim cross_pD As Double
                                                    If UBound(Ai_Lineh2) > 0 Then
                                                        ' This mirrors the start side. Starting at
                                                        ' Double.MinValue and keeping only a larger meZ
                                                        ' picks the face that crosses the probe line
                                                        ' highest; on equal heights the first one wins.
                                                        Dim maxLength As Double = Double.MinValue
                                                        For r As Integer = 1 To UBound(Ai_Lineh2)
                                                            Dim Xs(0, 0) As Double
                                                            Dim Ys(0, 0) As Double
                                                            Dim Zs(0, 0) As Double
                                                            ' The paired 2405 or 2505 record replaces the points
                                                            ' here exactly as on the start side.
                                                            Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r)), Xs, Ys, Zs)
                                                            If Ai_Lineh2(r) + 1 <= UBound(GarroLor.Poly3D.AllData.PolygonArray) Then
                                                                Select Case GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r)).LineID
                                                                    Case GarroLor.CadLineID.RharID
                                                                        If GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r) + 1).LineID = GarroLor.CadLineID.RharFs AndAlso _
                                                                            GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r) + 1).HaiRec = GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r)).HaiRec Then
                                                                            Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r) + 1), Xs, Ys, Zs)
                                                                        End If
                                                                    Case GarroLor.CadLineID.RkobID
                                                                        If GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r) + 1).LineID = GarroLor.CadLineID.RkobFs AndAlso _
                                                                            GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r) + 1).HaiRec = GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r)).HaiRec Then
                                                                            Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(Ai_Lineh2(r) + 1), Xs, Ys, Zs)
                                                                        End If
                                                                End Select
                                                            End If
                                                            ' The end side takes its plane from columns 1, 2 and
                                                            ' 5 of row 1, without a Do loop around it. It is the
                                                            ' same single-row read as the start side, written
                                                            ' more plainly.
                                                            Dim BUIhh As Integer = 1
                                                            Dim BUIhh2 As Integer = 2
                                                            Dim BUIhh3 As Integer = 5
                                                            Dim mX As Integer = 1

                                                            Dim __pA As Double
                                                            Dim __pB As Double
                                                            Dim __pC As Double
                                                            Dim __pD As Double
                                                            Call GarroLor.CoordTool.CalcMartinNewell(Xs(mX, BUIhh), Ys(mX, BUIhh), Zs(mX, BUIhh), Xs(mX, BUIhh2), Ys(mX, BUIhh2), Zs(mX, BUIhh2), Xs(mX, BUIhh3), Ys(mX, BUIhh3), Zs(mX, BUIhh3), __pA, __pB, __pC, __pD)
                                                            Dim meX As Double
                                                            Dim meY As Double
                                                            Dim meZ As Double
                                                            Dim Si1 As Integer = GarroLor.CoordTool.CalcCrossLinePlane(p1.x, p1.y, p1.z, p2.x, p2.y, p2.z, __pA, __pB, __pC, __pD, meX, meY, meZ)
                                                            If Si1 <> -1 AndAlso maxLength < meZ Then
                                                                cross_flag = True
                                                                cross_pA1 = __pA
                                                                cross_pB1 = __pB
                                                                cross_pC = __pC
                                                                cross_pD = __pD
                                                                maxLength = meZ
                                                            End If
                                                        Next
                                                    End If
                                                    ' On the end side too, 2702 faces are used only as a
                                                    ' fallback. Here they are ranked by the highest
                                                    ' crossing.
                                                    If UBound(Aj_Lineh2) > 0 AndAlso cross_flag = False Then
                                                        ' maxLength starts again at Double.MinValue,
                                                        ' independent of the Ai search that found nothing.
                                                        Dim maxLength As Double = Double.MinValue
                                                        For r As Integer = 1 To UBound(Aj_Lineh2)
                                                            Dim Xs(0, 0) As Double
                                                            Dim Ys(0, 0) As Double
                                                            Dim Zs(0, 0) As Double
                                                            Call GarroLor.SetDataClass.SetPolygonPoint(GarroLor.Poly3D.AllData.PolygonArray(Aj_Lineh2(r)), Xs, Ys, Zs)
                                                            ' Unlike the start side, the end side takes columns
                                                            ' 1, 2 and 3 of every row. It uses no offset from
                                                            ' column 0.
                                                            For i As Integer = 1 To UBound(Xs) - 2
                                                                If GarroLor.Poly3D.AllData.PolygonArray(Aj_Lineh2(r)).Buzai2 <> 0 And i > 1 Then Exit For
                                                                Dim BUIhh As Integer = 1
                                                                Dim BUIhh2 As Integer = 2
                                                                Dim BUIhh3 As Integer = 3
                                                                Dim __pA As Double
                                                                Dim __pB As Double
                                                                Dim __pC As Double
                                                                Dim __pD As Double
                                                                Call GarroLor.CoordTool.CalcMartinNewell(Xs(i, BUIhh), Ys(i, BUIhh), Zs(i, BUIhh), Xs(i, BUIhh2), Ys(i, BUIhh2), Zs(i, BUIhh2), Xs(i, BUIhh3), Ys(i, BUIhh3), Zs(i, BUIhh3), __pA, __pB, __pC, __pD)
                                                                Dim meX As Double
                                                                Dim meY As Double
                                                                Dim meZ As Double
                                                                Dim Si1 As Integer = GarroLor.CoordTool.CalcCrossLinePlane(p1.x, p1.y, p1.z, p2.x, p2.y, p2.z, __pA, __pB, __pC, __pD, meX, meY, meZ)
                                                                ' A crossing is kept only when it is strictly higher
                                                                ' than the best so far, so equal heights keep the
                                                                ' earlier row or face.
                                                                If Si1 <> -1 AndAlso maxLength < meZ Then
                                                                    cross_flag = True
                                                                    cross_pA1 = __pA
                                                                    cross_pB1 = __pB
                                                                    cross_pC = __pC
                                                                    cross_pD = __pD
                                                                    maxLength = meZ
                                                                End If
                                                            Next i
                                                        Next
                                                    End If

                                                    ' The end side crosses the same four edges but moves
                                                    ' the other ends, points 4, 3, 8 and 7.
                                                    If cross_flag = True Then
                                                        ' Edge 1-4 is crossed again, now with the end-side
                                                        ' plane. The result replaces point 4, so point 1 as
                                                        ' set by the start side stays where it is.
                                                        Dim mXs1 As Double = poly.Solids(1).Points(1).x
                                                        Dim mYs1 As Double = poly.Solids(1).Points(1).y
                                                        Dim mZs1 As Double = poly.Solids(1).Points(1).z
                                                        Dim meXe1 As Double = poly.Solids(1).Points(4).x
                                                        Dim meYe1 As Double = poly.Solids(1).Points(4).y
                                                        Dim meZe1 As Double = poly.Solids(1).Points(4).z
                                                        Dim meX1 As Double
                                                        Dim meY1 As Double
                                                        Dim meZ1 As Double
                                                        Dim Si1 As Integer = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                        If Si1 <> -1 Then
                                                            ' If both sides chose the same plane, both crossings
                                                            ' of one edge are the same point, and points 1 and 4
                                                            ' would end up in one place.
                                                            poly.Solids(1).Points(4).x = meX1
                                                            poly.Solids(1).Points(4).y = meY1
                                                            poly.Solids(1).Points(4).z = meZ1
                                                        End If

                                                        ' Point 3 is the far end of edge 2-3. Moving it
                                                        ' leaves the start side's point 2 untouched.
                                                        mXs1 = poly.Solids(1).Points(2).x
                                                        meXe1 = poly.Solids(1).Points(3).x
                                                        mYs1 = poly.Solids(1).Points(2).y
                                                        meYe1 = poly.Solids(1).Points(3).y
                                                        mZs1 = poly.Solids(1).Points(2).z
                                                        meZe1 = poly.Solids(1).Points(3).z
                                                        Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                        If Si1 <> -1 Then
                                                            poly.Solids(1).Points(3).x = meX1
                                                            poly.Solids(1).Points(3).y = meY1
                                                            poly.Solids(1).Points(3).z = meZ1
                                                        End If

                                                        mXs1 = poly.Solids(1).Points(5).x
                                                        meXe1 = poly.Solids(1).Points(8).x
                                                        mYs1 = poly.Solids(1).Points(5).y
                                                        meYe1 = poly.Solids(1).Points(8).y
                                                        mZs1 = poly.Solids(1).Points(5).z
                                                        meZe1 = poly.Solids(1).Points(8).z
                                                        Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                        If Si1 <> -1 Then
                                                            poly.Solids(1).Points(8).x = meX1
                                                            poly.Solids(1).Points(8).y = meY1
                                                            poly.Solids(1).Points(8).z = meZ1
                                                        End If

                                                        mXs1 = poly.Solids(1).Points(6).x
                                                        meXe1 = poly.Solids(1).Points(7).x
                                                        mYs1 = poly.Solids(1).Points(6).y
                                                        meYe1 = poly.Solids(1).Points(7).y
                                                        mZs1 = poly.Solids(1).Points(6).z
                                                        meZe1 = poly.Solids(1).Points(7).z
                                                        Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                        If Si1 <> -1 Then
                                                            poly.Solids(1).Points(7).x = meX1
                                                            poly.Solids(1).Points(7).y = meY1
                                                            poly.Solids(1).Points(7).z = meZ1
                                                        End If
                                                        ' Solids(2) points 3 and 4 are rebuilt the same way,
                                                        ' from pairs 3/7 and 4/8, so they follow the moved
                                                        ' end-side points.
                                                        poly.Solids(2).Points(3).x = (poly.Solids(1).Points(3).x + poly.Solids(1).Points(7).x) / 2
                                                        poly.Solids(2).Points(3).y = (poly.Solids(1).Points(3).y + poly.Solids(1).Points(7).y) / 2
                                                        poly.Solids(2).Points(3).z = (poly.Solids(1).Points(3).z + poly.Solids(1).Points(7).z) / 2
                                                        poly.Solids(2).Points(4).x = (poly.Solids(1).Points(4).x + poly.Solids(1).Points(8).x) / 2
                                                        poly.Solids(2).Points(4).y = (poly.Solids(1).Points(4).y + poly.Solids(1).Points(8).y) / 2
                                                        poly.Solids(2).Points(4).z = (poly.Solids(1).Points(4).z + poly.Solids(1).Points(8).z) / 2

                                                        ' The fitting follows the end-side plane too, moving
                                                        ' its points 4, 3, 8 and 7 along its own edges.
                                                        If fittingIndex > 0 Then
                                                            mXs1 = fitting.Solids(1).Points(1).x
                                                            meXe1 = fitting.Solids(1).Points(4).x
                                                            mYs1 = fitting.Solids(1).Points(1).y
                                                            meYe1 = fitting.Solids(1).Points(4).y
                                                            mZs1 = fitting.Solids(1).Points(1).z
                                                            meZe1 = fitting.Solids(1).Points(4).z
                                                            Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                            If Si1 <> -1 Then
                                                                fitting.Solids(1).Points(4).x = meX1
                                                                fitting.Solids(1).Points(4).y = meY1
                                                                fitting.Solids(1).Points(4).z = meZ1
                                                            End If

                                                            mXs1 = fitting.Solids(1).Points(2).x
                                                            meXe1 = fitting.Solids(1).Points(3).x
                                                            mYs1 = fitting.Solids(1).Points(2).y
                                                            meYe1 = fitting.Solids(1).Points(3).y
                                                            mZs1 = fitting.Solids(1).Points(2).z
                                                            meZe1 = fitting.Solids(1).Points(3).z
                                                            Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                            If Si1 <> -1 Then
                                                                fitting.Solids(1).Points(3).x = meX1
                                                                fitting.Solids(1).Points(3).y = meY1
                                                                fitting.Solids(1).Points(3).z = meZ1
                                                            End If

                                                            mXs1 = fitting.Solids(1).Points(5).x
                                                            meXe1 = fitting.Solids(1).Points(8).x
                                                            mYs1 = fitting.Solids(1).Points(5).y
                                                            meYe1 = fitting.Solids(1).Points(8).y
                                                            mZs1 = fitting.Solids(1).Points(5).z
                                                            meZe1 = fitting.Solids(1).Points(8).z
                                                            Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                            If Si1 <> -1 Then
                                                                fitting.Solids(1).Points(8).x = meX1
                                                                fitting.Solids(1).Points(8).y = meY1
                                                                fitting.Solids(1).Points(8).z = meZ1
                                                            End If

                                                            mXs1 = fitting.Solids(1).Points(6).x
                                                            meXe1 = fitting.Solids(1).Points(7).x
                                                            mYs1 = fitting.Solids(1).Points(6).y
                                                            meYe1 = fitting.Solids(1).Points(7).y
                                                            mZs1 = fitting.Solids(1).Points(6).z
                                                            meZe1 = fitting.Solids(1).Points(7).z
                                                            Si1 = GarroLor.CoordTool.CalcCrossLinePlane(mXs1, mYs1, mZs1, meXe1, meYe1, meZe1, cross_pA1, cross_pB1, cross_pC, cross_pD, meX1, meY1, meZ1)
                                                            If Si1 <> -1 Then
                                                                fitting.Solids(1).Points(7).x = meX1
                                                                fitting.Solids(1).Points(7).y = meY1
                                                                fitting.Solids(1).Points(7).z = meZ1
                                                            End If
                                                            ' The fitting's Solids(2) points 3 and 4 are rebuilt
                                                            ' from its moved pairs 3/7 and 4/8. For example, z
                                                            ' values of 100 and 300 give 200.
                                                            fitting.Solids(2).Points(3).x = (fitting.Solids(1).Points(3).x + fitting.Solids(1).Points(7).x) / 2
                                                            fitting.Solids(2).Points(3).y = (fitting.Solids(1).Points(3).y + fitting.Solids(1).Points(7).y) / 2
                                                            fitting.Solids(2).Points(3).z = (fitting.Solids(1).Points(3).z + fitting.Solids(1).Points(7).z) / 2
                                                            fitting.Solids(2).Points(4).x = (fitting.Solids(1).Points(4).x + fitting.Solids(1).Points(8).x) / 2
                                                            fitting.Solids(2).Points(4).y = (fitting.Solids(1).Points(4).y + fitting.Solids(1).Points(8).y) / 2
                                                            fitting.Solids(2).Points(4).z = (fitting.Solids(1).Points(4).z + fitting.Solids(1).Points(8).z) / 2
                                                        End If
                                                        ' hit is set here whether or not the start side
                                                        ' moved. It stays False only when neither side chose
                                                        ' a plane.
                                                        hit = True
                                                    End If
                                                End If
                                                ' Only a polygon with at least one moved side is
                                                ' stored: the opening first and its fitting right
                                                ' after it. poly is ByRef, so the caller's poly
                                                ' carries the moved points as well.
                                                If hit = True Then
                                                    ' At most two entries are written per call: the
                                                    ' opening at index 1 and, when a fitting exists, the
                                                    ' fitting at index 2.
                                                    count += 1
                                                    ' poly is stored after both sides have run, so the
                                                    ' entry holds the combined result of the start and
                                                    ' end moves.
                                                    adjusted(count) = GarroLor.SetDataClass.SetPolygonData(poly)
                                                    If fittingIndex > 0 Then
                                                        count += 1
                                                        ' The fitting is stored only when the opening itself
                                                        ' was stored, so a fitting never appears in the
                                                        ' result on its own.
                                                        adjusted(count) = GarroLor.SetDataClass.SetPolygonData(fitting)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            End If
            ' The array is trimmed to the number of stored entries. With no hits it still holds
            ' the empty slot 0, and it is passed to MergePolygonsIntoModel anyway.
            ReDim Preserve adjusted(count)
            ' The merge runs before the return, so whatever MergePolygonsIntoModel does with the
            ' moved polygons is done by the time the caller sees them.
            GarroLor.Poly3D.MergePolygonsIntoModel(adjusted)
        End If
        ' Callers must handle Nothing when ConnectFlags(10) is off, and an array with UBound 0
        ' when nothing moved.
        Return adjusted
    End Function

End Class
End Namespace
