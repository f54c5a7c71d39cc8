' Builds eight-point plate records in a DetailDrawing array and copies drawing records into the
' Shukins entries of JobData.DetailArray. AddGirderWebRecord and AddGirderFlangeRecord each append
' one Kind 14 record to g. Each record holds two rectangular faces of four corners, taken from a
' base point in q, p, o and the VecX, VecY and VecZ of Ci(j, J0); the two methods differ in which
' half-size they use and where the two faces lie. Both store Det3DRec, ShukinRec, ShukinPos and a
' PlateFlag string of the form "Kei:sizes", which AppendShukinGeometry later splits to route the
' record into Plate1 or Plate2 of the chosen Shukins entry. AppendShukinGeometry also copies Kind
' 11 and Kind 12 records into the TeiSolid1 or TeiSolid2 lists, and g and q, p, o come back by
' reference to the caller.
Option Strict Off
Option Explicit On
Namespace GarroLor
Partial Public Class DetailGirder

    '''<summary>支承部データへ形状を追加</summary>
    Private Shared Sub AppendShukinGeometry(ByVal g() As DetailDrawing, ByVal h As Double)
        ' The loop starts at index 1, so g(0) is never copied. Det3DRec picks the DetailArray
        ' entry and ShukinRec picks the Shukins entry inside it, and both must be valid indexes
        ' there.
        For j As Integer = 1 To UBound(g)
            Dim k As Integer = g(j).Det3DRec
            Dim l As Integer = g(j).ShukinRec
            ' A ShukinRec of zero or less means the record belongs to no Shukins entry and is
            ' skipped. Kinds other than 11, 12 and 14 are skipped as well.
            If l > 0 Then
                Select Case g(j).Kind
                    Case 11
                        If g(j).ShukinPos = 1 Then
                            ' The counter is raised before the ReDim Preserve, so the new solid
                            ' lands at index equal to the new count and slot 0 stays unused. For
                            ' example, a count of 0 becomes 1 and the array grows to 0..1 with the
                            ' solid at 1.
                            JobData.DetailArray(k).Shukins(l).TeiBlock1N += 1
                            ReDim Preserve JobData.DetailArray(k).Shukins(l).TeiSolid1(JobData.DetailArray(k).Shukins(l).TeiBlock1N)
                            ' Kind 11 solids carry two points, take their flag from TekFlag and
                            ' store the h argument in PointNot.
                            JobData.DetailArray(k).Shukins(l).TeiSolid1(JobData.DetailArray(k).Shukins(l).TeiBlock1N) = _
                                New FileFormat.Detail3DSolidxStructure With {.PointNum = 2, .PointFlag = g(j).TekFlag, .PointNot = h}
                            ' Points is sized after the structure is assigned because a fresh
                            ' structure has no Points array. Points(2) gives slots 0..2, and only
                            ' 1 and 2 are filled from g(j).Points(1..2).
                            ReDim JobData.DetailArray(k).Shukins(l).TeiSolid1(JobData.DetailArray(k).Shukins(l).TeiBlock1N).Points(2)
                            For n As Integer = 1 To 2
                                JobData.DetailArray(k).Shukins(l).TeiSolid1(JobData.DetailArray(k).Shukins(l).TeiBlock1N).Points(n) = _
                                    New FileFormat.Detail3DPointxStructure With {.x = g(j).Points(n).x, .y = g(j).Points(n).y, .z = g(j).Points(n).z}
                            Next
                        Else
                            ' Any ShukinPos other than 1 goes to the second list, not just 2.
                            JobData.DetailArray(k).Shukins(l).TeiBlock2N += 1
                            ReDim Preserve JobData.DetailArray(k).Shukins(l).TeiSolid2(JobData.DetailArray(k).Shukins(l).TeiBlock2N)
                            JobData.DetailArray(k).Shukins(l).TeiSolid2(JobData.DetailArray(k).Shukins(l).TeiBlock2N) = _
                                New FileFormat.Detail3DSolidxStructure With {.PointNum = 2, .PointFlag = g(j).TekFlag, .PointNot = h}
                            ReDim JobData.DetailArray(k).Shukins(l).TeiSolid2(JobData.DetailArray(k).Shukins(l).TeiBlock2N).Points(2)
                            For n As Integer = 1 To 2
                                JobData.DetailArray(k).Shukins(l).TeiSolid2(JobData.DetailArray(k).Shukins(l).TeiBlock2N).Points(n) = _
                                    New FileFormat.Detail3DPointxStructure With {.x = g(j).Points(n).x, .y = g(j).Points(n).y, .z = g(j).Points(n).z}
                            Next
                        End If
                    ' Kind 12 solids differ from Kind 11 in three ways: PointNum is fixed at -1,
                    ' PointFlag comes from Angle instead of TekFlag, and three points are copied.
                    Case 12
                        If g(j).ShukinPos = 1 Then
                            JobData.DetailArray(k).Shukins(l).TeiBlock1N += 1
                            ReDim Preserve JobData.DetailArray(k).Shukins(l).TeiSolid1(JobData.DetailArray(k).Shukins(l).TeiBlock1N)
                            JobData.DetailArray(k).Shukins(l).TeiSolid1(JobData.DetailArray(k).Shukins(l).TeiBlock1N) = _
                                New FileFormat.Detail3DSolidxStructure With {.PointNum = -1, .PointFlag = g(j).Angle, .PointNot = h}
                            ' Slots 1 to 3 are filled, so g(j).Points must hold at least three
                            ' points for Kind 12 records.
                            ReDim JobData.DetailArray(k).Shukins(l).TeiSolid1(JobData.DetailArray(k).Shukins(l).TeiBlock1N).Points(3)
                            For n As Integer = 1 To 3
                                JobData.DetailArray(k).Shukins(l).TeiSolid1(JobData.DetailArray(k).Shukins(l).TeiBlock1N).Points(n) = _
                                    New FileFormat.Detail3DPointxStructure With {.x = g(j).Points(n).x, .y = g(j).Points(n).y, .z = g(j).Points(n).z}
                            Next
                        Else
                            JobData.DetailArray(k).Shukins(l).TeiBlock2N += 1
                            ReDim Preserve JobData.DetailArray(k).Shukins(l).TeiSolid2(JobData.DetailArray(k).Shukins(l).TeiBlock2N)
                            JobData.DetailArray(k).Shukins(l).TeiSolid2(JobData.DetailArray(k).Shukins(l).TeiBlock2N) = _
                                New FileFormat.Detail3DSolidxStructure With {.PointNum = -1, .PointFlag = g(j).Angle, .PointNot = h}
                            ReDim JobData.DetailArray(k).Shukins(l).TeiSolid2(JobData.DetailArray(k).Shukins(l).TeiBlock2N).Points(3)
                            For n As Integer = 1 To 3
                                JobData.DetailArray(k).Shukins(l).TeiSolid2(JobData.DetailArray(k).Shukins(l).TeiBlock2N).Points(n) = _
                                    New FileFormat.Detail3DPointxStructure With {.x = g(j).Points(n).x, .y = g(j).Points(n).y, .z = g(j).Points(n).z}
                            Next
                        End If
                    Case 14
                        ' PlateFlag must contain at least one colon, or Split(...)(1) has no
                        ' element. For a flag "A:300*200*20*10*5*0", kei is "A" and plateSize is
                        ' "300*200*20*10*5*0". Any text after a second colon is dropped.
                        Dim kei As String = g(j).PlateFlag.Split(":"c)(0)
                        Dim plateSize As String = g(j).PlateFlag.Split(":"c)(1)
                        If g(j).ShukinPos = 1 Then
                            ' Plates are appended at UBound + 1 instead of through a counter like
                            ' the solids, so Plate1 must already be an allocated array. For
                            ' example, an array of UBound 0 receives the new plate at index 1.
                            Dim idx As Integer = UBound(JobData.DetailArray(k).Shukins(l).Plate1) + 1
                            ReDim Preserve JobData.DetailArray(k).Shukins(l).Plate1(idx)
                            JobData.DetailArray(k).Shukins(l).Plate1(idx) = New FileFormat.Detail3DPlatexStructrue With { _
                                .PosFlag = g(j).TekFlag, .Kei = kei, .PlateSize = plateSize, .PointNum = g(j).PointNum, .PlateType = g(j).PlateType}
                            ' The point count comes from the record's own PointNum. Records built
                            ' by AddGirderWebRecord and AddGirderFlangeRecord have eight points,
                            ' so Points is sized 0..8 and slots 1 to 8 are copied.
                            ReDim JobData.DetailArray(k).Shukins(l).Plate1(idx).Points(g(j).PointNum)
                            For n As Integer = 1 To g(j).PointNum
                                JobData.DetailArray(k).Shukins(l).Plate1(idx).Points(n) = _
                                    New FileFormat.Detail3DPointxStructure With {.x = g(j).Points(n).x, .y = g(j).Points(n).y, .z = g(j).Points(n).z}
                            Next
                            ' The flag is set after every side-1 plate append, so one Kind 14
                            ' record on that side is enough to leave it at 1.
                            JobData.DetailArray(k).Shukins(l).PlateFlg1 = 1
                        Else
                            ' Side 2 works the same way as side 1, appending after the current
                            ' UBound of Plate2 and setting PlateFlg2.
                            Dim idx As Integer = UBound(JobData.DetailArray(k).Shukins(l).Plate2) + 1
                            ReDim Preserve JobData.DetailArray(k).Shukins(l).Plate2(idx)
                            JobData.DetailArray(k).Shukins(l).Plate2(idx) = New FileFormat.Detail3DPlatexStructrue With { _
                                .PosFlag = g(j).TekFlag, .Kei = kei, .PlateSize = plateSize, .PointNum = g(j).PointNum, .PlateType = g(j).PlateType}
                            ReDim JobData.DetailArray(k).Shukins(l).Plate2(idx).Points(g(j).PointNum)
                            For n As Integer = 1 To g(j).PointNum
                                JobData.DetailArray(k).Shukins(l).Plate2(idx).Points(n) = _
                                    New FileFormat.Detail3DPointxStructure With {.x = g(j).Points(n).x, .y = g(j).Points(n).y, .z = g(j).Points(n).z}
                            Next
                            JobData.DetailArray(k).Shukins(l).PlateFlg2 = 1
                        End If
                End Select
            End If
        Next
    End Sub

    '''<summary>支圧版平面図作成</summary>
    Private Shared Sub AddGirderWebRecord(ByVal l As Integer, ByVal h As Integer, ByVal b As Boolean, ByVal m As Integer, _
                         ByVal a1 As Double, ByVal a2 As Double, ByVal a3 As Double, ByVal b1 As Double, ByVal b2 As Double, ByVal b3 As Double, _
                         ByVal v As Double, ByVal u As Double, ByVal t As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, _
                         ByVal w As Double, ByVal i As Double, ByVal k As Double, ByVal sizeA As Double, ByVal sizeB As Double, ByVal sizeC As Double, _
                         ByVal s As Double, ByRef Ci(,) As GTeityakuStructure, ByVal j As Integer, ByVal J0 As Integer, ByRef g() As DetailDrawing, _
                         ByRef R As Integer, ByRef q As Double, ByRef p As Double, ByRef o As Double)
        ' Only x1, y2 and z3 feed the corner points. The other outputs are filled by each
        ' CalcMove3D call and then discarded.
        Dim x1, y1, z1, x2, y2, z2, x3, y3, z3 As Double

        ' The b flag picks the reference. When true, the move starts at a1..a3 and uses b1..b3 and
        ' a1..a3. When false, it starts at X, Y, Z and uses X, Y, Z and v, u, t. Either way the
        ' result lands in q, p, o at a distance of w - i.
        If b Then   '   通り芯方向の座標に変換する
            '   通り芯点位置移動
            CoordTool.CalcMove3D(a1, a2, a3, b1, b2, b3, a1, a2, a3, w - i, q, p, o)
            ' BuildOrientation is called for Ci(j, J0) before the corner loops, which read VecX,
            ' VecY and VecZ from that same entry. Its point arguments follow the same b choice as
            ' the move above.
            BuildOrientation(b1, b2, b3, a1, a2, a3, Ci(j, J0))
        Else    '   仮想変更座標
            '   仮想座標　通りの長さ修正
            CoordTool.CalcMove3D(X, Y, Z, X, Y, Z, v, u, t, w - i, q, p, o)
            '   仮想座標からの座標の取得
            BuildOrientation(X, Y, Z, v, u, t, Ci(j, J0))
        End If
        '       ポインタ設定
        R = UBound(g) + 1   '   境界部　設定位置
        ' The new record is appended at R = UBound(g) + 1, and R is returned so the caller can
        ' find it. PlateType (m + 1) * 10 + 1 gives 11 for m = 0 and 21 for m = 1. PlateFlag joins
        ' Kei and the six sizes, for example "A:300*200*20*10*5*0", in the form
        ' AppendShukinGeometry splits on the colon.
        ReDim Preserve g(R)
        '   種別 14:支承線
        '   鋼材種別　プレートGデータより　鋼材桁高さ変化Ａ桁Ｂ桁同時変化のため
        '   位置座標(通り芯)　あらかじめ取得したベクトル位置で変換
        '   形鋼材番号　格点　ソールプレート　ソールプレート孔　固定のため
        '   支承部位置　１：始点側 2:終点側 1(始点・終点)の適用
        g(R) = New DetailDrawing With { _
            .Kind = 14, _
            .Tkei = Ci(j, J0).Kei, _
            .TekMark = "D", _
            .TekFlag = Ci(j, J0).Pos, _
            .PointNum = 8, _
            .Det3DRec = h, _
            .ShukinRec = Ci(j, J0).ShukinNo, _
            .ShukinPos = l, _
            .PlateType = (m + 1) * 10 + 1, _
            .PlateFlag = Ci(j, J0).Kei & ":" & sizeA & "*" & sizeB & "*" & sizeC & "*" & s & "*" & i & "*" & k}

        ' Points(8) gives slots 0..8. Slots 1 to 4 hold the first face and 5 to 8 the second, and
        ' slot 0 is unused.
        ReDim g(R).Points(8)
        ' Each corner moves from q, p, o by plus or minus sizeB / 2 along VecX, VecY and VecZ. The
        ' VecX and VecY moves always share a sign, and the VecZ move has its own. The resulting
        ' sign order for (X and Y, Z) is (-,-), (+,-), (+,+), (-,+). With sizeB = 200 every offset
        ' is 100.
        For n As Integer = 1 To 4
            Select Case n
                Case 1
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                        Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeB / -2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeB / -2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeB / -2, x3, y3, z3)
                    ' Each corner takes x from the VecX move, y from the VecY move and z from the
                    ' VecZ move, one component from each of the three calls.
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 2
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                            Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeB / 2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeB / 2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeB / -2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 3
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                            Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeB / 2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeB / 2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeB / 2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 4
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                        Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeB / -2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeB / -2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeB / 2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
            End Select
        Next
        ' The second face base lies at w - i + (i - s), which equals w - s. For example, with w =
        ' 1000, i = 30 and s = 20, the first face sits at 970 and the second at 980, so the faces
        ' are i - s = 10 apart. When i equals s, both faces coincide. This call overwrites q, p,
        ' o, so the caller receives the second face base.
        If b Then   '   通り芯方向の座標に変換する
            '   通り芯点位置移動
            CoordTool.CalcMove3D(a1, a2, a3, b1, b2, b3, a1, a2, a3, _
                w - i + (i - s), q, p, o)
        Else    '   仮想変更座標
            '   仮想座標　通りの長さ修正
            CoordTool.CalcMove3D(X, Y, Z, X, Y, Z, v, u, t, _
                w - i + (i - s), q, p, o)
        End If

        ' Corners 5 to 8 repeat the sign pattern of corners 1 to 4 at the new base, so each corner
        ' of the second face matches the corner four slots before it.
        For n As Integer = 5 To 8
            Select Case n
                Case 5
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                        Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeB / -2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeB / -2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeB / -2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 6
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                            Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeB / 2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeB / 2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeB / -2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 7
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                            Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeB / 2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeB / 2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeB / 2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 8
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                        Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeB / -2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeB / -2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeB / 2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
            End Select
        Next
    End Sub

    '''<summary>アンカーフレーム部　供用部材平面図作成</summary>
    Private Shared Sub AddGirderFlangeRecord(ByVal l As Integer, ByVal h As Integer, ByVal b As Boolean, ByVal m As Integer, _
                        ByVal a1 As Double, ByVal a2 As Double, ByVal a3 As Double, ByVal b1 As Double, ByVal b2 As Double, ByVal b3 As Double, _
                        ByVal v As Double, ByVal u As Double, ByVal t As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, _
                        ByVal w As Double, ByVal i As Double, ByVal k As Double, ByVal sizeA As Double, ByVal sizeB As Double, ByVal sizeC As Double, _
                        ByVal s As Double, ByRef Ci(,) As GTeityakuStructure, ByVal j As Integer, ByVal J0 As Integer, ByRef g() As DetailDrawing, _
                        ByRef R As Integer, ByRef q As Double, ByRef p As Double, ByRef o As Double)
        ' Only x1, y2 and z3 are kept for each corner, as in AddGirderWebRecord.
        Dim x1, y1, z1, x2, y2, z2, x3, y3, z3 As Double

        ' Unlike AddGirderWebRecord, nothing moves the base or calls BuildOrientation before the
        ' first face. The incoming q, p, o and the VecX, VecY and VecZ of Ci(j, J0) must therefore
        ' already hold the intended base and directions. PlateType ends in 2 here, so m = 0 gives
        ' 12.
        R = UBound(g) + 1
        ReDim Preserve g(R)
        '   種別 14:支承線
        '   鋼材種別　プレートGデータより　鋼材桁高さ変化Ａ桁Ｂ桁同時変化のため
        '   位置座標(通り芯)　あらかじめ取得したベクトル位置で変換
        '   形鋼材番号　格点　ソールプレート　ソールプレート孔　固定のため
        '   支承部位置　１：始点側 2:終点側 1(始点・終点)の適用
        g(R) = New DetailDrawing With { _
            .Kind = 14, _
            .Tkei = Ci(j, J0).Kei, _
            .TekMark = "D", _
            .TekFlag = Ci(j, J0).Pos, _
            .PointNum = 8, _
            .Det3DRec = h, _
            .ShukinRec = Ci(j, J0).ShukinNo, _
            .ShukinPos = l, _
            .PlateType = (m + 1) * 10 + 2, _
            .PlateFlag = Ci(j, J0).Kei & ":" & sizeA & "*" & sizeB & "*" & sizeC & "*" & s & "*" & i & "*" & k}

        ' The layout matches the web record, with slots 1 to 4 for the first face, 5 to 8 for the
        ' second, and slot 0 unused.
        ReDim g(R).Points(8)
        ' The corners use sizeA instead of sizeB, with the same sign order as the web record. For
        ' example, sizeA = 300 gives offsets of 150. In this method sizeB, sizeC, s, i and k
        ' appear only in PlateFlag.
        For n As Integer = 1 To 4
            Select Case n
                Case 1
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                        Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeA / -2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeA / -2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeA / -2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 2
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                            Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeA / 2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeA / 2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeA / -2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 3
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                            Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeA / 2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeA / 2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeA / 2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 4
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                        Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeA / -2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeA / -2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeA / 2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
            End Select
        Next
        ' The second face base lies at the full distance w from the chosen reference, with no i or
        ' s adjustment. The first face is wherever the caller's q, p, o pointed, and the caller
        ' gets back this second base.
        If b Then   '   通り芯方向の座標に変換する
            '   通り芯点位置移動
            CoordTool.CalcMove3D(a1, a2, a3, b1, b2, b3, a1, a2, a3, w, q, p, o)
        Else    '   仮想変更座標
            '   仮想座標　通りの長さ修正
            CoordTool.CalcMove3D(X, Y, Z, X, Y, Z, v, u, t, w, q, p, o)
        End If

        ' Corners 5 to 8 repeat the first face's sign pattern at the new base, with half-size
        ' sizeA / 2.
        For n As Integer = 5 To 8
            Select Case n
                Case 5
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                        Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeA / -2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeA / -2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeA / -2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 6
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                            Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeA / 2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeA / 2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeA / -2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 7
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                            Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeA / 2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeA / 2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeA / 2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
                Case 8
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecX.X, _
                        Ci(j, J0).VecX.Y, Ci(j, J0).VecX.Z, sizeA / -2, x1, y1, z1)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecY.X, _
                        Ci(j, J0).VecY.Y, Ci(j, J0).VecY.Z, sizeA / -2, x2, y2, z2)
                    CoordTool.CalcMove3D(q, p, o, 0, 0, 0, Ci(j, J0).VecZ.X, _
                        Ci(j, J0).VecZ.Y, Ci(j, J0).VecZ.Z, sizeA / 2, x3, y3, z3)
                    g(R).Points(n) = New CoordTool.Point3D With {.x = x1, .y = y2, .z = z3}
            End Select
        Next
    End Sub
End Class
End Namespace
