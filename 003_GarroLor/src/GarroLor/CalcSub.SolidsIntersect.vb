' Provides shared helpers for CalcSub that find a record in Poly3D.AllData by category code and
' group number, keep 1-based integer index lists, and test whether two shapes overlap or touch in
' plan. A further routine turns one column-core polygon into the eight corners of a box. Every
' array here follows a 1-based convention, so slot 0 is left unused by the loops. The overlap and
' touch tests read only x and y, so height never affects them. GetShasiBoxCoordinate also writes
' the shared FileFormat.ColumnCoreHatch and FileFormat.ColumnCoreSettings values as a side effect
' of building the corners.
Option Strict Off

Imports SCLib4
Imports GarroLor.JobData
Imports GarroLor.SetDataClass
Imports App.Geometry

Namespace GarroLor
Partial Public Class CalcSub


    ''' <summary>
    ''' Maps a category code to one of the Poly3D.AllData arrays and scans it linearly from index 1.
    ''' It returns the first index whose key equals GID, so if the key appears twice, the lower
    ''' index wins.
    ''' </summary>
    Private Shared Function FindPolygonIndex(nam As String, GID As Integer) As Integer
        Dim ii As Integer = 0

        ' A code that matches no Case skips every loop and falls straight through to return 0.
        Select Case nam
            Case "FFFHAI"
                For i = 1 To UBound(Poly3D.AllData.FFhai)
                    If Poly3D.AllData.FFhai(i).GID = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            Case "NNNHAI"
                For i = 1 To UBound(Poly3D.AllData.NNhai)
                    If Poly3D.AllData.NNhai(i).GID = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            Case "FCCHAI"
                For i = 1 To UBound(Poly3D.AllData.FChai)
                    If Poly3D.AllData.FChai(i).GID = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            ' Both kinds search CChai and compare GroupId, not GID.
            Case "CCCHAI", "BPLHAI"  '17.11改訂対応
                For i = 1 To UBound(Poly3D.AllData.CChai)
                    If Poly3D.AllData.CChai(i).GroupId = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            Case "PPPHAI"
                For i = 1 To UBound(Poly3D.AllData.PPhai)
                    If Poly3D.AllData.PPhai(i).GID = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            ' GGGHAI, WWWHAI and XWWHAI also match on GroupId rather than GID, like the CChai case
            ' above.
            Case "GGGHAI"
                For i = 1 To UBound(Poly3D.AllData.GGhai)
                    If Poly3D.AllData.GGhai(i).GroupId = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            Case "WWWHAI"
                For i = 1 To UBound(Poly3D.AllData.WWhai)
                    If Poly3D.AllData.WWhai(i).GroupId = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            Case "XWWHAI"
                For i = 1 To UBound(Poly3D.AllData.XWhai)
                    If Poly3D.AllData.XWhai(i).GroupId = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            Case "BRACHAI"
                For i = 1 To UBound(Poly3D.AllData.BRAThai)
                    If Poly3D.AllData.BRAThai(i).GID = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            Case "KOBAHAI"
                For i = 1 To UBound(Poly3D.AllData.KOBAhai)
                    If Poly3D.AllData.KOBAhai(i).GID = GID Then
                        ii = i
                        Exit For
                    End If
                Next
            Case "SLABHAI"
                For i = 1 To UBound(Poly3D.AllData.SLABhai)
                    If Poly3D.AllData.SLABhai(i).GID = GID Then
                        ii = i
                        Exit For
                    End If
                Next

        End Select
        ' Because every scan starts at 1, a result of 0 can only mean "not found" and never names
        ' a real record; callers must check for it before indexing.
        Return ii
    End Function

    ''' <summary>
    ''' Reports whether Num occurs in DataArry(1..UBound). Slot 0 is not examined.
    ''' </summary>
    Private Shared Function ContainsIndex(Num As Integer, ByRef DataArry() As Integer) As Boolean
        Dim sw As Boolean = False
        For i = 1 To UBound(DataArry)
            If DataArry(i) = Num Then
                sw = True
                Exit For
            End If
        Next
        Return sw
    End Function

    ''' <summary>
    ''' Appends Num as a new last element unless it is already present. The Contains check covers
    ''' the whole array, index 0 included, unlike ContainsIndex.
    ''' </summary>
    Private Shared Sub AddUnique(Num As Integer, ByRef DataArry() As Integer)
        If Not (DataArry.Contains(Num)) Then
            ' ReDim Preserve reallocates and copies on every append. Starting from a one-slot
            ' array, three distinct values leave UBound at 3 with the values in slots 1 to 3.
            ReDim Preserve DataArry(UBound(DataArry) + 1)
            DataArry(UBound(DataArry)) = Num
        End If
    End Sub


    ''' <summary>
    ''' Decides overlap from points only: either center inside the other outline, or any vertex of
    ''' one outline inside the other. It returns at the first hit, and no edge-against-edge test is
    ''' made.
    ''' </summary>
    Private Shared Function RegionsOverlap(BaseCenterX As Double, BaseCenterY As Double, BaseOkuX() As Double, BaseOkuY() As Double,
                                     TargetCenterX As Double, TargetCenterY As Double, TargetOkuX() As Double, TargetOkuY() As Double) As Boolean

        Dim BaseOkuXMin As Double
        Dim BaseOkuXMax As Double

        Dim BaseOkuYMin As Double
        Dim BaseOkuYMax As Double

        Dim TargetOkuXMin As Double
        Dim TargetOkuXMax As Double

        Dim TargetOkuYMin As Double
        Dim TargetOkuYMax As Double

        Dim CalcDup As Boolean
        CalcDup = False

        ' Bounding boxes are computed once and used as a cheap filter. CalcPointIntoRegion runs
        ' only for points already inside the relevant box.
        Call CoordTool.MinMax2d(BaseOkuX, BaseOkuY, BaseOkuXMin, BaseOkuXMax, BaseOkuYMin, BaseOkuYMax)

        Call CoordTool.MinMax2d(TargetOkuX, TargetOkuY, TargetOkuXMin, TargetOkuXMax, TargetOkuYMin, TargetOkuYMax)

        ' Test 1: the target center lies within the base outline.
        If BaseOkuXMin <= TargetCenterX And TargetCenterX <= BaseOkuXMax Then
            If BaseOkuYMin <= TargetCenterY And TargetCenterY <= BaseOkuYMax Then
                If CoordTool.CalcPointIntoRegion(BaseOkuX, BaseOkuY, TargetCenterX, TargetCenterY, True) Then
                    CalcDup = True
                    Return CalcDup
                End If
            End If
        End If

        ' Test 2: the base center lies within the target outline.
        If TargetOkuXMin <= BaseCenterX And BaseCenterX <= TargetOkuXMax Then
            If TargetOkuYMin <= BaseCenterY And BaseCenterY <= TargetOkuYMax Then
                If CoordTool.CalcPointIntoRegion(TargetOkuX, TargetOkuY, BaseCenterX, BaseCenterY, True) Then
                    CalcDup = True
                    Return CalcDup
                End If
            End If
        End If

        ' Test 3: any target vertex from index 1 up lies within the base outline.
        For i = 1 To UBound(TargetOkuX)
            Dim Tx As Double = TargetOkuX(i)
            Dim Ty As Double = TargetOkuY(i)
            If BaseOkuXMin <= Tx And Tx <= BaseOkuXMax Then
                If BaseOkuYMin <= Ty And Ty <= BaseOkuYMax Then
                    If CoordTool.CalcPointIntoRegion(BaseOkuX, BaseOkuY, Tx, Ty, True) Then
                        CalcDup = True
                        Return CalcDup
                    End If
                End If
            End If
        Next

        ' Test 4: any base vertex lies within the target outline. This loop leaves via Exit For
        ' and returns below, so the result is the same as an early return.
        For i = 1 To UBound(BaseOkuX)
            Dim Bx As Double = BaseOkuX(i)
            Dim By As Double = BaseOkuY(i)
            If TargetOkuXMin <= Bx And Bx <= TargetOkuXMax Then
                If TargetOkuYMin <= By And By <= TargetOkuYMax Then
                    If CoordTool.CalcPointIntoRegion(TargetOkuX, TargetOkuY, Bx, By, True) Then
                        CalcDup = True
                        Exit For
                    End If
                End If
            End If
        Next

        Return CalcDup

    End Function

    ''' <summary>
    ''' Builds four plan edges for each target solid and one closed ring for each base solid. It
    ''' reports a touch when a target corner falls inside a base ring, or when a target edge meets a
    ''' base edge away from that edge's endpoints. Only x and y of the built lines are read.
    ''' </summary>
    Private Shared Function SolidsIntersect(TargetID As FileFormat.Polygon3DArrayxStructure, BaseID As FileFormat.Polygon3DArrayxStructure) As Boolean
        Dim touchSw As Boolean

        Dim ID1 As Integer = 0
        ' Each line array starts with a single unused slot 0, so UBound is 0 before the first
        ' append.
        Dim lineData1(0 To ID1) As CoordTool.Line3D
        Dim lineData2 As Integer = 0
        Dim lineData3(0 To lineData2) As CoordTool.Line3D
        ' xx and yy are jagged: row i holds the ring vertices of base solid i, starting at index
        ' 1.
        Dim xx(BaseID.SolidNum - 2)() As Double
        Dim yy(BaseID.SolidNum - 2)() As Double
        Dim datanum As Integer

        ' Target solids 1 to SolidNum-1 each add the loop 1→2→6→5→1. The first solid fills slots 1
        ' to 4 and the second fills 5 to 8. Every corner is the start of exactly one of these
        ' edges.
        For i = 1 To TargetID.SolidNum - 1
            datanum = UBound(lineData1)
            Dim sxp1 As New CoordTool.Point3D(TargetID.Solids(i).Points(1).x, TargetID.Solids(i).Points(1).y, TargetID.Solids(i).Points(1).z)
            Dim sxp2 As New CoordTool.Point3D(TargetID.Solids(i).Points(2).x, TargetID.Solids(i).Points(2).y, TargetID.Solids(i).Points(2).z)
            Dim exp2 As New CoordTool.Point3D(TargetID.Solids(i).Points(6).x, TargetID.Solids(i).Points(6).y, TargetID.Solids(i).Points(6).z)
            Dim exp1 As New CoordTool.Point3D(TargetID.Solids(i).Points(5).x, TargetID.Solids(i).Points(5).y, TargetID.Solids(i).Points(5).z)
            ReDim Preserve lineData1(datanum + 4)
            lineData1(datanum + 1) = New CoordTool.Line3D(sxp1, sxp2)
            lineData1(datanum + 2) = New CoordTool.Line3D(sxp2, exp2)
            lineData1(datanum + 3) = New CoordTool.Line3D(exp2, exp1)
            lineData1(datanum + 4) = New CoordTool.Line3D(exp1, sxp1)
        Next

        ' Base solids 1 to SolidNum-2 take only the first half of their points as the ring.
        For i = 1 To BaseID.SolidNum - 2

            datanum = UBound(lineData3)
            ' With PointNum 8, CInt(8 / 2) gives 4, so four edges and four ring vertices are added
            ' for this solid.
            ReDim Preserve lineData3(datanum + CInt(BaseID.Solids(i).PointNum / 2))

            ReDim Preserve xx(i)(CInt(BaseID.Solids(i).PointNum / 2))
            ReDim Preserve yy(i)(CInt(BaseID.Solids(i).PointNum / 2))

            For j = 1 To CInt(BaseID.Solids(i).PointNum / 2)
                Dim startPointNum As Integer = j
                Dim lastPointNum As Integer = j + 1
                ' The last vertex links back to vertex 1, which closes the ring. For four ring
                ' points, the edges are 1→2, 2→3, 3→4 and 4→1.
                If lastPointNum > (BaseID.Solids(i).PointNum / 2) Then lastPointNum = 1
                Dim sxp As New CoordTool.Point3D(BaseID.Solids(i).Points(startPointNum).x, BaseID.Solids(i).Points(startPointNum).y, BaseID.Solids(i).Points(startPointNum).z)
                Dim exp As New CoordTool.Point3D(BaseID.Solids(i).Points(lastPointNum).x, BaseID.Solids(i).Points(lastPointNum).y, BaseID.Solids(i).Points(lastPointNum).z)

                lineData3(datanum + j) = New CoordTool.Line3D(sxp, exp)
                xx(i)(j) = sxp.x
                yy(i)(j) = sxp.y

            Next

        Next

        ' Only edge start points are tested. Because the target edges form closed loops, every
        ' target corner is still checked against every base ring, and a CalcAreaInside result of 1
        ' counts as a touch.
        For i = 1 To BaseID.SolidNum - 2
            For j = 1 To UBound(lineData1)
                Dim sxp As Double = lineData1(j).sx
                Dim syp As Double = lineData1(j).sy

                If CoordTool.CalcAreaInside(xx(i), yy(i), sxp, syp) = 1 Then
                    touchSw = True
                    Return touchSw
                End If

            Next

        Next

        ' This compares every target edge with every base edge, so the work grows with the product
        ' of the two edge counts.
        For i = 1 To UBound(lineData1)
            Dim sxp As Double = lineData1(i).sx
            Dim syp As Double = lineData1(i).sy
            Dim exp As Double = lineData1(i).ex
            Dim eyp As Double = lineData1(i).ey

            For j = 1 To UBound(lineData3)
                Dim sxp2 As Double = lineData3(j).sx
                Dim syp2 As Double = lineData3(j).sy
                Dim exp2 As Double = lineData3(j).ex
                Dim eyp2 As Double = lineData3(j).ey

                Dim mx As Double
                Dim my As Double
                '2線分交点がなければ2点の隣かどうか 隣なら接触と判定
                If CoordTool.CalcCross(sxp, syp, exp, eyp, sxp2, syp2, exp2, eyp2, mx, my) = 0 Then
                    ' The 0.00001 tolerances leave out a point lying on a base corner and require
                    ' the point to sit on the base edge itself. Contact exactly at a base vertex
                    ' is therefore not counted in this step.
                    If CoordTool.PointPointDist(sxp2, syp2, mx, my) > 0.00001 AndAlso CoordTool.PointPointDist(exp2, eyp2, mx, my) > 0.00001 Then
                        If CoordTool.LinePointDistArea(sxp2, syp2, exp2, eyp2, mx, my) <= 0.00001 Then
                            touchSw = True
                            Return touchSw
                        End If
                    End If
                End If
            Next
        Next

        ' This is False, the default Boolean value, when no step above returned early.
        Return touchSw
    End Function

    ''' <summary>
    ''' Resolves the CChai hatch record for Poly, loads the related station data, and builds Poly's
    ''' coordinate table. It then returns eight box corners in Cx, Cy and Cz at indices 1 to 8:
    ''' corners 1 to 4 come from the table's last row, and corners 5 to 8 come from row 1.
    ''' </summary>
    Public Shared Sub GetShasiBoxCoordinate(CChai() As FileFormat.CCCHAIxStructure,
                                   Poly As FileFormat.Polygon3DArrayxStructure,
                                   ByRef Cx() As Double,
                                   ByRef Cy() As Double,
                                   ByRef Cz() As Double,
                                   Optional IdxHai As Integer = 0)

        Dim xx(0, 0) As Double
        Dim yy(0, 0) As Double
        Dim zz(0, 0) As Double
        Dim sName As String

        Dim Lx(,) As Double
        Dim Ly(,) As Double
        Dim Lz(,) As Double


        ' IdxHai 0 means CChai is searched for the first GroupId equal to Poly.HaiRec; any other
        ' value is used directly as an index.
        If IdxHai = 0 Then
            FileFormat.ColumnCoreHatch = Nothing
            For i = 1 To UBound(CChai)
                If CChai(i).GroupId = Poly.HaiRec Then
                    FileFormat.ColumnCoreHatch = SetCCChai(CChai(i))
                    Exit For
                End If
            Next
        Else
            FileFormat.ColumnCoreHatch = SetCCChai(CChai(IdxHai))
        End If

        ' This exit happens before the ReDim of the outputs, so callers get their Cx, Cy and Cz
        ' back untouched whenever no hatch record is found.
        If FileFormat.ColumnCoreHatch Is Nothing Then
            Exit Sub
        End If

        ' Shared settings are assigned here, and Poly.StaRec must be a valid index into CCCSTA.
        FileFormat.ColumnCoreSettings = SetCCCsta(CCCSTA(Poly.StaRec))
        Call SetCJJstaData(SetCJJpos())
        sName = ""

        ' Spaces are stripped from Poly.FgoName before the lookup. sName is reset to an empty
        ' string just before this call.
        Call SetBPLstaData(Poly.FloorFrom, RemoveSpaces(Poly.FgoName), sName)

        Call SetPolygonPoint(Poly, xx, yy, zz)
        Lx = New Double(0, 0) {}
        Ly = New Double(0, 0) {}
        Lz = New Double(0, 0) {}
        ' In the resulting table, each row is one outline. Column 0 holds a point count, or -1 for
        ' the two-center form handled below, and the following columns hold the points.
        Call PolygonBuilder2.BuildCoordinateTable(xx, yy, zz, Lx, Ly, Lz)

        ' Only indices 1 to 8 are filled, and index 0 stays 0.
        ReDim Cx(8)
        ReDim Cy(8)
        ReDim Cz(8)
        '上端下端の点の数を非対称にしていてもいいように、
        '上端下端の点の配列を9になるように数を調整するのと
        '引っ張り方法の追加をする12/17
        'デフォルトに変更を施し、外接矩形で考えることに変更した。
        If Lx(1, 0) = -1 Then
            '外接矩形を作る処理を施す
            If UBound(Lx, 2) < 8 Then
                ' ReDim Preserve can resize only the last dimension of a multidimensional array,
                ' so the row count is kept and each row is widened to columns 0 to 8.
                ReDim Preserve Lx(UBound(Lx, 1), 8)
                ReDim Preserve Ly(UBound(Ly, 1), 8)
                ReDim Preserve Lz(UBound(Lz, 1), 8)

            End If

            ' In the -1 form, Ly(row, 0) holds a half width and columns 1 and 2 hold two centers.
            ' For example, with a half width of 50 and center 1 at (1000, 2000), corners 1 to 4
            ' become (950, 1950), (1050, 1950), (1050, 2050) and (950, 2050), all at center 1's z.
            Dim halfWidth As Double = Ly(1, 0)
            Dim center1X As Double = Lx(1, 1)
            Dim center1Y As Double = Ly(1, 1)
            Dim center1Z As Double = Lz(1, 1)
            Dim center2X As Double = Lx(1, 2)
            Dim center2Y As Double = Ly(1, 2)
            Dim center2Z As Double = Lz(1, 2)

            ' Setting column 0 to 8 marks the row as converted. When row 1 is also the last row,
            ' the second block below therefore sees 8 and does not convert it a second time.
            Lx(1, 0) = 8
            Lx(1, 1) = center1X - halfWidth
            Ly(1, 1) = center1Y - halfWidth
            Lz(1, 1) = center1Z
            Lx(1, 2) = center1X + halfWidth
            Ly(1, 2) = center1Y - halfWidth
            Lz(1, 2) = center1Z
            Lx(1, 3) = center1X + halfWidth
            Ly(1, 3) = center1Y + halfWidth
            Lz(1, 3) = center1Z
            Lx(1, 4) = center1X - halfWidth
            Ly(1, 4) = center1Y + halfWidth
            Lz(1, 4) = center1Z

            Lx(1, 5) = center2X - halfWidth
            Ly(1, 5) = center2Y - halfWidth
            Lz(1, 5) = center2Z
            Lx(1, 6) = center2X + halfWidth
            Ly(1, 6) = center2Y - halfWidth
            Lz(1, 6) = center2Z
            Lx(1, 7) = center2X + halfWidth
            Ly(1, 7) = center2Y + halfWidth
            Lz(1, 7) = center2Z
            Lx(1, 8) = center2X - halfWidth
            Ly(1, 8) = center2Y + halfWidth
            Lz(1, 8) = center2Z

        End If
        'LxのUBoundが-1でないので、Lx(UBound(Lx, 1), 0)に直した。12.21
        If Lx(UBound(Lx, 1), 0) = -1 Then
            '外接矩形を作る処理を施す
            If UBound(Lx, 2) < 8 Then
                ReDim Preserve Lx(UBound(Lx, 1), 8)
                ReDim Preserve Ly(UBound(Ly, 1), 8)
                ReDim Preserve Lz(UBound(Lz, 1), 8)
            End If
            ' Repeats the same expansion on the last row, reading its half width and centers
            ' before they are overwritten.
            Dim halfWidth As Double = Ly(UBound(Ly, 1), 0)
            Dim center1X As Double = Lx(UBound(Lx, 1), 1)
            Dim center1Y As Double = Ly(UBound(Ly, 1), 1)
            Dim center1Z As Double = Lz(UBound(Lz, 1), 1)
            Dim center2X As Double = Lx(UBound(Lx, 1), 2)
            Dim center2Y As Double = Ly(UBound(Ly, 1), 2)
            Dim center2Z As Double = Lz(UBound(Lz, 1), 2)

            Lx(UBound(Lx, 1), 0) = 8
            Lx(UBound(Lx, 1), 1) = center1X - halfWidth
            Ly(UBound(Ly, 1), 1) = center1Y - halfWidth
            Lz(UBound(Lz, 1), 1) = center1Z
            Lx(UBound(Lx, 1), 2) = center1X + halfWidth
            Ly(UBound(Ly, 1), 2) = center1Y - halfWidth
            Lz(UBound(Lz, 1), 2) = center1Z
            Lx(UBound(Lx, 1), 3) = center1X + halfWidth
            Ly(UBound(Ly, 1), 3) = center1Y + halfWidth
            Lz(UBound(Lz, 1), 3) = center1Z
            Lx(UBound(Lx, 1), 4) = center1X - halfWidth
            Ly(UBound(Ly, 1), 4) = center1Y + halfWidth
            Lz(UBound(Lz, 1), 4) = center1Z

            Lx(UBound(Lx, 1), 5) = center2X - halfWidth
            Ly(UBound(Ly, 1), 5) = center2Y - halfWidth
            Lz(UBound(Lz, 1), 5) = center2Z
            Lx(UBound(Lx, 1), 6) = center2X + halfWidth
            Ly(UBound(Ly, 1), 6) = center2Y - halfWidth
            Lz(UBound(Lz, 1), 6) = center2Z
            Lx(UBound(Lx, 1), 7) = center2X + halfWidth
            Ly(UBound(Ly, 1), 7) = center2Y + halfWidth
            Lz(UBound(Lz, 1), 7) = center2Z
            Lx(UBound(Lx, 1), 8) = center2X - halfWidth
            Ly(UBound(Ly, 1), 8) = center2Y + halfWidth
            Lz(UBound(Lz, 1), 8) = center2Z
        End If

        ' The first four output corners are taken from the last row.
        Cx(1) = Lx(UBound(Lx, 1), 1)
        Cy(1) = Ly(UBound(Ly, 1), 1)
        Cz(1) = Lz(UBound(Lz, 1), 1)
        Cx(2) = Lx(UBound(Lx, 1), 2)
        Cy(2) = Ly(UBound(Ly, 1), 2)
        Cz(2) = Lz(UBound(Lz, 1), 2)
        Cx(3) = Lx(UBound(Lx, 1), 3)
        Cy(3) = Ly(UBound(Ly, 1), 3)
        Cz(3) = Lz(UBound(Lz, 1), 3)
        Cx(4) = Lx(UBound(Lx, 1), 4)
        Cy(4) = Ly(UBound(Ly, 1), 4)
        Cz(4) = Lz(UBound(Lz, 1), 4)

        ' The second four output corners are taken from row 1, so the table must have at least
        ' eight point columns in that row.
        Cx(5) = Lx(1, 5)
        Cy(5) = Ly(1, 5)
        Cz(5) = Lz(1, 5)
        Cx(6) = Lx(1, 6)
        Cy(6) = Ly(1, 6)
        Cz(6) = Lz(1, 6)
        Cx(7) = Lx(1, 7)
        Cy(7) = Ly(1, 7)
        Cz(7) = Lz(1, 7)
        Cx(8) = Lx(1, 8)
        Cy(8) = Ly(1, 8)
        Cz(8) = Lz(1, 8)

    End Sub

End Class

End Namespace
