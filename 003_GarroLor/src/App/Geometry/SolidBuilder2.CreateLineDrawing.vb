' Builds a two-level line drawing of one member from its 3D solids: a coarse outline list (Simple)
' and a per-solid list (Detail). It first loads the hatch and section settings named by the
' polygon's HaiFile/HaiRec and StaFile/StaRec into shared values outside the method, then branches
' on the section kind held in GirderGroupSettings.CShape.KEI. For kind "P" each solid's two end
' points and flag become a box through SetCylinderBox, which is capped by two axis planes and
' drawn with DrawSectionOutline. For every other kind, groups of consecutive solids are merged
' into one eight-corner solid for Simple, and each solid is also drawn unchanged into Detail
' through DrawSolidEdges.
Option Strict Off
Option Explicit On

Imports GarroLor
Imports GarroLor.CoordTool
Imports GarroLor.CalcSub
Imports GarroLor.FileFormat
Imports GarroLor.JobData
Imports GarroLor.SetDataClass

Namespace App.Geometry
Partial Friend Class SolidBuilder2

    ''' <summary>
    ''' Returns a new PolyDataArrangeDraw whose Simple and Detail lists are filled by the drawing
    ''' helpers called below; cutPlane and polygon.LineID are passed on only in the "P" branch, and
    ''' the shared hatch and settings values assigned here stay set after the call returns.
    ''' </summary>
    Friend Shared Function CreateLineDrawing(ByVal polygon As Polygon3DArrayxStructure, ByVal drawName As String, ByVal cutPlane As Plane3D) As Poly3D.PolyDataArrangeDraw
        Dim drawing As Poly3D.PolyDataArrangeDraw

        ' A fresh drawing is created on each call, so results never accumulate across calls; every
        ' helper below appends to its Simple or Detail member.
        drawing = New Poly3D.PolyDataArrangeDraw

        '各種データコピー
        Select Case polygon.HaiFile
            ' HaiRec is looked up as an id in the table named by HaiFile; only "GGGHAI" and
            ' "KOBAHAI" are handled, and any other name leaves both hatch values as they were.
            Case "GGGHAI"
                GirderGroupHatch = SetGGGhai(GetGGGHaiByGid(polygon.HaiRec))
            Case "KOBAHAI"
                KobanHatch = SetKOBAhai(GetKOBAhaiByGid(polygon.HaiRec))
        End Select

        ' This must run before the KEI branch below, because that branch reads
        ' GirderGroupSettings; if StaFile matches none of the eight names, the settings left from
        ' an earlier call decide the branch.
        Select Case polygon.StaFile
            Case "FGGSTA"
                ' The four tables ending in GGSTA or named CFGSTA go through SetGGGsta, while the
                ' four B tables below go through SetBBBsta, yet both kinds land in the same
                ' GirderGroupSettings value.
                GirderGroupSettings = SetGGGsta(FGGSTA(polygon.StaRec))
            Case "CFGSTA"
                GirderGroupSettings = SetGGGsta(CFGSTA(polygon.StaRec))
            Case "GGGSTA"
                GirderGroupSettings = SetGGGsta(GGGSTA(polygon.StaRec))
            Case "CGGSTA"
                GirderGroupSettings = SetGGGsta(CGGSTA(polygon.StaRec))
            Case "FBBSTA"
                ' StaRec is used as a direct index into the chosen table here, unlike the id
                ' lookup used for the hatch tables.
                GirderGroupSettings = SetBBBsta(FBBSTA(polygon.StaRec))
            Case "CFBSTA"
                GirderGroupSettings = SetBBBsta(CFBSTA(polygon.StaRec))
            Case "BBBSTA"
                GirderGroupSettings = SetBBBsta(BBBSTA(polygon.StaRec))
            Case "CBBSTA"
                GirderGroupSettings = SetBBBsta(CBBSTA(polygon.StaRec))
        End Select


        'オブジェクトデータ設定ここから-------------------------------------------------------------------------
        Select Case GirderGroupSettings.CShape.KEI
            ' Kind "P" treats each solid as an axis defined by two end points plus a flag, rather
            ' than as eight ready-made corners.
            Case "P"
                ' xu is the corner buffer that SetCylinderBox fills and ProjectPointsToPlane then
                ' moves; it is sized 0 to 8.
                Dim xu(8) As Point3D
                Dim xs As Point3D
                Dim xe As Point3D
                Dim xf As Double
                Dim xg As Integer
                ' Points(1) and Points(2) of the solid are read as the start and end of the axis.
                xs = New Point3D(polygon.Solids(1).Points(1).x, polygon.Solids(1).Points(1).y, polygon.Solids(1).Points(1).z)
                xe = New Point3D(polygon.Solids(1).Points(2).x, polygon.Solids(1).Points(2).y, polygon.Solids(1).Points(2).z)
                xf = polygon.Solids(1).PointFlag
                ' SetCylinderBox builds the corners in xu from xs, xe and the flag xf; the two
                ' projections that follow then move those corners onto planes through the start
                ' and end.
                SetCylinderBox(xs, xe, xf, xu)
                'XU()で左・下・奥の配置にする。


                If Math.Abs(xs.x - xe.x) > 0.000001 Then
                    'X座標で比較して、&小さい方を&~左~&にする。
                    ProjectPointsToPlane(xu, New Plane3D(1, 0, 0, -xs.x), 0)
                    ' Used when the ends differ in x by more than 0.000001: with plane
                    ' coefficients in a·x+b·y+c·z+d=0 form, (1,0,0,-xs.x) is the plane x = xs.x
                    ' and the second plane is x = xe.x, with the last argument 0 for the start
                    ' plane and 1 for the end plane.
                    ProjectPointsToPlane(xu, New Plane3D(1, 0, 0, -xe.x), 1)
                Else
                    'Y座標で比較して、&小さい方を&~手前~&にする。
                    ProjectPointsToPlane(xu, New Plane3D(0, 1, 0, -xs.y), 0)
                    ' Reached when the x values are within tolerance, e.g. xs.x = 10 and xe.x =
                    ' 10.0000005 differ by 5e-7, so the caps become the planes y = xs.y and y =
                    ' xe.y instead.
                    ProjectPointsToPlane(xu, New Plane3D(0, 1, 0, -xe.y), 1)
                End If

                DrawSectionOutline(drawName, cutPlane, polygon.LineID, polygon.Solids(1), xu, drawing.Simple, False)

                ' The Detail loop starts again at 1, so solid 1 is drawn once into Simple and once
                ' more into Detail.
                For xg = 1 To polygon.SolidNum
                    ' ReDim gives each solid a fresh, empty corner buffer, so no corner from the
                    ' previous solid can carry over into SetCylinderBox's result.
                    ReDim xu(8)
                    xs = New Point3D(polygon.Solids(xg).Points(1).x, polygon.Solids(xg).Points(1).y, polygon.Solids(xg).Points(1).z)
                    xe = New Point3D(polygon.Solids(xg).Points(2).x, polygon.Solids(xg).Points(2).y, polygon.Solids(xg).Points(2).z)
                    xf = polygon.Solids(xg).PointFlag
                    SetCylinderBox(xs, xe, xf, xu)
                    'XU()で左・下・奥の配置にする。


                    If Math.Abs(xs.x - xe.x) > 0.000001 Then
                        'X座標で比較して、&小さい方を&~左~&にする。
                        ProjectPointsToPlane(xu, New Plane3D(1, 0, 0, -xs.x), 0)
                        ProjectPointsToPlane(xu, New Plane3D(1, 0, 0, -xe.x), 1)
                    Else
                        'Y座標で比較して、&小さい方を&~手前~&にする。
                        ProjectPointsToPlane(xu, New Plane3D(0, 1, 0, -xs.y), 0)
                        ProjectPointsToPlane(xu, New Plane3D(0, 1, 0, -xe.y), 1)
                    End If

                    ' Each solid is drawn with the same cut plane and line id as the Simple
                    ' outline, differing only in the target list.
                    DrawSectionOutline(drawName, cutPlane, polygon.LineID, polygon.Solids(xg), xu, drawing.Detail, False)
                Next xg
            ' All non-"P" kinds first merge solids into envelopes for Simple, then draw every raw
            ' solid into Detail after the inner Select.
            Case Else
                Select Case GirderGroupSettings.CShape.KEI
                    ' Kind "B" reads groups of four solids; corners 1, 2, 5 and 6 come from the
                    ' first solid of the group and corners 3, 4, 7 and 8 from the second.
                    Case "B"
                        Dim ya As Integer
                        Dim xu(8) As Point3D
                        ' With SolidNum = 8, ya takes the values 1 and 5, so the envelopes use
                        ' solids 1 and 2 and then 5 and 6; solids 3, 4, 7 and 8 reach only Detail,
                        ' and each pass reads as far as solid ya+1.
                        For ya = 1 To polygon.SolidNum Step 4
                            xu(1) = New Point3D(polygon.Solids(ya + 0).Points(1).x, polygon.Solids(ya + 0).Points(1).y, polygon.Solids(ya + 0).Points(1).z)
                            xu(2) = New Point3D(polygon.Solids(ya + 0).Points(2).x, polygon.Solids(ya + 0).Points(2).y, polygon.Solids(ya + 0).Points(2).z)
                            ' Taking the 3/4/7/8 face from the next solid lets the envelope span
                            ' both solids of the group.
                            xu(3) = New Point3D(polygon.Solids(ya + 1).Points(3).x, polygon.Solids(ya + 1).Points(3).y, polygon.Solids(ya + 1).Points(3).z)
                            xu(4) = New Point3D(polygon.Solids(ya + 1).Points(4).x, polygon.Solids(ya + 1).Points(4).y, polygon.Solids(ya + 1).Points(4).z)
                            xu(5) = New Point3D(polygon.Solids(ya + 0).Points(5).x, polygon.Solids(ya + 0).Points(5).y, polygon.Solids(ya + 0).Points(5).z)
                            xu(6) = New Point3D(polygon.Solids(ya + 0).Points(6).x, polygon.Solids(ya + 0).Points(6).y, polygon.Solids(ya + 0).Points(6).z)
                            xu(7) = New Point3D(polygon.Solids(ya + 1).Points(7).x, polygon.Solids(ya + 1).Points(7).y, polygon.Solids(ya + 1).Points(7).z)
                            xu(8) = New Point3D(polygon.Solids(ya + 1).Points(8).x, polygon.Solids(ya + 1).Points(8).y, polygon.Solids(ya + 1).Points(8).z)

                            ' The merged corners are copied point by point into a new eight-point
                            ' solid, because DrawSolidEdges takes a solid structure with points
                            ' indexed 1 to 8, not a Point3D array.
                            Dim xs As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For xi = 1 To 8
                                xs.Points(xi).x = xu(xi).x
                                xs.Points(xi).y = xu(xi).y
                                xs.Points(xi).z = xu(xi).z
                            Next xi
                            ' Only the merged envelope goes to Simple here; the unmerged solids
                            ' are added to Detail after the Select.
                            DrawSolidEdges(drawName, xs, drawing.Simple)
                        Next ya

                    ' Kind "CT" uses only the first solid of each pair; corners 3, 4, 7 and 8 are
                    ' kept and corners 1, 2, 5 and 6 are replaced by points computed from the
                    ' opposite corner and the section value HH.
                    Case "CT"
                        Dim ya As Integer
                        Dim k1 As Integer
                        Dim k2 As Integer
                        Dim xu(8) As Point3D
                        ' With SolidNum = 4, ya is 1 and then 3, so solids 2 and 4 never feed an
                        ' envelope.
                        For ya = 1 To polygon.SolidNum Step 2
                            Dim yd As New Point3D()
                            k1 = 4 : k2 = 1
                            ' CalcMove3D receives corner 4 as both its first and second point,
                            ' corner 1 as its third, plus HH, and writes its result into yd, which
                            ' becomes xu(1); the same pattern gives xu(2) from corners 3 and 2.
                            CalcMove3D(polygon.Solids(ya + 0).Points(k1).x, polygon.Solids(ya + 0).Points(k1).y, polygon.Solids(ya + 0).Points(k1).z, polygon.Solids(ya + 0).Points(k1).x, polygon.Solids(ya + 0).Points(k1).y, polygon.Solids(ya + 0).Points(k1).z, polygon.Solids(ya + 0).Points(k2).x, polygon.Solids(ya + 0).Points(k2).y, polygon.Solids(ya + 0).Points(k2).z, GirderGroupSettings.CShape.HH, yd.x, yd.y, yd.z)
                            xu(1) = New Point3D(yd.x, yd.y, yd.z)
                            k1 = 3 : k2 = 2
                            CalcMove3D(polygon.Solids(ya + 0).Points(k1).x, polygon.Solids(ya + 0).Points(k1).y, polygon.Solids(ya + 0).Points(k1).z, polygon.Solids(ya + 0).Points(k1).x, polygon.Solids(ya + 0).Points(k1).y, polygon.Solids(ya + 0).Points(k1).z, polygon.Solids(ya + 0).Points(k2).x, polygon.Solids(ya + 0).Points(k2).y, polygon.Solids(ya + 0).Points(k2).z, GirderGroupSettings.CShape.HH, yd.x, yd.y, yd.z)
                            xu(2) = New Point3D(yd.x, yd.y, yd.z)
                            ' Corners 3 and 4 are copied as they are, so the face built from
                            ' corners 1 to 4 joins two computed points to two original ones.
                            xu(3) = New Point3D(polygon.Solids(ya + 0).Points(3).x, polygon.Solids(ya + 0).Points(3).y, polygon.Solids(ya + 0).Points(3).z)
                            xu(4) = New Point3D(polygon.Solids(ya + 0).Points(4).x, polygon.Solids(ya + 0).Points(4).y, polygon.Solids(ya + 0).Points(4).z)

                            ' The far face repeats the near-face steps: corners 8 and 5 give
                            ' xu(5), and corners 7 and 6 give xu(6).
                            k1 = 8 : k2 = 5
                            CalcMove3D(polygon.Solids(ya + 0).Points(k1).x, polygon.Solids(ya + 0).Points(k1).y, polygon.Solids(ya + 0).Points(k1).z, polygon.Solids(ya + 0).Points(k1).x, polygon.Solids(ya + 0).Points(k1).y, polygon.Solids(ya + 0).Points(k1).z, polygon.Solids(ya + 0).Points(k2).x, polygon.Solids(ya + 0).Points(k2).y, polygon.Solids(ya + 0).Points(k2).z, GirderGroupSettings.CShape.HH, yd.x, yd.y, yd.z)
                            xu(5) = New Point3D(yd.x, yd.y, yd.z)
                            k1 = 7 : k2 = 6
                            CalcMove3D(polygon.Solids(ya + 0).Points(k1).x, polygon.Solids(ya + 0).Points(k1).y, polygon.Solids(ya + 0).Points(k1).z, polygon.Solids(ya + 0).Points(k1).x, polygon.Solids(ya + 0).Points(k1).y, polygon.Solids(ya + 0).Points(k1).z, polygon.Solids(ya + 0).Points(k2).x, polygon.Solids(ya + 0).Points(k2).y, polygon.Solids(ya + 0).Points(k2).z, GirderGroupSettings.CShape.HH, yd.x, yd.y, yd.z)
                            xu(6) = New Point3D(yd.x, yd.y, yd.z)
                            xu(7) = New Point3D(polygon.Solids(ya + 0).Points(7).x, polygon.Solids(ya + 0).Points(7).y, polygon.Solids(ya + 0).Points(7).z)
                            xu(8) = New Point3D(polygon.Solids(ya + 0).Points(8).x, polygon.Solids(ya + 0).Points(8).y, polygon.Solids(ya + 0).Points(8).z)

                            Dim xs As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For xi = 1 To 8
                                xs.Points(xi).x = xu(xi).x
                                xs.Points(xi).y = xu(xi).y
                                xs.Points(xi).z = xu(xi).z
                            Next xi
                            DrawSolidEdges(drawName, xs, drawing.Simple)

                        Next ya
                    ' Kind "C" merges like "B" but in groups of five: corners 1, 2, 5 and 6 come
                    ' from solid ya and corners 3, 4, 7 and 8 from solid ya+1, and solids ya+2 to
                    ' ya+4 reach only Detail.
                    Case "C"
                        Dim ya As Integer
                        Dim xu(8) As Point3D
                        ' For SolidNum = 10, ya is 1 and then 6, so the envelopes use solids 1 and
                        ' 2, then 6 and 7.
                        For ya = 1 To polygon.SolidNum Step 5
                            xu(1) = New Point3D(polygon.Solids(ya + 0).Points(1).x, polygon.Solids(ya + 0).Points(1).y, polygon.Solids(ya + 0).Points(1).z)
                            xu(2) = New Point3D(polygon.Solids(ya + 0).Points(2).x, polygon.Solids(ya + 0).Points(2).y, polygon.Solids(ya + 0).Points(2).z)
                            xu(3) = New Point3D(polygon.Solids(ya + 1).Points(3).x, polygon.Solids(ya + 1).Points(3).y, polygon.Solids(ya + 1).Points(3).z)
                            xu(4) = New Point3D(polygon.Solids(ya + 1).Points(4).x, polygon.Solids(ya + 1).Points(4).y, polygon.Solids(ya + 1).Points(4).z)

                            xu(5) = New Point3D(polygon.Solids(ya + 0).Points(5).x, polygon.Solids(ya + 0).Points(5).y, polygon.Solids(ya + 0).Points(5).z)
                            xu(6) = New Point3D(polygon.Solids(ya + 0).Points(6).x, polygon.Solids(ya + 0).Points(6).y, polygon.Solids(ya + 0).Points(6).z)
                            xu(7) = New Point3D(polygon.Solids(ya + 1).Points(7).x, polygon.Solids(ya + 1).Points(7).y, polygon.Solids(ya + 1).Points(7).z)
                            xu(8) = New Point3D(polygon.Solids(ya + 1).Points(8).x, polygon.Solids(ya + 1).Points(8).y, polygon.Solids(ya + 1).Points(8).z)

                            Dim xs As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For xi = 1 To 8
                                xs.Points(xi).x = xu(xi).x
                                xs.Points(xi).y = xu(xi).y
                                xs.Points(xi).z = xu(xi).z
                            Next xi
                            DrawSolidEdges(drawName, xs, drawing.Simple)

                        Next ya

                    ' Kind "2C" works in groups of ten and takes each corner pair from a different
                    ' solid: 1 and 5 from ya, 2 and 6 from ya+5, 3 and 7 from ya+6, 4 and 8 from
                    ' ya+1.
                    Case "2C"
                        Dim ya As Integer
                        Dim xu(8) As Point3D
                        ' For the first group (ya = 1) the envelope's corners come from solids 1,
                        ' 6, 7 and 2, so the outline spans both halves of the group.
                        For ya = 1 To polygon.SolidNum Step 10
                            xu(1) = New Point3D(polygon.Solids(ya + 0).Points(1).x, polygon.Solids(ya + 0).Points(1).y, polygon.Solids(ya + 0).Points(1).z)
                            xu(2) = New Point3D(polygon.Solids(ya + 5).Points(2).x, polygon.Solids(ya + 5).Points(2).y, polygon.Solids(ya + 5).Points(2).z)
                            xu(3) = New Point3D(polygon.Solids(ya + 6).Points(3).x, polygon.Solids(ya + 6).Points(3).y, polygon.Solids(ya + 6).Points(3).z)
                            xu(4) = New Point3D(polygon.Solids(ya + 1).Points(4).x, polygon.Solids(ya + 1).Points(4).y, polygon.Solids(ya + 1).Points(4).z)

                            xu(5) = New Point3D(polygon.Solids(ya + 0).Points(5).x, polygon.Solids(ya + 0).Points(5).y, polygon.Solids(ya + 0).Points(5).z)
                            xu(6) = New Point3D(polygon.Solids(ya + 5).Points(6).x, polygon.Solids(ya + 5).Points(6).y, polygon.Solids(ya + 5).Points(6).z)
                            xu(7) = New Point3D(polygon.Solids(ya + 6).Points(7).x, polygon.Solids(ya + 6).Points(7).y, polygon.Solids(ya + 6).Points(7).z)
                            xu(8) = New Point3D(polygon.Solids(ya + 1).Points(8).x, polygon.Solids(ya + 1).Points(8).y, polygon.Solids(ya + 1).Points(8).z)

                            Dim xs As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For xi = 1 To 8
                                xs.Points(xi).x = xu(xi).x
                                xs.Points(xi).y = xu(xi).y
                                xs.Points(xi).z = xu(xi).z
                            Next xi
                            DrawSolidEdges(drawName, xs, drawing.Simple)

                        Next ya

                    ' Kind "2M" uses the same corner pattern as "2C" on groups of six, with
                    ' offsets 0, 3, 4 and 1; for ya = 1 that means solids 1, 4, 5 and 2.
                    Case "2M"
                        Dim ya As Integer
                        Dim xu(8) As Point3D
                        For ya = 1 To polygon.SolidNum Step 6
                            xu(1) = New Point3D(polygon.Solids(ya + 0).Points(1).x, polygon.Solids(ya + 0).Points(1).y, polygon.Solids(ya + 0).Points(1).z)
                            xu(2) = New Point3D(polygon.Solids(ya + 3).Points(2).x, polygon.Solids(ya + 3).Points(2).y, polygon.Solids(ya + 3).Points(2).z)
                            xu(3) = New Point3D(polygon.Solids(ya + 4).Points(3).x, polygon.Solids(ya + 4).Points(3).y, polygon.Solids(ya + 4).Points(3).z)
                            xu(4) = New Point3D(polygon.Solids(ya + 1).Points(4).x, polygon.Solids(ya + 1).Points(4).y, polygon.Solids(ya + 1).Points(4).z)

                            xu(5) = New Point3D(polygon.Solids(ya + 0).Points(5).x, polygon.Solids(ya + 0).Points(5).y, polygon.Solids(ya + 0).Points(5).z)
                            xu(6) = New Point3D(polygon.Solids(ya + 3).Points(6).x, polygon.Solids(ya + 3).Points(6).y, polygon.Solids(ya + 3).Points(6).z)
                            xu(7) = New Point3D(polygon.Solids(ya + 4).Points(7).x, polygon.Solids(ya + 4).Points(7).y, polygon.Solids(ya + 4).Points(7).z)
                            xu(8) = New Point3D(polygon.Solids(ya + 1).Points(8).x, polygon.Solids(ya + 1).Points(8).y, polygon.Solids(ya + 1).Points(8).z)

                            Dim xs As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For xi = 1 To 8
                                xs.Points(xi).x = xu(xi).x
                                xs.Points(xi).y = xu(xi).y
                                xs.Points(xi).z = xu(xi).z
                            Next xi
                            DrawSolidEdges(drawName, xs, drawing.Simple)

                        Next ya
                    ' Kind "L" builds one envelope per pair, taking corners 1 and 5 from solid
                    ' ya+1, corners 3, 4, 7 and 8 from solid ya, and corners 2 and 6 from values
                    ' computed with the width BB.
                    Case "L"
                        Dim ya As Integer
                        Dim k1 As Integer
                        Dim k2 As Integer
                        Dim xu(8) As Point3D
                        For ya = 1 To polygon.SolidNum Step 2
                            Dim yd As New Point3D()
                            Dim yt As New Point3D()

                            k1 = 1 : k2 = 2
                            ' yd comes from corners 1 and 2 of the second solid and BB, and yt
                            ' from corners 5 and 6; they become xu(2) and xu(6).
                            CalcMove3D(polygon.Solids(ya + 1).Points(k1).x, polygon.Solids(ya + 1).Points(k1).y, polygon.Solids(ya + 1).Points(k1).z, polygon.Solids(ya + 1).Points(k1).x, polygon.Solids(ya + 1).Points(k1).y, polygon.Solids(ya + 1).Points(k1).z, polygon.Solids(ya + 1).Points(k2).x, polygon.Solids(ya + 1).Points(k2).y, polygon.Solids(ya + 1).Points(k2).z, GirderGroupSettings.CShape.BB, yd.x, yd.y, yd.z)
                            k1 = 5 : k2 = 6
                            CalcMove3D(polygon.Solids(ya + 1).Points(k1).x, polygon.Solids(ya + 1).Points(k1).y, polygon.Solids(ya + 1).Points(k1).z, polygon.Solids(ya + 1).Points(k1).x, polygon.Solids(ya + 1).Points(k1).y, polygon.Solids(ya + 1).Points(k1).z, polygon.Solids(ya + 1).Points(k2).x, polygon.Solids(ya + 1).Points(k2).y, polygon.Solids(ya + 1).Points(k2).z, GirderGroupSettings.CShape.BB, yt.x, yt.y, yt.z)

                            ' The original corners 1 and 5 of the second solid are kept beside the
                            ' computed points, so each face mixes points from both solids of the
                            ' pair.
                            xu(1) = New Point3D(polygon.Solids(ya + 1).Points(1).x, polygon.Solids(ya + 1).Points(1).y, polygon.Solids(ya + 1).Points(1).z)
                            xu(2) = New Point3D(yd.x, yd.y, yd.z)
                            xu(3) = New Point3D(polygon.Solids(ya + 0).Points(3).x, polygon.Solids(ya + 0).Points(3).y, polygon.Solids(ya + 0).Points(3).z)
                            xu(4) = New Point3D(polygon.Solids(ya + 0).Points(4).x, polygon.Solids(ya + 0).Points(4).y, polygon.Solids(ya + 0).Points(4).z)

                            xu(5) = New Point3D(polygon.Solids(ya + 1).Points(5).x, polygon.Solids(ya + 1).Points(5).y, polygon.Solids(ya + 1).Points(5).z)
                            xu(6) = New Point3D(yt.x, yt.y, yt.z)
                            xu(7) = New Point3D(polygon.Solids(ya + 0).Points(7).x, polygon.Solids(ya + 0).Points(7).y, polygon.Solids(ya + 0).Points(7).z)
                            xu(8) = New Point3D(polygon.Solids(ya + 0).Points(8).x, polygon.Solids(ya + 0).Points(8).y, polygon.Solids(ya + 0).Points(8).z)

                            Dim xs As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For xi = 1 To 8
                                xs.Points(xi).x = xu(xi).x
                                xs.Points(xi).y = xu(xi).y
                                xs.Points(xi).z = xu(xi).z
                            Next xi
                            DrawSolidEdges(drawName, xs, drawing.Simple)

                        Next ya
                    ' Kind "2L" works in groups of four: solids ya+1 and ya+3 supply the computed
                    ' points, solids ya and ya+3 supply the copied corners, and solid ya+2 is read
                    ' only in the Detail pass.
                    Case "2L"
                        Dim ya As Integer
                        Dim xu(8) As Point3D
                        For ya = 1 To polygon.SolidNum Step 4
                            Dim yd1 As New Point3D()
                            Dim yt1 As New Point3D()
                            Dim yd2 As New Point3D()
                            Dim yt2 As New Point3D()
                            Dim k1 As Integer
                            Dim k2 As Integer

                            k1 = 2 : k2 = 1
                            ' On solid ya+1 the direction runs from corner 2 toward corner 1 (and
                            ' 6 toward 5 for yt1), the reverse of the order used on solid ya+3
                            ' below.
                            CalcMove3D(polygon.Solids(ya + 1).Points(k1).x, polygon.Solids(ya + 1).Points(k1).y, polygon.Solids(ya + 1).Points(k1).z, polygon.Solids(ya + 1).Points(k1).x, polygon.Solids(ya + 1).Points(k1).y, polygon.Solids(ya + 1).Points(k1).z, polygon.Solids(ya + 1).Points(k2).x, polygon.Solids(ya + 1).Points(k2).y, polygon.Solids(ya + 1).Points(k2).z, GirderGroupSettings.CShape.BB, yd1.x, yd1.y, yd1.z)
                            k1 = 6 : k2 = 5
                            CalcMove3D(polygon.Solids(ya + 1).Points(k1).x, polygon.Solids(ya + 1).Points(k1).y, polygon.Solids(ya + 1).Points(k1).z, polygon.Solids(ya + 1).Points(k1).x, polygon.Solids(ya + 1).Points(k1).y, polygon.Solids(ya + 1).Points(k1).z, polygon.Solids(ya + 1).Points(k2).x, polygon.Solids(ya + 1).Points(k2).y, polygon.Solids(ya + 1).Points(k2).z, GirderGroupSettings.CShape.BB, yt1.x, yt1.y, yt1.z)

                            k1 = 1 : k2 = 2
                            CalcMove3D(polygon.Solids(ya + 3).Points(k1).x, polygon.Solids(ya + 3).Points(k1).y, polygon.Solids(ya + 3).Points(k1).z, polygon.Solids(ya + 3).Points(k1).x, polygon.Solids(ya + 3).Points(k1).y, polygon.Solids(ya + 3).Points(k1).z, polygon.Solids(ya + 3).Points(k2).x, polygon.Solids(ya + 3).Points(k2).y, polygon.Solids(ya + 3).Points(k2).z, GirderGroupSettings.CShape.BB, yd2.x, yd2.y, yd2.z)
                            k1 = 5 : k2 = 6
                            CalcMove3D(polygon.Solids(ya + 3).Points(k1).x, polygon.Solids(ya + 3).Points(k1).y, polygon.Solids(ya + 3).Points(k1).z, polygon.Solids(ya + 3).Points(k1).x, polygon.Solids(ya + 3).Points(k1).y, polygon.Solids(ya + 3).Points(k1).z, polygon.Solids(ya + 3).Points(k2).x, polygon.Solids(ya + 3).Points(k2).y, polygon.Solids(ya + 3).Points(k2).z, GirderGroupSettings.CShape.BB, yt2.x, yt2.y, yt2.z)

                            ' Corners 1 and 2 of the envelope are both computed points (yd1 from
                            ' solid ya+1, yd2 from solid ya+3), as are corners 5 and 6 (yt1, yt2);
                            ' corners 3 and 7 come from solid ya+3, and corners 4 and 8 from solid
                            ' ya.
                            xu(1) = New Point3D(yd1.x, yd1.y, yd1.z)
                            xu(2) = New Point3D(yd2.x, yd2.y, yd2.z)
                            xu(3) = New Point3D(polygon.Solids(ya + 3).Points(3).x, polygon.Solids(ya + 3).Points(3).y, polygon.Solids(ya + 3).Points(3).z)
                            xu(4) = New Point3D(polygon.Solids(ya + 0).Points(4).x, polygon.Solids(ya + 0).Points(4).y, polygon.Solids(ya + 0).Points(4).z)

                            xu(5) = New Point3D(yt1.x, yt1.y, yt1.z)
                            xu(6) = New Point3D(yt2.x, yt2.y, yt2.z)
                            xu(7) = New Point3D(polygon.Solids(ya + 3).Points(7).x, polygon.Solids(ya + 3).Points(7).y, polygon.Solids(ya + 3).Points(7).z)
                            xu(8) = New Point3D(polygon.Solids(ya + 0).Points(8).x, polygon.Solids(ya + 0).Points(8).y, polygon.Solids(ya + 0).Points(8).z)

                            Dim xs As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For xi = 1 To 8
                                xs.Points(xi).x = xu(xi).x
                                xs.Points(xi).y = xu(xi).y
                                xs.Points(xi).z = xu(xi).z
                            Next xi
                            DrawSolidEdges(drawName, xs, drawing.Simple)

                        Next ya
                    ' Any other kind, including an empty KEI, is merged in groups of three with
                    ' the "B" corner pattern: solid yx gives corners 1, 2, 5 and 6, solid yx+1
                    ' gives 3, 4, 7 and 8, and solid yx+2 reaches only Detail.
                    Case Else
                        Dim yx As Integer
                        Dim xu(8) As Point3D
                        ' For SolidNum = 6, yx is 1 and then 4, so the envelopes use solids 1 and
                        ' 2, then 4 and 5.
                        For yx = 1 To polygon.SolidNum Step 3
                            xu(1) = New Point3D(polygon.Solids(yx + 0).Points(1).x, polygon.Solids(yx + 0).Points(1).y, polygon.Solids(yx + 0).Points(1).z)
                            xu(2) = New Point3D(polygon.Solids(yx + 0).Points(2).x, polygon.Solids(yx + 0).Points(2).y, polygon.Solids(yx + 0).Points(2).z)
                            xu(3) = New Point3D(polygon.Solids(yx + 1).Points(3).x, polygon.Solids(yx + 1).Points(3).y, polygon.Solids(yx + 1).Points(3).z)
                            xu(4) = New Point3D(polygon.Solids(yx + 1).Points(4).x, polygon.Solids(yx + 1).Points(4).y, polygon.Solids(yx + 1).Points(4).z)
                            xu(5) = New Point3D(polygon.Solids(yx + 0).Points(5).x, polygon.Solids(yx + 0).Points(5).y, polygon.Solids(yx + 0).Points(5).z)
                            xu(6) = New Point3D(polygon.Solids(yx + 0).Points(6).x, polygon.Solids(yx + 0).Points(6).y, polygon.Solids(yx + 0).Points(6).z)
                            xu(7) = New Point3D(polygon.Solids(yx + 1).Points(7).x, polygon.Solids(yx + 1).Points(7).y, polygon.Solids(yx + 1).Points(7).z)
                            xu(8) = New Point3D(polygon.Solids(yx + 1).Points(8).x, polygon.Solids(yx + 1).Points(8).y, polygon.Solids(yx + 1).Points(8).z)

                            Dim xs As New Polygon3DArrayxStructure.Polygon3DSolid(8)
                            For xi = 1 To 8
                                xs.Points(xi).x = xu(xi).x
                                xs.Points(xi).y = xu(xi).y
                                xs.Points(xi).z = xu(xi).z
                            Next xi
                            DrawSolidEdges(drawName, xs, drawing.Simple)
                        Next yx

                    End Select


                ' Runs for every non-"P" kind after its Simple pass: each of the SolidNum solids
                ' is drawn as it is into Detail, without cutPlane or LineID.
                For xg = 1 To polygon.SolidNum
                    DrawSolidEdges(drawName, polygon.Solids(xg), drawing.Detail)
                Next xg

        End Select
        'オブジェクトデータ設定ここまで-------------------------------------------------------------------------


        Return drawing

    End Function

End Class
End Namespace
