' Trims the solids of one polygon where its member line meets connected wall boxes, at the start
' end, the far end or both, then passes the result to Poly3D.MergePolygonsIntoModel. Control runs
' through a chain of guards: the ConnectFlags(12) switch, act appearing in mlist, a hatch record
' matching HaiRec, two resolvable nodes and a non-zero KType. For each enabled end it collects the
' connected walls from BaseHaiPoly.Connect and builds their box corners with
' CalcSub.GetShariBoxCoordinate. It keeps the box face whose hit on the member line lies farthest
' along from the opposite member end's closest point, that is, nearest to the opposite end, and
' moves the matching solid points onto that plane. FileFormat.KobanHatch and
' FileFormat.GirderGroupSettings are shared state, so both are saved before each wall lookup and
' written back after it.
Imports GarroLor

Namespace App.Geometry
Partial Friend Class PolygonSplitter

    ''' <summary>
    ''' Cuts the solids of polygon act at the nearest connected wall face at its start, its end, or
    ''' both. BaseHaiPoly is ByRef and its Solids points are overwritten in place. Returns Nothing
    ''' when MemberFlags.ConnectFlags(12) is off. Otherwise it returns a 1-based array holding the cut
    ''' polygon in slot 1, or only slot 0 when nothing was cut. flist and glist are indexed by
    ''' polygon record number.
    ''' </summary>
    Private Shared Function SplitPolygon3(act As Integer, ByRef BaseHaiPoly As FileFormat.Polygon3DArrayxStructure,
                                          mlist As Integer(),
                                          flist As Integer(),
                                          glist As Integer()) As FileFormat.Polygon3DArrayxStructure()
        ' Stays Nothing while the switch is off. Once sized, slot 0 is not assigned here and slot
        ' 1 receives the cut polygon, so callers read results from index 1.
        Dim CopyPoly3DData As FileFormat.Polygon3DArrayxStructure() = Nothing
        ' Number of polygons stored in CopyPoly3DData. In this method it only goes from 0 to 1,
        ' and it sets the final array size.
        Dim ihai As Integer = 0
        ' Tolerance added to each side of a face's X and Y bounds when deciding whether the member
        ' line hits inside the face. For example, with Xmin 100 and Xmax 200, a hit at x 200.05
        ' passes and one at 200.2 fails. Z is not tested against the bounds.
        Dim TmpControl As Double = 0.1

        ' With the switch off, nothing is read or changed and Nothing is returned rather than an
        ' empty array.
        If Poly3D.MemberFlags.ConnectFlags(12) Then
            ' Sized to the full polygon count first, then shrunk to ihai at the end.
            ReDim CopyPoly3DData(Poly3D.PolygonCount)

            Dim JoinStartFlag As Boolean = False
            Dim JoinEndFlag As Boolean = False

            'ハイポリゴンが梁上に存在するかチェックする
            For i As Integer = 1 To UBound(mlist)
                ' The search starts at index 1, so slot 0 of mlist is not compared. A match sets
                ' both flags together, so the nested flag tests below pass exactly when act is
                ' found.
                If mlist(i) = act Then
                    JoinStartFlag = True
                    JoinEndFlag = True
                    Exit For
                End If
            Next

            ' If act is not in mlist, nothing below runs, but the array is still shrunk to slot 0
            ' and handed to MergePolygonsIntoModel.
            If JoinStartFlag Then
                If JoinEndFlag Then '始点終点に梁がある場合

                    'ポリゴン頂点座標
                    Dim Px As Double(,) = New Double(0, 0) {}
                    ' Px, Py and Pz are filled by SetPolygonPoint from BaseHaiPoly. The first
                    ' index is the solid number, column 0 is tested for -1 below, and columns from
                    ' 1 up hold point coordinates.
                    Dim Py As Double(,) = New Double(0, 0) {}
                    Dim Pz As Double(,) = New Double(0, 0) {}

                    ' Records whether a matching hatch was found. Without a match, KobanHatch
                    ' keeps whatever an earlier call left in it, and the hatchFound test below
                    ' stops it from being used.
                    Dim hatchFound As Boolean = False
                    ' Loads the record whose GID matches this polygon's HaiRec into the
                    ' shared FileFormat.KobanHatch. The node IDs, Fugo, AutoFlags and Sigu used
                    ' below all come from it.
                    For i As Integer = 1 To UBound(Poly3D.AllData.KOBAhai)
                        If Poly3D.AllData.KOBAhai(i).GID = BaseHaiPoly.HaiRec Then
                            FileFormat.KobanHatch = SetDataClass.SetKOBAhai(Poly3D.AllData.KOBAhai(i))
                            hatchFound = True
                            Exit For
                        End If
                    Next

                    ' Runs even when no record matched. Fugo is later passed to SetBBBstaData to
                    ' obtain KType.
                    SCLib4.RemoveSpaces(FileFormat.KobanHatch.Fugo)

                    Dim HaiOya As FileFormat.KEINODExStructure
                    Dim SNODE As FileFormat.KEINODExStructure

                    ' HaiOya comes from SNodeID and SNODE from ENodeID. An ID of 0 on either node
                    ' ends the work quietly, with BaseHaiPoly unchanged.
                    HaiOya = CalcSub.GetPolyNode(FileFormat.KobanHatch.SNodeID)
                    If hatchFound AndAlso HaiOya.ID <> 0 Then
                        SNODE = CalcSub.GetPolyNode(FileFormat.KobanHatch.ENodeID)
                        If SNODE.ID <> 0 Then

                            Dim Sx, Sy, Sz As Integer

                            ' GetNodeCoordinates returns a Boolean. False for either node skips
                            ' all cutting, and nothing in BaseHaiPoly or GirderGroupHatch has been
                            ' touched at that point.
                            If CalcSub.GetNodeCoordinates(HaiOya, Sx, Sy, Sz, "", "", "") Then

                                Dim Ex, Ey, ez As Integer

                                If CalcSub.GetNodeCoordinates(SNODE, Ex, Ey, ez, "", "", "") Then

                                    Dim BaseGo As Integer = Sz
                                    Dim NextLevel As Integer = ez

                                    Dim AdjustPoint As String = ""
                                    Dim KType As Integer

                                    ' KType is read from the stripped Fugo, with AdjustPoint
                                    ' passed alongside. A value of 0 stops the work before any
                                    ' solid changes.
                                    KType = SetDataClass.SetBBBstaData(FileFormat.KobanHatch.Fugo, AdjustPoint)

                                    If KType <> 0 Then

                                        '検討対象の斜材格納変数
                                        Dim SinSx As Double = BaseHaiPoly.SinSx
                                        Dim SinSy As Double = BaseHaiPoly.SinSy
                                        Dim SinSz As Double = BaseHaiPoly.SinSz
                                        Dim SinEx As Double = BaseHaiPoly.SinEx
                                        Dim SinEy As Double = BaseHaiPoly.SinEy
                                        Dim SinEz As Double = BaseHaiPoly.SinEz

                                        Dim BantouStart As CoordTool.Point3D
                                        Dim BantouEnd As CoordTool.Point3D

                                        ' The line through BantouStart and BantouEnd is the
                                        ' member's own axis, built from BaseHaiPoly's SinS and
                                        ' SinE points. It is intersected with every wall face, and
                                        ' each pass measures hit distance from the member end
                                        ' opposite the one being cut.
                                        BantouStart = New CoordTool.Point3D(SinSx, SinSy, SinSz)
                                        BantouEnd = New CoordTool.Point3D(SinEx, SinEy, SinEz)

                                        Dim CrossTenX As Double
                                        Dim CrossTenY As Double
                                        Dim CrossTenZ As Double

                                        ' This must run before the index lists are built, because
                                        ' those lists are built from Px, and the cut loops read
                                        ' edge coordinates from Px.
                                        SetDataClass.SetPolygonPoint(BaseHaiPoly, Px, Py, Pz)

                                        Dim SolidListS As Integer()
                                        Dim SolidListE As Integer()
                                        ' The lists begin with only slot 0, so the cut loops that
                                        ' start at 1 read nothing unless entries are added.
                                        ' SolidListS drives the start cut and SolidListE drives
                                        ' the end cut.
                                        ReDim SolidListS(0)
                                        ReDim SolidListE(0)
                                        ' These shared GirderGroupHatch fields are zeroed before
                                        ' the cut passes, whatever an earlier call left in them.
                                        FileFormat.GirderGroupHatch.DeLengS = 0
                                        FileFormat.GirderGroupHatch.Joint.SL = 0
                                        FileFormat.GirderGroupHatch.Joint.EL = 0

                                        '到達可能節点が存在するかどうかのチェック(大梁)
                                        BuildIndexPairs(Px, SolidListS, SolidListE)

                                        'ハイポリゴンにつながっている壁をすべて取り込む
                                        Dim TaiHaiListS As Integer()
                                        Dim TaiHaiListE As Integer()

                                        ' Slot 0 is a placeholder, so UBound > 0 below means that
                                        ' end has at least one wall.
                                        ReDim TaiHaiListS(0)
                                        ReDim TaiHaiListE(0)

                                        Dim TaiHaiRec As Integer
                                        Dim TaiHaiBUI As Integer
                                        Dim TaiHaiLineID As Integer

                                        ' Only connections whose target polygon has a LineID equal
                                        ' to CadLineID.SharID are kept. BUI 1 goes to the start
                                        ' list, BUI 2 to the end list, and any other BUI is
                                        ' dropped. A repeated connection is listed twice. Example:
                                        ' (rec 7, BUI 1), (rec 9, BUI 2) and (rec 7, BUI 3), all
                                        ' SharID, give TaiHaiListS {0,7} and TaiHaiListE {0,9}.
                                        For i As Integer = 1 To UBound(BaseHaiPoly.Connect)
                                            TaiHaiRec = BaseHaiPoly.Connect(i).ConnectHaiRec
                                            TaiHaiBUI = BaseHaiPoly.Connect(i).BUI
                                            TaiHaiLineID = Poly3D.AllData.PolygonArray(TaiHaiRec).LineID
                                            If TaiHaiLineID = CadLineID.SharID Then
                                                If TaiHaiBUI = 1 Then
                                                    ReDim Preserve TaiHaiListS(UBound(TaiHaiListS) + 1)
                                                    TaiHaiListS(UBound(TaiHaiListS)) = TaiHaiRec
                                                End If
                                                If TaiHaiBUI = 2 Then
                                                    ReDim Preserve TaiHaiListE(UBound(TaiHaiListE) + 1)
                                                    TaiHaiListE(UBound(TaiHaiListE)) = TaiHaiRec
                                                End If
                                            End If
                                        Next

                                        ' The flags are reused from here. They now mean a cut was
                                        ' made at that end, and together they decide whether the
                                        ' polygon is stored.
                                        JoinStartFlag = False
                                        JoinEndFlag = False

                                        ' Pass 1 handles the start end and pass 2 the far end.
                                        ' AutoFlagS or AutoFlagE of 0 skips that pass entirely,
                                        ' with no wall lookup.
                                        For i As Integer = 1 To 2
                                            If i = 1 Then
                                                If FileFormat.KobanHatch.AutoFlagS = 0 Then
                                                    Continue For
                                                End If
                                            End If
                                            If i = 2 Then
                                                If FileFormat.KobanHatch.AutoFlagE = 0 Then
                                                    Continue For
                                                End If
                                            End If
                                            Dim TaiHaiFlag As Boolean = False
                                            Dim ScopingCUTTEN_NVS As Double
                                            ' PinAki is re-read on every pass and is the distance
                                            ' handed to CalcMove3D when wall box corners are
                                            ' shifted.
                                            ScopingCUTTEN_NVS = JobData.BuildSettings.Kutai.PinAki
                                            ' Sigu.S or Sigu.E equal to 1 turns on the corner
                                            ' shift for the walls at that end only.
                                            If i = 1 Then
                                                If FileFormat.KobanHatch.Sigu.S = 1 Then
                                                    TaiHaiFlag = True
                                                End If
                                            End If
                                            If i = 2 Then
                                                If FileFormat.KobanHatch.Sigu.E = 1 Then
                                                    TaiHaiFlag = True
                                                End If
                                            End If

                                            '始点側にハイポリがある場合
                                            If i = 1 Then
                                                If UBound(TaiHaiListS) > 0 Then
                                                    Dim CrossT1 As New CoordTool.Plane3D

                                                    ' Double.MaxValue means no face has been hit yet. It
                                                    ' stays at that value if every wall is skipped or no
                                                    ' hit falls inside the face bounds, and then no
                                                    ' solid at this end is cut.
                                                    Dim LeastDistance As Double = Double.MaxValue
                                                    For itl As Integer = 1 To UBound(TaiHaiListS)
                                                        ' Skips a wall that is act's flist entry and that
                                                        ' also points back at act through its own flist or
                                                        ' glist entry.
                                                        If flist(act) = TaiHaiListS(itl) And flist(TaiHaiListS(itl)) = act Then Continue For
                                                        If flist(act) = TaiHaiListS(itl) And glist(TaiHaiListS(itl)) = act Then Continue For
                                                        ' KobanHatch and GirderGroupSettings are copied
                                                        ' before GetShariBoxCoordinate and written back
                                                        ' after it. This keeps the hatch values read later
                                                        ' for act, such as AutoFlagE and Sigu.E in pass 2,
                                                        ' equal to those loaded for act.
                                                        Dim TmpKOBTHAI As FileFormat.KOBTHAIxStructure = SetDataClass.SetKOBAhai(FileFormat.KobanHatch)
                                                        Dim TmpGGGSTA As FileFormat.GGGSTAxStructure = SetDataClass.SetGGGsta(FileFormat.GirderGroupSettings)
                                                        Dim wPX, wPY, wPZ As Double(,)
                                                        wPX = New Double(0, 0) {}
                                                        wPY = New Double(0, 0) {}
                                                        wPZ = New Double(0, 0) {}
                                                        ' Fills wPX, wPY and wPZ for the wall polygon. The
                                                        ' loop below reads rows 1 to UBound(wPX) and corner
                                                        ' columns 1 to 8 of each row.
                                                        CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai,
                                                                     Poly3D.AllData.PolygonArray(TaiHaiListS(itl)),
                                                                     wPX, wPY, wPZ)

                                                        FileFormat.KobanHatch = SetDataClass.SetKOBAhai(TmpKOBTHAI)
                                                        FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(TmpGGGSTA)

                                                        ' Each row is handled as a separate box, and every
                                                        ' face of every row competes for the nearest hit.
                                                        For TannaSougen As Integer = 1 To UBound(wPX)
                                                            If TaiHaiFlag Then
                                                                Dim Rev As CoordTool.Point3D()
                                                                ' Index 0 is left unused so that corners sit at 1 to
                                                                ' 8, matching the wPX columns.
                                                                Rev = New CoordTool.Point3D(8) {}

                                                                For m1 As Integer = 1 To 8
                                                                    Rev(m1) = New CoordTool.Point3D(wPX(TannaSougen, m1), wPY(TannaSougen, m1), wPZ(TannaSougen, m1))
                                                                Next

                                                                '両端の入れ替え
                                                                Dim RevX As Integer
                                                                Dim RevY As Integer

                                                                Dim RevPrev As CoordTool.Point3D()
                                                                RevPrev = New CoordTool.Point3D(8) {}

                                                                ' Each corner is paired with a neighbour (1 with 2,
                                                                ' 3 with 4, 5 with 6, 7 with 8) and recomputed by
                                                                ' CalcMove3D from itself, its partner and the PinAki
                                                                ' distance. Results go into RevPrev so every call
                                                                ' still reads unmoved corners from Rev. Writing
                                                                ' straight back into Rev would feed an already moved
                                                                ' corner into its partner's move.
                                                                For m1 As Integer = 1 To 8
                                                                    Select Case m1
                                                                        Case 1
                                                                            RevX = 1
                                                                            RevY = 2
                                                                        Case 2
                                                                            RevX = 2
                                                                            RevY = 1
                                                                        Case 3
                                                                            RevX = 3
                                                                            RevY = 4
                                                                        Case 4
                                                                            RevX = 4
                                                                            RevY = 3
                                                                        Case 5
                                                                            RevX = 5
                                                                            RevY = 6
                                                                        Case 6
                                                                            RevX = 6
                                                                            RevY = 5
                                                                        Case 7
                                                                            RevX = 7
                                                                            RevY = 8
                                                                        Case 8
                                                                            RevX = 8
                                                                            RevY = 7
                                                                    End Select
                                                                    RevPrev(RevX) = New CoordTool.Point3D()
                                                                    CoordTool.CalcMove3D(Rev(RevX), Rev(RevY), Rev(RevX), ScopingCUTTEN_NVS, RevPrev(RevX))
                                                                Next

                                                                ' The moved corners replace the box row, so the face
                                                                ' planes and bounds built below use the shifted box.
                                                                For m1 As Integer = 1 To 8
                                                                    wPX(TannaSougen, m1) = RevPrev(m1).x
                                                                    wPY(TannaSougen, m1) = RevPrev(m1).y
                                                                    wPZ(TannaSougen, m1) = RevPrev(m1).z
                                                                Next
                                                            End If

                                                            Dim LoopStart As Integer
                                                            Dim LoopEnd As Integer
                                                            Dim LoopE As Integer
                                                            Dim LoopEe As Integer
                                                            ' Two faces per box are tried: corners 1, 5, 8, 4
                                                            ' and corners 2, 6, 7, 3.
                                                            For lp As Integer = 1 To 2
                                                                Select Case lp
                                                                    Case 1
                                                                        LoopStart = 1
                                                                        LoopEnd = 5
                                                                        LoopE = 8
                                                                        LoopEe = 4
                                                                    Case 2
                                                                        LoopStart = 2
                                                                        LoopEnd = 6
                                                                        LoopE = 7
                                                                        LoopEe = 3
                                                                End Select
                                                                ' Bounding box of the four face corners. Only its X
                                                                ' and Y limits are used, each widened by TmpControl.
                                                                Dim Wai As New CoordTool.BoundingBox3D
                                                                CoordTool.MinMax3D(New CoordTool.Point3D(wPX(TannaSougen, LoopStart), wPY(TannaSougen, LoopStart), wPZ(TannaSougen, LoopStart)), 0, Wai)
                                                                CoordTool.MinMax3D(New CoordTool.Point3D(wPX(TannaSougen, LoopEnd), wPY(TannaSougen, LoopEnd), wPZ(TannaSougen, LoopEnd)), 0, Wai)
                                                                CoordTool.MinMax3D(New CoordTool.Point3D(wPX(TannaSougen, LoopE), wPY(TannaSougen, LoopE), wPZ(TannaSougen, LoopE)), 0, Wai)
                                                                CoordTool.MinMax3D(New CoordTool.Point3D(wPX(TannaSougen, LoopEe), wPY(TannaSougen, LoopEe), wPZ(TannaSougen, LoopEe)), 0, Wai)

                                                                ' The plane passes through the first three corners
                                                                ' only. The fourth corner (LoopEe) affects only the
                                                                ' bounds.
                                                                Dim KabePlane As New CoordTool.Plane3D(wPX(TannaSougen, LoopStart), wPY(TannaSougen, LoopStart),
                                                                                                        wPZ(TannaSougen, LoopStart), wPX(TannaSougen, LoopEnd),
                                                                                                       wPY(TannaSougen, LoopEnd), wPZ(TannaSougen, LoopEnd),
                                                                                                     wPX(TannaSougen, LoopE), wPY(TannaSougen, LoopE),
                                                                                                     wPZ(TannaSougen, LoopE))

                                                                Dim CP As New CoordTool.Point3D

                                                                ' A return of -1 means no intersection. The hit
                                                                ' counts only if it exists and lies within both
                                                                ' widened X and Y ranges.
                                                                If CoordTool.CalcCrossLinePlane(BantouStart, BantouEnd, KabePlane, CP) <> -1 _
                                                                        AndAlso Wai.Xmin - TmpControl <= CP.x And CP.x <= Wai.Xmax + TmpControl _
                                                                        AndAlso Wai.Ymin - TmpControl <= CP.y And CP.y <= Wai.Ymax + TmpControl Then

                                                                    ' In the start pass, distance is measured from the
                                                                    ' member's end point SinE to the hit.
                                                                    Dim TmpDist As Double = CoordTool.PointPointDist3D(SinEx, SinEy, SinEz, CP.x, CP.y, CP.z)
                                                                    '下の小梁の中で一番近い平面を求める
                                                                    If LeastDistance > TmpDist Then
                                                                        ' The strict comparison above keeps the first face
                                                                        ' found when two hits are equally far.
                                                                        LeastDistance = TmpDist
                                                                        ' Copies the face as normal and offset, the form the
                                                                        ' ten-number CalcCrossLinePlane overload below
                                                                        ' takes.
                                                                        CrossT1 = New CoordTool.Plane3D(KabePlane.NormalX, KabePlane.NormalY, KabePlane.NormalZ, KabePlane.Offset)
                                                                    End If
                                                                End If
                                                            Next
                                                        Next
                                                    Next

                                                    ' Reached only after some face was hit. Otherwise
                                                    ' pass 1 ends with JoinStartFlag still False.
                                                    If LeastDistance < Double.MaxValue Then
                                                        Dim tmpa As Double = CrossT1.NormalX
                                                        Dim tmpB As Double = CrossT1.NormalY
                                                        Dim tmpC As Double = CrossT1.NormalZ
                                                        Dim tmpD As Double = CrossT1.Offset

                                                        ' Each entry is used both as a row of Px, Py and Pz
                                                        ' and as an index into BaseHaiPoly.Solids.
                                                        For i2 As Integer = 1 To UBound(SolidListS)
                                                            Dim act2 As Integer = SolidListS(i2)
                                                            ' Column 0 equal to -1 marks a solid handled as a
                                                            ' two-point segment from point 1 to point 2. Any
                                                            ' other value means eight corners, where corner k
                                                            ' pairs with corner k+4.
                                                            If CInt(Px(act2, 0)) = -1 Then

                                                                '小梁の左端
                                                                Dim KPtX As Double = Px(act2, 1)
                                                                Dim KPtY As Double = Py(act2, 1)
                                                                Dim KPtZ As Double = Pz(act2, 1)

                                                                '左端を基準にして右端で平面を横切っているかを求める

                                                                '小梁の右端
                                                                Dim KPtx1 As Double = Px(act2, 2)
                                                                Dim KPty1 As Double = Py(act2, 2)
                                                                Dim KPtz1 As Double = Pz(act2, 2)
                                                                '限定節点が一点ある場合
                                                                If CoordTool.CalcCrossLinePlane(KPtX, KPtY, KPtZ, KPtx1, KPty1, KPtz1, tmpa, tmpB, tmpC, tmpD,
                                                                                                    CrossTenX, CrossTenY, CrossTenZ) <> -1 Then

                                                                    ' Only point 1 moves onto the plane and point 2
                                                                    ' stays, so the segment's start end is relocated. If
                                                                    ' the line misses the plane (-1), point 1 keeps its
                                                                    ' old value.
                                                                    BaseHaiPoly.Solids(act2).Points(1).x = CrossTenX
                                                                    BaseHaiPoly.Solids(act2).Points(1).y = CrossTenY
                                                                    BaseHaiPoly.Solids(act2).Points(1).z = CrossTenZ
                                                                End If
                                                            Else
                                                                ' Edges from corner k to corner k+4, for k from 1 to
                                                                ' 4, are intersected with the plane, and start
                                                                ' corners 1 to 4 move onto it while 5 to 8 stay.
                                                                ' Example: an edge from (0,0,0) to (1000,0,0) cut by
                                                                ' the plane x = 200 moves corner 1 to (200,0,0).
                                                                For hai As Integer = 1 To 4
                                                                    '小梁の左端
                                                                    Dim KPtX As Double = Px(act2, hai)
                                                                    Dim KPtY As Double = Py(act2, hai)
                                                                    Dim KPtZ As Double = Pz(act2, hai)

                                                                    '左端を基準にして右端で平面を横切っているかを求める

                                                                    '小梁の右端
                                                                    Dim KPtx1 As Double = Px(act2, hai + 4)
                                                                    Dim KPty1 As Double = Py(act2, hai + 4)
                                                                    Dim KPtz1 As Double = Pz(act2, hai + 4)

                                                                    If CoordTool.CalcCrossLinePlane(KPtX, KPtY, KPtZ, KPtx1, KPty1, KPtz1, tmpa, tmpB, tmpC, tmpD,
                                                                                                    CrossTenX, CrossTenY, CrossTenZ) <> -1 Then

                                                                        BaseHaiPoly.Solids(act2).Points(hai).x = CrossTenX
                                                                        BaseHaiPoly.Solids(act2).Points(hai).y = CrossTenY
                                                                        BaseHaiPoly.Solids(act2).Points(hai).z = CrossTenZ
                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                        ' Marks the start as cut. Continue For moves
                                                        ' straight on to pass 2.
                                                        JoinStartFlag = True
                                                        Continue For
                                                    End If
                                                End If
                                            End If


                                            ' Pass 2 mirrors pass 1, with TaiHaiListE, glist in
                                            ' the skip test, distance from SinS and SolidListE. It
                                            ' writes point 2 or corners 5 to 8.
                                            If i = 2 Then
                                                If UBound(TaiHaiListE) > 0 Then
                                                    Dim CrossT1 As New CoordTool.Plane3D

                                                    Dim LeastDistance As Double = Double.MaxValue

                                                    For itl As Integer = 1 To UBound(TaiHaiListE)

                                                        ' Skips a wall that is act's glist entry and that
                                                        ' points back at act through its own flist or glist
                                                        ' entry.
                                                        If glist(act) = TaiHaiListE(itl) And flist(TaiHaiListE(itl)) = act Then Continue For
                                                        If glist(act) = TaiHaiListE(itl) And glist(TaiHaiListE(itl)) = act Then Continue For
                                                        ' Same save and restore of the shared hatch and
                                                        ' settings as in pass 1, around the wall box lookup.
                                                        Dim TmpKOBTHAI As FileFormat.KOBTHAIxStructure = SetDataClass.SetKOBAhai(FileFormat.KobanHatch)
                                                        Dim TmpGGGSTA As FileFormat.GGGSTAxStructure = SetDataClass.SetGGGsta(FileFormat.GirderGroupSettings)
                                                        Dim wPX, wPY, wPZ As Double(,)
                                                        wPX = New Double(0, 0) {}
                                                        wPY = New Double(0, 0) {}
                                                        wPZ = New Double(0, 0) {}
                                                        CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai,
                                                                 Poly3D.AllData.PolygonArray(TaiHaiListE(itl)),
                                                                 wPX, wPY, wPZ)
                                                        FileFormat.KobanHatch = SetDataClass.SetKOBAhai(TmpKOBTHAI)
                                                        FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(TmpGGGSTA)

                                                        For TannaSougen As Integer = 1 To UBound(wPX)

                                                            ' Same pairwise corner shift as in pass 1, driven by
                                                            ' Sigu.E.
                                                            If TaiHaiFlag Then
                                                                Dim Rev As CoordTool.Point3D()
                                                                Rev = New CoordTool.Point3D(8) {}

                                                                For m1 As Integer = 1 To 8
                                                                    Rev(m1) = New CoordTool.Point3D(wPX(TannaSougen, m1), wPY(TannaSougen, m1), wPZ(TannaSougen, m1))
                                                                Next

                                                                '両端の入れ替え
                                                                Dim RevX As Integer
                                                                Dim RevY As Integer

                                                                Dim RevPrev As CoordTool.Point3D()
                                                                RevPrev = New CoordTool.Point3D(8) {}

                                                                For m1 As Integer = 1 To 8
                                                                    Select Case m1
                                                                        Case 1
                                                                            RevX = 1
                                                                            RevY = 2
                                                                        Case 2
                                                                            RevX = 2
                                                                            RevY = 1
                                                                        Case 3
                                                                            RevX = 3
                                                                            RevY = 4
                                                                        Case 4
                                                                            RevX = 4
                                                                            RevY = 3
                                                                        Case 5
                                                                            RevX = 5
                                                                            RevY = 6
                                                                        Case 6
                                                                            RevX = 6
                                                                            RevY = 5
                                                                        Case 7
                                                                            RevX = 7
                                                                            RevY = 8
                                                                        Case 8
                                                                            RevX = 8
                                                                            RevY = 7
                                                                    End Select
                                                                    RevPrev(RevX) = New CoordTool.Point3D()
                                                                    CoordTool.CalcMove3D(Rev(RevX), Rev(RevY), Rev(RevX), ScopingCUTTEN_NVS, RevPrev(RevX))
                                                                Next

                                                                For m1 As Integer = 1 To 8
                                                                    wPX(TannaSougen, m1) = RevPrev(m1).x
                                                                    wPY(TannaSougen, m1) = RevPrev(m1).y
                                                                    wPZ(TannaSougen, m1) = RevPrev(m1).z
                                                                Next
                                                            End If

                                                            Dim LoopStart As Integer
                                                            Dim LoopEnd As Integer
                                                            Dim LoopE As Integer
                                                            Dim LoopEe As Integer
                                                            ' Same two faces per box, corners 1, 5, 8, 4 and 2,
                                                            ' 6, 7, 3, with the plane through the first three.
                                                            For lp As Integer = 1 To 2
                                                                Select Case lp
                                                                    Case 1
                                                                        LoopStart = 1
                                                                        LoopEnd = 5
                                                                        LoopE = 8
                                                                        LoopEe = 4
                                                                    Case 2
                                                                        LoopStart = 2
                                                                        LoopEnd = 6
                                                                        LoopE = 7
                                                                        LoopEe = 3
                                                                End Select
                                                                Dim Wai As New CoordTool.BoundingBox3D
                                                                CoordTool.MinMax3D(New CoordTool.Point3D(wPX(TannaSougen, LoopStart), wPY(TannaSougen, LoopStart), wPZ(TannaSougen, LoopStart)), 0, Wai)
                                                                CoordTool.MinMax3D(New CoordTool.Point3D(wPX(TannaSougen, LoopEnd), wPY(TannaSougen, LoopEnd), wPZ(TannaSougen, LoopEnd)), 0, Wai)
                                                                CoordTool.MinMax3D(New CoordTool.Point3D(wPX(TannaSougen, LoopE), wPY(TannaSougen, LoopE), wPZ(TannaSougen, LoopE)), 0, Wai)
                                                                CoordTool.MinMax3D(New CoordTool.Point3D(wPX(TannaSougen, LoopEe), wPY(TannaSougen, LoopEe), wPZ(TannaSougen, LoopEe)), 0, Wai)

                                                                Dim KabePlane As New CoordTool.Plane3D(wPX(TannaSougen, LoopStart), wPY(TannaSougen, LoopStart),
                                                                                                        wPZ(TannaSougen, LoopStart), wPX(TannaSougen, LoopEnd),
                                                                                                       wPY(TannaSougen, LoopEnd), wPZ(TannaSougen, LoopEnd),
                                                                                                     wPX(TannaSougen, LoopE), wPY(TannaSougen, LoopE),
                                                                                                     wPZ(TannaSougen, LoopE))

                                                                Dim CP As New CoordTool.Point3D

                                                                ' Same hit test as pass 1: an intersection must
                                                                ' exist and lie inside the X and Y bounds widened by
                                                                ' 0.1.
                                                                If CoordTool.CalcCrossLinePlane(BantouStart, BantouEnd, KabePlane, CP) <> -1 _
                                                                        AndAlso Wai.Xmin - TmpControl <= CP.x And CP.x <= Wai.Xmax + TmpControl _
                                                                        AndAlso Wai.Ymin - TmpControl <= CP.y And CP.y <= Wai.Ymax + TmpControl Then

                                                                    ' Distance is measured from the member start SinS,
                                                                    ' the end opposite the one cut in this pass.
                                                                    Dim TmpDist As Double = CoordTool.PointPointDist3D(SinSx, SinSy, SinSz, CP.x, CP.y, CP.z)
                                                                    '下の小梁の中で一番近い平面を求める
                                                                    If LeastDistance > TmpDist Then
                                                                        LeastDistance = TmpDist
                                                                        CrossT1 = New CoordTool.Plane3D(KabePlane.NormalX, KabePlane.NormalY, KabePlane.NormalZ, KabePlane.Offset)
                                                                    End If
                                                                End If
                                                            Next
                                                        Next
                                                    Next

                                                    ' Without any accepted hit, JoinEndFlag stays False
                                                    ' and no solid is changed at the far end.
                                                    If LeastDistance < Double.MaxValue Then
                                                        Dim tmpa As Double = CrossT1.NormalX
                                                        Dim tmpB As Double = CrossT1.NormalY
                                                        Dim tmpC As Double = CrossT1.NormalZ
                                                        Dim tmpD As Double = CrossT1.Offset

                                                        'この梁につながっている小梁をすべて振り分ける
                                                        For i2 As Integer = 1 To UBound(SolidListE)
                                                            Dim act2 As Integer = SolidListE(i2)

                                                            ' In segment form, point 2 moves and point 1 stays.
                                                            ' In corner form, edges from k-4 to k are used and
                                                            ' end corners 5 to 8 move.
                                                            If CInt(Px(act2, 0)) = -1 Then

                                                                '小梁の左端
                                                                Dim KPtX As Double = Px(act2, 1)
                                                                Dim KPtY As Double = Py(act2, 1)
                                                                Dim KPtZ As Double = Pz(act2, 1)

                                                                '左端を基準にして右端で平面を横切っているかを求める

                                                                '小梁の右端
                                                                Dim KPtx1 As Double = Px(act2, 2)
                                                                Dim KPty1 As Double = Py(act2, 2)
                                                                Dim KPtz1 As Double = Pz(act2, 2)
                                                                '限定節点が一点ある場合
                                                                If CoordTool.CalcCrossLinePlane(KPtX, KPtY, KPtZ, KPtx1, KPty1, KPtz1, tmpa, tmpB, tmpC, tmpD,
                                                                                                    CrossTenX, CrossTenY, CrossTenZ) <> -1 Then

                                                                    ' Point 2 is replaced only when the segment line
                                                                    ' crosses the plane. A -1 return leaves it as it
                                                                    ' was.
                                                                    BaseHaiPoly.Solids(act2).Points(2).x = CrossTenX
                                                                    BaseHaiPoly.Solids(act2).Points(2).y = CrossTenY
                                                                    BaseHaiPoly.Solids(act2).Points(2).z = CrossTenZ
                                                                End If
                                                            Else
                                                                For hai As Integer = 5 To 8
                                                                    '小梁の左端
                                                                    Dim KPtX As Double = Px(act2, hai - 4)
                                                                    Dim KPtY As Double = Py(act2, hai - 4)
                                                                    Dim KPtZ As Double = Pz(act2, hai - 4)

                                                                    '左端を基準にして右端で平面を横切っているかを求める

                                                                    '小梁の右端
                                                                    Dim KPtx1 As Double = Px(act2, hai)
                                                                    Dim KPty1 As Double = Py(act2, hai)
                                                                    Dim KPtz1 As Double = Pz(act2, hai)
                                                                    If CoordTool.CalcCrossLinePlane(KPtX, KPtY, KPtZ, KPtx1, KPty1, KPtz1, tmpa, tmpB, tmpC, tmpD,
                                                                                                    CrossTenX, CrossTenY, CrossTenZ) <> -1 Then
                                                                        ' Writes into BaseHaiPoly, which is ByRef, so the
                                                                        ' caller sees the moved corners even if the stored
                                                                        ' copy is later discarded.
                                                                        BaseHaiPoly.Solids(act2).Points(hai).x = CrossTenX
                                                                        BaseHaiPoly.Solids(act2).Points(hai).y = CrossTenY
                                                                        BaseHaiPoly.Solids(act2).Points(hai).z = CrossTenZ
                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                        ' No Continue For is needed here because pass 2 is
                                                        ' the last pass.
                                                        JoinEndFlag = True
                                                    End If
                                                End If
                                            End If
                                        Next

                                        ' A cut at either end stores one polygon, and a polygon
                                        ' cut at both ends is still stored only once.
                                        If JoinStartFlag Or JoinEndFlag Then
                                            ihai += 1
                                            ' Lands in slot 1, holding BaseHaiPoly as it stands
                                            ' after both passes.
                                            CopyPoly3DData(ihai) = SetDataClass.SetPolygonData(BaseHaiPoly)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Shrinks the array to 0..ihai: two slots after a cut, only slot 0 otherwise,
            ' including when act is not in mlist or a guard stopped the work.
            ReDim Preserve CopyPoly3DData(ihai)
            ' Called whenever the switch is on, even when the array holds only slot 0.
            Poly3D.MergePolygonsIntoModel(CopyPoly3DData)
        End If

        ' Still Nothing when ConnectFlags(12) is off.
        Return CopyPoly3DData

    End Function

End Class
End Namespace
