' Builds and adjusts the polygon solids of diaphragm steel members. BuildShapeSolids2 turns a
' member's start and end points into two eight-corner solids, a top flange and a web, sized from
' the C, L or R section settings and optionally cut at the ends. BuildNodeGrids repacks a range of
' solids into per-row X, Y and Z grids: it either copies corners or, for two-point line solids,
' builds a square box around each line. ApplyPinOffsets pulls solids back from their ends by the
' pin gap, and RotateSolidPoints turns multi-point solids about an axis by the configured angle.
' Solids are 1-based: corners 1 to 4 form the start face, 5 to 8 the end face, and a PointNum of
' -1 marks a two-point line solid.
Option Strict Off
Option Explicit On

Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat

Namespace App.Geometry
    Partial Friend Class SectionSolidBuilder

        '*************************************************************************************************
        '機能      : Ｈ型の基本ポリゴンデータ作成（ダイアフラム用）
        '
        '引数      : startPoint   I   座標(I)
        '            endPoint     I   座標(J)
        '            frontVec     I   法線ベクトル(Front)
        '            rightVec     I   法線ベクトル(Right)
        '            upVec        I   法線ベクトル(Up)
        '            direction    I   方向フラグ（0:Ｘ方向、1:Ｙ方向）
        '            shapeKind    I   断面種別（1:C、2:L、3:R）
        '            cutFlag      I   端部カット（1:始端、2:終端）
        '            solids       I/O ポリゴンデータ
        '
        '戻り値    : なし
        '
        '機能説明  : 
        '
        '備考      : なし
        '*************************************************************************************************
        Private Shared Sub BuildShapeSolids2(ByVal startPoint As CoordTool.Point3D, ByVal endPoint As CoordTool.Point3D, ByVal frontVec As CoordTool.Vector3D, ByVal rightVec As CoordTool.Vector3D, ByVal upVec As CoordTool.Vector3D, ByVal direction As Integer, ByVal shapeKind As Integer, ByVal cutFlag As Integer, ByRef solids() As Polygon3DArrayxStructure.Polygon3DSolid)


            Dim upperHalf As Double
            Dim lowerHalf As Double
            Dim leftHalfWidth As Double
            Dim rightHalfWidth As Double
            Dim webThick As Double
            Dim flangeThick As Double
            ' Solid type handed to AppendSolid for both solids: C maps to 2, L to 1 and R to 3.
            Dim TYPE As Integer

            ' Every kind takes its top half-height from the C section, so all three share the same
            ' top edge. L and R extend the bottom by their own height minus the C height. Example:
            ' C height 600 and L height 700 give upperHalf 300 and lowerHalf 400. A shapeKind
            ' outside 1 to 3 leaves every size and TYPE at zero, so both solids collapse onto the
            ' base points.
            Select Case (shapeKind)
                Case 1

                    upperHalf = GirderGroupSettings.CShape.HH / 2
                    lowerHalf = upperHalf
                    leftHalfWidth = GirderGroupSettings.CShape.BB / 2
                    rightHalfWidth = leftHalfWidth
                    webThick = GirderGroupSettings.CShape.TW
                    flangeThick = GirderGroupSettings.CShape.TF

                    TYPE = 2

                Case 2

                    upperHalf = GirderGroupSettings.CShape.HH / 2
                    lowerHalf = upperHalf + (GirderGroupSettings.LShape.HH - GirderGroupSettings.CShape.HH)
                    leftHalfWidth = GirderGroupSettings.LShape.BB / 2
                    rightHalfWidth = GirderGroupSettings.LShape.BB / 2
                    webThick = GirderGroupSettings.LShape.TW
                    flangeThick = GirderGroupSettings.LShape.TF

                    TYPE = 1

                Case 3

                    upperHalf = GirderGroupSettings.CShape.HH / 2
                    lowerHalf = upperHalf + (GirderGroupSettings.RShape.HH - GirderGroupSettings.CShape.HH)
                    leftHalfWidth = GirderGroupSettings.RShape.BB / 2
                    rightHalfWidth = GirderGroupSettings.RShape.BB / 2
                    webThick = GirderGroupSettings.RShape.TW
                    flangeThick = GirderGroupSettings.RShape.TF

                    TYPE = 3
            End Select


            ' Slot 0 is never filled here. Slots 1 to 4 hold the cross-section at the start point
            ' and 5 to 8 the same corners at the end point. Both the flange pass and the web pass
            ' reuse this one array.
            Dim pts() As Point3D = New Point3D(0 To 8) {}
            For idx As Integer = 0 To UBound(pts)
                pts(idx) = New Point3D
            Next

            Dim baseX As Double
            Dim baseY As Double
            Dim baseZ As Double

            ' First pass builds the top flange rectangle, from -leftHalfWidth to rightHalfWidth
            ' across and from upperHalf - flangeThick up to upperHalf. Example: width 300, flange
            ' 20 and upperHalf 300 give corners at ±150 across and 280 and 300 up.
            For side As Integer = 0 To 1

                Select Case (side)
                    Case 0
                        baseX = startPoint.x
                        baseY = startPoint.y
                        baseZ = startPoint.z

                    Case 1

                        baseX = endPoint.x
                        baseY = endPoint.y
                        baseZ = endPoint.z
                End Select

                ' Direction 0 lays the offsets along rightVec and upVec through
                ' TransformPointOffset. Any other value takes the Else branch, which uses frontVec
                ' and TransformPointReversed. Corners run lower-left, lower-right, upper-right,
                ' upper-left, and side*4 shifts that same order into slots 5 to 8.
                If (direction = 0) Then

                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, -leftHalfWidth, upperHalf - flangeThick, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, rightHalfWidth, upperHalf - flangeThick, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, rightHalfWidth, upperHalf, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, -leftHalfWidth, upperHalf, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
                Else

                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, -leftHalfWidth, upperHalf - flangeThick, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, rightHalfWidth, upperHalf - flangeThick, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, rightHalfWidth, upperHalf, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, -leftHalfWidth, upperHalf, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)
                End If

            Next side


            ' Bit 1 of cutFlag flattens the start face onto the plane through startPoint, and bit
            ' 2 flattens the end face onto the plane through endPoint. The start plane is passed
            ' with 0 and the end plane with 1, and cutFlag 3 cuts both. Direction values other
            ' than 0 or 1 get no cut.
            If ((direction = 0)) Then
                'ｘ
                If ((cutFlag And 1) = 1) Then
                    ' Plane3D(1, 0, 0, -x0) is the plane X + D = 0, that is X = x0, here the start
                    ' point's X.
                    CalcSub.ProjectPointsToPlane(pts, New Plane3D(1, 0, 0, -startPoint.x), 0)
                End If

                If ((cutFlag And 2) = 2) Then
                    CalcSub.ProjectPointsToPlane(pts, New Plane3D(1, 0, 0, -endPoint.x), 1)
                End If
            End If

            ' Same cuts for direction 1, using planes of constant Y through the start and end
            ' points.
            If ((direction = 1)) Then
                'ｙ
                If ((cutFlag And 1) = 1) Then
                    CalcSub.ProjectPointsToPlane(pts, New Plane3D(0, 1, 0, -startPoint.y), 0)
                End If

                If ((cutFlag And 2) = 2) Then
                    CalcSub.ProjectPointsToPlane(pts, New Plane3D(0, 1, 0, -endPoint.y), 1)
                End If
            End If


            '戻り用変数に値をセット（上フランジ）
            CalcSub.AppendSolid(pts, solids, TYPE)


            ' Second pass overwrites the same eight slots with the web: ±webThick/2 across, from
            ' -lowerHalf up to the flange underside at upperHalf - flangeThick, so web and flange
            ' meet without overlapping. Example: a web 10 thick with the C figures above spans ±5
            ' across and -300 to 280 up.
            For side As Integer = 0 To 1
                Select Case (side)
                    Case 0
                        baseX = startPoint.x
                        baseY = startPoint.y
                        baseZ = startPoint.z

                    Case 1

                        baseX = endPoint.x
                        baseY = endPoint.y
                        baseZ = endPoint.z
                End Select

                If ((direction = 0)) Then
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, -webThick / 2, -lowerHalf, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, webThick / 2, -lowerHalf, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, webThick / 2, upperHalf - flangeThick, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                    CalcSub.TransformPointOffset(baseX, baseY, baseZ, -webThick / 2, upperHalf - flangeThick, rightVec.x, rightVec.y, rightVec.z, upVec.x, upVec.y, upVec.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)

                Else

                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, -webThick / 2, -lowerHalf, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, pts(1 + side * 4).x, pts(1 + side * 4).y, pts(1 + side * 4).z)
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, webThick / 2, -lowerHalf, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, pts(2 + side * 4).x, pts(2 + side * 4).y, pts(2 + side * 4).z)
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, webThick / 2, upperHalf - flangeThick, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, pts(3 + side * 4).x, pts(3 + side * 4).y, pts(3 + side * 4).z)
                    CalcSub.TransformPointReversed(baseX, baseY, baseZ, -webThick / 2, upperHalf - flangeThick, frontVec.x, frontVec.y, frontVec.z, upVec.x, upVec.y, upVec.z, pts(4 + side * 4).x, pts(4 + side * 4).y, pts(4 + side * 4).z)

                End If

            Next side


            ' The cut must be repeated because the web corners were just recomputed from the uncut
            ' base points.
            If ((direction = 0)) Then
                'Ｘ
                If ((cutFlag And 1) = 1) Then
                    CalcSub.ProjectPointsToPlane(pts, New Plane3D(1, 0, 0, -startPoint.x), 0)
                End If

                If ((cutFlag And 2) = 2) Then
                    CalcSub.ProjectPointsToPlane(pts, New Plane3D(1, 0, 0, -endPoint.x), 1)
                End If
            End If

            If ((direction = 1)) Then
                'Ｙ
                If ((cutFlag And 1) = 1) Then
                    CalcSub.ProjectPointsToPlane(pts, New Plane3D(0, 1, 0, -startPoint.y), 0)
                End If

                If ((cutFlag And 2) = 2) Then
                    CalcSub.ProjectPointsToPlane(pts, New Plane3D(0, 1, 0, -endPoint.y), 1)
                End If
            End If

            '戻り用変数に値をセット（フランジ以外）
            CalcSub.AppendSolid(pts, solids, TYPE)

        End Sub
        '*************************************************************************************************
        '機能      : 鋼殻個別ポリゴンデータ組立（ダイアフラム用）
        '
        '引数      : startIndex  I   V元データ開始位置
        '            endIndex    I   V元データ終了位置
        '            solids()    I   V元データ
        '            gridX       I/O 位置情報（Ｘ）
        '            gridY       I/O 位置情報（Ｙ）
        '            gridZ       I/O 位置情報（Ｚ）
        '            mode        I   モード（""、"P"、"B"）
        '
        '戻り値    : なし
        '
        '機能説明  : 
        '
        '備考      : なし
        '*************************************************************************************************

        Private Shared Sub BuildNodeGrids(ByVal startIndex As Integer, ByVal endIndex As Integer, ByVal solids() As Polygon3DArrayxStructure.Polygon3DSolid, ByRef gridX As Double(,), ByRef gridY As Double(,), ByRef gridZ As Double(,), ByVal mode As String)


            ' Scratch tables indexed by solid and corner. Column 0 carries PointNum in srcX and
            ' PointFlag in srcY, and columns 1 to 8 carry coordinates, so they are sized for at
            ' most eight corners per solid.
            Dim srcX(,) As Double
            Dim srcY(,) As Double
            Dim srcZ(,) As Double

            ReDim srcX(UBound(solids), 8)
            ReDim srcY(UBound(solids), 8)
            ReDim srcZ(UBound(solids), 8)
            Dim stride As Integer
            Dim layerMax As Integer
            Dim rowCount As Integer
            Dim pointCount As Integer
            Dim solidIndex As Integer
            Dim polyIndex As Integer
            Dim pointIndex As Integer
            Dim sourceIndex As Integer

            ' Solid 0 is skipped, matching the 1-based solids used throughout.
            For solidIndex = 1 To UBound(solids)
                srcX(solidIndex, 0) = solids(solidIndex).PointNum
                srcY(solidIndex, 0) = solids(solidIndex).PointFlag
                For pointIndex = 1 To UBound(solids(solidIndex).Points)
                    srcX(solidIndex, pointIndex) = solids(solidIndex).Points(pointIndex).x
                    srcY(solidIndex, pointIndex) = solids(solidIndex).Points(pointIndex).y
                    srcZ(solidIndex, pointIndex) = solids(solidIndex).Points(pointIndex).z
                Next
            Next

            stride = 3
            layerMax = 1

            ' Stride is the number of solids consumed per output row, and layerMax is whether
            ' corners 5 to 8 are copied as well. A mode other than empty, P or B keeps stride 3. A
            ' line solid at startIndex gives stride 2. Otherwise a count divisible by 4 wins over
            ' 3, so 12 solids use stride 4, 9 use 3, and 10 fall back to the default 3.
            If (mode <> "" And mode <> "P" And mode <> "B") Then
                stride = 3
                layerMax = 1
            ElseIf (srcX(startIndex, 0) = -1) Then
                stride = 2
                layerMax = 0
            ElseIf (((endIndex - startIndex + 1) Mod 4) = 0) Then
                stride = 4
                layerMax = 1
            ElseIf (((endIndex - startIndex + 1) Mod 3) = 0) Then
                stride = 3
                layerMax = 1
            End If

            ' rowCount is the quotient rounded up, matching the number of loop passes.
            ' Example: 12 solids at stride 4 give 3 rows, and 5 solids at stride 3 give 2.
            rowCount = (endIndex - startIndex + stride) \ stride
            ' The start solid's PointNum fixes the layout for the whole range, and -1 selects the
            ' line branch.
            pointCount = srcX(startIndex, 0)

            '幅
            Dim offset As Double
            '始点・終点
            Dim p1X, p1Y, p1Z As Double
            Dim p2X, p2Y, p2Z As Double
            '回転点
            Dim rotA1X, rotA1Y, rotA1Z As Double
            Dim rotB1X, rotB1Y, rotB1Z As Double
            Dim perp1X, perp1Y, perp1Z As Double
            Dim rotA2X, rotA2Y, rotA2Z As Double
            Dim rotB2X, rotB2Y, rotB2Z As Double
            Dim perp2X, perp2Y, perp2Z As Double
            '移動点
            Dim plus1X, plus1Y, plus1Z As Double
            Dim minus1X, minus1Y, minus1Z As Double
            Dim plus2X, plus2Y, plus2Z As Double
            Dim minus2X, minus2Y, minus2Z As Double
            '平面
            Dim plane1A, plane1B, plane1C, plane1D As Double
            Dim plane2A, plane2B, plane2C, plane2D As Double
            '結果
            Dim resX, resY, resZ As Double
            Dim row As Integer


            ' Line branch: the two points of each row's solid become two squares of side 2*offset,
            ' one around each end, stored in columns 1-4 and 5-8.
            If (pointCount = -1) Then

                ReDim gridX(rowCount, 8)
                ReDim gridY(rowCount, 8)
                ReDim gridZ(rowCount, 8)

                ' The last row's column 0 receives &H8 in gridX and the start solid's PointFlag in
                ' gridY. That PointFlag is also the half-width used for every square. The loop
                ' writes only columns 1 to 8, so this header is kept.
                gridX(rowCount, 0) = &H8
                gridY(rowCount, 0) = srcY(startIndex, 0)
                offset = gridY(rowCount, 0)
                row = 0

                ' With stride 2 only every other solid is read. For example, startIndex 1 to
                ' endIndex 5 reads solids 1, 3 and 5 into rows 1 to 3.
                For polyIndex = startIndex To endIndex Step stride
                    '
                    row = row + 1
                    ' p1 and p2 are read from the row's own solid.
                    p1X = srcX(polyIndex, 1)
                    p1Y = srcY(polyIndex, 1)
                    p1Z = srcZ(polyIndex, 1)
                    p2X = srcX(polyIndex, 2)
                    p2Y = srcY(polyIndex, 2)
                    p2Z = srcZ(polyIndex, 2)
                    '
                    AxisRotate(p2X, p2Y, p1Z, p1X, p1Y, p1Z - 1000, p1X, p1Y, p1Z + 1000, -90, rotA1X, rotA1Y, rotA1Z)
                    AxisRotate(p2X, p2Y, p1Z, p1X, p1Y, p1Z - 1000, p1X, p1Y, p1Z + 1000, 90, rotB1X, rotB1Y, rotB1Z)
                    AxisRotate(p2X, p2Y, p2Z, rotA1X, rotA1Y, rotA1Z, rotB1X, rotB1Y, rotB1Z, -90, perp1X, perp1Y, perp1Z)
                    CalcMove3D(p1X, p1Y, p1Z, p1X, p1Y, p1Z, perp1X, perp1Y, perp1Z, offset, plus1X, plus1Y, plus1Z)
                    CalcMove3D(p1X, p1Y, p1Z, p1X, p1Y, p1Z, perp1X, perp1Y, perp1Z, -offset, minus1X, minus1Y, minus1Z)
                    ' Same construction around p2, with the rotation signs swapped so that rotA2,
                    ' rotB2 and perp2 point the same way as their p1 counterparts and the two
                    ' squares' corners pair up.
                    AxisRotate(p1X, p1Y, p2Z, p2X, p2Y, p2Z - 1000, p2X, p2Y, p2Z + 1000, 90, rotA2X, rotA2Y, rotA2Z)
                    AxisRotate(p1X, p1Y, p2Z, p2X, p2Y, p2Z - 1000, p2X, p2Y, p2Z + 1000, -90, rotB2X, rotB2Y, rotB2Z)
                    AxisRotate(p1X, p1Y, p1Z, rotA2X, rotA2Y, rotA2Z, rotB2X, rotB2Y, rotB2Z, 90, perp2X, perp2Y, perp2Z)
                    CalcMove3D(p2X, p2Y, p2Z, p2X, p2Y, p2Z, perp2X, perp2Y, perp2Z, offset, plus2X, plus2Y, plus2Z)
                    CalcMove3D(p2X, p2Y, p2Z, p2X, p2Y, p2Z, perp2X, perp2Y, perp2Z, -offset, minus2X, minus2Y, minus2Z)

                    '始点　上　左上　右上　右上　左上　左下　右下　右下　左下　終点

                    CalcMove3D(minus1X, minus1Y, minus1Z, rotB1X, rotB1Y, rotB1Z, rotA1X, rotA1Y, rotA1Z, offset, resX, resY, resZ)
                    gridX(row, 1) = resX
                    gridY(row, 1) = resY
                    gridZ(row, 1) = resZ

                    CalcMove3D(minus1X, minus1Y, minus1Z, rotA1X, rotA1Y, rotA1Z, rotB1X, rotB1Y, rotB1Z, offset, resX, resY, resZ)
                    gridX(row, 2) = resX
                    gridY(row, 2) = resY
                    gridZ(row, 2) = resZ

                    CalcMove3D(plus1X, plus1Y, plus1Z, rotA1X, rotA1Y, rotA1Z, rotB1X, rotB1Y, rotB1Z, offset, resX, resY, resZ)
                    gridX(row, 3) = resX
                    gridY(row, 3) = resY
                    gridZ(row, 3) = resZ

                    CalcMove3D(plus1X, plus1Y, plus1Z, rotB1X, rotB1Y, rotB1Z, rotA1X, rotA1Y, rotA1Z, offset, resX, resY, resZ)
                    gridX(row, 4) = resX
                    gridY(row, 4) = resY
                    gridZ(row, 4) = resZ

                    ' The p2 square repeats the p1 order, so column k and column k+4 are the two
                    ' ends of one long edge.
                    CalcMove3D(minus2X, minus2Y, minus2Z, rotB2X, rotB2Y, rotB2Z, rotA2X, rotA2Y, rotA2Z, offset, resX, resY, resZ)
                    gridX(row, 5) = resX
                    gridY(row, 5) = resY
                    gridZ(row, 5) = resZ

                    CalcMove3D(minus2X, minus2Y, minus2Z, rotA2X, rotA2Y, rotA2Z, rotB2X, rotB2Y, rotB2Z, offset, resX, resY, resZ)
                    gridX(row, 6) = resX
                    gridY(row, 6) = resY
                    gridZ(row, 6) = resZ

                    CalcMove3D(plus2X, plus2Y, plus2Z, rotA2X, rotA2Y, rotA2Z, rotB2X, rotB2Y, rotB2Z, offset, resX, resY, resZ)
                    gridX(row, 7) = resX
                    gridY(row, 7) = resY
                    gridZ(row, 7) = resZ

                    CalcMove3D(plus2X, plus2Y, plus2Z, rotB2X, rotB2Y, rotB2Z, rotA2X, rotA2Y, rotA2Z, offset, resX, resY, resZ)
                    gridX(row, 8) = resX
                    gridY(row, 8) = resY
                    gridZ(row, 8) = resZ


                    'VZ=0
                    If ((Math.Abs(p1Z - rotA1Z) <= 0.00001) Or (Math.Abs(p1Z - rotB1Z) <= 0.00001)) Then
                        CalcMartinNewell(p1X, p1Y, p1Z + 1000, rotA1X, rotA1Y, rotA1Z, rotB1X, rotB1Y, rotB1Z, plane1A, plane1B, plane1C, plane1D)
                    Else
                        CalcMartinNewell(p1X, p1Y, p1Z, rotA1X, rotA1Y, rotA1Z, rotB1X, rotB1Y, rotB1Z, plane1A, plane1B, plane1C, plane1D)
                    End If

                    ' Same test and vertical plane at the p2 end.
                    If ((Math.Abs(p2Z - rotA2Z) <= 0.00001) Or (Math.Abs(p2Z - rotB2Z) <= 0.00001)) Then
                        CalcMartinNewell(p2X, p2Y, p2Z + 1000, rotA2X, rotA2Y, rotA2Z, rotB2X, rotB2Y, rotB2Z, plane2A, plane2B, plane2C, plane2D)
                    Else
                        CalcMartinNewell(p2X, p2Y, p2Z, rotA2X, rotA2Y, rotA2Z, rotB2X, rotB2Y, rotB2Z, plane2A, plane2B, plane2C, plane2D)
                    End If

                    ' Ⅹ ,        Ｙ ,         Ｚ,        Vx ,        Vy ,            Vz  

                    CalcCrossLinePlane(gridX(row, 1), gridY(row, 1), gridZ(row, 1), gridX(row, 5), gridY(row, 5), gridZ(row, 5), plane1A, plane1B, plane1C, plane1D, resX, resY, resZ)
                    gridX(row, 1) = resX
                    gridY(row, 1) = resY
                    gridZ(row, 1) = resZ

                    CalcCrossLinePlane(gridX(row, 2), gridY(row, 2), gridZ(row, 2), gridX(row, 6), gridY(row, 6), gridZ(row, 6), plane1A, plane1B, plane1C, plane1D, resX, resY, resZ)
                    gridX(row, 2) = resX
                    gridY(row, 2) = resY
                    gridZ(row, 2) = resZ

                    CalcCrossLinePlane(gridX(row, 3), gridY(row, 3), gridZ(row, 3), gridX(row, 7), gridY(row, 7), gridZ(row, 7), plane1A, plane1B, plane1C, plane1D, resX, resY, resZ)
                    gridX(row, 3) = resX
                    gridY(row, 3) = resY
                    gridZ(row, 3) = resZ

                    CalcCrossLinePlane(gridX(row, 4), gridY(row, 4), gridZ(row, 4), gridX(row, 8), gridY(row, 8), gridZ(row, 8), plane1A, plane1B, plane1C, plane1D, resX, resY, resZ)
                    gridX(row, 4) = resX
                    gridY(row, 4) = resY
                    gridZ(row, 4) = resZ

                    ' Corner 1 now lies on the very line it slid along, so using it as the second
                    ' point leaves edge 5→1 unchanged while corner 5 moves onto plane2.
                    CalcCrossLinePlane(gridX(row, 5), gridY(row, 5), gridZ(row, 5), gridX(row, 1), gridY(row, 1), gridZ(row, 1), plane2A, plane2B, plane2C, plane2D, resX, resY, resZ)
                    gridX(row, 5) = resX
                    gridY(row, 5) = resY
                    gridZ(row, 5) = resZ

                    CalcCrossLinePlane(gridX(row, 6), gridY(row, 6), gridZ(row, 6), gridX(row, 2), gridY(row, 2), gridZ(row, 2), plane2A, plane2B, plane2C, plane2D, resX, resY, resZ)
                    gridX(row, 6) = resX
                    gridY(row, 6) = resY
                    gridZ(row, 6) = resZ

                    CalcCrossLinePlane(gridX(row, 7), gridY(row, 7), gridZ(row, 7), gridX(row, 3), gridY(row, 3), gridZ(row, 3), plane2A, plane2B, plane2C, plane2D, resX, resY, resZ)
                    gridX(row, 7) = resX
                    gridY(row, 7) = resY
                    gridZ(row, 7) = resZ

                    CalcCrossLinePlane(gridX(row, 8), gridY(row, 8), gridZ(row, 8), gridX(row, 4), gridY(row, 4), gridZ(row, 4), plane2A, plane2B, plane2C, plane2D, resX, resY, resZ)
                    gridX(row, 8) = resX
                    gridY(row, 8) = resY
                    gridZ(row, 8) = resZ

                Next

            Else

                ' Copy branch: grid width follows the start solid's PointNum, and the last row's
                ' column 0 records that count.
                ReDim gridX(rowCount, pointCount)
                ReDim gridY(rowCount, pointCount)
                ReDim gridZ(rowCount, pointCount)

                gridX(rowCount, 0) = srcX(startIndex, 0)
                row = 0

                For polyIndex = startIndex To endIndex Step stride
                    '
                    row = row + 1
                    '
                    For layer As Integer = 0 To layerMax
                        ' Corners 1-2 come from the row's first solid and 3-4 from the next one,
                        ' and the same split repeats for 5-8 when layerMax is 1. Example: a
                        ' stride-4 row starting at solid 5 takes corners 1, 2, 5, 6 from solid 5
                        ' and 3, 4, 7, 8 from solid 6, while solids 7 and 8 are not read.
                        For pointIndex = 1 To 4

                            If (pointIndex <= 2) Then
                                sourceIndex = polyIndex
                            Else
                                sourceIndex = polyIndex + 1
                            End If

                            'ポイントデータセット

                            gridX(row, pointIndex + (4 * layer)) = srcX(sourceIndex, pointIndex + (4 * layer))
                            gridY(row, pointIndex + (4 * layer)) = srcY(sourceIndex, pointIndex + (4 * layer))
                            gridZ(row, pointIndex + (4 * layer)) = srcZ(sourceIndex, pointIndex + (4 * layer))

                        Next pointIndex
                    Next

                Next

            End If

        End Sub

        ''' <summary>
        ''' Shortens solids in the range at their ends by the pin gap. Mode 0 treats both ends, 1
        ''' only the start and 2 only the end. An end is treated only if its own KobanHatch.Sigu
        ''' flag (S for start, E for end) is 1.
        ''' </summary>
        Private Shared Sub ApplyPinOffsets(ByVal mode As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByRef solids() As Polygon3DArrayxStructure.Polygon3DSolid, ByVal direction As Integer)

            'パラメータのセット

            Dim pinGap As Double = JobData.BuildSettings.Kutai.PinAki

            Dim shift As Double
            '平行方向に移動

            Dim solidIndex As Integer
            Dim pointIndex As Integer
            'ループ用カウンタ

            Dim startX, startY, startZ As Double
            Dim endX, endY, endZ As Double
            Dim movedX, movedY, movedZ As Double
            '座標

            Dim center1X, center1Y, center1Z As Double
            Dim center2X, center2Y, center2Z As Double
            '中心座標

            Dim axisX, axisY, axisZ As Double
            Dim edgeAX, edgeAY, edgeAZ As Double
            Dim edgeBX, edgeBY, edgeBZ As Double
            Dim normalX, normalY, normalZ As Double
            'ベクトル成分

            Dim m1X, m1Y, m1Z As Double
            Dim m2X, m2Y, m2Z As Double
            Dim m3X, m3Y, m3Z As Double
            Dim m4X, m4Y, m4Z As Double
            '移動点

            Dim startPlaneA, startPlaneB, startPlaneC, startPlaneD As Double
            Dim endPlaneA, endPlaneB, endPlaneC, endPlaneD As Double
            '平面

            Dim cornerIndex As Integer
            Dim oppositeIndex As Integer
            Dim crossX, crossY, crossZ As Double

            ' Nothing happens unless at least one of the two end flags is 1.
            If (KobanHatch.Sigu.S <> 1) And (KobanHatch.Sigu.E <> 1) Then
                Exit Sub
            End If


            'ずらし量、方向

            shift = pinGap

            ' Directions 3 and 4 negate the shift. Only line solids feel the sign, because box
            ' solids below use its absolute value.
            If (direction = 3) Or (direction = 4) Then
                shift = -pinGap
            End If

            For solidIndex = startIndex To endIndex

                If (solids(solidIndex).PointNum = -1) Then

                    ' Both endpoints are read before either moves, so the end moves relative to
                    ' the unshifted start. Example: a 1000-long line with gap 20 becomes 960 long
                    ' when both ends apply, while a negative shift lengthens it instead.
                    startX = solids(solidIndex).Points(1).x
                    startY = solids(solidIndex).Points(1).y
                    startZ = solids(solidIndex).Points(1).z
                    endX = solids(solidIndex).Points(2).x
                    endY = solids(solidIndex).Points(2).y
                    endZ = solids(solidIndex).Points(2).z


                    If ((mode = 0 Or mode = 1) And KobanHatch.Sigu.S = 1) Then
                        CalcMove3D(startX, startY, startZ, startX, startY, startZ, endX, endY, endZ, shift, movedX, movedY, movedZ)
                        solids(solidIndex).Points(1).x = movedX
                        solids(solidIndex).Points(1).y = movedY
                        solids(solidIndex).Points(1).z = movedZ
                    End If

                    If ((mode = 0 Or mode = 2) And KobanHatch.Sigu.E = 1) Then
                        CalcMove3D(endX, endY, endZ, endX, endY, endZ, startX, startY, startZ, shift, movedX, movedY, movedZ)
                        solids(solidIndex).Points(2).x = movedX
                        solids(solidIndex).Points(2).y = movedY
                        solids(solidIndex).Points(2).z = movedZ
                    End If

                Else

                    ' Corners are copied to local arrays so the edge intersections can read
                    ' already-updated values before everything is written back.
                    Dim ptX() As Double
                    Dim ptY() As Double
                    Dim ptZ() As Double
                    ReDim ptX(8)
                    ReDim ptY(8)
                    ReDim ptZ(8)
                    For pointIndex = 1 To 8
                        ptX(pointIndex) = solids(solidIndex).Points(pointIndex).x
                        ptY(pointIndex) = solids(solidIndex).Points(pointIndex).y
                        ptZ(pointIndex) = solids(solidIndex).Points(pointIndex).z
                    Next

                    ' Centres of the start face (corners 1-4) and end face (5-8). The vector from
                    ' the first to the second gives the member direction used to orient both face
                    ' normals.
                    center1X = (ptX(1) + ptX(2) + ptX(3) + ptX(4)) / 4
                    center1Y = (ptY(1) + ptY(2) + ptY(3) + ptY(4)) / 4
                    center1Z = (ptZ(1) + ptZ(2) + ptZ(3) + ptZ(4)) / 4

                    center2X = (ptX(5) + ptX(6) + ptX(7) + ptX(8)) / 4
                    center2Y = (ptY(5) + ptY(6) + ptY(7) + ptY(8)) / 4
                    center2Z = (ptZ(5) + ptZ(6) + ptZ(7) + ptZ(8)) / 4

                    KeiVec(center1X, center1Y, center1Z, center2X, center2Y, center2Z, axisX, axisY, axisZ)

                    ' A NaN component ends the whole method at once, so this solid and all later
                    ' ones in the range keep their points.
                    If ((Double.IsNaN(axisX)) Or (Double.IsNaN(axisY)) Or (Double.IsNaN(axisZ))) Then
                        Exit Sub
                    End If

                    'ずらし量、方向

                    KeiVec(ptX(4), ptY(4), ptZ(4), ptX(1), ptY(1), ptZ(1), edgeAX, edgeAY, edgeAZ)
                    KeiVec(ptX(4), ptY(4), ptZ(4), ptX(3), ptY(3), ptZ(3), edgeBX, edgeBY, edgeBZ)
                    KeiGaiseki(edgeAX, edgeAY, edgeAZ, edgeBX, edgeBY, edgeBZ, normalX, normalY, normalZ)

                    If (Math.Sign(normalX) <> Math.Sign(axisX)) Or (Math.Sign(normalY) <> Math.Sign(axisY)) Then
                        normalX = normalX * (-1)
                        normalY = normalY * (-1)
                        normalZ = normalZ * (-1)
                    End If

                    ' Start corners move |shift| along the oriented normal, and the plane fitted
                    ' through the four moved points becomes the start cut plane.
                    CalcMove3D(ptX(1), ptY(1), ptZ(1), 0, 0, 0, normalX, normalY, normalZ, Math.Abs(shift), m1X, m1Y, m1Z)
                    CalcMove3D(ptX(2), ptY(2), ptZ(2), 0, 0, 0, normalX, normalY, normalZ, Math.Abs(shift), m2X, m2Y, m2Z)
                    CalcMove3D(ptX(3), ptY(3), ptZ(3), 0, 0, 0, normalX, normalY, normalZ, Math.Abs(shift), m3X, m3Y, m3Z)
                    CalcMove3D(ptX(4), ptY(4), ptZ(4), 0, 0, 0, normalX, normalY, normalZ, Math.Abs(shift), m4X, m4Y, m4Z)

                    ' CalcMartinNewell4 fits the start plane from all four moved corners.
                    CalcMartinNewell4(m1X, m1Y, m1Z, m2X, m2Y, m2Z, m3X, m3Y, m3Z, m4X, m4Y, m4Z, startPlaneA, startPlaneB, startPlaneC, startPlaneD)

                    KeiVec(ptX(8), ptY(8), ptZ(8), ptX(5), ptY(5), ptZ(5), edgeAX, edgeAY, edgeAZ)
                    KeiVec(ptX(8), ptY(8), ptZ(8), ptX(7), ptY(7), ptZ(7), edgeBX, edgeBY, edgeBZ)
                    KeiGaiseki(edgeAX, edgeAY, edgeAZ, edgeBX, edgeBY, edgeBZ, normalX, normalY, normalZ)

                    If (Math.Sign(normalX) <> Math.Sign(axisX)) Or (Math.Sign(normalY) <> Math.Sign(axisY)) Then
                        normalX = normalX * (-1)
                        normalY = normalY * (-1)
                        normalZ = normalZ * (-1)
                    End If

                    ' The end face passes the normal and origin in swapped order, so its corners
                    ' move against its normal. With both normals aligned to the member direction,
                    ' both cut planes step inward toward each other.
                    CalcMove3D(ptX(5), ptY(5), ptZ(5), normalX, normalY, normalZ, 0, 0, 0, Math.Abs(shift), m1X, m1Y, m1Z)
                    CalcMove3D(ptX(6), ptY(6), ptZ(6), normalX, normalY, normalZ, 0, 0, 0, Math.Abs(shift), m2X, m2Y, m2Z)
                    CalcMove3D(ptX(7), ptY(7), ptZ(7), normalX, normalY, normalZ, 0, 0, 0, Math.Abs(shift), m3X, m3Y, m3Z)
                    CalcMove3D(ptX(8), ptY(8), ptZ(8), normalX, normalY, normalZ, 0, 0, 0, Math.Abs(shift), m4X, m4Y, m4Z)
                    CalcMartinNewell4(m1X, m1Y, m1Z, m2X, m2Y, m2Z, m3X, m3Y, m3Z, m4X, m4Y, m4Z, endPlaneA, endPlaneB, endPlaneC, endPlaneD)

                    ' Corner k and corner k+4 share a long edge. The start corner is replaced by
                    ' where that edge meets the start plane, and the end corner by where it meets
                    ' the end plane. A -1 result from CalcCrossLinePlane leaves the corner where
                    ' it was.
                    For cornerIndex = 1 To 4

                        oppositeIndex = cornerIndex + 4

                        If ((mode = 0 Or mode = 1) And KobanHatch.Sigu.S = 1) Then
                            If (CalcCrossLinePlane(ptX(cornerIndex), ptY(cornerIndex), ptZ(cornerIndex), ptX(oppositeIndex), ptY(oppositeIndex), ptZ(oppositeIndex), startPlaneA, startPlaneB, startPlaneC, startPlaneD, crossX, crossY, crossZ) <> -1) Then
                                ptX(cornerIndex) = crossX
                                ptY(cornerIndex) = crossY
                                ptZ(cornerIndex) = crossZ
                            End If
                        End If

                        If ((mode = 0 Or mode = 2) And KobanHatch.Sigu.E = 1) Then
                            ' A start corner that was already moved still lies on the same edge
                            ' line, so the end intersection comes out the same.
                            If (CalcCrossLinePlane(ptX(cornerIndex), ptY(cornerIndex), ptZ(cornerIndex), ptX(oppositeIndex), ptY(oppositeIndex), ptZ(oppositeIndex), endPlaneA, endPlaneB, endPlaneC, endPlaneD, crossX, crossY, crossZ) <> -1) Then
                                ptX(oppositeIndex) = crossX
                                ptY(oppositeIndex) = crossY
                                ptZ(oppositeIndex) = crossZ
                            End If
                        End If

                    Next

                    ' Results go back into the caller's solid only after all four edges are done.
                    For pointIndex = 1 To 8
                        solids(solidIndex).Points(pointIndex).x = ptX(pointIndex)
                        solids(solidIndex).Points(pointIndex).y = ptY(pointIndex)
                        solids(solidIndex).Points(pointIndex).z = ptZ(pointIndex)
                    Next


                End If

            Next

        End Sub

        '*************************************************************************************************
        '機能      : ポリゴンデータ回転（ダイアフラム用）
        '
        '引数      : axisStart   I   回転軸始点
        '            axisEnd     I   回転軸終点
        '            solids      I/O ポリゴンデータ
        '
        '戻り値    : なし
        '
        '機能説明  : ポリゴンの各点を回転軸周りに設定角度だけ回転する
        '
        '
        '備考      : なし
        '*************************************************************************************************
        Private Shared Sub RotateSolidPoints(ByVal axisStart As Point3D, ByVal axisEnd As Point3D, ByRef solids() As Polygon3DArrayxStructure.Polygon3DSolid)

            ' A zero angle skips all work. Only solids with PointNum above zero are turned, so
            ' line solids (PointNum -1) keep their coordinates, and solid 0 is skipped.
            If (KobanHatch.Angle <> 0) Then

                Dim solidIndex As Integer

                For solidIndex = 1 To UBound(solids)

                    Dim pointIndex As Integer

                    If (solids(solidIndex).PointNum > 0) Then

                        For pointIndex = 1 To solids(solidIndex).PointNum

                            Dim srcPoint As Point3D
                            Dim rotated As Point3D

                            srcPoint = New Point3D(solids(solidIndex).Points(pointIndex).x, solids(solidIndex).Points(pointIndex).y, solids(solidIndex).Points(pointIndex).z)
                            rotated = New Point3D

                            ' Each point is turned by KobanHatch.Angle about the line from
                            ' axisStart to axisEnd. It goes through a separate Point3D, so the
                            ' source coordinates are read before the solid is overwritten.
                            AxisRotate(srcPoint, axisStart, axisEnd, KobanHatch.Angle, rotated)

                            solids(solidIndex).Points(pointIndex).x = rotated.x
                            solids(solidIndex).Points(pointIndex).y = rotated.y
                            solids(solidIndex).Points(pointIndex).z = rotated.z
                        Next
                    End If

                Next

            End If

        End Sub

        '*************************************************************************************************
        '機能      : フレームポリゴンの面数（ダイアフラム用）
        '
        '戻り値    : パターン番号（面数×100＋部材数×10）
        '
        '機能説明  : 
        '
        '備考      : なし
        '*************************************************************************************************
        Private Shared Function GetConnectionCode(ByVal partCount As Integer, ByVal partIndex As Integer, ByVal partKinds() As Integer) As Integer

            ' partKinds is read 1-based for parts 1 to partCount, holding the section kinds 1 to
            ' 3.
            GetConnectionCode = 0

            Dim baseCode As Integer
            Dim faceCount As Integer

            GetConnectionCode = 0

            ' A single part always counts as one face.
            If (partCount = 1) Then
                faceCount = 1
            Else

                Select Case (partKinds(partIndex))
                    Case 1
                        ' For kind 1 with two parts, the first part of a different kind decides:
                        ' kind 2 gives two faces and kind 3 one. If both parts are kind 1,
                        ' faceCount stays 0.
                        If (partCount = 2) Then
                            Dim outWidth As Integer = 0
                            For i As Integer = 1 To partCount
                                If (partKinds(partIndex) <> partKinds(i)) Then
                                    outWidth = partKinds(i)
                                    Exit For
                                End If
                            Next

                            If (outWidth = 2) Then
                                faceCount = 2
                            End If

                            If (outWidth = 3) Then
                                faceCount = 1
                            End If

                        Else
                            ' Kind 1 among three or more parts gives two faces. Kind 2 always
                            ' gives one.
                            faceCount = 2
                        End If
                    Case 2
                        faceCount = 1
                    Case 3
                        ' Kind 3 gives two faces with two parts and three otherwise. A kind
                        ' outside 1 to 3 leaves faceCount at 0.
                        If (partCount = 2) Then
                            faceCount = 2
                        Else
                            faceCount = 3
                        End If
                End Select
            End If

            ' Face count lands in the hundreds and part count in the tens. Three parts at kind 3
            ' give 3*100 + 3*10 = 330, and two parts of kinds 1 and 2 give 2*100 + 2*10 = 220.
            GetConnectionCode = (baseCode * 1000) + (faceCount * 100) + (partCount * 10)

        End Function

        '*************************************************************************************************
        '機能      : 鋼殻部材断面取得（ダイアフラム用）
        '
        '戻り値    : 101 = 標準
        '            102 = B
        '            103 = P
        '機能説明  : 鋼殻部材断面取得（ダイアフラム用）
        '
        '
        '備考      : なし
        '*************************************************************************************************
        Private Shared Function GetShapeCode() As Integer
            GetShapeCode = 0

            '鋼殻部材
            Select Case SCLib4.RemoveSpaces(GirderGroupSettings.CShape.KEI)
                ' KEI is compared after passing through SCLib4.RemoveSpaces. Any value other than
                ' B or P, including empty, yields the standard code 101.
                Case "B"
                    GetShapeCode = 102
                Case "P"
                    GetShapeCode = 103
                Case Else
                    GetShapeCode = 101
            End Select

        End Function
    End Class
End Namespace
