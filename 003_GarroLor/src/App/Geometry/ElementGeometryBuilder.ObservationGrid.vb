' Handles cross-section point lists held as Point3D arrays. One routine projects points vertically
' onto a plane built around two reference points and keeps the projection farthest from the first
' point. Another packs a point list into a grid whose rows are point groups, with each row's point
' count in column 0's x, and sizes three drawing matrices to twice the grid's column bound. A
' third works on that grid layout and grows every three-point row to four points.
Imports GarroLor.CoordTool
Imports GarroLor.CalcSub

Namespace App.Geometry
Partial Friend Class ElementGeometryBuilder
#Region "関数"

#Region "入口方向の最も端に寄せる"
    ''' <summary>
    ''' The result starts as kijippt3D(1), so the array needs at least two elements, and that value
    ''' comes back unchanged when no vertical line meets the plane.
    ''' </summary>
    Private Shared Sub FindFarthestPlaneIntersection( _
        ByVal kijippt3D_1 As Point3D, _
        ByVal kijippt3D_2 As Point3D, _
        ByVal kijippt3D() As Point3D, _
        ByRef KouNipt3D As Point3D)
        'β：複合体の基準点を入口方向の最も端に寄せる
        Dim PL3D_P0P1L_kijippt3D_1 As New Point3D
        Dim PL3D_P0P1L_kijippt3D_2 As New Point3D
        Dim PL3D_P02R_kijippt3D_1 As New Point3D
        Dim PL3D_P02R_kijippt3D_2 As New Point3D
        'γ：入力座標を格納
        KouNipt3D = New Point3D(kijippt3D(1))
        'δ：断面の両端複合体に垂直な面を作成
        AxisRotate(kijippt3D_2.x, kijippt3D_2.y, kijippt3D_1.z, kijippt3D_1.x, kijippt3D_1.y, 0, kijippt3D_1.x, kijippt3D_1.y, 1000, +90, PL3D_P0P1L_kijippt3D_1.x, PL3D_P0P1L_kijippt3D_1.y, PL3D_P0P1L_kijippt3D_1.z)
        ' This call and the one above it pass reference point 2, taken at point 1's height, a
        ' vertical axis through point 1 from z 0 to 1000, and angles of +90 and -90.
        AxisRotate(kijippt3D_2.x, kijippt3D_2.y, kijippt3D_1.z, kijippt3D_1.x, kijippt3D_1.y, 0, kijippt3D_1.x, kijippt3D_1.y, 1000, -90, PL3D_P0P1L_kijippt3D_2.x, PL3D_P0P1L_kijippt3D_2.y, PL3D_P0P1L_kijippt3D_2.z)
        ' These two calls do the same at the other end, rotating point 1, taken at point 2's
        ' height, about the vertical axis through point 2.
        AxisRotate(kijippt3D_1.x, kijippt3D_1.y, kijippt3D_2.z, kijippt3D_2.x, kijippt3D_2.y, 0, kijippt3D_2.x, kijippt3D_2.y, 1000, +90, PL3D_P02R_kijippt3D_1.x, PL3D_P02R_kijippt3D_1.y, PL3D_P02R_kijippt3D_1.z)
        AxisRotate(kijippt3D_1.x, kijippt3D_1.y, kijippt3D_2.z, kijippt3D_2.x, kijippt3D_2.y, 0, kijippt3D_2.x, kijippt3D_2.y, 1000, -90, PL3D_P02R_kijippt3D_2.x, PL3D_P02R_kijippt3D_2.y, PL3D_P02R_kijippt3D_2.z)
        ' The plane is built from the two rotated pairs, and its NormalX, NormalY, NormalZ and
        ' Offset feed every intersection in the loop.
        Dim Plane3D_P02R As New Plane3D(PL3D_P0P1L_kijippt3D_1, PL3D_P0P1L_kijippt3D_2, PL3D_P02R_kijippt3D_1, PL3D_P02R_kijippt3D_2)
        ' Starting at Double.MinValue lets the first hit always win; despite the name, the loop
        ' keeps the largest distance from kijippt3D_1.
        Dim shortlen As Double = Double.MinValue
        For CC = 0 To kijippt3D.Count - 1
            Dim cXh As Double
            Dim cYh As Double
            Dim cZh As Double
            'δ－１：基準断面の開口部の水平面を作成し，複合体との交点を計算
            Dim Hinchi As Integer = CalcCrossLinePlane( _
            kijippt3D(CC).x, kijippt3D(CC).y, 0.0, _
            kijippt3D(CC).x, kijippt3D(CC).y, 1000.0, _
            Plane3D_P02R.NormalX, Plane3D_P02R.NormalY, Plane3D_P02R.NormalZ, Plane3D_P02R.Offset, _
            cXh, cYh, cZh)
            ' A result of -1 from CalcCrossLinePlane is treated as no hit for the vertical line
            ' from z 0 to 1000 through this point, and that point is skipped.
            If Hinchi <> -1 Then
                Dim pt3Dh As New Point3D(cXh, cYh, cZh)
                Dim len As Double = PointPointDist3D(kijippt3D_1, pt3Dh)
                ' Because the comparison is strict, the first of several equally distant hits is
                ' kept.
                If shortlen < len Then
                    shortlen = len
                    KouNipt3D = New Point3D(pt3Dh)
                End If
            End If
        Next
    End Sub
#End Region

#Region "積層管用構造体に断面データを格納"
    ''' <summary>
    ''' Row 0 of Danmen3D is never filled; each used row keeps its point count in column 0's x and
    ''' its points in columns 1 to count.
    ''' </summary>
    Private Shared Sub BuildObservationGrid(ByVal DanmenkijunLine() As Point3D, _
                          ByVal SekiSoTo_Mx As Double(,), _
                          ByVal SekiSoNai_Mx As Double(,), _
                          ByRef Danmen3D As Point3D(,), _
                          ByRef ZusetsuX_Mx As Double(,), _
                          ByRef ZusetsuY_Mx As Double(,), _
                          ByRef ZusetsuZ_Mx As Double(,))
        Dim Maxl1 As Integer = DanmenkijunLine.Count
        'β－５：開口部の数nに２を掛ける
        Danmen3D = New Point3D(1, Maxl1) {}
        'δ－１：描画対象面の数を取得
        'δ－２：基準面の局所座標での実寸データを作成
        'δ－２－１：連結断面の数を1行1列目に格納
        Danmen3D(1, 0) = New Point3D(DanmenkijunLine.Count, 0, 0)
        'δ－２－２：基準面の開口部座標列を基準面の局所座標での実寸断面データに格納（数は変わらず）
        For yy = 0 To DanmenkijunLine.Count - 1
            ' The copy shifts by one, so list element k lands in column k+1.
            Danmen3D(1, yy + 1) = New Point3D(DanmenkijunLine(yy))
        Next
        'δ－３：連結されていない断面があり，連結可能なグループがある？
        Dim cx() As Point3D
        Dim ObsX As Double
        Dim ObsY As Double
        Dim ObsZ As Double
        ' With four points or fewer, the single-row grid built above is kept as it is.
        If DanmenkijunLine.Count > 4 Then
            'initialize index array
            ReDim cx(DanmenkijunLine.Count)
            For yy = 1 To DanmenkijunLine.Count
                'γ－３－１－①：局所座標の開口部座標を格納
                Observation( _
                    DanmenkijunLine(yy - 1).x, _
                    DanmenkijunLine(yy - 1).y, _
                    DanmenkijunLine(yy - 1).z, _
                    SekiSoTo_Mx, _
                    ObsX, ObsY, ObsZ)
                cx(yy) = New Point3D(ObsX, ObsY, ObsZ)
            Next
            'δ－３－１－１：増分が一定の局所座標開口部座標配列の場合，連結断面情報を返す
            Dim RenketsuDanmen(0, 0) As Integer
            Call DecomposePolygon(cx, RenketsuDanmen)
            'ε：基準面の局所座標での実寸断面データに連結断面データを格納
            'γ－３－２：構造体で基準面の局所座標での実寸断面データの関連部分の初期化
            Danmen3D = New Point3D(UBound(RenketsuDanmen, 1), UBound(RenketsuDanmen, 2)) {}
            For RenketsuDanmenKazuGyou = 1 To UBound(RenketsuDanmen, 1)
                '関連部分の１列目に連結断面数と関連部分の行での最初の要素を格納
                Danmen3D(RenketsuDanmenKazuGyou, 0) = New Point3D(RenketsuDanmen(RenketsuDanmenKazuGyou, 0), 0, 0)
                For RenketsuDanmenKazuRetsu = 1 To RenketsuDanmen(RenketsuDanmenKazuGyou, 0)
                    '関連部分の実寸断面データに実寸データを格納
                    Danmen3D(RenketsuDanmenKazuGyou, RenketsuDanmenKazuRetsu) = New Point3D(DanmenkijunLine(RenketsuDanmen(RenketsuDanmenKazuGyou, RenketsuDanmenKazuRetsu) - 1))
                Next
            Next
        End If

        ' ReDim without Preserve discards whatever the caller passed; a single three-point row,
        ' Danmen3D(1, 3), gives matrices bounded (1, 6).
        ReDim ZusetsuX_Mx(UBound(Danmen3D, 1), UBound(Danmen3D, 2) * 2)
        ReDim ZusetsuY_Mx(UBound(Danmen3D, 1), UBound(Danmen3D, 2) * 2)
        ReDim ZusetsuZ_Mx(UBound(Danmen3D, 1), UBound(Danmen3D, 2) * 2)
    End Sub
#End Region

#Region "平断面四角形用構造体に断面データを格納"
    Private Shared Sub UpdateFlaggedPoints( _
        ByRef ToSou_Danmen3D As Point3D(,), _
        ByRef ToSou_ZusetsuX_Mx As Double(,), _
        ByRef ToSou_ZusetsuY_Mx As Double(,), _
        ByRef ToSou_ZusetsuZ_Mx As Double(,))
        Dim RightP_x1#
        Dim RightP_y1#
        Dim RightP_z1#
        ' Only ToSou_Danmen3D is changed here, and only rows whose count is 3.
        For yy = 1 To UBound(ToSou_Danmen3D, 1)
            'δ－１：開口部が平断面四角かどうか？（開口が１つの場合）
            If ToSou_Danmen3D(yy, 0).x = 3 Then
                ' ReDim Preserve can only resize the last dimension, and this widens every row,
                ' not just the current one.
                If UBound(ToSou_Danmen3D, 2) < 4 Then
                    ReDim Preserve ToSou_Danmen3D(UBound(ToSou_Danmen3D, 1), 4)
                End If
                '始点右側を創出する
                CalcMove3D( _
                ToSou_Danmen3D(yy, 3).x, ToSou_Danmen3D(yy, 3).y, ToSou_Danmen3D(yy, 3).z, _
                ToSou_Danmen3D(yy, 3).x, ToSou_Danmen3D(yy, 3).y, ToSou_Danmen3D(yy, 3).z, _
                ToSou_Danmen3D(yy, 1).x, ToSou_Danmen3D(yy, 1).y, ToSou_Danmen3D(yy, 1).z, _
                1 / 100, RightP_x1, RightP_y1, RightP_z1)
                ' The fourth point comes from CalcMove3D, fed point 3 twice, point 1 and the
                ' factor 1/100.
                ToSou_Danmen3D(yy, 4) = New Point3D(RightP_x1, RightP_y1, RightP_z1)
                ' The count is raised so that code reading column 0 sees four points.
                ToSou_Danmen3D(yy, 0).x = 4
            End If
        Next
    End Sub
#End Region

#End Region

End Class
End Namespace
