' Finds which other polygon groups continue from the start or the end of one target polygon group.
' Each end point of the target is tested against the face planes of every other group of kind
' SharID, SkobID or 2702, and then the faces are checked for overlap in plan. The target's box
' supplies a start-face outline and an end-face outline in XY. Each candidate supplies its own
' faces, built by GetShariBoxCoordinate or by SetPolygonPoint. Matches are collected into six
' index lists, split by candidate kind and by which end they touch, and then flattened into one
' connection array. The scan reads the shared Poly3D and Tolerance, and the shared FileFormat
' settings are read at entry and assigned back before returning.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' 判定対象線分組の始端・終端に連続する線分組を求める
    ''' </summary>
    ''' <param name="k">判定対象線分組の番号</param>
    ''' <param name="Pd">判定対象線分組</param>
    ''' <param name="PHsta">判定対象線分組の断面データ</param>
    ''' <param name="RGsta">斜材の断面データ</param>
    ''' <param name="RGKsta">角度付き斜材の断面データ</param>
    ''' <returns>連続する線分組の接続情報</returns>
    ''' <remarks></remarks>
    Friend Shared Function BuildPolygonConnections(ByVal k As Integer, ByVal Pd As FileFormat.Polygon3DArrayxStructure, ByVal PHsta() As FileFormat.PPTHAIxStructure, ByVal RGsta() As FileFormat.GGGHAIxStructure, ByVal RGKsta() As FileFormat.KOBTHAIxStructure) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect()

        ' Slot 0 is never filled and connections are appended from index 1, so a call with no
        ' match returns a one-element array holding only a default entry.
        Dim PolyContinues(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DConnect
        Dim Sx, Sy, Sz, Ex, Ey, Ez As Double
        Dim BoxX(0), BoxY(0), BoxZ(0) As Double
        Dim PolySx(0), PolySy(0), PolyEx(0), PolyEy(0) As Double
        ' These six shared settings are read here and the same six are assigned back just before
        ' returning, so a setting added here needs a matching write-back at the end.
        Dim CCCsta As FileFormat.CCCSTAxStructure = SetDataClass.SetCCCsta(FileFormat.ColumnCoreSettings)
        Dim CCChai As FileFormat.CCCHAIxStructure = SetDataClass.SetCCChai(FileFormat.ColumnCoreHatch)
        Dim BPLsta As FileFormat.BPLSTAxStructure = SetDataClass.SetBPLsta(FileFormat.BasePlateSettings)
        Dim CBPsta As FileFormat.CBPSTAxStructure = SetDataClass.SetCBPsta(FileFormat.ColumnBasePlateSettings)
        Dim GGGsta As FileFormat.GGGSTAxStructure = SetDataClass.SetGGGsta(FileFormat.GirderGroupSettings)
        Dim GGGhai As FileFormat.GGGHAIxStructure = SetDataClass.SetGGGhai(FileFormat.GirderGroupHatch)


        '判定対象線分の座標の保存
        Sx = Pd.SinSx
        ' The target's start point (Sx, Sy, Sz) and end point (Ex, Ey, Ez) are the two points
        ' tested against every candidate's faces below.
        Sy = Pd.SinSy
        Sz = Pd.SinSz
        Ex = Pd.SinEx
        Ey = Pd.SinEy
        Ez = Pd.SinEz
        ' GetShasiBoxCoordinate fills corners 1 to 8 of the target's box, and the copies below
        ' pair corner n with corner n+4: corners 1 to 4 give the start outline and corners 5 to 8
        ' give the end outline.
        GetShasiBoxCoordinate(PHsta, Pd, BoxX, BoxY, BoxZ)

        ' Only X and Y are kept, because the overlap test works in plan while the height is
        ' covered by the plane distance test.
        ReDim PolySx(4)
        ReDim PolySy(4)
        ReDim PolyEx(4)
        ReDim PolyEy(4)

        PolySx(1) = BoxX(1)
        PolySy(1) = BoxY(1)
        PolyEx(1) = BoxX(5)
        PolyEy(1) = BoxY(5)

        PolySx(2) = BoxX(2)
        PolySy(2) = BoxY(2)
        PolyEx(2) = BoxX(6)
        PolyEy(2) = BoxY(6)

        PolySx(3) = BoxX(3)
        PolySy(3) = BoxY(3)
        PolyEx(3) = BoxX(7)
        PolyEy(3) = BoxY(7)

        PolySx(4) = BoxX(4)
        PolySy(4) = BoxY(4)
        PolyEx(4) = BoxX(8)
        PolyEy(4) = BoxY(8)


        '判定する線分組のいずれかの線分との連続する線分の判定
        Dim YPS(0), YPE(0), YPSs(0), YPEe(0), KPSs(0), KPEe(0) As Integer
        ' The target itself (index k) is skipped, so it is never reported as its own neighbour.
        For ao As Integer = 1 To Poly3D.PolygonCount
            If ao = k Then Continue For
            Select Case Poly3D.AllData.PolygonArray(ao).LineID
                ' For these two kinds the floor test is a true interval overlap: target floors 2–4
                ' and candidate floors 4–6 pass because 2 <= 6 and 4 <= 4.
                Case CadLineID.SharID, CadLineID.SkobID

                    '階の範囲が重なる場合だけチェックする
                    If Pd.FloorFrom <= Poly3D.AllData.PolygonArray(ao).FloorTo And Poly3D.AllData.PolygonArray(ao).FloorFrom <= Pd.FloorTo Then

                        '判定する線分組の座標
                        Dim PoSx(0, 0), PoSy(0, 0), PoSz(0, 0) As Double
                        Dim Sinsx, Sinsy, Sinsz, Sinex, Siney, Sinez As Double
                        Sinsx = Poly3D.AllData.PolygonArray(ao).SinSx
                        Sinsy = Poly3D.AllData.PolygonArray(ao).SinSy
                        Sinsz = Poly3D.AllData.PolygonArray(ao).SinSz
                        Sinex = Poly3D.AllData.PolygonArray(ao).SinEx
                        Siney = Poly3D.AllData.PolygonArray(ao).SinEy
                        Sinez = Poly3D.AllData.PolygonArray(ao).SinEz

                        Select Case Poly3D.AllData.PolygonArray(ao).LineID
                            Case CadLineID.SharID
                                ' GetShariBoxCoordinate returns one box per row, with corners in
                                ' columns 1 to 8, and the section table passed depends on the
                                ' candidate's kind.
                                GetShariBoxCoordinate(RGsta, Poly3D.AllData.PolygonArray(ao), PoSx, PoSy, PoSz)
                            Case CadLineID.SkobID
                                GetShariBoxCoordinate(RGKsta, Poly3D.AllData.PolygonArray(ao), PoSx, PoSy, PoSz)
                        End Select

                        Dim Pow As Integer

                        ' One pass is made for each box row from 1 to UBound, and row 0 is not
                        ' read.
                        For Pow = 1 To UBound(PoSx)

                            Dim Pos(4), Poy(4), Poz(4) As Double
                            Dim Epx(4), Epy(4), Epz(4) As Double
                            Dim CCX As Double = 0
                            Dim CCY As Double = 0
                            Dim CCz As Double
                            Dim Pcx As Double = 0
                            Dim Pcy As Double = 0
                            Dim Pcz As Double
                            Dim PPd As Double = 0
                            Dim PSsta As Boolean = False
                            Dim PSend As Boolean = False

                            ' Pos/Poy/Poz take one face of the box (corners 1, 5, 6, 2) and
                            ' Epx/Epy/Epz take the opposite face (corners 4, 8, 7, 3).
                            Pos(1) = PoSx(Pow, 1)
                            Poy(1) = PoSy(Pow, 1)
                            Poz(1) = PoSz(Pow, 1)

                            Pos(2) = PoSx(Pow, 5)
                            Poy(2) = PoSy(Pow, 5)
                            Poz(2) = PoSz(Pow, 5)

                            Pos(3) = PoSx(Pow, 6)
                            Poy(3) = PoSy(Pow, 6)
                            Poz(3) = PoSz(Pow, 6)

                            Pos(4) = PoSx(Pow, 2)
                            Poy(4) = PoSy(Pow, 2)
                            Poz(4) = PoSz(Pow, 2)

                            Epx(1) = PoSx(Pow, 4)
                            Epy(1) = PoSy(Pow, 4)
                            Epz(1) = PoSz(Pow, 4)

                            Epx(2) = PoSx(Pow, 8)
                            Epy(2) = PoSy(Pow, 8)
                            Epz(2) = PoSz(Pow, 8)

                            Epx(3) = PoSx(Pow, 7)
                            Epy(3) = PoSy(Pow, 7)
                            Epz(3) = PoSz(Pow, 7)

                            Epx(4) = PoSx(Pow, 3)
                            Epy(4) = PoSy(Pow, 3)
                            Epz(4) = PoSz(Pow, 3)


                            ' Each face centre is a plain corner average, so X corners 0, 10, 10,
                            ' 0 give 5. The Pos centre (CCX, CCY) serves the end-point test and
                            ' the Epx centre (Pcx, Pcy) serves the start-point test.
                            CCX = (Pos(1) + Pos(2) + Pos(3) + Pos(4)) / 4
                            CCY = (Poy(1) + Poy(2) + Poy(3) + Poy(4)) / 4
                            CCz = (Poz(1) + Poz(2) + Poz(3) + Poz(4)) / 4


                            Pcx = (Epx(1) + Epx(2) + Epx(3) + Epx(4)) / 4
                            Pcy = (Epy(1) + Epy(2) + Epy(3) + Epy(4)) / 4
                            Pcz = (Epz(1) + Epz(2) + Epz(3) + Epz(4)) / 4


                            ' Each plane is defined by the first three corners of its face only,
                            ' so the fourth corner takes no part in it.
                            Dim PSp As New CoordTool.Plane3D(Pos(1), Poy(1), Poz(1), Pos(2), Poy(2), Poz(2), Pos(3), Poy(3), Poz(3))
                            Dim PEp As New CoordTool.Plane3D(Epx(1), Epy(1), Epz(1), Epx(2), Epy(2), Epz(2), Epx(3), Epy(3), Epz(3))

                            ' PSsta and PSend are re-initialised to False on every pass of the box
                            ' loop, so these checks run for every box.
                            If PSsta = False Then
                                Dim P As New CoordTool.Point3D(Sx, Sy, Sz)
                                ' The start point passes if it lies within Tolerance of either
                                ' face plane. PEp is tried first and PSp only if that misses, so a
                                ' distance of 0.3 to PEp with a Tolerance of 1 passes without
                                ' measuring PSp.
                                PPd = Math.Abs(CoordTool.PlanePointDist(PEp, P))

                                If PPd > Tolerance Then
                                    Dim PP As New CoordTool.Point3D(Sx, Sy, Sz)
                                    PPd = Math.Abs(CoordTool.PlanePointDist(PSp, PP))
                                End If

                                If PPd <= Tolerance Then
                                    ' The plan check compares the target's start outline with the
                                    ' candidate's Epx/Epy face and its centre, and uses this same
                                    ' face whichever of the two planes matched.
                                    If RegionsOverlap(Sx, Sy, PolySx, PolySy, Pcx, Pcy, Epx, Epy) = True Then

                                        Select Case Poly3D.AllData.PolygonArray(ao).LineID
                                            Case CadLineID.SharID
                                                ' Start-side matches go to YPS or YPSs according to
                                                ' the candidate's kind.
                                                AddUnique(ao, YPS)
                                            Case CadLineID.SkobID
                                                AddUnique(ao, YPSs)
                                        End Select
                                        PSsta = True
                                    End If
                                End If

                            End If

                            If PSend = False Then

                                ' The end point repeats the same test, but the overlap uses the
                                ' target's end outline against the candidate's Pos/Poy face with
                                ' its centre CCX, CCY.
                                Dim P As New CoordTool.Point3D(Ex, Ey, Ez)
                                PPd = Math.Abs(CoordTool.PlanePointDist(PEp, P))

                                If PPd > Tolerance Then
                                    Dim PP As New CoordTool.Point3D(Ex, Ey, Ez)
                                    PPd = Math.Abs(CoordTool.PlanePointDist(PSp, PP))
                                End If

                                If PPd <= Tolerance Then
                                    If RegionsOverlap(Ex, Ey, PolyEx, PolyEy, CCX, CCY, Pos, Poy) = True Then

                                        Select Case Poly3D.AllData.PolygonArray(ao).LineID
                                            Case CadLineID.SharID
                                                AddUnique(ao, YPE)
                                            Case CadLineID.SkobID
                                                AddUnique(ao, YPEe)
                                        End Select

                                        PSend = True
                                    End If
                                End If
                            End If
                            ' The loop stops early only when a single box has matched both ends,
                            ' because the flags do not carry over between boxes.
                            If PSsta = True And PSend = True Then Exit For
                        Next
                    End If

                ' Kind 2702 uses a looser floor test: only the candidate's FloorFrom has to fall
                ' inside the target's range, so a candidate starting below the target is skipped
                ' even if it reaches into it.
                Case 2702

                    If Pd.FloorFrom <= Poly3D.AllData.PolygonArray(ao).FloorFrom And Poly3D.AllData.PolygonArray(ao).FloorFrom <= Pd.FloorTo Then

                        '判定する線分組の座標
                        Dim PoSx(0, 0), PoSy(0, 0), PoSz(0, 0) As Double

                        '線分座標の取得
                        Dim Psx(0), Psy(0), PEx(0), PEy(0), PsZz(0), PEz(0) As Double
                        Dim YpsU As Double = 0
                        Dim ZpsU As Double = 0
                        Dim Ys As Double = 0
                        Dim YpsL As Double = 0
                        Dim ZpsL As Double = 0
                        Dim Zs As Double = 0
                        Dim PlanePs As Integer

                        Dim Buzai As Double = Poly3D.AllData.PolygonArray(ao).Buzai1

                        ' SetPolygonPoint fills a 2-D point table. Row PlanePs, one below the last
                        ' row, holds the outline, with its point count in column 0 and the points
                        ' in columns 1 to Linecount.
                        SetDataClass.SetPolygonPoint(Poly3D.AllData.PolygonArray(ao), PoSx, PoSy, PoSz)
                        PlanePs = UBound(PoSx, 1) - 1
                        Dim Linecount As Integer = PoSx(PlanePs, 0)

                        ' The outline needs at least three points, because the planes below read
                        ' indices 1 to 3.
                        ReDim Psx(Linecount)
                        ReDim Psy(Linecount)
                        ReDim PsZz(Linecount)
                        ReDim PEx(Linecount)
                        ReDim PEy(Linecount)
                        ReDim PEz(Linecount)

                        '各点の座標と中心座標を求める
                        For i As Integer = 1 To Linecount

                            ' Both point sets share the same X and Y and differ only in Z, where
                            ' the Ps set is lowered by Buzai. A point at Z 3000 with a Buzai of
                            ' 200 gives 2800 in PsZz and 3000 in PEz, so the two planes lie Buzai
                            ' apart.
                            Psx(i) = PoSx(PlanePs, i)
                            YpsU = YpsU + Psx(i)
                            PEx(i) = PoSx(PlanePs, i)
                            YpsL = YpsL + PEx(i)

                            Psy(i) = PoSy(PlanePs, i)
                            ZpsU = ZpsU + Psy(i)
                            PEy(i) = PoSy(PlanePs, i)
                            ZpsL = ZpsL + PEy(i)

                            PsZz(i) = PoSz(PlanePs, i) - Buzai
                            Ys = Ys + PsZz(i)
                            PEz(i) = PoSz(PlanePs, i)
                            Zs = Zs + PEz(i)

                        Next

                        ' The averages give the outline's plan centre. Despite their names, YpsU
                        ' and YpsL both hold the mean X, and ZpsU and ZpsL both hold the mean Y.
                        YpsU = YpsU / Linecount
                        ZpsU = ZpsU / Linecount
                        Ys = Ys / Linecount
                        YpsL = YpsL / Linecount
                        ZpsL = ZpsL / Linecount
                        Zs = Zs / Linecount

                        Dim PSp As New CoordTool.Plane3D(Psx(1), Psy(1), PsZz(1), Psx(2), Psy(2), PsZz(2), Psx(3), Psy(3), PsZz(3))
                        Dim PEp As New CoordTool.Plane3D(PEx(1), PEy(1), PEz(1), PEx(2), PEy(2), PEz(2), PEx(3), PEy(3), PEz(3))

                        Dim Wk As Double

                        Dim P As New CoordTool.Point3D(Sx, Sy, Sz)
                        ' The start point is tested only against the unlowered plane PEp, with no
                        ' fallback to the other plane as in the box case, and a match goes to
                        ' KPSs.
                        Wk = Math.Abs(CoordTool.PlanePointDist(PEp, P))
                        If Wk <= Tolerance Then
                            If RegionsOverlap(Sx, Sy, PolySx, PolySy, YpsL, ZpsL, PEx, PEy) = True Then
                                AddUnique(ao, KPSs)
                            End If
                        End If

                        P = New CoordTool.Point3D(Ex, Ey, Ez)
                        ' The end point is tested only against the lowered plane PSp, and a match
                        ' goes to KPEe.
                        Wk = Math.Abs(CoordTool.PlanePointDist(PSp, P))

                        If Wk <= Tolerance Then
                            If RegionsOverlap(Ex, Ey, PolyEx, PolyEy, YpsU, ZpsU, Psx, Psy) = True Then
                                AddUnique(ao, KPEe)
                            End If
                        End If
                    End If
            End Select

        Next

        '始端側と終端側で連続する線分組を戻り値の配列に格納
        If UBound(YPS) > 0 Or UBound(YPSs) > 0 Or UBound(KPSs) > 0 Then

            ' Start-side matches are written with SideNo 2 and end-side matches with SideNo 1. The
            ' order is YPS, YPSs, KPSs, then YPE, YPEe, KPEe, and the same index may appear on
            ' both sides.
            Dim SideNo As Integer = 2

            For i1 As Integer = 1 To UBound(YPS)

                ' The result grows by one element per connection, and slot 0 stays unused.
                ReDim Preserve PolyContinues(UBound(PolyContinues) + 1)

                PolyContinues(UBound(PolyContinues)) _
                     = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(SideNo, YPS(i1))

            Next
            For i2 As Integer = 1 To UBound(YPSs)

                ReDim Preserve PolyContinues(UBound(PolyContinues) + 1)

                PolyContinues(UBound(PolyContinues)) _
                     = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(SideNo, YPSs(i2))

            Next
            For i3 As Integer = 1 To UBound(KPSs)

                ReDim Preserve PolyContinues(UBound(PolyContinues) + 1)

                PolyContinues(UBound(PolyContinues)) _
                     = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(SideNo, KPSs(i3))

            Next

        End If

        If UBound(YPE) > 0 Or UBound(YPEe) > 0 Or UBound(KPEe) > 0 Then

            Dim SideNo As Integer = 1

            For i4 As Integer = 1 To UBound(YPE)

                ReDim Preserve PolyContinues(UBound(PolyContinues) + 1)

                PolyContinues(UBound(PolyContinues)) _
                     = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(SideNo, YPE(i4))

            Next
            For i5 As Integer = 1 To UBound(YPEe)

                ReDim Preserve PolyContinues(UBound(PolyContinues) + 1)

                PolyContinues(UBound(PolyContinues)) _
                     = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(SideNo, YPEe(i5))

            Next
            For i6 As Integer = 1 To UBound(KPEe)

                ReDim Preserve PolyContinues(UBound(PolyContinues) + 1)

                PolyContinues(UBound(PolyContinues)) _
                     = New FileFormat.Polygon3DArrayxStructure.Polygon3DConnect(SideNo, KPEe(i6))

            Next

        End If

        ' The six settings read at entry are assigned back here, so after the call these shared
        ' fields hold the values captured at the start.
        FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(CCCsta)
        FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(CCChai)
        FileFormat.BasePlateSettings = SetDataClass.SetBPLsta(BPLsta)
        FileFormat.ColumnBasePlateSettings = SetDataClass.SetCBPsta(CBPsta)
        FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(GGGsta)
        FileFormat.GirderGroupHatch = SetDataClass.SetGGGhai(GGGhai)

        ' Callers read connections from index 1 to UBound, because index 0 holds no connection.
        BuildPolygonConnections = PolyContinues
    End Function
End Class
End Namespace
