Imports GarroLor

Namespace App.Geometry
Partial Friend Class PolygonSplitter

    ''' <summary>
    ''' ２次元部材の端部を接続梁の面に合わせて調整する
    ''' </summary>
    Private Shared Function AdjustPolygonEnds(ByVal memberIndex As Integer, ByRef polygon As FileFormat.Polygon3DArrayxStructure,
                        targetList() As Integer, startPartner() As Integer, endPartner() As Integer) As FileFormat.Polygon3DArrayxStructure()

        ' Overview: for each end of the member, connected non-parallel beams are searched for the
        ' face nearest to the member. The end of the member's solids, and of its partner, is then
        ' moved onto that face. polygon is passed ByRef, so these changes are also seen by the
        ' caller.
        Dim iNodeX As Integer
        ' These whole-number node coordinates, together with iNodeX above, are filled by
        ' GetNodeCoordinates. Of the six, only iNodeZ and jNodeZ are read afterwards. They decide
        ' the level passed to SetGGGstaData.
        Dim iNodeY As Integer
        Dim iNodeZ As Integer
        Dim jNodeX As Integer
        Dim jNodeY As Integer
        Dim jNodeZ As Integer
        ' There are six sets of crossing outputs, filled by the coordinate overload of
        ' CalcCrossLinePlane. Set 1 serves the two-point solid at the i-end, for both member and
        ' partner. Sets 2 and 3 serve the eight-vertex i-end of the member and of the partner. Set
        ' 4 serves the two-point j-end for both. Sets 5 and 6 serve the eight-vertex j-end of the
        ' member and of the partner. Each set is read only directly after the call that wrote it.
        Dim crossX1 As Double
        Dim crossY1 As Double
        Dim crossZ1 As Double
        Dim crossX2 As Double
        Dim crossY2 As Double
        Dim crossZ2 As Double
        Dim crossX3 As Double
        Dim crossY3 As Double
        Dim crossZ3 As Double
        Dim crossX4 As Double
        Dim crossY4 As Double
        Dim crossZ4 As Double
        Dim crossX5 As Double
        Dim crossY5 As Double
        Dim crossZ5 As Double
        Dim crossX6 As Double
        Dim crossY6 As Double
        Dim crossZ6 As Double
        Dim i As Integer
        ' When ConnectFlags(5) is set this is sized to PolygonCount + 1 slots. Only slots 1 to
        ' count are filled, and slot 0 is never written because count is raised before each store.
        Dim result() As FileFormat.Polygon3DArrayxStructure
        ' count is the index of the last filled slot of result. It ends at 0, 1 or 2, because a
        ' call adds at most this member and then its partner.
        Dim count As Integer

        'オフセットしたポリゴンデータ
        result = Nothing
        count = 0

        ' Without ConnectFlags(5) nothing is changed or merged, and the function returns Nothing.
        If Poly3D.MemberFlags.ConnectFlags(5) Then
            'オフセットした場合

            ReDim result(Poly3D.PolygonCount)

            ' flagStart and flagEnd are set to the same value at the same place, so the two nested
            ' tests below pass or fail together. Together they amount to a single test of whether
            ' memberIndex was found.
            Dim flagStart As Boolean
            Dim flagEnd As Boolean

            flagStart = False : flagEnd = False

            '配列に入っていたときの処理
            For i = 1 To UBound(targetList, 1) Step 1

                ' The search starts at index 1, so slot 0 of targetList is never matched.
                If targetList(i) = memberIndex Then '２次元部材が配列に入っているとき

                    ' Both flags are raised at once, because a match in targetList puts both ends
                    ' up for adjustment. Each end is then filtered on its own further down.
                    flagStart = True : flagEnd = True

                    ' The loop stops at the first match, so repeated copies of memberIndex later
                    ' in targetList change nothing.
                    Exit For

                End If

            Next i

            If flagStart = True Then '２次元部材が先端に入っていたとき

                If flagEnd = True Then

                    ' These hold one row per solid and one column per vertex, as described further
                    ' down. They are indexed beyond (0, 0) only after SetPolygonPoint has filled
                    ' them.
                    Dim ownX(,) As Double
                    Dim ownY(,) As Double
                    Dim ownZ(,) As Double
                    Dim partnerX(,) As Double
                    Dim partnerY(,) As Double
                    Dim partnerZ(,) As Double

                    ' Every array starts at (0, 0), so the partner arrays exist even when
                    ' partnerIndex is not positive. In that case they are never filled, and every
                    ' read of them is guarded by partnerIndex > 0.
                    ReDim ownX(0, 0) : ReDim ownY(0, 0)
                    ReDim ownZ(0, 0) : ReDim partnerX(0, 0)
                    ReDim partnerY(0, 0) : ReDim partnerZ(0, 0)

                    ' Only a value greater than 0 counts as a found partner. Zero or a negative
                    ' value makes every partner step below skip: no copy, no cut and no second
                    ' result slot.
                    Dim partnerIndex As Integer '相手部材のポインタ
                    ' partner is a working structure built by SetPolygonData from
                    ' PolygonArray(partnerIndex). The points moved in it reach the model only
                    ' through result and the merge call at the end.
                    Dim partner As FileFormat.Polygon3DArrayxStructure '延長部材の作業領域

                    '梁貫通判別用
                    Dim fugo As String '符号
                    ' An ID of 0 from GetPolyNode is read as a missing node, at both ends.
                    Dim iNode As FileFormat.KEINODExStructure 'i端節点
                    Dim jNode As FileFormat.KEINODExStructure 'j端節点

                    ' level is the lower Z of the two nodes. For example, iNodeZ 3500 and jNodeZ
                    ' 3200 give 3200, and equal values give that value.
                    Dim level As Integer
                    Dim staName As String
                    Dim x1 As Double
                    Dim y1 As Double
                    Dim z1 As Double
                    Dim x2 As Double
                    Dim y2 As Double
                    Dim z2 As Double
                    ' startPoint and endPoint are built once from the member's SinS and SinE
                    ' values. They serve as the cutting line in every face test and as the origin
                    ' of every distance, for both ends.
                    Dim startPoint As CoordTool.Point3D
                    Dim endPoint As CoordTool.Point3D
                    ' ownBox grows over the member's solids and then its partner's. otherBox grows
                    ' over every connected beam measured at either end, since it is not reset
                    ' between sides. The crossing test below builds its own box for each face.
                    Dim ownBox As CoordTool.BoundingBox3D
                    Dim otherBox As CoordTool.BoundingBox3D
                    Dim ownDirection As Integer 'XorY
                    ' These are row indexes into ownX/ownY/ownZ, set by SetLeftRightCounts. The
                    ' row in leftSolid is the one cut at the i-end, and the row in rightSolid is
                    ' the one cut at the j-end. The same rows are used in the partner arrays.
                    Dim leftSolid As Integer
                    Dim rightSolid As Integer

                    ' hatchFound guards everything below the node lookup. Without a matching
                    ' GroupId, no node is read and the member is not touched.
                    Dim hatchFound As Boolean = False
                    ' The matching record is copied into the shared FileFormat.GirderGroupHatch.
                    ' When no GID matches, that field keeps whatever it held before, and the
                    ' member is left unchanged.
                    For gh As Integer = 1 To UBound(Poly3D.AllData.GGhai, 1) Step 1
                        ' Records are compared by GroupId against the member's HaiRec, starting at
                        ' index 1. The first match wins.
                        If Poly3D.AllData.GGhai(gh).GroupId = polygon.HaiRec Then
                            ' The copied record becomes the shared source for the sign, the node
                            ' IDs, the auto flags and DeLengRC that are read below.
                            FileFormat.GirderGroupHatch = SetDataClass.SetGGGhai(Poly3D.AllData.GGhai(gh))
                            hatchFound = True
                            Exit For
                        End If
                    Next gh

                    '相手部材のポインタをセット
                    partnerIndex = SetDataClass.SearchPolyData(New Integer() {0, 2405}, FileFormat.GirderGroupHatch.GroupId, Poly3D.AllData.PolygonArray)

                    ' partner stays Nothing unless partnerIndex > 0. Every read of it sits under
                    ' that same condition.
                    partner = Nothing

                    '符号を退避
                    fugo = SCLib4.RemoveSpaces(FileFormat.GirderGroupHatch.Fugo)

                    '節点を読む
                    '***i端節点
                    iNode = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.SNodeID)
                    ' A node ID of 0 means the node is missing. In that case the member is left
                    ' unchanged and nothing is added to the result.
                    If hatchFound AndAlso iNode.ID <> 0 Then
                        '存在確認
                        '***j端節点
                        jNode = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.ENodeID)
                        ' Both node IDs must be non-zero before any coordinates are read.
                        If jNode.ID <> 0 Then
                            '存在確認

                            '節点座標を読む
                            If CalcSub.GetNodeCoordinates(iNode, iNodeX, iNodeY, iNodeZ, "", "", "") Then
                                ' Both coordinate reads must succeed. If either returns False, the
                                ' member is left unchanged and nothing is added to result.
                                If CalcSub.GetNodeCoordinates(jNode, jNodeX, jNodeY, jNodeZ, "", "", "") Then
                                    '貫通処理
                                    level = iNodeZ
                                    ' The comparison is strict, so jNodeZ replaces the value only
                                    ' when it is lower.
                                    If iNodeZ > jNodeZ Then
                                        level = jNodeZ
                                    End If
                                    '符号を登録
                                    staName = ""
                                    ' A return of 0 stops the adjustment for this member.
                                    If SetDataClass.SetGGGstaData(FileFormat.GirderGroupHatch, level, fugo, staName) <> 0 Then

                                        ' x1 to z2 first hold the member's own axis. Later, inside
                                        ' the beam loops, they are overwritten with each connected
                                        ' beam's axis, after startPoint and endPoint have been
                                        ' taken from them.
                                        x1 = polygon.SinSx
                                        y1 = polygon.SinSy
                                        z1 = polygon.SinSz
                                        x2 = polygon.SinEx
                                        y2 = polygon.SinEy
                                        z2 = polygon.SinEz
                                        startPoint = New CoordTool.Point3D(x1, y1, z1)
                                        endPoint = New CoordTool.Point3D(x2, y2, z2)
                                        CoordTool.PointPointDegree360(x1, y1, x2, y2)
                                        ownBox = New CoordTool.BoundingBox3D
                                        otherBox = New CoordTool.BoundingBox3D

                                        ' Direction in plan: 0 when |dx| is larger than |dy|,
                                        ' otherwise 1. A tie goes to 1; for example, dx = 3000 and
                                        ' dy = 3000 gives 1.
                                        If Math.Abs(x2 - x1) > Math.Abs(y2 - y1) Then
                                            'x方向線分
                                            ownDirection = 0
                                        Else
                                            'y方向線分
                                            ownDirection = 1
                                        End If
                                        ' ownX/ownY/ownZ are read once, before any point is moved,
                                        ' so both ends are cut from the member's original
                                        ' coordinates even after the i-end side has written into
                                        ' polygon.Solids. Each row is one solid: column 0 holds a
                                        ' flag and columns 1 to 8 hold vertices.
                                        SetDataClass.SetPolygonPoint(polygon, ownX, ownY, ownZ)
                                        ' ExpandBoundingBox is fed the member's rows first. The
                                        ' partner's rows are then added to the same box.
                                        ExpandBoundingBox(ownX, ownY, ownZ, ownBox)
                                        ' The partner's rows are filled only for a real partner.
                                        ' These are the rows that the later cuts read from.
                                        If partnerIndex > 0 Then
                                            partner = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(partnerIndex))
                                            SetDataClass.SetPolygonPoint(partner, partnerX, partnerY, partnerZ)
                                            ExpandBoundingBox(partnerX, partnerY, partnerZ, ownBox)
                                        End If

                                        ' Both indexes start at 0 before SetLeftRightCounts sets
                                        ' them from the member's rows.
                                        leftSolid = 0 : rightSolid = 0
                                        ' leftSolid and rightSolid are derived from the member's
                                        ' ownX only. The partner's rows are never consulted to
                                        ' choose them.
                                        SetLeftRightCounts(ownX, leftSolid, rightSolid)

                                        ' Slot 0 is a placeholder, so UBound greater than 0 means
                                        ' at least one beam is connected at that end.
                                        Dim startConnects() As Integer : ReDim startConnects(0)
                                        ' A beam can appear in both lists only if polygon.Connect
                                        ' holds it twice, once with each end value.
                                        Dim endConnects() As Integer : ReDim endConnects(0)

                                        '
                                        'i端・j端に接続している梁を集める
                                        '
                                        For i = 1 To UBound(polygon.Connect, 1) Step 1

                                            Dim connectRec As Integer
                                            Dim connectEnd As Integer
                                            Dim lineId As Integer

                                            ' BUI 1 files the beam under the i-end and BUI 2 under
                                            ' the j-end. Any other value is ignored. connectRec is
                                            ' used directly as an index into PolygonArray.
                                            connectRec = polygon.Connect(i).ConnectHaiRec
                                            ' BUI tells which end of this member the connection
                                            ' sits at.
                                            connectEnd = polygon.Connect(i).BUI
                                            ' LineID is read before any filtering. Every
                                            ' ConnectHaiRec must therefore be a valid PolygonArray
                                            ' index, including those of entries that are then
                                            ' ignored.
                                            lineId = Poly3D.AllData.PolygonArray(connectRec).LineID

                                            ' Only polygons whose LineID equals CadLineID.RharID
                                            ' are collected. Others in polygon.Connect are dropped
                                            ' here.
                                            If lineId = CadLineID.RharID Then
                                                If connectEnd = 1 Then 'i端に接続するとき
                                                    ' Each hit grows the list by one and stores at the
                                                    ' new upper bound. For example, two i-end beams 12
                                                    ' and 30 give startConnects(1) = 12,
                                                    ' startConnects(2) = 30 and a UBound of 2.
                                                    ReDim Preserve startConnects(UBound(startConnects, 1) + 1)
                                                    startConnects(UBound(startConnects, 1)) = connectRec
                                                End If
                                                If connectEnd = 2 Then 'j端に接続するとき
                                                    ReDim Preserve endConnects(UBound(endConnects, 1) + 1)
                                                    endConnects(UBound(endConnects, 1)) = connectRec
                                                End If
                                            End If

                                        Next i

                                        ' From here on, flagStart and flagEnd record which ends
                                        ' were actually moved, no longer whether the member was
                                        ' found in targetList.
                                        flagStart = False : flagEnd = False

                                        '梁貫通させる

                                        For side As Integer = 1 To 2 Step 1

                                            ' An end is left unchanged when its auto flag is 0.
                                            ' This holds even if beams are connected there.
                                            If side = 1 AndAlso FileFormat.GirderGroupHatch.AutoFlagS = 0 Then

                                                ' GoTo jumps to the NextSide label just before Next
                                                ' side, so the i-end is skipped and the j-end is
                                                ' still tried.
                                                GoTo NextSide

                                            End If

                                            If side = 2 AndAlso FileFormat.GirderGroupHatch.AutoFlagE = 0 Then

                                                ' Same jump for the j-end. Being the last side, this
                                                ' ends the side loop.
                                                GoTo NextSide
                                            End If

                                            ' The sign of DeLengRC decides which end is
                                            ' suppressed: a negative value skips the i-end, a
                                            ' positive value skips the j-end, and zero lets both
                                            ' ends be adjusted.
                                            If side = 1 AndAlso FileFormat.GirderGroupHatch.DeLengRC < 0 Then '両端露出補正が在るとき

                                                ' A negative DeLengRC suppresses only the i-end. The
                                                ' j-end can still be cut in the same call.
                                                GoTo NextSide
                                            End If

                                            If side = 2 AndAlso FileFormat.GirderGroupHatch.DeLengRC > 0 Then '両端露出補正が在るとき

                                                ' A positive DeLengRC suppresses only the j-end.
                                                GoTo NextSide

                                            End If

                                            ' The i-end is cut only when at least one collected
                                            ' beam is attached there. The ElseIf below handles the
                                            ' j-end on the second pass.
                                            If side = 1 AndAlso UBound(startConnects, 1) > 0 Then 'i端で繋がっている部材があるかをチェック

                                                Dim connectNo As Integer

                                                'i端にて接続梁があるとき

                                                If startPartner(memberIndex) < 0 Then

                                                    ' A negative entry in startPartner for this member
                                                    ' skips its i-end, whatever beams are attached.
                                                    GoTo NextSide

                                                End If

                                                ' Double.MaxValue marks that no face has been found
                                                ' yet. The test after the loop relies on it.
                                                Dim nearestPlane As New CoordTool.Plane3D
                                                Dim nearestDist As Double = Double.MaxValue

                                                For connectNo = 1 To UBound(startConnects, 1) Step 1 '対象梁を検索

                                                    Dim other As Integer
                                                    ' other is a PolygonArray index taken from the
                                                    ' collected list. It also indexes startPartner and
                                                    ' endPartner, so those arrays must cover every
                                                    ' connected record.
                                                    other = startConnects(connectNo)

                                                    ' A connected beam that is this member's recorded
                                                    ' partner, and that points back at it, is skipped.
                                                    ' This only happens when it is the sole beam at this
                                                    ' end; with two or more beams it is measured like
                                                    ' any other.
                                                    If startPartner(memberIndex) = other And startPartner(other) = memberIndex And UBound(startConnects, 1) = 1 Then
                                                        Continue For
                                                    End If

                                                    ' The same rule as above, where the back-reference
                                                    ' is held at the partner beam's j-end.
                                                    If startPartner(memberIndex) = other And endPartner(other) = memberIndex And UBound(startConnects, 1) = 1 Then
                                                        Continue For
                                                    End If

                                                    ' The connected beam's axis now replaces the
                                                    ' member's in x1 to z2. Only startPoint and endPoint
                                                    ' still carry the member.
                                                    x1 = Poly3D.AllData.PolygonArray(other).SinSx
                                                    y1 = Poly3D.AllData.PolygonArray(other).SinSy
                                                    z1 = Poly3D.AllData.PolygonArray(other).SinSz
                                                    x2 = Poly3D.AllData.PolygonArray(other).SinEx
                                                    y2 = Poly3D.AllData.PolygonArray(other).SinEy
                                                    z2 = Poly3D.AllData.PolygonArray(other).SinEz

                                                    ' Only beams that VectorParallelCheck reports as not
                                                    ' parallel to the member are measured. The value 10
                                                    ' is passed as its last argument.
                                                    If CoordTool.VectorParallelCheck(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, x1, y1, z1, x2, y2, z2, 10) = False Then

                                                        ' The beam's vertex arrays are fresh for each beam,
                                                        ' so rows left over from a previous beam cannot be
                                                        ' read.
                                                        Dim otherDirection As Integer
                                                        Dim otherX(,) As Double : ReDim otherX(0, 0)
                                                        Dim otherY(,) As Double : ReDim otherY(0, 0)
                                                        Dim otherZ(,) As Double : ReDim otherZ(0, 0)

                                                        ' The same |dx| > |dy| rule used for the member,
                                                        ' with a tie going to 1.
                                                        If Math.Abs(x2 - x1) > Math.Abs(y2 - y1) Then
                                                            otherDirection = 0
                                                        Else
                                                            otherDirection = 1
                                                        End If
                                                        ' Only beams in the other plan direction are used,
                                                        ' on top of the parallel check above. A diagonal
                                                        ' beam classed in the same direction as the member
                                                        ' is therefore skipped.
                                                        If ownDirection <> otherDirection Then
                                                            ' A beam whose start or end lies within Tolerance of
                                                            ' this member's i-end in plan is skipped. Only beams
                                                            ' that the end runs into along their span are used.
                                                            ' The test uses X and Y only.
                                                            If CoordTool.PointPointDist(startPoint.x, startPoint.y, x1, y1) >= CalcSub.Tolerance Then
                                                                If CoordTool.PointPointDist(startPoint.x, startPoint.y, x2, y2) >= CalcSub.Tolerance Then
                                                                    ' SetPolygonPoint fills the beam's rows, with column
                                                                    ' 0 as the flag and columns 1 to 8 as vertices, as
                                                                    ' for the member.
                                                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(other), otherX, otherY, otherZ)

                                                                    ExpandBoundingBox(otherX, otherY, otherZ, otherBox)

                                                                    ' Every row from 1 is scanned, so each solid of the
                                                                    ' beam offers its faces. Row 0 is not scanned.
                                                                    For dp As Integer = 1 To UBound(otherX, 1) Step 1

                                                                        ' Two candidate faces are tried per solid, so a beam
                                                                        ' with three solids offers six faces.
                                                                        For dq As Integer = 1 To 2 Step 1
                                                                            Dim buf1, buf2, buf3, buf4 As Integer

                                                                            ' Each solid of the connected beam gives two
                                                                            ' candidate faces. These are the quads made of
                                                                            ' vertices 1,5,8,4 and 2,6,7,3, the two sides that
                                                                            ' run along the beam from its first end face to its
                                                                            ' second.
                                                                            If dq = 1 Then
                                                                                buf1 = 1 : buf2 = 5 : buf3 = 8 : buf4 = 4
                                                                            ElseIf dq = 2 Then
                                                                                buf1 = 2 : buf2 = 6 : buf3 = 7 : buf4 = 3
                                                                            End If

                                                                            ' A new box per face keeps the extent test tied to
                                                                            ' that face's four corners, not to the whole beam.
                                                                            Dim box As New CoordTool.BoundingBox3D
                                                                            CoordTool.MinMax3D(New CoordTool.Point3D(otherX(dp, buf1), otherY(dp, buf1), otherZ(dp, buf1)), 0, box)
                                                                            CoordTool.MinMax3D(New CoordTool.Point3D(otherX(dp, buf2), otherY(dp, buf2), otherZ(dp, buf2)), 0, box)
                                                                            CoordTool.MinMax3D(New CoordTool.Point3D(otherX(dp, buf3), otherY(dp, buf3), otherZ(dp, buf3)), 0, box)
                                                                            CoordTool.MinMax3D(New CoordTool.Point3D(otherX(dp, buf4), otherY(dp, buf4), otherZ(dp, buf4)), 0, box)

                                                                            ' The plane is built from only the first three
                                                                            ' corners of the quad, so the fourth corner is
                                                                            ' assumed to lie in the same plane.
                                                                            Dim facePlane As New CoordTool.Plane3D(otherX(dp, buf1), otherY(dp, buf1), otherZ(dp, buf1),
                                                                                                       otherX(dp, buf2), otherY(dp, buf2), otherZ(dp, buf2),
                                                                                                       otherX(dp, buf3), otherY(dp, buf3), otherZ(dp, buf3))
                                                                            ' crossPoint is set by CalcCrossLinePlane and read
                                                                            ' only when the call does not return -1.
                                                                            Dim crossPoint As New CoordTool.Point3D
                                                                            ' A result of -1 is treated as no crossing, and that
                                                                            ' face is ignored.
                                                                            If CoordTool.CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPoint) <> -1 Then
                                                                                ' The crossing must fall inside the face's X/Y
                                                                                ' extent, widened by 1 on every side. For example,
                                                                                ' with Xmin 1000 and Xmax 1200, any x from 999 to
                                                                                ' 1201 passes. Z is not tested, so a crossing above
                                                                                ' or below the face still counts.
                                                                                If (box.Xmin - 1 <= crossPoint.x And crossPoint.x <= box.Xmax + 1) AndAlso (box.Ymin - 1 <= crossPoint.y And crossPoint.y <= box.Ymax + 1) Then
                                                                                    '端点との距離
                                                                                    Dim dist As Double = CoordTool.PointPointDist3D(endPoint.x, endPoint.y, endPoint.z, crossPoint.x, crossPoint.y, crossPoint.z)

                                                                                    ' A strict comparison means that when two faces give
                                                                                    ' the same distance, the first one found is kept.
                                                                                    If dist < nearestDist Then
                                                                                        ' At the i-end the distance runs from the member's
                                                                                        ' j-end point. For a member from x = 0 to x = 6000
                                                                                        ' meeting a beam whose faces lie at x = -150 and x =
                                                                                        ' 150, distances of 6150 and 5850 keep the face at x
                                                                                        ' = 150 when both crossings are reported.
                                                                                        nearestDist = dist
                                                                                        ' The plane is rebuilt from its normal and offset,
                                                                                        ' so the kept plane is held separately from the loop
                                                                                        ' variable.
                                                                                        nearestPlane = New CoordTool.Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
                                                                                    End If

                                                                                End If
                                                                            End If

                                                                        Next dq

                                                                    Next dp


                                                                End If
                                                            End If
                                                        End If
                                                    End If


                                                Next connectNo

                                                ' When no candidate face was found, this end is left
                                                ' unchanged and its flag stays False.
                                                If nearestDist < Double.MaxValue Then
                                                    ' The four values are the normal and offset of the
                                                    ' kept face. They feed the coordinate overload of
                                                    ' CalcCrossLinePlane for every edge cut below.
                                                    Dim planeA As Double = nearestPlane.NormalX
                                                    Dim planeB As Double = nearestPlane.NormalY
                                                    Dim planeC As Double = nearestPlane.NormalZ
                                                    Dim planeD As Double = nearestPlane.Offset
                                                    ' A value of -1 in column 0 marks a two-point solid.
                                                    ' For it only the line from point 1 to point 2 is
                                                    ' cut, and the crossing replaces point 1 at the
                                                    ' i-end. Any other value means an eight-vertex
                                                    ' solid.
                                                    If CInt(ownX(leftSolid, 0)) = -1 Then
                                                        ' The two-point line is taken from the member's
                                                        ' stored row, not from polygon.Solids.
                                                        Dim lineX1 As Double = ownX(leftSolid, 1)
                                                        Dim lineY1 As Double = ownY(leftSolid, 1)
                                                        Dim lineZ1 As Double = ownZ(leftSolid, 1)
                                                        Dim lineX2 As Double = ownX(leftSolid, 2)
                                                        Dim lineY2 As Double = ownY(leftSolid, 2)
                                                        Dim lineZ2 As Double = ownZ(leftSolid, 2)

                                                        If CoordTool.CalcCrossLinePlane(lineX1, lineY1, lineZ1, lineX2, lineY2, lineZ2,
                                                                                 planeA, planeB, planeC, planeD, crossX1, crossY1, crossZ1) <> -1 Then
                                                            ' polygon is ByRef, so this write changes the
                                                            ' caller's structure as well as the copy later
                                                            ' placed in result.
                                                            polygon.Solids(leftSolid).Points(1).x = crossX1
                                                            polygon.Solids(leftSolid).Points(1).y = crossY1
                                                            polygon.Solids(leftSolid).Points(1).z = crossZ1
                                                        End If

                                                        ' The partner's solids are addressed with the
                                                        ' leftSolid/rightSolid indices found for this
                                                        ' member. The partner must therefore have the same
                                                        ' solid order and the same two-point or eight-vertex
                                                        ' shape in those rows.
                                                        If partnerIndex > 0 Then
                                                            ' The partner's line comes from its own stored row,
                                                            ' but at the member's leftSolid index.
                                                            Dim partnerX1 As Double = partnerX(leftSolid, 1)
                                                            Dim partnerY1 As Double = partnerY(leftSolid, 1)
                                                            Dim partnerZ1 As Double = partnerZ(leftSolid, 1)
                                                            Dim partnerX2 As Double = partnerX(leftSolid, 2)
                                                            Dim partnerY2 As Double = partnerY(leftSolid, 2)
                                                            Dim partnerZ2 As Double = partnerZ(leftSolid, 2)

                                                            If CoordTool.CalcCrossLinePlane(partnerX1, partnerY1, partnerZ1, partnerX2, partnerY2, partnerZ2,
                                                                                     planeA, planeB, planeC, planeD, crossX1, crossY1, crossZ1) <> -1 Then
                                                                ' Only the partner working structure changes. The
                                                                ' partner's record in PolygonArray is not written
                                                                ' here.
                                                                partner.Solids(leftSolid).Points(1).x = crossX1
                                                                partner.Solids(leftSolid).Points(1).y = crossY1
                                                                partner.Solids(leftSolid).Points(1).z = crossZ1
                                                            End If

                                                        End If
                                                    Else
                                                        ' For an eight-vertex solid the four long edges run
                                                        ' from point pt to point pt+4. Their crossings with
                                                        ' the chosen face replace points 1 to 4, which form
                                                        ' the i-end face. An edge that does not cross keeps
                                                        ' its old point.
                                                        For pt As Integer = 1 To 4
                                                            ' pt and pt + 4 are the two ends of one long edge.
                                                            ' For example, pt = 2 cuts the edge from vertex 2 to
                                                            ' vertex 6.
                                                            Dim lineX1 As Double = ownX(leftSolid, pt)
                                                            Dim lineY1 As Double = ownY(leftSolid, pt)
                                                            Dim lineZ1 As Double = ownZ(leftSolid, pt)
                                                            Dim lineX2 As Double = ownX(leftSolid, pt + 4)
                                                            Dim lineY2 As Double = ownY(leftSolid, pt + 4)
                                                            Dim lineZ2 As Double = ownZ(leftSolid, pt + 4)

                                                            If CoordTool.CalcCrossLinePlane(lineX1, lineY1, lineZ1, lineX2, lineY2, lineZ2,
                                                                                          planeA, planeB, planeC, planeD, crossX2, crossY2, crossZ2) <> -1 Then
                                                                ' Each moved vertex keeps its slot number, so the
                                                                ' solid's vertex order is unchanged.
                                                                polygon.Solids(leftSolid).Points(pt).x = crossX2
                                                                polygon.Solids(leftSolid).Points(pt).y = crossY2
                                                                polygon.Solids(leftSolid).Points(pt).z = crossZ2
                                                            End If

                                                        Next pt

                                                        ' The partner's four edges are cut against the same
                                                        ' plane, so both solids end on the same face.
                                                        If partnerIndex > 0 Then
                                                            For pt As Integer = 1 To 4

                                                                ' Vertices come from the partner's stored rows, read
                                                                ' before any of its points are moved.
                                                                Dim lineX1 As Double = partnerX(leftSolid, pt)
                                                                Dim lineY1 As Double = partnerY(leftSolid, pt)
                                                                Dim lineZ1 As Double = partnerZ(leftSolid, pt)
                                                                Dim lineX2 As Double = partnerX(leftSolid, pt + 4)
                                                                Dim lineY2 As Double = partnerY(leftSolid, pt + 4)
                                                                Dim lineZ2 As Double = partnerZ(leftSolid, pt + 4)

                                                                If CoordTool.CalcCrossLinePlane(lineX1, lineY1, lineZ1, lineX2, lineY2, lineZ2,
                                                                                              planeA, planeB, planeC, planeD, crossX3, crossY3, crossZ3) <> -1 Then
                                                                    ' A partner edge that does not cross keeps its old
                                                                    ' point, as for the member.
                                                                    partner.Solids(leftSolid).Points(pt).x = crossX3
                                                                    partner.Solids(leftSolid).Points(pt).y = crossY3
                                                                    partner.Solids(leftSolid).Points(pt).z = crossZ3
                                                                End If

                                                            Next pt
                                                        End If
                                                    End If
                                                    ' The flag is raised once a nearest face exists,
                                                    ' whether or not each edge cut succeeded. That alone
                                                    ' makes the member go into result.
                                                    flagStart = True
                                                    ' The jump skips the ElseIf branch and goes straight
                                                    ' to the end of this side.
                                                    GoTo NextSide

                                                End If

                                            ElseIf side = 2 AndAlso UBound(endConnects, 1) > 0 Then 'j端で繋がっている部材があるかをチェック

                                                'j端にて接続梁があるとき

                                                If endPartner(memberIndex) < 0 Then '内部で処理しているため使用しない

                                                    ' A negative entry in endPartner for this member
                                                    ' skips its j-end, much like the i-end rule.
                                                    GoTo NextSide '処理は行わない

                                                End If

                                                Dim connectNo As Integer
                                                Dim nearestPlane As New CoordTool.Plane3D
                                                ' Double.MaxValue again marks that nothing has been
                                                ' found. It is reset for this end, so i-end results
                                                ' do not carry over.
                                                Dim nearestDist As Double = Double.MaxValue

                                                For connectNo = 1 To UBound(endConnects, 1) Step 1 '対象梁を検索

                                                    Dim other As Integer
                                                    other = endConnects(connectNo)

                                                    ' A lone j-end beam that is the member's recorded
                                                    ' partner and points back at it by its i-end is
                                                    ' skipped.
                                                    If endPartner(memberIndex) = other And startPartner(other) = memberIndex And UBound(endConnects, 1) = 1 Then
                                                        Continue For
                                                    End If

                                                    ' The same skip applies when the back-reference sits
                                                    ' at the partner beam's j-end.
                                                    If endPartner(memberIndex) = other And endPartner(other) = memberIndex And UBound(endConnects, 1) = 1 Then
                                                        Continue For
                                                    End If

                                                    ' The beam's axis overwrites x1 to z2 as at the
                                                    ' i-end, while startPoint and endPoint keep the
                                                    ' member's axis.
                                                    x1 = Poly3D.AllData.PolygonArray(other).SinSx
                                                    y1 = Poly3D.AllData.PolygonArray(other).SinSy
                                                    z1 = Poly3D.AllData.PolygonArray(other).SinSz
                                                    x2 = Poly3D.AllData.PolygonArray(other).SinEx
                                                    y2 = Poly3D.AllData.PolygonArray(other).SinEy
                                                    z2 = Poly3D.AllData.PolygonArray(other).SinEz

                                                    ' The parallel filter is the same as at the i-end,
                                                    ' including the argument 10.
                                                    If CoordTool.VectorParallelCheck(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, x1, y1, z1, x2, y2, z2, 10) = False Then

                                                        Dim otherX(,) As Double : ReDim otherX(0, 0)
                                                        Dim otherY(,) As Double : ReDim otherY(0, 0)
                                                        Dim otherZ(,) As Double : ReDim otherZ(0, 0)

                                                        Dim otherDirection As Integer
                                                        If Math.Abs(x2 - x1) > Math.Abs(y2 - y1) Then
                                                            otherDirection = 0
                                                        Else
                                                            otherDirection = 1
                                                        End If
                                                        ' Only beams classed in the other plan direction are
                                                        ' kept, as at the i-end.
                                                        If ownDirection <> otherDirection Then
                                                            ' The same plan-only test as for the i-end, against
                                                            ' the member's j-end point.
                                                            If CoordTool.PointPointDist(endPoint.x, endPoint.y, x1, y1) >= CalcSub.Tolerance Then
                                                                If CoordTool.PointPointDist(endPoint.x, endPoint.y, x2, y2) >= CalcSub.Tolerance Then
                                                                    ' The beam's solids are filled freshly for each
                                                                    ' beam, with column 0 as the flag and columns 1 to 8
                                                                    ' as vertices.
                                                                    SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(other), otherX, otherY, otherZ)

                                                                    ExpandBoundingBox(otherX, otherY, otherZ, otherBox)

                                                                    ' Every solid row of the beam from 1 upward supplies
                                                                    ' two candidate faces, the same quads as at the
                                                                    ' i-end.
                                                                    For dp As Integer = 1 To UBound(otherX, 1) Step 1

                                                                        For dq As Integer = 1 To 2 Step 1
                                                                            Dim buf1, buf2, buf3, buf4 As Integer

                                                                            If dq = 1 Then
                                                                                buf1 = 1 : buf2 = 5 : buf3 = 8 : buf4 = 4
                                                                            ElseIf dq = 2 Then
                                                                                buf1 = 2 : buf2 = 6 : buf3 = 7 : buf4 = 3
                                                                            End If
                                                                            Dim box As New CoordTool.BoundingBox3D
                                                                            CoordTool.MinMax3D(New CoordTool.Point3D(otherX(dp, buf1), otherY(dp, buf1), otherZ(dp, buf1)), 0, box)
                                                                            CoordTool.MinMax3D(New CoordTool.Point3D(otherX(dp, buf2), otherY(dp, buf2), otherZ(dp, buf2)), 0, box)
                                                                            CoordTool.MinMax3D(New CoordTool.Point3D(otherX(dp, buf3), otherY(dp, buf3), otherZ(dp, buf3)), 0, box)
                                                                            CoordTool.MinMax3D(New CoordTool.Point3D(otherX(dp, buf4), otherY(dp, buf4), otherZ(dp, buf4)), 0, box)

                                                                            Dim facePlane As New CoordTool.Plane3D(otherX(dp, buf1), otherY(dp, buf1), otherZ(dp, buf1),
                                                                                                       otherX(dp, buf2), otherY(dp, buf2), otherZ(dp, buf2),
                                                                                                       otherX(dp, buf3), otherY(dp, buf3), otherZ(dp, buf3))
                                                                            Dim crossPoint As New CoordTool.Point3D
                                                                            If CoordTool.CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPoint) <> -1 Then
                                                                                ' The crossing must lie within the face's X/Y extent
                                                                                ' widened by 1, with Z left unchecked, exactly as at
                                                                                ' the i-end.
                                                                                If (box.Xmin - 1 <= crossPoint.x And crossPoint.x <= box.Xmax + 1) AndAlso (box.Ymin - 1 <= crossPoint.y And crossPoint.y <= box.Ymax + 1) Then
                                                                                    '端点との距離
                                                                                    Dim dist As Double = CoordTool.PointPointDist3D(startPoint.x, startPoint.y, startPoint.z, crossPoint.x, crossPoint.y, crossPoint.z)
                                                                                    ' Here the distance runs from the member's i-end
                                                                                    ' point, mirroring the i-end. For a member from x =
                                                                                    ' 0 to x = 6000 and beam faces at 5850 and 6150,
                                                                                    ' distances of 5850 and 6150 keep the face at 5850.
                                                                                    ' An equal distance keeps the earlier face.
                                                                                    If dist < nearestDist Then
                                                                                        nearestDist = dist
                                                                                        ' The kept face is rebuilt from its normal and
                                                                                        ' offset, as at the i-end.
                                                                                        nearestPlane = New CoordTool.Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset)
                                                                                    End If

                                                                                End If
                                                                            End If

                                                                        Next dq

                                                                    Next dp

                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                Next connectNo

                                                ' If no face passed, the j-end stays unchanged and
                                                ' flagEnd stays False.
                                                If nearestDist < Double.MaxValue Then
                                                    Dim planeA As Double = nearestPlane.NormalX
                                                    Dim planeB As Double = nearestPlane.NormalY
                                                    Dim planeC As Double = nearestPlane.NormalZ
                                                    Dim planeD As Double = nearestPlane.Offset
                                                    ' The two-point test reads column 0 of the
                                                    ' rightSolid row. That row may differ from the one
                                                    ' cut at the i-end.
                                                    If CInt(ownX(rightSolid, 0)) = -1 Then
                                                        Dim lineX1 As Double = ownX(rightSolid, 1)
                                                        Dim lineY1 As Double = ownY(rightSolid, 1)
                                                        Dim lineZ1 As Double = ownZ(rightSolid, 1)
                                                        Dim lineX2 As Double = ownX(rightSolid, 2)
                                                        Dim lineY2 As Double = ownY(rightSolid, 2)
                                                        Dim lineZ2 As Double = ownZ(rightSolid, 2)

                                                        If CoordTool.CalcCrossLinePlane(lineX1, lineY1, lineZ1, lineX2, lineY2, lineZ2,
                                                                                 planeA, planeB, planeC, planeD, crossX4, crossY4, crossZ4) <> -1 Then
                                                            ' At the j-end the crossing replaces point 2, the
                                                            ' far point of the line, while point 1 keeps its
                                                            ' i-end value.
                                                            polygon.Solids(rightSolid).Points(2).x = crossX4
                                                            polygon.Solids(rightSolid).Points(2).y = crossY4
                                                            polygon.Solids(rightSolid).Points(2).z = crossZ4
                                                        End If

                                                        ' The partner's rightSolid row is cut the same way,
                                                        ' with its point 2 replaced.
                                                        If partnerIndex > 0 Then
                                                            Dim partnerX1 As Double = partnerX(rightSolid, 1)
                                                            Dim partnerY1 As Double = partnerY(rightSolid, 1)
                                                            Dim partnerZ1 As Double = partnerZ(rightSolid, 1)
                                                            Dim partnerX2 As Double = partnerX(rightSolid, 2)
                                                            Dim partnerY2 As Double = partnerY(rightSolid, 2)
                                                            Dim partnerZ2 As Double = partnerZ(rightSolid, 2)

                                                            If CoordTool.CalcCrossLinePlane(partnerX1, partnerY1, partnerZ1, partnerX2, partnerY2, partnerZ2,
                                                                                        planeA, planeB, planeC, planeD, crossX4, crossY4, crossZ4) <> -1 Then

                                                                ' Only the partner working structure is changed
                                                                ' here. It reaches the model through the second
                                                                ' result slot.
                                                                partner.Solids(rightSolid).Points(2).x = crossX4
                                                                partner.Solids(rightSolid).Points(2).y = crossY4
                                                                partner.Solids(rightSolid).Points(2).z = crossZ4
                                                            End If
                                                        End If
                                                    Else
                                                        ' At the j-end the same edges (pt-4 to pt) are cut,
                                                        ' but the crossings replace points 5 to 8, which
                                                        ' form the j-end face. A two-point solid has its
                                                        ' point 2 replaced instead.
                                                        For pt As Integer = 5 To 8
                                                            ' For pt = 5, the edge from vertex 1 to vertex 5 is
                                                            ' cut, and its crossing replaces vertex 5.
                                                            Dim lineX1 As Double = ownX(rightSolid, pt - 4)
                                                            Dim lineY1 As Double = ownY(rightSolid, pt - 4)
                                                            Dim lineZ1 As Double = ownZ(rightSolid, pt - 4)
                                                            Dim lineX2 As Double = ownX(rightSolid, pt)
                                                            Dim lineY2 As Double = ownY(rightSolid, pt)
                                                            Dim lineZ2 As Double = ownZ(rightSolid, pt)

                                                            If CoordTool.CalcCrossLinePlane(lineX1, lineY1, lineZ1, lineX2, lineY2, lineZ2,
                                                                                          planeA, planeB, planeC, planeD, crossX5, crossY5, crossZ5) <> -1 Then
                                                                ' Vertices 1 to 4 of this row are not written here,
                                                                ' so an i-end cut on the same row stays in place.
                                                                polygon.Solids(rightSolid).Points(pt).x = crossX5
                                                                polygon.Solids(rightSolid).Points(pt).y = crossY5
                                                                polygon.Solids(rightSolid).Points(pt).z = crossZ5
                                                            End If

                                                        Next pt
                                                        ' The partner's j-end face is cut against the same
                                                        ' plane as the member's.
                                                        If partnerIndex > 0 Then
                                                            For pt As Integer = 5 To 8

                                                                ' The edge runs from the partner's stored vertex pt
                                                                ' - 4 to vertex pt, read before any partner points
                                                                ' are moved.
                                                                Dim lineX1 As Double = partnerX(rightSolid, pt - 4)
                                                                Dim lineY1 As Double = partnerY(rightSolid, pt - 4)
                                                                Dim lineZ1 As Double = partnerZ(rightSolid, pt - 4)
                                                                Dim lineX2 As Double = partnerX(rightSolid, pt)
                                                                Dim lineY2 As Double = partnerY(rightSolid, pt)
                                                                Dim lineZ2 As Double = partnerZ(rightSolid, pt)

                                                                If CoordTool.CalcCrossLinePlane(lineX1, lineY1, lineZ1, lineX2, lineY2, lineZ2,
                                                                                              planeA, planeB, planeC, planeD, crossX6, crossY6, crossZ6) <> -1 Then
                                                                    ' A partner edge that does not cross keeps its old
                                                                    ' vertex.
                                                                    partner.Solids(rightSolid).Points(pt).x = crossX6
                                                                    partner.Solids(rightSolid).Points(pt).y = crossY6
                                                                    partner.Solids(rightSolid).Points(pt).z = crossZ6
                                                                End If

                                                            Next pt
                                                        End If
                                                    End If
                                                    ' flagEnd is raised on finding a face, whatever the
                                                    ' individual edge cuts returned.
                                                    flagEnd = True
                                                    GoTo NextSide

                                                End If

                                            End If

' Every skip and both finished branches land here, so each side is handled at most once per call.
NextSide:

                                        Next side

                                        ' The member and its partner are added only when at least
                                        ' one end moved. The partner always goes in the slot right
                                        ' after the member.
                                        If flagStart = True Or flagEnd = True Then

                                            ' The member always takes the first free slot. With
                                            ' one end moved and a partner present, count goes 0 →
                                            ' 1 → 2.
                                            count = count + 1
                                            ' This is the copy that is merged. It carries the
                                            ' ByRef changes already made to polygon.
                                            result(count) = SetDataClass.SetPolygonData(polygon) '要素のデータをコピー

                                            If partnerIndex > 0 Then

                                                count = count + 1
                                                ' The partner is added only together with the
                                                ' member, so it never appears in result alone.
                                                result(count) = SetDataClass.SetPolygonData(partner) '要素のデータをコピー

                                            End If

                                        End If

                                    End If
                                End If
                            End If
                        End If
                    End If

                End If

            End If

            ' With count 0 this leaves a one-slot array whose only element, index 0, was never
            ' assigned. It is still passed to the merge below.
            ReDim Preserve result(count)

            ' The merge receives the trimmed array. With count 1 or 2, slot 0 is the one left
            ' unwritten.
            Poly3D.MergePolygonsIntoModel(result)

        End If

        ' The caller gets Nothing when ConnectFlags(5) is off, and otherwise the same array that
        ' was passed to the merge.
        AdjustPolygonEnds = result

    End Function

End Class
End Namespace
