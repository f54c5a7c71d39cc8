' Adjusts one wall panel's solids so that their ends meet the face of a column crossing the panel
' near its start or end, then passes the adjusted panel to Poly3D.MergePolygonsIntoModel.
' BuildSolidPolygons does this only when ConnectFlags(6) is set and index appears in
' targetIndexes. It then looks up the panel's GGhai record, end nodes and section data, reads box
' coordinates for the panel and for each column listed in polygon.Connect, and on each enabled
' side picks the nearest column face that the panel's line crosses. The corners of that side's
' solids are then projected onto the face plane. The shared fields GirderGroupHatch and
' GirderGroupSettings carry the panel's data between helper calls, and each column box lookup is
' wrapped in a save and restore of both.
Option Strict Off
Option Explicit On

Imports System.Math
Imports SCLib4
Imports GarroLor
Imports GarroLor.FileFormat

Namespace App.Geometry
Partial Friend Class PolygonSplitter

    ''' <summary>
    ''' index is both the value searched for in targetIndexes and the position read in startConnect
    ''' and endConnect. polygon is ByRef, so every edit to its Solids reaches the caller. When
    ''' ConnectFlags(6) is off the return value is Nothing. Otherwise it is an array whose slot 0 is
    ''' never written, plus slot 1 when at least one side was joined; a single call stores at most
    ''' one panel.
    ''' </summary>
    Private Shared Function BuildSolidPolygons(ByVal index As Integer, ByRef polygon As GarroLor.FileFormat.Polygon3DArrayxStructure _
        , ByVal targetIndexes() As Integer _
        , ByVal startConnect() As Integer, ByVal endConnect() As Integer) As GarroLor.FileFormat.Polygon3DArrayxStructure()

        ' Filled from slot 1 upward, like the other 1-based arrays in this function. Slot 0 only
        ' keeps its default value.
        Dim result() As GarroLor.FileFormat.Polygon3DArrayxStructure = Nothing
        ' Number of filled slots in result. It can only reach 1, because the one panel is stored
        ' once at the end.
        Dim count As Integer = 0

        ' Integer node positions returned by GetNodeCoordinates. The two z values choose the
        ' section number passed to SetGGGstaData.
        Dim startIx As Integer
        Dim startIy As Integer
        Dim startIz As Integer
        Dim endIx As Integer
        Dim endIy As Integer
        Dim endIz As Integer
        ' A corner and its partner, used when a reinforced column box is shifted by the pin gap.
        Dim fromNo As Integer
        Dim toNo As Integer
        ' Four corner numbers of the column face being tested. The first three define the plane,
        ' and all four bound the face.
        Dim faceA As Integer
        Dim faceB As Integer
        Dim faceC As Integer
        Dim faceD As Integer
        ' Crossing point written by the scalar CalcCrossLinePlane overload during the projection
        ' steps.
        Dim crossX As Double
        Dim crossY As Double
        Dim crossZ As Double

        ' Every step below depends on this flag, which comes from Poly3D's shared member flags and
        ' not from the panel or its record.
        If Poly3D.MemberFlags.ConnectFlags(6) = True Then '接合部調整

            ' The upper bound is PolygonCount, but this call writes slot 1 at most. The array is
            ' cut down to count before merging.
            ReDim result(Poly3D.PolygonCount)

            ' These two flags first mean "index is a target". They are reset further down and then
            ' record which sides were actually projected.
            Dim startJoined As Boolean = False
            Dim endJoined As Boolean = False

            Dim boxX(,) As Double, boxY(,) As Double, boxZ(,) As Double
            Dim memberMark As String
            Dim startNode As GarroLor.FileFormat.KEINODExStructure
            Dim endNode As GarroLor.FileFormat.KEINODExStructure
            Dim sectionIndex As Integer
            Dim sectionName As String
            Dim sx As Double
            Dim sy As Double
            Dim sz As Double
            Dim ex As Double
            Dim ey As Double
            Dim ez As Double
            Dim startPoint As GarroLor.CoordTool.Point3D
            Dim endPoint As GarroLor.CoordTool.Point3D
            Dim mainAxis As Integer
            Dim otherAxis As Integer
            Dim startSolids() As Integer
            Dim endSolids() As Integer
            Dim startColumns() As Integer
            Dim endColumns() As Integer
            Dim connectIndex As Integer
            Dim connectPart As Integer
            Dim lineId As Integer

            ' Corners per box. The projection loops treat corner n and n+4 as the two ends of one
            ' edge: the start side edits 1..4 and the end side edits 5..8.
            Const CornerCount As Integer = 8

            ' Linear search from slot 1. For example, targetIndexes = {_, 4, 9} with index 9
            ' matches at targetNo 2. Duplicate entries make no difference because the loop exits
            ' on the first match.
            For targetNo As Integer = 1 To UBound(targetIndexes)
                If targetIndexes(targetNo) = index Then
                    startJoined = True
                    endJoined = True
                    Exit For
                End If
            Next
            ' If index is not a target, count stays 0. The array is still shrunk to slot 0 alone
            ' and passed to MergePolygonsIntoModel.
            If startJoined = True AndAlso endJoined = True Then
                '-------------------------------
                '始点終点の節点を取得する
                '-------------------------------
                ReDim boxX(0, 0)
                ' The 1x1 sizes are placeholders. Later reads at (solidIndex, 0..8) depend on the
                ' panel box lookup replacing these arrays with filled ones.
                ReDim boxY(0, 0)
                ReDim boxZ(0, 0)
                ' If no GGhai entry matches, GirderGroupHatch keeps whatever an earlier call left
                ' in it. hatchFound is what stops the node and section work in that case.
                Dim hatchFound As Boolean = False
                ' This takes the first GGhai entry whose GroupId equals polygon.HaiRec, skipping
                ' slot 0. GirderGroupHatch then carries the panel's data through the rest of the
                ' function.
                For hatchNo As Integer = 1 To UBound(Poly3D.AllData.GGhai)
                    If Poly3D.AllData.GGhai(hatchNo).GroupId = polygon.HaiRec Then
                        GirderGroupHatch = SetDataClass.SetGGGhai(Poly3D.AllData.GGhai(hatchNo))
                        hatchFound = True
                        Exit For
                    End If
                Next
                ' The mark with spaces removed is passed to SetGGGstaData together with the
                ' section number.
                memberMark = RemoveSpaces(GirderGroupHatch.Fugo)
                ' This is read before hatchFound is tested, so with no match it comes from the
                ' previous GirderGroupHatch. The combined test on the next line discards that
                ' case.
                startNode = CalcSub.GetPolyNode(GirderGroupHatch.SNodeID)
                ' A node ID of 0 counts as not found, at both ends. Either missing node leaves the
                ' panel out of result.
                If hatchFound AndAlso startNode.ID <> 0 Then
                    endNode = CalcSub.GetPolyNode(GirderGroupHatch.ENodeID)
                    If endNode.ID <> 0 Then
                        ' Both ends must yield coordinates. A failed lookup at either end skips
                        ' all projection, and nothing is added to result.
                        If CalcSub.GetNodeCoordinates(startNode, startIx, startIy, startIz, "", "", "") = True Then
                            If CalcSub.GetNodeCoordinates(endNode, endIx, endIy, endIz, "", "", "") = True Then
                                ' The section number is the smaller z of the two nodes. startIz 3
                                ' and endIz 2 give 2; equal values give that shared value.
                                sectionIndex = startIz
                                If startIz > endIz Then sectionIndex = endIz '断面番号
                                sectionName = ""
                                ' A return of 0 ends the work for this panel, and any nonzero
                                ' value lets it continue. sectionName starts empty for the call to
                                ' fill or use.
                                If SetDataClass.SetGGGstaData(GirderGroupHatch, sectionIndex _
                                                      , memberMark, sectionName) <> 0 Then '断面データ設定

                                    ' The panel's two ends, taken from polygon. startPoint to
                                    ' endPoint is the line that is intersected with column faces
                                    ' below.
                                    sx = polygon.SinSx
                                    sy = polygon.SinSy
                                    sz = polygon.SinSz
                                    ex = polygon.SinEx
                                    ey = polygon.SinEy
                                    ez = polygon.SinEz
                                    startPoint = New GarroLor.CoordTool.Point3D(sx, sy, sz)
                                    endPoint = New GarroLor.CoordTool.Point3D(ex, ey, ez)
                                    ' Axis 0 when the plan run along X is larger than the run
                                    ' along Y, otherwise 1, so ties give 1. For example, (0,0) to
                                    ' (6000,100) gives 0 and (0,0) to (3000,3000) gives 1.
                                    If Abs(ex - sx) > Abs(ey - sy) Then '配置の長軸方向
                                        mainAxis = 0
                                    Else
                                        mainAxis = 1
                                    End If

                                    ' Fills boxX, boxY and boxZ for the panel's own solids. Rows
                                    ' are solids, column 0 holds a marker, and columns 1..8 hold
                                    ' corners; these are the points later cut to the column face.
                                    CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai, polygon _
                                        , boxX, boxY, boxZ) '車体の隙間を含む座標値を取得する

                                    '=============================
                                    'ソリッドの面のある節点番号を取得するコード
                                    '=============================
                                    ReDim startSolids(0)
                                    ' Both lists start with a single unused slot 0, and
                                    ' CollectSolidIndices adds entries from slot 1.
                                    ReDim endSolids(0)
                                    ' Each returned entry is used both as a row of boxX/boxY/boxZ
                                    ' and as an index into polygon.Solids, so the two must line
                                    ' up.
                                    CollectSolidIndices(polygon, startSolids, endSolids)

                                    ' Called with the filled boxes before any end is moved. The
                                    ' projections below write into polygon.Solids after this call,
                                    ' so this call does not overwrite them.
                                    SetDataClass.SetPolygonPoint(polygon, boxX, boxY, boxZ)

                                    '==============================
                                    '始点にある接合部/終点にある接合部を取得する
                                    '==============================
                                    ReDim startColumns(0)
                                    ' Same growth pattern as the solid lists: slot 0 unused, so
                                    ' UBound equals the number of columns found.
                                    ReDim endColumns(0)
                                    ' Only connections whose target polygon has LineID SharID are
                                    ' kept. BUI 1 files the polygon under the start, 2 under the
                                    ' end, and any other BUI value is ignored. Connect is read
                                    ' from slot 1.
                                    For connectNo As Integer = 1 To UBound(polygon.Connect)
                                        connectIndex = polygon.Connect(connectNo).ConnectHaiRec
                                        connectPart = polygon.Connect(connectNo).BUI
                                        ' ConnectHaiRec is used directly as an index into
                                        ' PolygonArray, and later into startConnect and
                                        ' endConnect, so it must be in range for all three.
                                        lineId = Poly3D.AllData.PolygonArray(connectIndex).LineID
                                        If lineId = CadLineID.SharID Then
                                            If connectPart = 1 Then
                                                '始点にある
                                                ReDim Preserve startColumns(UBound(startColumns) + 1)
                                                ' After two start matches a and b, startColumns is
                                                ' {0, a, b}. The same polygon listed twice in
                                                ' Connect is stored twice and tested twice.
                                                startColumns(UBound(startColumns)) = connectIndex
                                            End If
                                            If connectPart = 2 Then
                                                '終点にある
                                                ReDim Preserve endColumns(UBound(endColumns) + 1)
                                                endColumns(UBound(endColumns)) = connectIndex
                                            End If
                                            '接合している柱を取得後、その柱ごとに壁連続を行う必要がある
                                            '（柱の面にソリッドの隅角部と一致するところがある場合、連続する）
                                        End If
                                    Next

                                    ' From here on the flags mean "this side was projected onto a
                                    ' column face". The panel is added to result only if one of
                                    ' them ends True.
                                    startJoined = False
                                    endJoined = False
                                    ' Side 1 is the start and side 2 is the end. A side runs only
                                    ' if its auto flag is nonzero, the DeLengS sign test lets it
                                    ' through, it has listed columns, and its connect entry is not
                                    ' negative.
                                    For side As Integer = 1 To 2
                                        If side = 1 AndAlso GirderGroupHatch.AutoFlagS = 0 Then
                                            Continue For
                                        End If
                                        If side = 2 AndAlso GirderGroupHatch.AutoFlagE = 0 Then
                                            Continue For
                                        End If
                                        ' Both sign tests read DeLengS. Side 1 needs it at 0 or
                                        ' above and side 2 needs it at 0 or below, so only exactly
                                        ' 0 lets both sides run. For example, DeLengS = 150 keeps
                                        ' side 1 and drops side 2.
                                        If side = 1 AndAlso GirderGroupHatch.DeLengS < 0 Then
                                            Continue For
                                        End If
                                        If side = 2 AndAlso GirderGroupHatch.DeLengS > 0 Then
                                            Continue For
                                        End If
                                        ' Declared inside the side loop, so it starts False on
                                        ' each pass and only that side's Sigu value can set it.
                                        Dim reinforced As Boolean = False
                                        ' The distance each column corner is moved when the side
                                        ' is reinforced. It is read from the build settings, not
                                        ' from the panel record.
                                        Dim pinGap As Double = JobData.BuildSettings.Kutai.PinAki '梁の断面は、ここから取得する

                                        ' Sigu.S controls the start side and Sigu.E the end side.
                                        ' Only the value 1 counts as reinforced.
                                        If side = 1 AndAlso GirderGroupHatch.Sigu.S = 1 Then
                                            reinforced = True '補強があるかをフラグに設定
                                        End If
                                        If side = 2 AndAlso GirderGroupHatch.Sigu.E = 1 Then
                                            reinforced = True '補強があるかをフラグに設定
                                        End If

                                        If side = 1 Then
                                            '----------------------------
                                            '始点側接合部と壁を連続する
                                            '----------------------------
                                            If UBound(startColumns) <= 0 Then
                                            Else
                                                ' A negative startConnect(index) skips the start
                                                ' side entirely, even when start columns were found.
                                                If startConnect(index) < 0 Then

                                                Else
                                                    ' Nearest accepted face so far and its distance.
                                                    ' Double.MaxValue means no face has been accepted
                                                    ' yet.
                                                    Dim nearestPlane As GarroLor.CoordTool.Plane3D
                                                    nearestPlane = New GarroLor.CoordTool.Plane3D
                                                    Dim nearestDist As Double = Double.MaxValue
                                                    ' Every start column is tested, and every box row
                                                    ' and face of each column is scanned. A column is
                                                    ' dropped if it is a back-linked partner, parallel,
                                                    ' on the panel's main axis, or touching the panel
                                                    ' start in plan.
                                                    For columnNo As Integer = 1 To UBound(startColumns)
                                                        ' And evaluates both operands, so startConnect must
                                                        ' be indexable by every column number even when the
                                                        ' first test fails. Together with the next test,
                                                        ' this drops the column named by startConnect(index)
                                                        ' when that column's start or end entry points back
                                                        ' to index.
                                                        If startConnect(index) = startColumns(columnNo) And startConnect(startColumns(columnNo)) = index Then
                                                            Continue For
                                                        End If
                                                        If startConnect(index) = startColumns(columnNo) And endConnect(startColumns(columnNo)) = index Then
                                                            Continue For
                                                        End If

                                                        '対象の柱の始点終点を取得する
                                                        sx = Poly3D.AllData.PolygonArray(startColumns(columnNo)).SinSx
                                                        ' From here sx..ez are reused for the column's own
                                                        ' ends; the panel's ends stay in startPoint and
                                                        ' endPoint.
                                                        sy = Poly3D.AllData.PolygonArray(startColumns(columnNo)).SinSy
                                                        sz = Poly3D.AllData.PolygonArray(startColumns(columnNo)).SinSz
                                                        ex = Poly3D.AllData.PolygonArray(startColumns(columnNo)).SinEx
                                                        ey = Poly3D.AllData.PolygonArray(startColumns(columnNo)).SinEy
                                                        ez = Poly3D.AllData.PolygonArray(startColumns(columnNo)).SinEz
                                                        ' Parallel test between the panel line and the
                                                        ' column line, with 10 passed as the call's limit. A
                                                        ' parallel column cannot give a useful crossing
                                                        ' plane, so it is skipped.
                                                        If CoordTool.VectorParallelCheck(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, sx, sy, sz, ex, ey, ez, 10) = True Then
                                                            Continue For '平行
                                                        End If

                                                        ' Same axis rule as for the panel: a column is on
                                                        ' axis 0 only if its X run is larger than its Y run.
                                                        If Abs(ex - sx) > Abs(ey - sy) Then '配置の長軸方向
                                                            otherAxis = 0
                                                        Else
                                                            otherAxis = 1
                                                        End If
                                                        ' A column on the same main axis as the panel is
                                                        ' skipped, so only crossing members remain. For
                                                        ' example, a panel on axis 0 only accepts columns on
                                                        ' axis 1.
                                                        If mainAxis = otherAxis Then
                                                            Continue For '向きは反対でなければならない
                                                        End If
                                                        ' Distances here are in plan only, so z is ignored.
                                                        ' A column whose start or end lies within
                                                        ' CalcSub.Tolerance of the panel start is skipped.
                                                        If CoordTool.PointPointDist(startPoint.x, startPoint.y, sx, sy) <= CalcSub.Tolerance Then
                                                            Continue For  '始点終点が一致していないと交差位置がないから
                                                        End If
                                                        If CoordTool.PointPointDist(startPoint.x, startPoint.y, ex, ey) <= CalcSub.Tolerance Then
                                                            Continue For
                                                        End If
                                                        '配置済み柱の範囲を取得する
                                                        Dim savedHai As GarroLor.FileFormat.GGGHAIxStructure
                                                        ' GetShariBoxCoordinate is about to run on another
                                                        ' polygon. Both shared fields are copied first and
                                                        ' restored right after, so the panel's record and
                                                        ' settings remain for the rest of the loop.
                                                        savedHai = SetDataClass.SetGGGhai(GirderGroupHatch)
                                                        Dim savedSta As GarroLor.FileFormat.GGGSTAxStructure
                                                        savedSta = SetDataClass.SetGGGsta(GirderGroupSettings)
                                                        ' Placeholders that the column box lookup replaces,
                                                        ' laid out like the panel's boxes with rows from 1
                                                        ' and corners 1..8.
                                                        Dim colX(,) As Double, colY(,) As Double, colZ(,) As Double
                                                        ReDim colX(0, 0)
                                                        ReDim colY(0, 0)
                                                        ReDim colZ(0, 0)
                                                        CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai, Poly3D.AllData.PolygonArray(startColumns(columnNo)) _
                                                                                      , colX, colY, colZ) '車体の隙間を含む座標値を取得する
                                                        ' Restored right after the column lookup, before any
                                                        ' further code reads either field.
                                                        GirderGroupHatch = SetDataClass.SetGGGhai(savedHai)
                                                        GirderGroupSettings = SetDataClass.SetGGGsta(savedSta)
                                                        ' Each box row of the column, from 1. Every row
                                                        ' contributes two candidate faces.
                                                        For boxNo As Integer = 1 To UBound(colX)
                                                            ' With reinforcement, all eight corners of this box
                                                            ' are shifted by pinGap before its faces are built,
                                                            ' so the faces tested are the shifted ones.
                                                            If reinforced = True Then
                                                                Dim corners(CornerCount) As GarroLor.CoordTool.Point3D
                                                                ' Point copies of the unshifted corners. They are
                                                                ' the only input to the shifts below.
                                                                For cornerNo As Integer = 1 To CornerCount
                                                                    corners(cornerNo) = New GarroLor.CoordTool.Point3D(colX(boxNo, cornerNo), colY(boxNo, cornerNo), colZ(boxNo, cornerNo))
                                                                Next
                                                                ' Shifts read only from corners and write only to
                                                                ' movedCorners, so each pair moves from its original
                                                                ' positions and the order of corners does not
                                                                ' matter.
                                                                Dim movedCorners(CornerCount) As GarroLor.CoordTool.Point3D
                                                                For cornerNo As Integer = 1 To CornerCount
                                                                    ' The pairs are fixed: 1-2, 3-4, 5-6 and 7-8. Each
                                                                    ' corner uses the other corner of its pair as toNo.
                                                                    ' For example, corner 6 moves relative to corner 5.
                                                                    Select Case cornerNo
                                                                        Case 1
                                                                            fromNo = 1
                                                                            toNo = 2
                                                                        Case 2
                                                                            fromNo = 2
                                                                            toNo = 1
                                                                        Case 3
                                                                            fromNo = 3
                                                                            toNo = 4
                                                                        Case 4
                                                                            fromNo = 4
                                                                            toNo = 3
                                                                        Case 5
                                                                            fromNo = 5
                                                                            toNo = 6
                                                                        Case 6
                                                                            fromNo = 6
                                                                            toNo = 5
                                                                        Case 7
                                                                            fromNo = 7
                                                                            toNo = 8
                                                                        Case 8
                                                                            fromNo = 8
                                                                            toNo = 7
                                                                    End Select
                                                                    movedCorners(fromNo) = New GarroLor.CoordTool.Point3D
                                                                    ' Each corner is passed as both the first and third
                                                                    ' argument, its partner as the second, and pinGap as
                                                                    ' the amount. The result is stored at the same
                                                                    ' corner number.
                                                                    CoordTool.CalcMove3D(corners(fromNo), corners(toNo), corners(fromNo), pinGap _
                                                                        , movedCorners(fromNo)) '逆方向で桁行始点位置をずらす
                                                                Next
                                                                ' Copied back into colX/colY/colZ so that the faces
                                                                ' below are built from the shifted box.
                                                                For cornerNo As Integer = 1 To CornerCount
                                                                    colX(boxNo, cornerNo) = movedCorners(cornerNo).x
                                                                    colY(boxNo, cornerNo) = movedCorners(cornerNo).y
                                                                    colZ(boxNo, cornerNo) = movedCorners(cornerNo).z
                                                                Next
                                                            End If
                                                            ' Two faces per box: corners 1,5,8,4 and 2,6,7,3.
                                                            ' Each face holds two of the n to n+4 edges (1-5 and
                                                            ' 4-8, or 2-6 and 3-7), so each spans the box from
                                                            ' one end to the other.
                                                            For faceNo As Integer = 1 To 2
                                                                Select Case faceNo
                                                                    Case 1
                                                                        faceA = 1
                                                                        faceB = 5
                                                                        faceC = 8
                                                                        faceD = 4
                                                                    Case 2
                                                                        faceA = 2
                                                                        faceB = 6
                                                                        faceC = 7
                                                                        faceD = 3
                                                                End Select

                                                                '配置済み柱の範囲を取得する
                                                                Dim faceBox As GarroLor.CoordTool.BoundingBox3D
                                                                ' Extent of the face's four corners. Only its X and
                                                                ' Y limits are tested below.
                                                                faceBox = New GarroLor.CoordTool.BoundingBox3D
                                                                CoordTool.MinMax3D(New GarroLor.CoordTool.Point3D(colX(boxNo, faceA), colY(boxNo, faceA), colZ(boxNo, faceA)), 0, faceBox)
                                                                CoordTool.MinMax3D(New GarroLor.CoordTool.Point3D(colX(boxNo, faceB), colY(boxNo, faceB), colZ(boxNo, faceB)), 0, faceBox)
                                                                CoordTool.MinMax3D(New GarroLor.CoordTool.Point3D(colX(boxNo, faceC), colY(boxNo, faceC), colZ(boxNo, faceC)), 0, faceBox)
                                                                CoordTool.MinMax3D(New GarroLor.CoordTool.Point3D(colX(boxNo, faceD), colY(boxNo, faceD), colZ(boxNo, faceD)), 0, faceBox)

                                                                Dim facePlane As GarroLor.CoordTool.Plane3D
                                                                ' The plane passes through the first three face
                                                                ' corners. faceD only widens the extent box.
                                                                facePlane = New GarroLor.CoordTool.Plane3D(colX(boxNo, faceA), colY(boxNo, faceA), colZ(boxNo, faceA) _
                                                                                                   , colX(boxNo, faceB), colY(boxNo, faceB), colZ(boxNo, faceB) _
                                                                                                   , colX(boxNo, faceC), colY(boxNo, faceC), colZ(boxNo, faceC))

                                                                Dim crossPoint As GarroLor.CoordTool.Point3D
                                                                crossPoint = New GarroLor.CoordTool.Point3D
                                                                ' A -1 return means no crossing, and the face is
                                                                ' skipped. Otherwise the crossing must lie inside
                                                                ' the face's XY extent with 1 unit of slack on each
                                                                ' side, and z is not checked. For example, a face
                                                                ' spanning x 100..400 accepts x = 400.8 and rejects
                                                                ' x = 401.5.
                                                                If CoordTool.CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPoint) <> -1 Then
                                                                    If faceBox.Xmin - 1 <= crossPoint.x And crossPoint.x <= faceBox.Xmax + 1 _
                                                                        And faceBox.Ymin - 1 <= crossPoint.y And crossPoint.y <= faceBox.Ymax + 1 Then
                                                                        '面の上にある
                                                                    Else
                                                                        Continue For '面の上にない
                                                                    End If
                                                                Else
                                                                    Continue For  '交差がない
                                                                End If
                                                                Dim distance As Double
                                                                ' The start side ranks crossings by their distance
                                                                ' from the panel end. For a panel from (0,0,0) to
                                                                ' (10000,0,0), crossings at x = 200 and x = -100
                                                                ' give 9800 and 10100, so the face at x = 200 is
                                                                ' kept.
                                                                distance = CoordTool.PointPointDist3D(endPoint.x, endPoint.y, endPoint.z _
                                                                                      , crossPoint.x, crossPoint.y, crossPoint.z) 'パネル終点からの距離
                                                                ' Strict greater-than: when two faces are at the
                                                                ' same distance, the first one met is kept.
                                                                If nearestDist > distance Then
                                                                    nearestDist = distance
                                                                    ' Only the normal and offset are carried over, which
                                                                    ' is all the projection step reads from it.
                                                                    nearestPlane = New GarroLor.CoordTool.Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset) '交差平面を取得
                                                                End If
                                                            Next
                                                        Next
                                                    Next
                                                    ' Reached only if at least one face passed all
                                                    ' tests. Otherwise the start side is left as it is
                                                    ' and startJoined stays False.
                                                    If nearestDist < Double.MaxValue Then
                                                        '------------------------------
                                                        '接続する壁に連続する
                                                        '------------------------------
                                                        Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
                                                        ' The plane is unpacked into the a, b, c, d
                                                        ' coefficients taken by the scalar
                                                        ' CalcCrossLinePlane overload.
                                                        planeA = nearestPlane.NormalX
                                                        planeB = nearestPlane.NormalY
                                                        planeC = nearestPlane.NormalZ
                                                        planeD = nearestPlane.Offset

                                                        ' Each start solid listed by CollectSolidIndices is
                                                        ' cut to the chosen plane, using its row in boxX and
                                                        ' the same index in polygon.Solids.
                                                        For solidNo As Integer = 1 To UBound(startSolids)
                                                            Dim solidIndex As Integer
                                                            solidIndex = startSolids(solidNo)
                                                            ' A marker of -1 in column 0 makes the row a
                                                            ' two-point solid. The segment from corner 1 to
                                                            ' corner 2 is extended to the plane, and only
                                                            ' Points(1) is replaced. Any other marker is treated
                                                            ' as an eight-corner box.
                                                            If CInt(boxX(solidIndex, 0)) = -1 Then
                                                                Dim x1 As Double, y1 As Double, z1 As Double
                                                                Dim x2 As Double, y2 As Double, z2 As Double
                                                                x1 = boxX(solidIndex, 1)
                                                                y1 = boxY(solidIndex, 1)
                                                                z1 = boxZ(solidIndex, 1)
                                                                x2 = boxX(solidIndex, 2)
                                                                y2 = boxY(solidIndex, 2)
                                                                z2 = boxZ(solidIndex, 2)
                                                                ' If the segment's line does not cross the plane (-1
                                                                ' return), Points(1) keeps its previous value.
                                                                If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2 _
                                                                , planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    polygon.Solids(solidIndex).Points(1).x = crossX
                                                                    polygon.Solids(solidIndex).Points(1).y = crossY
                                                                    polygon.Solids(solidIndex).Points(1).z = crossZ
                                                                End If
                                                            Else
                                                                ' For box rows, the line from corner k to corner k+4
                                                                ' (k = 1..4) is cut, and the crossing replaces
                                                                ' Points(k). For example, k = 3 uses corners 3 and
                                                                ' 7.
                                                                For pointNo As Integer = 1 To 4
                                                                    Dim x1 As Double, y1 As Double, z1 As Double
                                                                    Dim x2 As Double, y2 As Double, z2 As Double
                                                                    x1 = boxX(solidIndex, pointNo)
                                                                    y1 = boxY(solidIndex, pointNo)
                                                                    z1 = boxZ(solidIndex, pointNo)
                                                                    x2 = boxX(solidIndex, pointNo + 4)
                                                                    y2 = boxY(solidIndex, pointNo + 4)
                                                                    z2 = boxZ(solidIndex, pointNo + 4)
                                                                    ' Each corner is handled on its own. A missed
                                                                    ' crossing leaves that one corner unchanged while
                                                                    ' the others move.
                                                                    If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2 _
                                                                                            , planeA, planeB, planeC, planeD _
                                                                                            , crossX, crossY, crossZ) <> -1 Then
                                                                        polygon.Solids(solidIndex).Points(pointNo).x = crossX
                                                                        polygon.Solids(solidIndex).Points(pointNo).y = crossY
                                                                        polygon.Solids(solidIndex).Points(pointNo).z = crossZ
                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                        ' The start side was projected, so the panel will be
                                                        ' stored in result even if the end side does
                                                        ' nothing.
                                                        startJoined = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' Mirror of the start side using endColumns and
                                        ' endConnect. It edits corners 5..8, or Points(2) for
                                        ' two-point rows.
                                        If side = 2 Then
                                            '-------------------------------
                                            '終点側接合部と壁を連続する
                                            '-------------------------------
                                            If UBound(endColumns) <= 0 Then
                                            Else
                                                ' A negative endConnect(index) skips the end side
                                                ' entirely, even when end columns were found.
                                                If endConnect(index) < 0 Then
                                                Else
                                                    ' A fresh nearest face and distance for the end
                                                    ' side, independent of anything the start side
                                                    ' found.
                                                    Dim nearestPlane As GarroLor.CoordTool.Plane3D
                                                    nearestPlane = New GarroLor.CoordTool.Plane3D
                                                    Dim nearestDist As Double = Double.MaxValue
                                                    ' Each end column goes through the same filters as
                                                    ' on the start side.
                                                    For columnNo As Integer = 1 To UBound(endColumns)
                                                        ' As on the start side, And evaluates both operands,
                                                        ' so startConnect and endConnect must be indexable
                                                        ' by every end column number.
                                                        If endConnect(index) = endColumns(columnNo) And startConnect(endColumns(columnNo)) = index Then
                                                            Continue For
                                                        End If
                                                        If endConnect(index) = endColumns(columnNo) And endConnect(endColumns(columnNo)) = index Then
                                                            Continue For
                                                        End If

                                                        '対象の柱の始点終点を取得する
                                                        sx = Poly3D.AllData.PolygonArray(endColumns(columnNo)).SinSx
                                                        sy = Poly3D.AllData.PolygonArray(endColumns(columnNo)).SinSy
                                                        sz = Poly3D.AllData.PolygonArray(endColumns(columnNo)).SinSz
                                                        ex = Poly3D.AllData.PolygonArray(endColumns(columnNo)).SinEx
                                                        ey = Poly3D.AllData.PolygonArray(endColumns(columnNo)).SinEy
                                                        ez = Poly3D.AllData.PolygonArray(endColumns(columnNo)).SinEz
                                                        ' The parallel test uses the same panel line and
                                                        ' limit as on the start side.
                                                        If CoordTool.VectorParallelCheck(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, sx, sy, sz, ex, ey, ez, 10) = True Then
                                                            Continue For '平行
                                                        End If

                                                        ' Same axis rule as for the panel. A column on the
                                                        ' panel's main axis is skipped by the test below.
                                                        If Abs(ex - sx) > Abs(ey - sy) Then '配置の長軸方向
                                                            otherAxis = 0
                                                        Else
                                                            otherAxis = 1
                                                        End If
                                                        If mainAxis = otherAxis Then
                                                            Continue For '向きは反対でなければならない
                                                        End If
                                                        ' Here the panel end point is compared in plan with
                                                        ' both ends of the column. A match within
                                                        ' CalcSub.Tolerance skips that column.
                                                        If CoordTool.PointPointDist(endPoint.x, endPoint.y, sx, sy) <= CalcSub.Tolerance Then
                                                            Continue For '始点終点が一致していないと交差位置がないから
                                                        End If
                                                        If CoordTool.PointPointDist(endPoint.x, endPoint.y, ex, ey) <= CalcSub.Tolerance Then
                                                            Continue For
                                                        End If

                                                        '配置済み柱の範囲を取得する
                                                        Dim savedHai As GarroLor.FileFormat.GGGHAIxStructure
                                                        ' Same save and restore as on the start side, around
                                                        ' the column box lookup.
                                                        savedHai = SetDataClass.SetGGGhai(GirderGroupHatch)
                                                        Dim savedSta As GarroLor.FileFormat.GGGSTAxStructure
                                                        savedSta = SetDataClass.SetGGGsta(GirderGroupSettings)
                                                        Dim colX(,) As Double, colY(,) As Double, colZ(,) As Double
                                                        ReDim colX(0, 0)
                                                        ReDim colY(0, 0)
                                                        ReDim colZ(0, 0)
                                                        ' Box lookup for the end column. It is followed at
                                                        ' once by restoring both shared fields.
                                                        CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai, Poly3D.AllData.PolygonArray(endColumns(columnNo)) _
                                                                                      , colX, colY, colZ) '車体の隙間を含む座標値を取得する
                                                        GirderGroupHatch = SetDataClass.SetGGGhai(savedHai)
                                                        GirderGroupSettings = SetDataClass.SetGGGsta(savedSta)
                                                        ' Each box row of the end column, from 1, giving two
                                                        ' candidate faces each.
                                                        For boxNo As Integer = 1 To UBound(colX)
                                                            ' Uses the end side's reinforcement flag from
                                                            ' Sigu.E, with the same pair shifts by pinGap as on
                                                            ' the start side.
                                                            If reinforced = True Then
                                                                Dim corners(CornerCount) As GarroLor.CoordTool.Point3D
                                                                For cornerNo As Integer = 1 To CornerCount
                                                                    corners(cornerNo) = New GarroLor.CoordTool.Point3D(colX(boxNo, cornerNo), colY(boxNo, cornerNo), colZ(boxNo, cornerNo))
                                                                Next
                                                                Dim movedCorners(CornerCount) As GarroLor.CoordTool.Point3D
                                                                For cornerNo As Integer = 1 To CornerCount
                                                                    Select Case cornerNo
                                                                        Case 1
                                                                            fromNo = 1
                                                                            toNo = 2
                                                                        Case 2
                                                                            fromNo = 2
                                                                            toNo = 1
                                                                        Case 3
                                                                            fromNo = 3
                                                                            toNo = 4
                                                                        Case 4
                                                                            fromNo = 4
                                                                            toNo = 3
                                                                        Case 5
                                                                            fromNo = 5
                                                                            toNo = 6
                                                                        Case 6
                                                                            fromNo = 6
                                                                            toNo = 5
                                                                        Case 7
                                                                            fromNo = 7
                                                                            toNo = 8
                                                                        Case 8
                                                                            fromNo = 8
                                                                            toNo = 7
                                                                    End Select
                                                                    movedCorners(fromNo) = New GarroLor.CoordTool.Point3D
                                                                    CoordTool.CalcMove3D(corners(fromNo), corners(toNo), corners(fromNo), pinGap _
                                                                        , movedCorners(fromNo)) '逆方向で桁行始点位置をずらす
                                                                Next
                                                                For cornerNo As Integer = 1 To CornerCount
                                                                    colX(boxNo, cornerNo) = movedCorners(cornerNo).x
                                                                    colY(boxNo, cornerNo) = movedCorners(cornerNo).y
                                                                    colZ(boxNo, cornerNo) = movedCorners(cornerNo).z
                                                                Next
                                                            End If
                                                            ' Same two faces per box as on the start side:
                                                            ' corners 1,5,8,4 and 2,6,7,3.
                                                            For faceNo As Integer = 1 To 2
                                                                Select Case faceNo
                                                                    Case 1
                                                                        faceA = 1
                                                                        faceB = 5
                                                                        faceC = 8
                                                                        faceD = 4
                                                                    Case 2
                                                                        faceA = 2
                                                                        faceB = 6
                                                                        faceC = 7
                                                                        faceD = 3
                                                                End Select

                                                                '配置済み柱の範囲を取得する
                                                                Dim faceBox As GarroLor.CoordTool.BoundingBox3D
                                                                faceBox = New GarroLor.CoordTool.BoundingBox3D
                                                                CoordTool.MinMax3D(New GarroLor.CoordTool.Point3D(colX(boxNo, faceA), colY(boxNo, faceA), colZ(boxNo, faceA)), 0, faceBox)
                                                                CoordTool.MinMax3D(New GarroLor.CoordTool.Point3D(colX(boxNo, faceB), colY(boxNo, faceB), colZ(boxNo, faceB)), 0, faceBox)
                                                                CoordTool.MinMax3D(New GarroLor.CoordTool.Point3D(colX(boxNo, faceC), colY(boxNo, faceC), colZ(boxNo, faceC)), 0, faceBox)
                                                                CoordTool.MinMax3D(New GarroLor.CoordTool.Point3D(colX(boxNo, faceD), colY(boxNo, faceD), colZ(boxNo, faceD)), 0, faceBox)

                                                                Dim facePlane As GarroLor.CoordTool.Plane3D
                                                                facePlane = New GarroLor.CoordTool.Plane3D(colX(boxNo, faceA), colY(boxNo, faceA), colZ(boxNo, faceA) _
                                                                                                   , colX(boxNo, faceB), colY(boxNo, faceB), colZ(boxNo, faceB) _
                                                                                                   , colX(boxNo, faceC), colY(boxNo, faceC), colZ(boxNo, faceC))

                                                                Dim crossPoint As GarroLor.CoordTool.Point3D
                                                                crossPoint = New GarroLor.CoordTool.Point3D
                                                                ' Same acceptance rule: a real crossing inside the
                                                                ' face's XY extent with 1 unit of slack, and no z
                                                                ' test.
                                                                If CoordTool.CalcCrossLinePlane(startPoint, endPoint, facePlane, crossPoint) <> -1 Then
                                                                    If faceBox.Xmin - 1 <= crossPoint.x And crossPoint.x <= faceBox.Xmax + 1 _
                                                                        And faceBox.Ymin - 1 <= crossPoint.y And crossPoint.y <= faceBox.Ymax + 1 Then
                                                                        '面の上にある
                                                                    Else
                                                                        Continue For '面の上にない
                                                                    End If
                                                                Else
                                                                    Continue For  '交差がない
                                                                End If
                                                                Dim distance As Double
                                                                ' The end side ranks crossings by distance from the
                                                                ' panel start. For a panel from (0,0,0) to
                                                                ' (10000,0,0), crossings at x = 9900 and x = 10050
                                                                ' give 9900 and 10050, so x = 9900 is kept.
                                                                distance = CoordTool.PointPointDist3D(startPoint.x, startPoint.y, startPoint.z _
                                                                                      , crossPoint.x, crossPoint.y, crossPoint.z) 'パネル始点からの距離
                                                                ' Strict greater-than again, so on a tie the first
                                                                ' face met wins.
                                                                If nearestDist > distance Then
                                                                    nearestDist = distance
                                                                    nearestPlane = New GarroLor.CoordTool.Plane3D(facePlane.NormalX, facePlane.NormalY, facePlane.NormalZ, facePlane.Offset) '交差平面を取得
                                                                End If
                                                            Next
                                                        Next
                                                    Next
                                                    ' Reached only if some end face passed. Otherwise
                                                    ' endJoined stays False.
                                                    If nearestDist < Double.MaxValue Then
                                                        '------------------------------
                                                        '接続する壁に連続する
                                                        '------------------------------
                                                        Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
                                                        planeA = nearestPlane.NormalX
                                                        planeB = nearestPlane.NormalY
                                                        planeC = nearestPlane.NormalZ
                                                        planeD = nearestPlane.Offset

                                                        ' Each end solid listed by CollectSolidIndices is
                                                        ' cut to the chosen plane.
                                                        For solidNo As Integer = 1 To UBound(endSolids)
                                                            Dim solidIndex As Integer
                                                            solidIndex = endSolids(solidNo)
                                                            ' For two-point rows the same corner 1 to corner 2
                                                            ' segment is cut, but here the crossing replaces
                                                            ' Points(2).
                                                            If CInt(boxX(solidIndex, 0)) = -1 Then
                                                                Dim x1 As Double, y1 As Double, z1 As Double
                                                                Dim x2 As Double, y2 As Double, z2 As Double
                                                                x1 = boxX(solidIndex, 1)
                                                                y1 = boxY(solidIndex, 1)
                                                                z1 = boxZ(solidIndex, 1)
                                                                x2 = boxX(solidIndex, 2)
                                                                y2 = boxY(solidIndex, 2)
                                                                z2 = boxZ(solidIndex, 2)
                                                                If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2 _
                                                                , planeA, planeB, planeC, planeD, crossX, crossY, crossZ) <> -1 Then
                                                                    polygon.Solids(solidIndex).Points(2).x = crossX
                                                                    polygon.Solids(solidIndex).Points(2).y = crossY
                                                                    polygon.Solids(solidIndex).Points(2).z = crossZ
                                                                End If
                                                            Else
                                                                ' For box rows, the line from corner k-4 to corner k
                                                                ' (k = 5..8) is cut, and the crossing replaces
                                                                ' Points(k). For example, k = 6 uses corners 2 and
                                                                ' 6.
                                                                For pointNo As Integer = 5 To CornerCount
                                                                    Dim x1 As Double, y1 As Double, z1 As Double
                                                                    Dim x2 As Double, y2 As Double, z2 As Double
                                                                    x1 = boxX(solidIndex, pointNo - 4)
                                                                    y1 = boxY(solidIndex, pointNo - 4)
                                                                    z1 = boxZ(solidIndex, pointNo - 4)
                                                                    x2 = boxX(solidIndex, pointNo)
                                                                    y2 = boxY(solidIndex, pointNo)
                                                                    z2 = boxZ(solidIndex, pointNo)
                                                                    If CoordTool.CalcCrossLinePlane(x1, y1, z1, x2, y2, z2 _
                                                                                            , planeA, planeB, planeC, planeD _
                                                                                            , crossX, crossY, crossZ) <> -1 Then
                                                                        polygon.Solids(solidIndex).Points(pointNo).x = crossX
                                                                        polygon.Solids(solidIndex).Points(pointNo).y = crossY
                                                                        polygon.Solids(solidIndex).Points(pointNo).z = crossZ
                                                                    End If
                                                                Next
                                                            End If
                                                        Next
                                                        ' The end side was projected, so the panel qualifies
                                                        ' for result.
                                                        endJoined = True
                                                        ' Side 2 is the last pass, so leaving the loop here
                                                        ' skips nothing.
                                                        Exit For
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next

                                    ' One joined side is enough. SetPolygonData is called after
                                    ' all edits, so the stored entry has the cut solids.
                                    If startJoined = True Or endJoined = True Then
                                        count = count + 1
                                        ' This is the only place result is written, always at slot
                                        ' 1, since count goes from 0 to 1.
                                        result(count) = SetDataClass.SetPolygonData(polygon)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Shrinks result to count: slot 0 alone when no side was joined, or slots 0 and 1 when
            ' the panel was stored.
            ReDim Preserve result(count)
            ' Called once ConnectFlags(6) is on, even when count is 0, in which case
            ' MergePolygonsIntoModel receives slot 0 alone.
            Poly3D.MergePolygonsIntoModel(result)
        End If
        ' With ConnectFlags(6) off, result is still Nothing here and MergePolygonsIntoModel has not been
        ' called.
        Return result
    End Function
    ''' <summary>
    ''' Empty body, so a call returns at once and changes nothing.
    ''' </summary>
    Private Shared Sub DoNothing()

    End Sub

End Class
End Namespace
