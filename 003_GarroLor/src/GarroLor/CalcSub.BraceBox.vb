' Builds corner coordinates for the reinforcement pieces of girders and beams, and holds geometry
' helpers for polygon data. BuildBraceSolids reads the shared FileFormat girder settings to choose
' which piece kinds exist. It turns the raw polygon arrays into solids, and hands each piece a
' consecutive run of those solids to SolidBuilder2, keeping one row of nine coordinates per piece.
' GetBraceBoxCoordinate must set FileFormat.BRATH and BRACS before SolidBuilder reads the shape
' code. Arrays are 1-based throughout; index 0 is never a member or a piece.
Option Strict Off
Option Explicit On

Imports SCLib4
Imports App.Geometry

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' Returns one result row per piece kind, rows 1 to Kazu, columns 0 to 8. A memberType other
    ''' than "G" or "B" leaves Kazu at 0, so the results are sized (0, 8) and no row is filled.
    ''' Kanza holds the kind codes at indices 1 to Kazu.
    ''' </summary>
    Private Shared Sub BuildBraceSolids(memberType As String, polyX As Double(,), polyY As Double(,), polyZ As Double(,), ByRef resultX As Double(,), ByRef resultY As Double(,), ByRef resultZ As Double(,))
        '造形な柱・梁・間柱時に初めて取り込みの時に増し打ちを含めて取り込む

        Dim Kanza(0) As Integer
        Dim Kazu As Integer = 0

        If memberType = "G" Then
            '種類 1=ｽﾊﾟﾝ引張り側増し打ち,2=左端部,3=右端部,4=左端増し打ち,5=右端増し打ち
            ReDim Kanza(5)
            Kazu = 1
            Kanza(Kazu) = 1
            '柱ハイテク対応手入力追加
            If FileFormat.GirderGroupHatch.DeLengS > 0 And System.Math.Abs(FileFormat.GirderGroupHatch.DeLengS) < FileFormat.GirderGroupSettings.LeftLengthS Then
                ' A positive DeLengS shorter than LeftLengthS adds only the left piece (kind 4). A
                ' negative one shorter than RightLengthS adds only the right piece (kind 5).
                ' Either way this path stops at two kinds.
                Kazu = Kazu + 1
                Kanza(Kazu) = 4
                ' Zeroes the joint lengths in the shared hatch data, so later readers of
                ' FileFormat see no end joints for this girder.
                FileFormat.GirderGroupHatch.Joint.SL = 0
                FileFormat.GirderGroupHatch.Joint.EL = 0
            ElseIf FileFormat.GirderGroupHatch.DeLengS < 0 And System.Math.Abs(FileFormat.GirderGroupHatch.DeLengS) < FileFormat.GirderGroupSettings.RightLengthS Then
                Kazu = Kazu + 1
                Kanza(Kazu) = 5
                FileFormat.GirderGroupHatch.Joint.SL = 0
                FileFormat.GirderGroupHatch.Joint.EL = 0
            Else
                ' Joint lengths longer than the side settings add end pieces 2 and 3. Together
                ' with kinds 4 and 5 below, Kazu reaches at most 5, which Kanza(5) holds.
                If FileFormat.GirderGroupHatch.Joint.SL > 0 And FileFormat.GirderGroupHatch.Joint.SL > FileFormat.GirderGroupSettings.LeftLengthS Then
                    Kazu = Kazu + 1
                    Kanza(Kazu) = 2
                End If
                If FileFormat.GirderGroupHatch.Joint.EL > 0 And FileFormat.GirderGroupHatch.Joint.EL > FileFormat.GirderGroupSettings.RightLengthS Then
                    Kazu = Kazu + 1
                    Kanza(Kazu) = 3
                End If
                ' Example: DeLengS = 0, LeftLengthS = 300, RightLengthS = 0, SL = 500, EL = 0
                ' gives Kanza = 1, 2, 4 and Kazu = 3. A nonzero DeLengS that fell through to here,
                ' such as 500 with LeftLengthS 300, adds only the side that matches its sign.
                If FileFormat.GirderGroupHatch.DeLengS = 0 Then
                    If FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                        Kazu = Kazu + 1
                        Kanza(Kazu) = 4
                    End If
                    If FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                        Kazu = Kazu + 1
                        Kanza(Kazu) = 5
                    End If
                Else
                    If FileFormat.GirderGroupHatch.DeLengS > 0 And FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                        Kazu = Kazu + 1
                        Kanza(Kazu) = 4
                    End If
                    If FileFormat.GirderGroupHatch.DeLengS < 0 And FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                        Kazu = Kazu + 1
                        Kanza(Kazu) = 5
                    End If
                End If
            End If
        ElseIf memberType = "B" Then
            '種類 1=ｽﾊﾟﾝ引張り側増し打ち,2=左端ハンチ,3=右端ハンチ
            ReDim Kanza(3)
            ' A beam always gets kind 1, plus a haunch for each side with a positive length, so
            ' Kazu is at most 3.
            Kazu = 1
            Kanza(Kazu) = 1
            If FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                Kazu = Kazu + 1
                Kanza(Kazu) = 2
            End If
            If FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                Kazu = Kazu + 1
                Kanza(Kazu) = 3
            End If
        End If

        '壁3次元データに変換
        Dim PolygonArray(UBound(polyX, 1)) As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        ' Column 0 of each row is a header: X gives the point number, Y the opening code, and a
        ' nonzero Z sets PointNot. Columns 1 to 8 are the corners. A header X of -1 reads only
        ' four of them. Row 0 of the inputs is skipped.
        For IX = 1 To UBound(polyX, 1)
            PolygonArray(IX) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid()
            PolygonArray(IX).PointNum = CInt(polyX(IX, 0)) '開始終端点番号
            PolygonArray(IX).PointFlag = polyY(IX, 0) '開口部コード   0=遮蔽物 1～9=開口部
            PolygonArray(IX).PointNot = (polyZ(IX, 0) <> 0) '開口のある開始終端点フラグ()
            Dim LoopC As Integer = 8
            If polyX(IX, 0) = -1 Then
                LoopC = 4
            End If
            ReDim PolygonArray(IX).Points(LoopC)
            For LX = 1 To LoopC
                PolygonArray(IX).Points(LX) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(polyX(IX, LX), polyY(IX, LX), polyZ(IX, LX))
            Next
        Next

        ReDim resultX(Kazu, 8)
        ReDim resultY(Kazu, 8)
        ReDim resultZ(Kazu, 8)

        ' M is the first solid of the next run, and DanM is the first solid of the previous run.
        Dim M As Integer = 1
        Dim DanM As Integer = 0

        For MX = 1 To Kazu
            '造形検索コード設定（使用する造形データのコード）
            Dim KZsyu As String = ""
            ' A center shape coded "DM" falls back to the left shape's code, for G kinds 1 to 3
            ' and for B kind 1.
            If memberType = "G" Then
                Select Case Kanza(MX)  '種類 1=ｽﾊﾟﾝ引張り側増し打ち,2=左端部,3=右端部,4=左端増し打ち,5=右端増し打ち
                    Case 1, 2, 3
                        KZsyu = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
                        If KZsyu = "DM" Then
                            KZsyu = RemoveSpaces(FileFormat.GirderGroupSettings.LShape.KEI)
                        End If
                    Case 4
                        KZsyu = RemoveSpaces(FileFormat.GirderGroupSettings.LShape.KEI)
                    Case 5
                        KZsyu = RemoveSpaces(FileFormat.GirderGroupSettings.RShape.KEI)
                End Select
            ElseIf memberType = "B" Then
                Select Case Kanza(MX) '種類 1=ｽﾊﾟﾝ引張り側増し打ち,2=左端ハンチ,3=右端ハンチ
                    Case 1
                        KZsyu = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
                        If KZsyu = "DM" Then
                            KZsyu = RemoveSpaces(FileFormat.GirderGroupSettings.LShape.KEI)
                        End If
                    Case 2
                        KZsyu = RemoveSpaces(FileFormat.GirderGroupSettings.LShape.KEI)
                    Case 3
                        KZsyu = RemoveSpaces(FileFormat.GirderGroupSettings.RShape.KEI)
                End Select
            End If

            '部材の点数設定
            Dim PointNum As Integer = 0
            ' PointNum is how many consecutive solids the shape consumes. For "C" and "2C", beams
            ' use a larger count only when the development flag is on. Codes not listed take 3.
            Select Case KZsyu
                Case "B"
                    PointNum = 4
                Case "2L"
                    PointNum = 4
                Case "P"
                    PointNum = 2
                Case "L"
                    PointNum = 2
                Case "CT"
                    PointNum = 2
                Case "2M"
                    PointNum = 6
                Case "C"
                    If memberType = "G" Then
                        PointNum = 3
                    ElseIf memberType = "B" Then
                        If BasicTool.DevelopmentFlag.BeamBraceKozaiTypeAdded Then
                            PointNum = 5
                        Else
                            PointNum = 3
                        End If
                    End If
                Case "2C"
                    If memberType = "G" Then
                        PointNum = 6
                    ElseIf memberType = "B" Then
                        If BasicTool.DevelopmentFlag.BeamBraceKozaiTypeAdded Then
                            PointNum = 10
                        Else
                            PointNum = 6
                        End If
                    End If
                Case Else
                    PointNum = 3
            End Select

            ' When the run would pass the last solid, M goes back to the previous run's start, so
            ' the solids are reused. Example: with 8 solids, a "2M" piece takes 1 to 6 and leaves
            ' M = 7. A following "B" needs 7 to 10, which is beyond 8, so it takes 1 to 4.
            If M > (PolygonArray.Count - 1) Then
                M = DanM
            End If
            If M + PointNum - 1 > (PolygonArray.Count - 1) Then
                M = DanM
            End If

            Dim s As Integer = M
            Dim e1 As Integer = M + PointNum - 1
            DanM = M
            M = M + PointNum

            ' BuildElementCoordinates fills these arrays. Only row 1, columns 0 to 8, is read
            ' afterwards.
            Dim bpx(0, 0), bpy(0, 0), bpz(0, 0) As Double
            '取り込み部材の頂点配列座標を生成
            SolidBuilder2.BuildElementCoordinates(s, e1,
                            PolygonArray, bpx, bpy, bpz, KZsyu, memberType)

            For CX = 0 To 8
                'H、G、W
                resultX(MX, CX) = bpx(1, CX)
                resultY(MX, CX) = bpy(1, CX)
                resultZ(MX, CX) = bpz(1, CX)
            Next

        Next
    End Sub

    ''' <summary>
    ''' Scans BRAThai from index 1 and loads the first entry whose GID equals Poly.HaiRec into
    ''' FileFormat.BRATH. If none matches, BRATH keeps whatever it held before. BRACS is then loaded
    ''' from the job record at Poly.StaRec, and its shape code selects how the corners are built.
    ''' </summary>
    Public Shared Sub GetBraceBoxCoordinate(BRAThai() As FileFormat.BRATHAIxStructure, Poly As FileFormat.Polygon3DArrayxStructure, ByRef Px As Double(), ByRef Py As Double(), ByRef Pz As Double())
        '端部符号
        For MB = 1 To UBound(BRAThai)
            If BRAThai(MB).GID = Poly.HaiRec Then
                FileFormat.BRATH = SetDataClass.SetBRAThai(BRAThai(MB))
                Exit For
            End If
        Next
        '端部定着
        FileFormat.BRACS = SetDataClass.SetBRACsta(JobData.BRACSTA(Poly.StaRec))
        SolidBuilder.BuildCornerCoordinates(FileFormat.BRACS.Shape.KEI, Poly, Px, Py, Pz)
    End Sub

    ''' <summary>
    ''' Returns the larger of Buzai1 and Buzai2 for polygon n if (X, Y) lies in any of its solids,
    ''' else 0. The first solid that contains the point ends the search. Z takes no part in either
    ''' test.
    ''' </summary>
    Private Shared Function GetBuzaiAtPoint(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, n As Integer) As Double
        'ゾーン外の場合は0を返す
        Dim r100 As Double = 0
        Dim PS As New CoordTool.BoundingBox3D
        Dim r As Double = Math.Max(Poly3D.AllData.PolygonArray(n).Buzai1, Poly3D.AllData.PolygonArray(n).Buzai2)

        For HenNum = 1 To Poly3D.AllData.PolygonArray(n).SolidNum
            ' A solid with PointNum -1 is treated as a circle in plan. It is centered on Points(1)
            ' with radius PointFlag plus Tolerance.
            If Poly3D.AllData.PolygonArray(n).Solids(HenNum).PointNum = -1 Then
                '点の場合、距離が閾値以下か
                If CoordTool.PointPointDist(X, Y, Poly3D.AllData.PolygonArray(n).Solids(HenNum).Points(1).x, Poly3D.AllData.PolygonArray(n).Solids(HenNum).Points(1).y) <=
                    Poly3D.AllData.PolygonArray(n).Solids(HenNum).PointFlag + Tolerance Then
                    r100 = r
                    Exit For
                End If
            Else
                ' A fresh box for each solid keeps one solid's extent from widening the next.
                PS = New CoordTool.BoundingBox3D
                For PointNum = 1 To Poly3D.AllData.PolygonArray(n).Solids(HenNum).PointNum
                    CoordTool.MinMax3D(New CoordTool.Point3D(Poly3D.AllData.PolygonArray(n).Solids(HenNum).Points(PointNum).x,
                                       Poly3D.AllData.PolygonArray(n).Solids(HenNum).Points(PointNum).y, Poly3D.AllData.PolygonArray(n).Solids(HenNum).Points(PointNum).z),
                                       Tolerance, PS)
                Next
                ' Only X and Y are compared against the box built from the solid's points with
                ' Tolerance.
                If PS.Xmin <= X And X <= PS.Xmax And PS.Ymin <= Y And Y <= PS.Ymax Then
                    '面の中に点が存在する
                    r100 = r
                    Exit For
                End If
            End If
        Next

        GetBuzaiAtPoint = r100
    End Function

    ''' <summary>
    ''' PolyP is a closed 1-based polygon, and edge Hensu runs from PolyP(Hensu) to the next vertex,
    ''' wrapping to 1. Starting at PP, the method casts a line perpendicular to that edge within the
    ''' polygon's plane. It returns the midpoint of the nearest other edge the line crosses, or the
    ''' offset point Pp10 when none is crossed.
    ''' </summary>
    Friend Shared Function FindEdgeIntersection(Hensu As Integer, PP As CoordTool.Point3D, ByVal PolyP() As CoordTool.Point3D) As CoordTool.Point3D
        'pp　交点が内点の辺の中心か
        Dim wPP As New CoordTool.Point3D
        Dim p01 As New CoordTool.Vector3D
        Dim PVEC1 As New CoordTool.Point3D
        Dim PVEC2 As New CoordTool.Point3D

        ' The plane normal p01 is the cross product of the vectors from vertex 2 to vertex 1 and
        ' from vertex 2 to the last vertex.
        CoordTool.KeiVec(PolyP(2), PolyP(1), PVEC1)
        CoordTool.KeiVec(PolyP(2), PolyP(UBound(PolyP)), PVEC2)
        CoordTool.KeiGaiseki(New CoordTool.Vector3D(PVEC1.x, PVEC1.y, PVEC1.z), New CoordTool.Vector3D(PVEC2.x, PVEC2.y, PVEC2.z), p01)

        '閾値=0.01とする
        Const Thresholdhi As Double = 0.01

        ' PP1 and PP2 hold each edge's start and end, with the last edge closing back to vertex 1.
        Dim PP1(UBound(PolyP)) As CoordTool.Point3D
        Dim PP2(UBound(PolyP)) As CoordTool.Point3D

        For HenNum = 1 To UBound(PolyP)
            Dim m2 As Integer = HenNum
            Dim m1 As Integer = HenNum + 1
            If m1 > UBound(PolyP) Then m1 = 1
            PP1(HenNum) = New CoordTool.Point3D(PolyP(m2))
            PP2(HenNum) = New CoordTool.Point3D(PolyP(m1))
        Next

        Dim StartP As CoordTool.Point3D = New CoordTool.Point3D

        StartP = New CoordTool.Point3D(PP)

        Dim KK As Integer = Hensu
        Dim K1 As Integer = Hensu + 1
        If K1 > UBound(PolyP) Then K1 = 1

        Dim PVEC As New CoordTool.Point3D
        Dim P1 As New CoordTool.Point3D
        CoordTool.KeiVec(PolyP(KK), PolyP(K1), PVEC)

        Dim Pvec3d As New CoordTool.Vector3D(PVEC.x, PVEC.y, PVEC.z)
        ' P1 is PP moved Tolerance along the current edge. Turning it -90 degrees about an axis
        ' through PP along the normal gives a point perpendicular to the edge.
        CoordTool.CalcMove3D(PP, Pvec3d, Tolerance, P1)

        Dim sen As New CoordTool.Line3D
        '直線の方向ベクトル
        Dim P3 As New CoordTool.Point3D
        ' The second point 1000 along the normal only defines the rotation axis; its length does
        ' not matter.
        CoordTool.CalcMove3D(PP, p01, 1000, P3)
        sen = New CoordTool.Line3D(PP, P3)
        '軸回転
        CoordTool.AxisRotate(P1, sen, -90, P1)

        Dim Pp10 As CoordTool.Point3D = New CoordTool.Point3D(P1)

        '重複チェック
        Dim pflg As Boolean = False
        ' DisP keeps the distance of the nearest accepted crossing, so only a closer one replaces
        ' wPP.
        Dim DisP As Double = Double.MaxValue

        For Xn = 1 To UBound(PolyP)
            If Xn <> Hensu Then
                'カレント辺は除く
                Dim C1 As Integer = Xn
                Dim C2 As Integer = Xn + 1
                If C2 > UBound(PolyP) Then C2 = 1

                Dim CP As New CoordTool.Point3D
                Dim CPOnLine2 As New CoordTool.Point3D

                If CoordTool.CalcCross3D(PP1(Xn), PP2(Xn),
                                 StartP, Pp10, CP, CPOnLine2, Thresholdhi) Then
                    '交点がある

                    Dim Cp2 As New CoordTool.Point3D(CP)
                    Dim PolyB As New CoordTool.BoundingBox3D
                    ' The edge's own box, padded by 0.000001, rejects crossings that fall on the
                    ' edge's extension rather than on the edge.
                    CoordTool.MinMax3D(PolyP(C1), 0.000001, PolyB)
                    CoordTool.MinMax3D(PolyP(C2), 0.000001, PolyB)

                    If PolyB.Xmin <= Cp2.x AndAlso Cp2.x <= PolyB.Xmax AndAlso PolyB.Ymin <= Cp2.y AndAlso Cp2.y <= PolyB.Ymax AndAlso PolyB.Zmin <= Cp2.z AndAlso Cp2.z <= PolyB.Zmax Then
                        Dim CD As Double = CoordTool.PointPointDist3D(PP, Cp2)
                        If DisP > CD Then
                            DisP = CD
                            pflg = True
                            ' The midpoint of the crossed edge is stored, not the crossing point.
                            ' If edge (10,10)–(0,10) is nearest, the result is (5,10,0).
                            wPP = New CoordTool.Point3D((PolyP(C1).x + PolyP(C2).x) / 2, (PolyP(C1).y + PolyP(C2).y) / 2, (PolyP(C1).z + PolyP(C2).z) / 2)
                        End If
                    End If
                End If
            End If
        Next

        If Not pflg Then
            '交点がみつからない場合は制約を受けない場合
            wPP = New CoordTool.Point3D(Pp10)
        End If

        Return (wPP)
    End Function

    ''' <summary>
    ''' Returns the first index from 1 whose LineID and HaiRec both match, or 0 when none does.
    ''' Index 0 is never checked, so callers can read 0 as not found.
    ''' </summary>
    Friend Shared Function FindPolygonIndex(Polygon3D() As FileFormat.Polygon3DArrayxStructure, LineID As Integer, haiRec As Integer) As Integer
        Dim r10 As Integer = 0

        For PolyId = 1 To UBound(Polygon3D)
            If Polygon3D(PolyId).LineID = LineID AndAlso Polygon3D(PolyId).HaiRec = haiRec Then
                r10 = PolyId
                Exit For
            End If
        Next
        Return (r10)
    End Function
End Class
End Namespace
