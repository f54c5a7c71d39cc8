' Builds a channel section with lips as five box solids along the segment from startPoint to
' endPoint: upper flange, lower flange, web, upper lip and lower lip, in that order. Each block
' fills one shared point array with a cross-section rectangle at the start node (indices 1–4) and
' the same rectangle at the end node (indices 5–8), sized from BRACS.Shape. Each block then moves
' its eight corners onto end planes through the two nodes, using the normal from KeiVec, and
' AppendSolid adds the plate to solids. displayType selects which placement routine and section
' axis are used.
Option Strict Off
Option Explicit On

Imports GarroLor.CalcSub
Imports GarroLor.CoordTool
Imports GarroLor.FileFormat
Imports GarroLor.FileFormat.Polygon3DArrayxStructure

Namespace App.Geometry
Partial Friend Class SolidBuilder

    '部材の開始節点～終了節点間における部位形状情報の幾何演算を行う
    ' 引数(in) startPoint   : 該当要素の開始節点座標
    '     (in) endPoint     : 該当要素の終了節点座標
    '     (in) yAxis        : 軸断面に於ける直交座標系Y方向単位ベクトル
    '     (in) zAxis        : 軸断面に於ける直交座標系Z方向単位ベクトル
    '     (in) perpVector   : 部材軸と垂直となるベクトル
    '     (in) displayType  : 部位表示パラメータ
    '     (in,out) solids   : 幾何演算後の各3次元形状要素
    Private Shared Sub BuildShapePolygons(ByVal startPoint As Point3D, ByVal endPoint As Point3D, ByVal yAxis As Vector3D, ByVal zAxis As Vector3D, ByVal perpVector As Vector3D, ByVal displayType As Integer,
                          ByRef solids() As Polygon3DSolid)

        ' KeiVec reads both node coordinates and writes nx, ny, nz; this one vector is the normal
        ' of both the start plane and the end plane built below, so the two end faces of every
        ' plate are parallel.
        Dim nx As Double, ny As Double, nz As Double
        KeiVec(startPoint.x, startPoint.y, startPoint.z, endPoint.x, endPoint.y, endPoint.z, nx, ny, nz)                            '外法線ベクトル決定

        ' P2 is split across the first offset and P1 across the second, so the section is centred
        ' on the node; P3 and P4 are used whole.
        Dim halfP1 As Double
        Dim halfP2 As Double
        Dim shapeP3 As Double
        Dim shapeP4 As Double

        ' Example with P1 = 100, P2 = 50, P3 = 20, P4 = 3.2: halfP1 = 50 and halfP2 = 25. The
        ' upper flange spans first offsets -25..25 and second offsets -50..-46.8, and the lower
        ' flange spans 46.8..50. The web spans first -25..-21.8 and second -46.8..46.8. The upper
        ' lip spans first 21.8..25 and second -46.8..-30, and the lower lip spans second 30..46.8.
        ' The plates meet at the flange inner faces without overlapping.
        halfP1 = BRACS.Shape.P1 / 2
        halfP2 = BRACS.Shape.P2 / 2
        shapeP3 = BRACS.Shape.P3
        shapeP4 = BRACS.Shape.P4

        ' Start-node corners go to 1 + 4 * 0 = 1..4 and end-node corners to 1 + 4 * 1 = 5..8. All
        ' five blocks reuse this array, and each block rewrites all eight corners before
        ' projecting and appending, so no corner carries over from the previous plate.
        Dim pts(8) As Point3D
        Dim idx As Integer

        ' Every slot gets a fresh Point3D before its x, y, z fields are passed ByRef as outputs
        ' below.
        For idx = 0 To 8         '節点配列の初期化
            pts(idx) = New Point3D()
        Next idx

        ' Coordinates of the current node, switched between start and end by side in each block.
        Dim baseX As Double
        Dim baseY As Double
        Dim baseZ As Double
        ' side 0 is the start node and side 1 the end node; it picks both the base point and the
        ' slot offset 4 * side.
        Dim side As Integer

        '------------------------------------------
        '(1)上フランジの形状
        For side = 0 To 1

            ' The loop bounds let side be only 0 or 1, so one of the two cases always sets the
            ' base point.
            Select Case side
                Case 0
                    baseX = startPoint.x
                    baseY = startPoint.y
                    baseZ = startPoint.z
                Case 1
                    baseX = endPoint.x
                    baseY = endPoint.y
                    baseZ = endPoint.z
            End Select

            ' Only a displayType of exactly 0 takes the TransformPointOffset branch with zAxis;
            ' any other value uses TransformPointReversed with yAxis. Both routines receive the
            ' base point, the two in-section offsets, the chosen axis and perpVector, and write
            ' the corner into pts.
            If displayType = 0 Then
                ' Upper flange corners go round as (first, second) = (-h2, -h1), (+h2, -h1), (+h2,
                ' -h1 + P4), (-h2, -h1 + P4). Every later block lists its corners in the same
                ' lowest-lowest, highest-lowest, highest-highest, lowest-highest order, and a new
                ' plate should keep it.
                Call TransformPointOffset(baseX, baseY, baseZ, -halfP2, -halfP1, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2, -halfP1, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2, -halfP1 + shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, -halfP2, -halfP1 + shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            Else
                ' The offsets here match the zAxis branch, so the two display modes differ only in
                ' routine and axis, not in plate size.
                Call TransformPointReversed(baseX, baseY, baseZ, -halfP2, -halfP1, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2, -halfP1, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2, -halfP1 + shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, -halfP2, -halfP1 + shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            End If
        Next side

        ' Each plane passes through its own node with the shared normal nx, ny, nz. The last
        ' argument, 0 or 1, matches the side whose corners were placed at that node.
        Call ProjectPointsToPlane(pts, New Plane3D(startPoint.x, startPoint.y, startPoint.z, nx, ny, nz), 0)               '節点位置補正(1)
        Call ProjectPointsToPlane(pts, New Plane3D(endPoint.x, endPoint.y, endPoint.z, nx, ny, nz), 1)                     '節点位置補正(2)
        ' Adds this plate to solids, which is ByRef so the caller's array is updated. This call
        ' must come before the next block overwrites pts.
        Call AppendSolid(pts, solids, 0)                                                                                   '3次元曲面設定
        '(1)上フランジの形状
        '------------------------------------------
        '(2)下フランジの形状
        For side = 0 To 1

            Select Case side
                Case 0
                    baseX = startPoint.x
                    baseY = startPoint.y
                    baseZ = startPoint.z
                Case 1
                    baseX = endPoint.x
                    baseY = endPoint.y
                    baseZ = endPoint.z
            End Select

            If displayType = 0 Then
                ' The lower flange mirrors the upper one in the second offset, spanning halfP1 -
                ' P4 to halfP1, so its outer face lies at +halfP1.
                Call TransformPointOffset(baseX, baseY, baseZ, -halfP2, halfP1 - shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2, halfP1 - shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2, halfP1, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, -halfP2, halfP1, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            Else
                Call TransformPointReversed(baseX, baseY, baseZ, -halfP2, halfP1 - shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2, halfP1 - shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2, halfP1, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, -halfP2, halfP1, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            End If
        Next side

        ' The lower flange gets the same end-plane correction as the upper one; the planes are
        ' rebuilt for each block from unchanged inputs.
        Call ProjectPointsToPlane(pts, New Plane3D(startPoint.x, startPoint.y, startPoint.z, nx, ny, nz), 0)                '節点位置補正
        Call ProjectPointsToPlane(pts, New Plane3D(endPoint.x, endPoint.y, endPoint.z, nx, ny, nz), 1)                      '節点位置補正
        Call AppendSolid(pts, solids, 0)                                                                                    '3次元曲面設定
        '(2)下フランジの形状
        '------------------------------------------
        '(3)ウェブの形状
        For side = 0 To 1

            Select Case side
                Case 0
                    baseX = startPoint.x
                    baseY = startPoint.y
                    baseZ = startPoint.z
                Case 1
                    baseX = endPoint.x
                    baseY = endPoint.y
                    baseZ = endPoint.z
            End Select

            If displayType = 0 Then
                ' The web lies at the negative first-offset edge and is P4 wide. It spans only
                ' between the flange inner faces (-halfP1 + P4 to halfP1 - P4), so it overlaps
                ' neither flange.
                Call TransformPointOffset(baseX, baseY, baseZ, -halfP2, -halfP1 + shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, -halfP2 + shapeP4, -halfP1 + shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, -halfP2 + shapeP4, halfP1 - shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, -halfP2, halfP1 - shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            Else
                Call TransformPointReversed(baseX, baseY, baseZ, -halfP2, -halfP1 + shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, -halfP2 + shapeP4, -halfP1 + shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, -halfP2 + shapeP4, halfP1 - shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, -halfP2, halfP1 - shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            End If
        Next side

        Call ProjectPointsToPlane(pts, New Plane3D(startPoint.x, startPoint.y, startPoint.z, nx, ny, nz), 0)                '節点位置補正
        Call ProjectPointsToPlane(pts, New Plane3D(endPoint.x, endPoint.y, endPoint.z, nx, ny, nz), 1)                      '節点位置補正
        Call AppendSolid(pts, solids, 0)                                                                                    '3次元曲面設定
        '(3)ウェブの形状
        '------------------------------------------
        '(4)上リップの形状
        For side = 0 To 1
            Select Case side
                Case 0
                    baseX = startPoint.x
                    baseY = startPoint.y
                    baseZ = startPoint.z
                Case 1
                    baseX = endPoint.x
                    baseY = endPoint.y
                    baseZ = endPoint.z
            End Select

            If displayType = 0 Then
                ' The upper lip lies at the positive first-offset edge, opposite the web, and is
                ' P4 wide. It runs from the upper flange inner face to -halfP1 + P3, so its reach
                ' from the outer face, flange included, is P3. When P3 equals P4 the lip has zero
                ' height.
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2 - shapeP4, -halfP1 + shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2, -halfP1 + shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2, -halfP1 + shapeP3, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2 - shapeP4, -halfP1 + shapeP3, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            Else
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2 - shapeP4, -halfP1 + shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2, -halfP1 + shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2, -halfP1 + shapeP3, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2 - shapeP4, -halfP1 + shapeP3, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            End If
        Next side

        Call ProjectPointsToPlane(pts, New Plane3D(startPoint.x, startPoint.y, startPoint.z, nx, ny, nz), 0)                '節点位置補正
        Call ProjectPointsToPlane(pts, New Plane3D(endPoint.x, endPoint.y, endPoint.z, nx, ny, nz), 1)                      '節点位置補正
        Call AppendSolid(pts, solids, 0)                                                                                    '3次元曲面設定
        '(4)上リップの形状
        '------------------------------------------
        '(5)下リップの形状
        For side = 0 To 1

            Select Case side
                Case 0
                    baseX = startPoint.x
                    baseY = startPoint.y
                    baseZ = startPoint.z
                Case 1
                    baseX = endPoint.x
                    baseY = endPoint.y
                    baseZ = endPoint.z
            End Select

            If displayType = 0 Then
                ' The lower lip mirrors the upper one, with second offsets from halfP1 - P3 to
                ' halfP1 - P4 and corners in the same winding order.
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2 - shapeP4, halfP1 - shapeP3, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2, halfP1 - shapeP3, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2, halfP1 - shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointOffset(baseX, baseY, baseZ, halfP2 - shapeP4, halfP1 - shapeP4, zAxis.x, zAxis.y, zAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            Else
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2 - shapeP4, halfP1 - shapeP3, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(1 + 4 * side).x, pts(1 + 4 * side).y, pts(1 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2, halfP1 - shapeP3, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(2 + 4 * side).x, pts(2 + 4 * side).y, pts(2 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2, halfP1 - shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(3 + 4 * side).x, pts(3 + 4 * side).y, pts(3 + 4 * side).z)
                Call TransformPointReversed(baseX, baseY, baseZ, halfP2 - shapeP4, halfP1 - shapeP4, yAxis.x, yAxis.y, yAxis.z, perpVector.x, perpVector.y, perpVector.z, pts(4 + 4 * side).x, pts(4 + 4 * side).y, pts(4 + 4 * side).z)
            End If

        Next side

        Call ProjectPointsToPlane(pts, New Plane3D(startPoint.x, startPoint.y, startPoint.z, nx, ny, nz), 0)                '節点位置補正
        Call ProjectPointsToPlane(pts, New Plane3D(endPoint.x, endPoint.y, endPoint.z, nx, ny, nz), 1)                      '節点位置補正
        ' This is the fifth and last AppendSolid; the only output is what has been appended to
        ' solids.
        Call AppendSolid(pts, solids, 0)                                                                                    '3次元曲面設定
        '(5)下リップの形状
        '------------------------------------------
    End Sub

End Class
End Namespace
