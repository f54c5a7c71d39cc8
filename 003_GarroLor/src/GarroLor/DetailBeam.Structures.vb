' Declares the nested data types of DetailBeam and shared geometry helpers that read eight-point
' solids (and PointNum -1 solids) from JobData.PolygonArray. ComputeBeamPlanes turns a solid's
' vertices into six normalized face planes through ComputePlaneThroughPoints, and stores them in a
' BeamHitData. Each plane is oriented so the solid's centroid lies on its non-negative side.
' CheckSegmentCrossing takes that BeamHitData for the same polygon and solid, intersects a segment
' with each face, and uses IsPointInsidePlanes to keep only hits on the solid, so
' ComputeBeamPlanes must run first for the eight-point case. The remaining helpers are a polygon
' search by LineID and HaiRec, a table lookup keyed on diameter, and a search for solid edge
' midpoints farthest from a reference point.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports SCInterfacesForVB
Imports DXFLibraryForVB

Namespace GarroLor
Partial Public Class DetailBeam

    ''' <summary>
    ''' Boundary面の定義
    ''' </summary>
    ''' <remarks></remarks>
    Private Class BeamHitData
        ''' <summary>
        ''' Index i in all four arrays is one face, 0 to 5, numbered as in ComputeBeamPlanes; the
        ''' four entries are a, b, c, d of a*x + b*y + c*z + d, with (a, b, c) normalized by
        ''' ComputePlaneThroughPoints.
        ''' </summary>
        Public PlaneA(5) As Double
        Public PlaneB(5) As Double
        Public PlaneC(5) As Double
        Public PlaneD(5) As Double
    End Class

    ''' <summary>
    ''' 鉄骨数量用検討部材データ
    ''' </summary>
    ''' <remarks></remarks>
    Private Class DetailElement
        Public Kind As Integer              'チャンファー：0　
        Public Thickness As Double          '鉄骨板厚：左面始点基準
        Public TekMark As String
        Public TekFlag As Integer
        Public Angle As Double
        Public PlateFlag As String 'プレートの場合　SP3,SP4,SP6,SP9
        Public PlateType As Integer 'プレートの場合　Ｃ面1　Ｄ面2　Ｆ面3　Ｇ面4　Ｈ面5　Ａ面6
        Public PointNum As Integer
        Public Points() As CoordTool.Point3D
        Public ShukinRec As Integer         '主筋配列要素番号
        Public ShukinPos As Integer        '0:上端筋　1:下端筋　2:側面筋
        Public Det3DRec As Integer '３D部材の配列要素

        ''' <summary>
        ''' Angle, PlateFlag and PlateType are not set here and keep their defaults (0, Nothing, 0);
        ''' Points starts with one element at index 0 and nothing in this class keeps PointNum in
        ''' step with its length.
        ''' </summary>
        Public Sub New()
            Kind = 0
            Thickness = 0
            TekMark = ""
            TekFlag = 0
            PointNum = 0
            ReDim Points(0)
            ShukinRec = 0
            ShukinPos = 0
            Det3DRec = 0
        End Sub
    End Class

    Private Structure RGGKABRxHAITI
        Dim Left As Double
        Dim Depth As Double
        Dim Right As Double
        Dim Up As Double
        Dim LteiF As Integer
        Dim RteiF As Integer
    End Structure

    ''' <summary>
    ''' As a structure this is copied on assignment, but Qmat is an array and therefore a reference,
    ''' so copies share the same matrix; Dim leaves it Nothing until it is allocated.
    ''' </summary>
    Private Structure GTeityakuStructure
        Dim Category As Integer
        Dim Flag As Integer
        Dim SectionType As Integer
        Dim StartX As Double
        Dim StartY As Double
        Dim StartZ As Double
        Dim EndX As Double
        Dim EndY As Double
        Dim EndZ As Double
        Dim Qmat As Double(,)
        Dim ShukinNo As Integer
        Dim Pos As Integer
        Dim VecX As Detail3D.Polygon3DStructure_Dbl
        Dim VecY As Detail3D.Polygon3DStructure_Dbl
        Dim VecZ As Detail3D.Polygon3DStructure_Dbl
        Dim Det3DRec As Integer
    End Structure

    Private Structure TposStructure
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Dim Label As String
        Dim ShukinNo As Integer
    End Structure

    ''' <summary>
    ''' StartPoints, EndPoints and ToriZ are Nothing until allocated, and copies of this structure
    ''' share those arrays rather than duplicating them.
    ''' </summary>
    Private Structure TEIArrayType
        Dim ID As Integer
        Dim Nblock As Integer
        Dim StartPoints As Detail3D.Polygon3DStructure_Dbl()
        Dim EndPoints As Detail3D.Polygon3DStructure_Dbl()
        Dim ToriZ As Integer()
    End Structure

    ''' <summary>
    ''' ８点ソリッドの6面の平面方程式を求める
    ''' </summary>
    ''' <param name="polyIndex">ポリゴンの要素番号</param>
    ''' <param name="solidIndex">ソリッドの要素番号</param>
    ''' <param name="hitData">各面の平面方程式</param>
    ''' <remarks></remarks>
    Private Shared Function ComputeBeamPlanes(ByVal polyIndex As Integer, ByVal solidIndex As Integer, ByRef hitData As BeamHitData) As Boolean

        ' Stays False unless the polygon has solids and the chosen solid has exactly eight points;
        ' hitData is then left untouched.
        Dim result As Boolean = False
        Dim v1 As Integer, v2 As Integer, v3 As Integer
        Dim planeA As Double, planeB As Double, planeC As Double, planeD As Double
        Dim ret As Integer
        If JobData.PolygonArray(polyIndex).SolidNum > 0 Then
            If JobData.PolygonArray(polyIndex).Solids(solidIndex).PointNum = 8 Then

                result = True

                ' The centroid of vertices 1 to 8 (used one-based) is the reference each face
                ' plane is oriented against.
                Dim CP As Detail3D.Polygon3DStructure_Dbl
                CP.X = 0
                CP.Y = 0
                CP.Z = 0
                For i As Integer = 1 To 8
                    CP.X += JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(i).x
                    CP.Y += JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(i).y
                    CP.Z += JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(i).z
                Next i
                CP.X /= 8
                CP.Y /= 8
                CP.Z /= 8

                ' Faces 0 and 5 take three vertices of the 1–4 and 5–8 groups; faces 1–4 pair
                ' vertex k with k+4 and k+1, so k and k+4 are read as ends of a side edge. Vertex
                ' order only matters for the first normal guess, since ComputePlaneThroughPoints
                ' flips it toward the centroid.
                For i As Integer = 0 To 5
                    Select Case i
                        Case 0
                            v1 = 1 : v2 = 2 : v3 = 4
                        Case 1
                            v1 = 1 : v2 = 5 : v3 = 2
                        Case 2
                            v1 = 2 : v2 = 6 : v3 = 3
                        Case 3
                            v1 = 3 : v2 = 7 : v3 = 4
                        Case 4
                            v1 = 4 : v2 = 8 : v3 = 1
                        Case 5
                            v1 = 5 : v2 = 8 : v3 = 6
                    End Select
                    ret = ComputePlaneThroughPoints(polyIndex, solidIndex, v1, v2, v3, CP, planeA, planeB, planeC, planeD)
                    ' On -1 (collinear or coincident vertices, or a failed orientation) this face
                    ' keeps whatever coefficients hitData already held, and result still stays
                    ' True.
                    If ret <> -1 Then
                        hitData.PlaneA(i) = planeA
                        hitData.PlaneB(i) = planeB
                        hitData.PlaneC(i) = planeC
                        hitData.PlaneD(i) = planeD
                    End If
                Next
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns two planes: in the eight-point case, the accepted face nearest the end point and the
    ''' one farthest from it; in the -1 case, two parallel planes. Outputs are written only when a
    ''' branch computes them.
    ''' </summary>
    Private Shared Function CheckSegmentCrossing(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByVal polyIndex As Integer, ByVal solidIndex As Integer, ByVal planes As BeamHitData, ByRef nearA As Double, ByRef nearB As Double, ByRef nearC As Double, ByRef nearD As Double, ByRef farA As Double, ByRef farB As Double, ByRef farC As Double, ByRef farD As Double, Optional range As Double = 300) As Boolean
        Dim result As Boolean = False
        Dim AX As Double, AY As Double, AZ As Double
        Dim BX As Double, BY As Double, BZ As Double
        Dim LL As Double, LL1 As Double, LL2 As Double
        Dim nearDist As Double, farDist As Double
        Dim crossRet As Short
        Dim cpl As Double, cx As Double, cy As Double
        Dim CrsVx As Double, CrsVy As Double, CrsVz As Double
        Dim rMatrix As Double(,)
        Dim chkX As Double, chkY As Double, chkZ As Double, chkX2 As Double, chkY2 As Double, chkZ2 As Double
        Dim x1 As Double, y1 As Double, ptx As Double, pty As Double

        ' PointNum selects the solid kind; any value other than -1 or 8 returns False and leaves
        ' every output untouched.
        Select Case JobData.PolygonArray(polyIndex).Solids(solidIndex).PointNum
            Case -1 'チャンファー
                ' cpl from PointFlag is used as an offset distance. Point 1 is (cx, cy, x1) and
                ' point 2 is (ptx, pty, y1), giving axis D = P2 − P1; despite their names, x1 and
                ' y1 hold z coordinates.
                cpl = JobData.PolygonArray(polyIndex).Solids(solidIndex).PointFlag
                cx = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(1).x
                cy = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(1).y
                x1 = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(1).z
                ptx = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(2).x
                pty = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(2).y
                y1 = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(2).z
                ' CrsV = D × S with S = end − start. Only S enters, so the segment's position
                ' never affects this branch, and range and planes are ignored here.
                CrsVx = (pty - cy) * (endZ - startZ) - (y1 - x1) * (endY - startY)
                CrsVy = (y1 - x1) * (endX - startX) - (ptx - cx) * (endZ - startZ)
                CrsVz = (ptx - cx) * (endY - startY) - (pty - cy) * (endX - startX)
                ' N = CrsV × D is perpendicular to the axis and lies in the plane of D and S; near
                ' and far share N, so the two output planes are parallel.
                nearA = CrsVy * (y1 - x1) - CrsVz * (pty - cy)
                farA = nearA
                nearB = CrsVz * (ptx - cx) - CrsVx * (y1 - x1)
                farB = nearB
                nearC = CrsVx * (pty - cy) - CrsVy * (ptx - cx)
                farC = nearC
                ' A and B are point 1 shifted by +cpl and −cpl along N, so nearD and farD describe
                ' planes cpl on either side of the axis point; both D terms use the near
                ' coefficients, which equal the far ones.
                Call CoordTool.CalcMove3D(cx, cy, x1, 0, 0, 0, nearA, nearB, nearC, cpl, AX, AY, AZ)                            '法線方向に距離cplだけ移動した座標X,Y,Z
                Call CoordTool.CalcMove3D(cx, cy, x1, 0, 0, 0, farA, farB, farC, cpl * -1, BX, BY, BZ)
                nearD = -(AX * nearA + AY * nearB + AZ * nearC) '計算面の方程式のd項
                farD = -(BX * nearA + BY * nearB + BZ * nearC) '計算面の方程式のd項
                '自身の位置に対するUVN座標への座標変換行列rMatrix（）を求める
                ReDim rMatrix(4, 4)
                ' The local frame uses N, CrsV and point 1 as origin; result is True only if both
                ' shifted points lie within cpl of the origin in the frame's first two
                ' coordinates.
                Call CoordTool.CalcUVNMatrix(nearA, nearB, nearC, CrsVx, CrsVy, CrsVz, cx, cy, x1, rMatrix)

                '自面との位置関係の確認
                Call CoordTool.Observation(AX, AY, AZ, rMatrix, chkX, chkY, chkZ)
                Call CoordTool.Observation(BX, BY, BZ, rMatrix, chkX2, chkY2, chkZ2)
                If Math.Sqrt(chkX * chkX + chkY * chkY) <= cpl And Math.Sqrt(chkX2 * chkX2 + chkY2 * chkY2) <= cpl Then result = True
            Case 8 'ソリッドであれば
                ' Double.MinValue is the most negative Double, so the first accepted face replaces
                ' both sentinels.
                nearDist = Double.MaxValue
                farDist = Double.MinValue
                For face As Integer = 0 To 5
                    ' CalcCrossLinePlane writes the intersection into cx, cy, x1 (x1 again a z
                    ' coordinate); LL1 and LL2 are its distances to the start and end points.
                    crossRet = CoordTool.CalcCrossLinePlane(startX, startY, startZ, endX, endY, endZ, planes.PlaneA(face), planes.PlaneB(face), planes.PlaneC(face), planes.PlaneD(face), cx, cy, x1)
                    LL1 = Math.Sqrt((startX - cx) ^ 2 + (startY - cy) ^ 2 + (startZ - x1) ^ 2)
                    LL2 = Math.Sqrt((endX - cx) ^ 2 + (endY - cy) ^ 2 + (endZ - x1) ^ 2)
                    'Boundary面の範囲内か判定
                    If (crossRet = 0 Or crossRet = 1 And (LL1 < range Or LL2 < range)) AndAlso IsPointInsidePlanes(cx, cy, x1, planes, 0) Then
                        ' Distance is measured from the end point. For example, accepted hits 40
                        ' and 160 from the end give near = the 40 face and far = the 160 face; a
                        ' single accepted hit makes near and far the same face.
                        LL = Math.Sqrt((endX - cx) * (endX - cx) + (endY - cy) * (endY - cy) + (endZ - x1) * (endZ - x1))
                        If nearDist > LL Then  '最短距離を求める
                            nearDist = LL
                            nearA = planes.PlaneA(face)
                            nearB = planes.PlaneB(face)
                            nearC = planes.PlaneC(face)
                            nearD = planes.PlaneD(face)
                        End If
                        If farDist < LL Then  '最長距離を求める
                            farDist = LL
                            farA = planes.PlaneA(face)
                            farB = planes.PlaneB(face)
                            farC = planes.PlaneC(face)
                            farD = planes.PlaneD(face)
                        End If
                    End If
                Next face
                ' Both sentinels change together, so this is True exactly when at least one face
                ' was accepted; otherwise the outputs keep their incoming values.
                If (nearDist <> Double.MaxValue And farDist <> Double.MinValue) Then
                    result = True
                End If
            Case Else
                Exit Function
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Bit i of the mask selects face i. A point passes a face when PlanePointDist is not below
    ''' -0.00001, which with ComputeBeamPlanes' orientation is the centroid side.
    ''' </summary>
    Private Shared Function IsPointInsidePlanes(ByVal px As Double, ByVal py As Double, ByVal pz As Double, ByVal planes As BeamHitData, Optional ByVal faceMask As Integer = 0) As Boolean
        Dim result As Boolean = False
        Dim checkMask As Integer
        Dim passed As Integer, JTorukunin As Integer, Ranum As Integer
        ' 0 means all six faces (mask 63). Example: faceMask 5 (binary 101) checks faces 0 and 2;
        ' failing face 2 leaves passed = 1 ≠ 5, so False. Bits above bit 5 are never set in
        ' passed, so such masks always give False.
        If faceMask = 0 Then
            checkMask = 2 ^ 6 - 1 '全部
        Else
            checkMask = faceMask
        End If

        passed = 0
        For JTorukunin = 0 To 5
            Ranum = CInt(2 ^ JTorukunin)
            If (checkMask And Ranum) > 0 Then
                ' The first failing face ends the loop, so later faces are not tested and passed
                ' lacks that bit.
                If CoordTool.PlanePointDist(planes.PlaneA(JTorukunin), planes.PlaneB(JTorukunin), planes.PlaneC(JTorukunin), planes.PlaneD(JTorukunin), px, py, pz) < -0.00001 Then Exit For
                passed = passed Or Ranum
            End If
        Next JTorukunin

        If passed = checkMask Then result = True
        Return result
    End Function

    ''' <summary>
    ''' 梁データの左面の要素番号を返す
    ''' </summary>
    ''' <param name="lineId">構造線ID</param>
    ''' <param name="haiRec">構造線の要素</param>
    ''' <returns>ポリゴンデータの要素番号</returns>
    ''' <remarks></remarks>
    Private Shared Function FindPolygonIndex(ByVal lineId As Integer, ByVal haiRec As Integer) As Integer
        ' 0 doubles as "not found", since index 0 is never compared.
        Dim result As Integer = 0

        For i As Integer = 1 To UBound(JobData.PolygonArray, 1)
            If lineId = JobData.PolygonArray(i).LineID And haiRec = JobData.PolygonArray(i).HaiRec Then
                result = i
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' ソリッドの3点を通る平面の方程式を求める（中心点が裏側になる場合は向きを反転する）
    ''' </summary>
    ''' <param name="polyIndex">ポリゴンの要素番号</param>
    ''' <param name="solidIndex">ソリッドの要素番号</param>
    ''' <param name="idx1">頂点1</param>
    ''' <param name="idx2">頂点2</param>
    ''' <param name="idx3">頂点3</param>
    ''' <param name="centerPoint">ソリッドの中心点</param>
    ''' <returns>0：正常　1：反転　-1：異常</returns>
    ''' <remarks></remarks>
    Private Shared Function ComputePlaneThroughPoints(ByVal polyIndex As Integer, ByVal solidIndex As Integer, ByVal idx1 As Integer, ByVal idx2 As Integer, ByVal idx3 As Integer, ByVal centerPoint As Detail3D.Polygon3DStructure_Dbl, ByRef planeA As Double, ByRef planeB As Double, ByRef planeC As Double, ByRef planeD As Double) As Integer
        Dim rt As Integer = 0
        Dim v1 As Integer, v2 As Integer, v3 As Integer
        v1 = idx1 : v2 = idx2 : v3 = idx3

        Dim bx As Double, by As Double, bz As Double
        Dim cx As Double, cy As Double, cz As Double
        Dim nx As Double, ny As Double, nz As Double
        bx = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v2).x - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).x
        by = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v2).y - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).y
        bz = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v2).z - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).z
        cx = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v3).x - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).x
        cy = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v3).y - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).y
        cz = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v3).z - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).z
        nx = by * cz - bz * cy
        ny = bz * cx - bx * cz
        nz = bx * cy - by * cx

        Dim dd As Double = -(nx * JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).x + ny * JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).y + nz * JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).z) 'd項
        Dim nn As Double = Math.Sqrt(nx * nx + ny * ny + nz * nz)  '正規化のための係数
        ' A near-zero length means the three points are collinear or coincident; the outputs are
        ' then not assigned.
        If Math.Abs(nn) < 0.00001 Then
            rt = -1
        Else
            planeA = nx / nn
            planeB = ny / nn
            planeC = nz / nn
            planeD = dd / nn
        End If

        ' The centre must not lie more than 0.00001 on the negative side of the plane.
        If rt <> -1 Then
            Dim a1 As Double, b1 As Double, c1 As Double, d1 As Double
            Dim px As Double, py As Double, pz As Double
            a1 = planeA : b1 = planeB : c1 = planeC : d1 = planeD : px = centerPoint.X : py = centerPoint.Y : pz = centerPoint.Z
            If CoordTool.PlanePointDist(a1, b1, c1, d1, px, py, pz) < -0.00001 Then
                rt = 1
                ' Swapping the last two vertices reverses the cross product, so the normal flips
                ' while the plane itself stays the same.
                v1 = idx1 : v2 = idx3 : v3 = idx2

                bx = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v2).x - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).x
                by = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v2).y - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).y
                bz = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v2).z - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).z
                cx = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v3).x - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).x
                cy = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v3).y - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).y
                cz = JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v3).z - JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).z
                nx = by * cz - bz * cy
                ny = bz * cx - bx * cz
                nz = bx * cy - by * cx

                dd = -(nx * JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).x + ny * JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).y + nz * JobData.PolygonArray(polyIndex).Solids(solidIndex).Points(v1).z) 'd項
                nn = Math.Sqrt(nx * nx + ny * ny + nz * nz)  '正規化のための係数
                If Math.Abs(nn) < 0.00001 Then
                    rt = -1
                Else
                    planeA = nx / nn
                    planeB = ny / nn
                    planeC = nz / nn
                    planeD = dd / nn
                End If
                a1 = planeA : b1 = planeB : c1 = planeC : d1 = planeD
                ' A second negative result gives -1, although the outputs already hold the flipped
                ' coefficients.
                If CoordTool.PlanePointDist(a1, b1, c1, d1, px, py, pz) < -0.00001 Then
                    rt = -1
                End If
            End If
        End If
        Return rt
    End Function

    ''' <summary>
    ''' 鉄筋径に対応する寸法を返す
    ''' </summary>
    ''' <param name="diameter">鉄筋径</param>
    ''' <remarks></remarks>
    Private Shared Function LookupDimension(ByVal diameter As Integer) As Double
        Dim result As Double = 0
        If Detail3D.IsAborted Then
            ' Any diameter of 16 or less maps to 25. Sizes between listed entries or above 41
            ' (such as 20 or 45) match no case and give 0.
            Select Case diameter
                Case Is <= 16
                    result = 25
                Case 19
                    result = 29
                Case 22
                    result = 33
                Case 25
                    result = 38
                Case 29
                    result = 44
                Case 32
                    result = 48
                Case 35
                    result = 53
                Case 38
                    result = 57
                Case 41
                    result = 62
            End Select
        Else
            result = diameter
        End If
        Return result
    End Function

    ''' <summary>
    ''' 梁の側面位置を求める
    ''' </summary>
    ''' <param name="LD1">梁のポリゴンデータ</param>
    ''' <param name="LLX">左側面下面X座標</param>
    ''' <param name="LLY">左側面下面Ｙ座標</param>
    ''' <param name="LLZ">左側面下面Ｚ座標</param>
    ''' <param name="LRX">右側面下面X座標</param>
    ''' <param name="LRY">右側面下面Ｙ座標</param>
    ''' <param name="LRZ">右側面下面Ｚ座標</param>
    ''' <remarks></remarks>
    Private Shared Sub FindFarthestMidpoints(ByVal LD1 As FileFormat.Polygon3DArrayxStructure, ByRef LLX As Double, ByRef LLY As Double, ByRef LLZ As Double, ByRef LRX As Double, ByRef LRY As Double, ByRef LRZ As Double)
        Dim fx As Double, fy As Double, fz As Double
        Dim bx As Double, by As Double, bz As Double
        Dim SorceX As Double = (LLX + LRX) / 2
        Dim SorceY As Double = (LLY + LRY) / 2
        Dim SorceZ As Double = (LLZ + LRZ) / 2
        ' Starting at 0 means a candidate replaces an output only if it is strictly farther than
        ' the best so far; with SolidNum 0 the inputs come back unchanged.
        Dim AL As Double = 0
        Dim AR As Double = 0
        Dim LL As Double
        For ss As Integer = 1 To LD1.SolidNum
            '下面計算
            fx = (LD1.Solids(ss).Points(3).x + LD1.Solids(ss).Points(4).x) / 2
            fy = (LD1.Solids(ss).Points(3).y + LD1.Solids(ss).Points(4).y) / 2
            fz = (LD1.Solids(ss).Points(3).z + LD1.Solids(ss).Points(4).z) / 2
            LL = CoordTool.PointPointDist3D(fx, fy, fz, SorceX, SorceY, SorceZ)

            If AL < LL Then
                AL = LL
                LLX = fx
                LLY = fy
                LLZ = fz
            End If

            '上面計算
            bx = (LD1.Solids(ss).Points(7).x + LD1.Solids(ss).Points(8).x) / 2
            by = (LD1.Solids(ss).Points(7).y + LD1.Solids(ss).Points(8).y) / 2
            bz = (LD1.Solids(ss).Points(7).z + LD1.Solids(ss).Points(8).z) / 2
            LL = CoordTool.PointPointDist3D(bx, by, bz, SorceX, SorceY, SorceZ)

            If AR < LL Then
                AR = LL
                LRX = bx
                LRY = by
                LRZ = bz
            End If
        Next ss

    End Sub
End Class
End Namespace
