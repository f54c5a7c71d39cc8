' Builds eight-corner box coordinates for column and brace solids from a polygon record, and
' writes shared FileFormat hatch and settings fields along the way. Each routine finds the hatch
' record whose group id equals Poly.HaiRec and the settings row at Poly.StaRec.
' SetDataClass.SetPolygonPoint then expands the polygon into x, y, z tables, and
' PolygonBuilder2.BuildCoordinateTable or BuildBraceSolids turns those into per-solid corner
' tables: one row per solid, column 0 holding a count or a -1 marker, and columns 1 to 8 holding
' corners. The column routines expand marked end rows into square prisms. The brace routine cycles
' each solid's corner order by the hatch angle. Later readers of the FileFormat fields see the
' values left by the most recent call.
Imports App.Geometry

Namespace GarroLor
Partial Public Class CalcSub

    ''' <summary>
    ''' Returns one eight-corner box in Cx, Cy and Cz for the whole polygon. Corners 1 to 4 come
    ''' from the last solid row and corners 5 to 8 from the first solid row, so the box spans from
    ''' one end of the polygon to the other.
    ''' </summary>
    Shared Sub GetShasiBoxCoordinate(ByVal PPhai() As FileFormat.PPTHAIxStructure, ByVal Poly As FileFormat.Polygon3DArrayxStructure, ByRef Cx() As Double, ByRef Cy() As Double, ByRef Cz() As Double)
        Dim Bx(,) As Double
        Dim By(,) As Double
        Dim Bz(,) As Double
        Dim k As Integer

        ' The search starts at index 1, so element 0 is never matched. If no GID equals
        ' Poly.HaiRec, ColumnCoreHatch keeps whatever an earlier call left in it.
        For k = 1 To UBound(PPhai)
            If PPhai(k).GID = Poly.HaiRec Then
                FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(PPhai(k))
                Exit For
            End If
        Next k
        ' The settings row is loaded whether or not a hatch record matched.
        FileFormat.ColumnCoreSettings = SetDataClass.SetPPPsta(JobData.PPPSTA(Poly.StaRec))
        ' ANKSB is cleared only on an existing base plate settings object; none is created here.
        If FileFormat.BasePlateSettings IsNot Nothing Then
            FileFormat.BasePlateSettings.ANKSB = 0
        End If
        Dim x(,) As Double
        ' The tables start as 1x1 arrays and are then handed to SetPolygonPoint to be filled.
        ReDim x(0, 0)
        Dim y(,) As Double
        ReDim y(0, 0)
        Dim z(,) As Double
        ReDim z(0, 0)
        SetDataClass.SetPolygonPoint(Poly, x, y, z)
        ReDim Bx(0, 0)
        ReDim By(0, 0)
        ReDim Bz(0, 0)
        Call PolygonBuilder2.BuildCoordinateTable(x, y, z, Bx, By, Bz)
        ' ReDim to 8 gives indices 0 to 8. Only 1 to 8 are filled, so index 0 stays 0.
        ReDim Cx(8)
        ReDim Cy(8)
        ReDim Cz(8)
        ' A -1 in column 0 marks a row that holds two centre points instead of eight corners; it
        ' is expanded in place into a square prism. For example, with By(1,0)=50 and first point
        ' (100,200,0), corners 1 to 4 become (50,150), (150,150), (150,250) and (50,250) at z=0.
        If Bx(1, 0) = -1 Then
            ' ReDim Preserve can resize only the last dimension of a multidimensional array, so
            ' the corner columns are widened to 8 and the row count is kept.
            If UBound(Bx, 2) < 8 Then
                ReDim Preserve Bx(UBound(Bx, 1), 8)
                ReDim Preserve By(UBound(By, 1), 8)
                ReDim Preserve Bz(UBound(Bz, 1), 8)
            End If
            ' The half-size of the square is read from column 0 of By before the marker row is
            ' rewritten.
            Dim x2 As Double = By(1, 0)

            ' Both centre points are copied out first because columns 1 and 2 are overwritten by
            ' the new corners.
            Dim x10 As Double = Bx(1, 1)
            Dim y10 As Double = By(1, 1)
            Dim z10 As Double = Bz(1, 1)
            Dim x20 As Double = Bx(1, 2)
            Dim y20 As Double = By(1, 2)
            Dim z20 As Double = Bz(1, 2)
            ' Replacing the -1 with 8 also stops the last-row block below from expanding the same
            ' row again when the table has only one row.
            Bx(1, 0) = 8
            ' Corners 1 to 4 go round the first point in the order (-,-), (+,-), (+,+), (-,+) at
            ' that point's height.
            Bx(1, 1) = x10 - x2
            By(1, 1) = y10 - x2
            Bz(1, 1) = z10
            Bx(1, 2) = x10 + x2
            By(1, 2) = y10 - x2
            Bz(1, 2) = z10
            Bx(1, 3) = x10 + x2
            By(1, 3) = y10 + x2
            Bz(1, 3) = z10
            Bx(1, 4) = x10 - x2
            By(1, 4) = y10 + x2
            Bz(1, 4) = z10
            ' Corners 5 to 8 repeat the same order around the second point at its height, so
            ' corner k+4 pairs with corner k.
            Bx(1, 5) = x20 - x2
            By(1, 5) = y20 - x2
            Bz(1, 5) = z20
            Bx(1, 6) = x20 + x2
            By(1, 6) = y20 - x2
            Bz(1, 6) = z20
            Bx(1, 7) = x20 + x2
            By(1, 7) = y20 + x2
            Bz(1, 7) = z20
            Bx(1, 8) = x20 - x2
            By(1, 8) = y20 + x2
            Bz(1, 8) = z20
        End If

        ' This is the same expansion for the last row. With a single row, UBound is 1, which was
        ' already set to 8 above, so this block is skipped.
        If Bx(UBound(Bx, 1), 0) = -1 Then
            If UBound(Bx, 2) < 8 Then
                ReDim Preserve Bx(UBound(Bx, 1), 8)
                ReDim Preserve By(UBound(By, 1), 8)
                ReDim Preserve Bz(UBound(Bz, 1), 8)
            End If
            Dim x2 As Double = By(UBound(By, 1), 0)

            Dim x10 As Double = Bx(UBound(Bx, 1), 1)
            Dim y10 As Double = By(UBound(By, 1), 1)
            Dim z10 As Double = Bz(UBound(Bz, 1), 1)
            Dim x20 As Double = Bx(UBound(Bx, 1), 2)
            Dim y20 As Double = By(UBound(By, 1), 2)
            Dim z20 As Double = Bz(UBound(Bz, 1), 2)
            Bx(UBound(Bx, 1), 0) = 8
            Bx(UBound(Bx, 1), 1) = x10 - x2
            By(UBound(By, 1), 1) = y10 - x2
            Bz(UBound(Bz, 1), 1) = z10
            Bx(UBound(Bx, 1), 2) = x10 + x2
            By(UBound(By, 1), 2) = y10 - x2
            Bz(UBound(Bz, 1), 2) = z10
            Bx(UBound(Bx, 1), 3) = x10 + x2
            By(UBound(By, 1), 3) = y10 + x2
            Bz(UBound(Bz, 1), 3) = z10
            Bx(UBound(Bx, 1), 4) = x10 - x2
            By(UBound(By, 1), 4) = y10 + x2
            Bz(UBound(Bz, 1), 4) = z10
            Bx(UBound(Bx, 1), 5) = x20 - x2
            By(UBound(By, 1), 5) = y20 - x2
            Bz(UBound(Bz, 1), 5) = z20
            Bx(UBound(Bx, 1), 6) = x20 + x2
            By(UBound(By, 1), 6) = y20 - x2
            Bz(UBound(Bz, 1), 6) = z20
            Bx(UBound(Bx, 1), 7) = x20 + x2
            By(UBound(By, 1), 7) = y20 + x2
            Bz(UBound(Bz, 1), 7) = z20
            Bx(UBound(Bx, 1), 8) = x20 - x2
            By(UBound(By, 1), 8) = y20 + x2
            Bz(UBound(Bz, 1), 8) = z20
        End If


        ' The bottom face comes from the last row's corners 1 to 4. With a one-row table, Cx ends
        ' up equal to that row's eight corners.
        Cx(1) = Bx(UBound(Bx, 1), 1)
        Cy(1) = By(UBound(By, 1), 1)
        Cz(1) = Bz(UBound(Bz, 1), 1)
        Cx(2) = Bx(UBound(Bx, 1), 2)
        Cy(2) = By(UBound(By, 1), 2)
        Cz(2) = Bz(UBound(Bz, 1), 2)
        Cx(3) = Bx(UBound(Bx, 1), 3)
        Cy(3) = By(UBound(By, 1), 3)
        Cz(3) = Bz(UBound(Bz, 1), 3)
        Cx(4) = Bx(UBound(Bx, 1), 4)
        Cy(4) = By(UBound(By, 1), 4)
        Cz(4) = Bz(UBound(Bz, 1), 4)

        ' The top face comes from the first row's corners 5 to 8.
        Cx(5) = Bx(1, 5)
        Cy(5) = By(1, 5)
        Cz(5) = Bz(1, 5)
        Cx(6) = Bx(1, 6)
        Cy(6) = By(1, 6)
        Cz(6) = Bz(1, 6)
        Cx(7) = Bx(1, 7)
        Cy(7) = By(1, 7)
        Cz(7) = Bz(1, 7)
        Cx(8) = Bx(1, 8)
        Cy(8) = By(1, 8)
        Cz(8) = Bz(1, 8)
    End Sub
    ''' <summary>
    ''' This overload returns the full per-solid tables instead of merging them into one box. If no
    ''' hatch is available, it returns a 1x1 zero table and does not touch the settings.
    ''' </summary>
    Shared Sub GetShasiBoxCoordinate(ByVal CChai() As FileFormat.CCCHAIxStructure, ByVal Poly As FileFormat.Polygon3DArrayxStructure, ByRef Bx(,) As Double, ByRef By(,) As Double, ByRef Bz(,) As Double)

        Dim i As Integer
        ' The reset means a caller never gets back the arrays it passed in when the hatch lookup
        ' fails.
        ReDim Bx(0, 0)
        ReDim By(0, 0)
        ReDim Bz(0, 0)

        ' Unlike the overload above, this looks up a hatch only when none is set yet. A hatch left
        ' by an earlier call is reused even if its group differs from Poly.HaiRec.
        If FileFormat.ColumnCoreHatch Is Nothing Then
            For i = 1 To UBound(CChai)
                If CChai(i).GroupId = Poly.HaiRec Then
                    FileFormat.ColumnCoreHatch = SetDataClass.SetCCChai(CChai(i))
                    Exit For
                End If
            Next i
        End If

        ' When no hatch was found or carried over, settings, ANKSB and the coordinate tables are
        ' all left alone.
        If FileFormat.ColumnCoreHatch IsNot Nothing Then
            FileFormat.ColumnCoreSettings = SetDataClass.SetCCCsta(JobData.CCCSTA(Poly.StaRec))
            If FileFormat.BasePlateSettings IsNot Nothing Then
                FileFormat.BasePlateSettings.ANKSB = 0
            End If
            Dim x(,) As Double
            ReDim x(0, 0)
            Dim y(,) As Double
            ReDim y(0, 0)
            Dim z(,) As Double
            ReDim z(0, 0)
            SetDataClass.SetPolygonPoint(Poly, x, y, z)
            ' The builder writes straight into the caller's ByRef arrays, so any marker expansion
            ' below changes the caller's data.
            Call PolygonBuilder2.BuildCoordinateTable(x, y, z, Bx, By, Bz)

            ' This expands a first row marked -1 into a square prism around its two points,
            ' exactly as in the single-box overload.
            If Bx(1, 0) = -1 Then
                If UBound(Bx, 2) < 8 Then
                    ReDim Preserve Bx(UBound(Bx, 1), 8)
                    ReDim Preserve By(UBound(By, 1), 8)
                    ReDim Preserve Bz(UBound(Bz, 1), 8)
                End If
                Dim x2 As Double = By(1, 0)

                Dim x10 As Double = Bx(1, 1)
                Dim y10 As Double = By(1, 1)
                Dim z10 As Double = Bz(1, 1)
                Dim x20 As Double = Bx(1, 2)
                Dim y20 As Double = By(1, 2)
                Dim z20 As Double = Bz(1, 2)
                Bx(1, 0) = 8
                Bx(1, 1) = x10 - x2
                By(1, 1) = y10 - x2
                Bz(1, 1) = z10
                Bx(1, 2) = x10 + x2
                By(1, 2) = y10 - x2
                Bz(1, 2) = z10
                Bx(1, 3) = x10 + x2
                By(1, 3) = y10 + x2
                Bz(1, 3) = z10
                Bx(1, 4) = x10 - x2
                By(1, 4) = y10 + x2
                Bz(1, 4) = z10
                Bx(1, 5) = x20 - x2
                By(1, 5) = y20 - x2
                Bz(1, 5) = z20
                Bx(1, 6) = x20 + x2
                By(1, 6) = y20 - x2
                Bz(1, 6) = z20
                Bx(1, 7) = x20 + x2
                By(1, 7) = y20 + x2
                Bz(1, 7) = z20
                Bx(1, 8) = x20 - x2
                By(1, 8) = y20 + x2
                Bz(1, 8) = z20
            End If

            ' This does the same for the last row. It is skipped for a single row, which was
            ' already rewritten to 8.
            If Bx(UBound(Bx, 1), 0) = -1 Then
                If UBound(Bx, 2) < 8 Then
                    ReDim Preserve Bx(UBound(Bx, 1), 8)
                    ReDim Preserve By(UBound(By, 1), 8)
                    ReDim Preserve Bz(UBound(Bz, 1), 8)
                End If
                Dim x2 As Double = By(UBound(By, 1), 0)

                Dim x10 As Double = Bx(UBound(Bx, 1), 1)
                Dim y10 As Double = By(UBound(By, 1), 1)
                Dim z10 As Double = Bz(UBound(Bz, 1), 1)
                Dim x20 As Double = Bx(UBound(Bx, 1), 2)
                Dim y20 As Double = By(UBound(By, 1), 2)
                Dim z20 As Double = Bz(UBound(Bz, 1), 2)
                Bx(UBound(Bx, 1), 0) = 8
                Bx(UBound(Bx, 1), 1) = x10 - x2
                By(UBound(By, 1), 1) = y10 - x2
                Bz(UBound(Bz, 1), 1) = z10
                Bx(UBound(Bx, 1), 2) = x10 + x2
                By(UBound(By, 1), 2) = y10 - x2
                Bz(UBound(Bz, 1), 2) = z10
                Bx(UBound(Bx, 1), 3) = x10 + x2
                By(UBound(By, 1), 3) = y10 + x2
                Bz(UBound(Bz, 1), 3) = z10
                Bx(UBound(Bx, 1), 4) = x10 - x2
                By(UBound(By, 1), 4) = y10 + x2
                Bz(UBound(Bz, 1), 4) = z10
                Bx(UBound(Bx, 1), 5) = x20 - x2
                By(UBound(By, 1), 5) = y20 - x2
                Bz(UBound(Bz, 1), 5) = z20
                Bx(UBound(Bx, 1), 6) = x20 + x2
                By(UBound(By, 1), 6) = y20 - x2
                Bz(UBound(Bz, 1), 6) = z20
                Bx(UBound(Bx, 1), 7) = x20 + x2
                By(UBound(By, 1), 7) = y20 + x2
                Bz(UBound(Bz, 1), 7) = z20
                Bx(UBound(Bx, 1), 8) = x20 - x2
                By(UBound(By, 1), 8) = y20 + x2
                Bz(UBound(Bz, 1), 8) = z20
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loads the girder hatch and settings for the polygon and builds its brace solids with the "G"
    ''' kind, leaving the corner order as the builder produced it.
    ''' </summary>
    Shared Sub GetShariBoxCoordinate(ByVal GGhai() As FileFormat.GGGHAIxStructure, ByVal Poly As FileFormat.Polygon3DArrayxStructure, ByRef Gx(,) As Double, ByRef Gy(,) As Double, ByRef Gz(,) As Double)
        Dim x(,) As Double
        Dim y(,) As Double
        Dim z(,) As Double
        Dim i As Integer
        ' If no GroupId matches Poly.HaiRec, GirderGroupHatch keeps its previous value.
        For i = 1 To UBound(GGhai)
            If GGhai(i).GroupId = Poly.HaiRec Then
                FileFormat.GirderGroupHatch = SetDataClass.SetGGGhai(GGhai(i))
                Exit For
            End If
        Next i
        ' Poly.StaFile names which JobData table Poly.StaRec indexes. Any other name leaves
        ' GirderGroupSettings unchanged from an earlier call.
        Select Case Poly.StaFile
            Case "FGGSTA"
                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.FGGSTA(Poly.StaRec))
            Case "CFGSTA"
                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CFGSTA(Poly.StaRec))
            Case "GGGSTA"
                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.GGGSTA(Poly.StaRec))
            Case "CGGSTA"
                FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CGGSTA(Poly.StaRec))
        End Select
        ReDim x(0, 0)
        ReDim y(0, 0)
        ReDim z(0, 0)
        SetDataClass.SetPolygonPoint(Poly, x, y, z)
        ' Each row of Gx, Gy and Gz describes one solid built from the polygon points.
        Call BuildBraceSolids("G", x, y, z, Gx, Gy, Gz)
    End Sub
    ''' <summary>
    ''' Same flow as the girder overload, using the "B" kind and the B settings tables. It then
    ''' cycles the corner order of every built solid according to the matched hatch record's Angle
    ''' and the polygon's dominant direction.
    ''' </summary>
    Shared Sub GetShariBoxCoordinate(ByVal KOBAhai() As FileFormat.KOBTHAIxStructure, ByVal Poly As FileFormat.Polygon3DArrayxStructure, ByRef Gx(,) As Double, ByRef Gy(,) As Double, ByRef Gz(,) As Double)
        ' When no hatch record matches, rot stays 0. That falls in none of the ranges below, so
        ' the corner order is left as built.
        Dim rot As Double = 0
        Dim i As Integer
        For i = 1 To UBound(KOBAhai)
            If KOBAhai(i).GID = Poly.HaiRec Then
                FileFormat.GirderGroupHatch = SetDataClass.SetGGGhai(KOBAhai(i))
                ' The angle is taken from the same record that supplies the hatch.
                rot = KOBAhai(i).Angle
                Exit For
            End If
        Next i
        ' An unrecognised StaFile leaves GirderGroupSettings as it was.
        Select Case Poly.StaFile
            Case "FBBSTA"
                FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.FBBSTA(Poly.StaRec))
            Case "CFBSTA"
                FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CFBSTA(Poly.StaRec))
            Case "BBBSTA"
                FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.BBBSTA(Poly.StaRec))
            Case "CBBSTA"
                FileFormat.GirderGroupSettings = SetDataClass.SetBBBsta(JobData.CBBSTA(Poly.StaRec))
        End Select
        Dim x(,) As Double
        ReDim x(0, 0)
        Dim y(,) As Double
        ReDim y(0, 0)
        Dim z(,) As Double
        ReDim z(0, 0)
        SetDataClass.SetPolygonPoint(Poly, x, y, z)
        Call BuildBraceSolids("B", x, y, z, Gx, Gy, Gz)
        Dim flg As Integer
        ' flg is 0 when the polygon's x extent is larger than its y extent, otherwise 1. For
        ' example, SinSx=0, SinEx=1000, SinSy=0 and SinEy=200 give 1000>200, so flg=0. Equal
        ' extents give flg=1.
        If Math.Abs(Poly.SinSx - Poly.SinEx) > Math.Abs(Poly.SinSy - Poly.SinEy) Then
            flg = 0
        Else
            flg = 1
        End If
        ' Select Case True takes the first range that holds. Angles in (-45,45], above 315, or at
        ' or below -315 match none, and the solids keep their order.
        Select Case True
            Case (45 < rot And rot <= 135) Or (-315 < rot And rot <= -225)
                ' UBound(Gx) is the row bound, so row 0 is skipped. Every row from 1 up is read at
                ' corner columns 1 to 8.
                For i = 1 To UBound(Gx)
                    ' All eight corners are copied first because the cycle reads slots it has
                    ' already overwritten.
                    Dim x1 As Double = Gx(i, 1)
                    Dim y1 As Double = Gy(i, 1)
                    Dim z1 As Double = Gz(i, 1)
                    Dim x2 As Double = Gx(i, 2)
                    Dim y2 As Double = Gy(i, 2)
                    Dim z2 As Double = Gz(i, 2)
                    Dim x3 As Double = Gx(i, 3)
                    Dim y3 As Double = Gy(i, 3)
                    Dim z3 As Double = Gz(i, 3)
                    Dim x4 As Double = Gx(i, 4)
                    Dim y4 As Double = Gy(i, 4)
                    Dim z4 As Double = Gz(i, 4)
                    Dim x5 As Double = Gx(i, 5)
                    Dim y5 As Double = Gy(i, 5)
                    Dim z5 As Double = Gz(i, 5)
                    Dim x6 As Double = Gx(i, 6)
                    Dim y6 As Double = Gy(i, 6)
                    Dim z6 As Double = Gz(i, 6)
                    Dim x7 As Double = Gx(i, 7)
                    Dim y7 As Double = Gy(i, 7)
                    Dim z7 As Double = Gz(i, 7)
                    Dim x8 As Double = Gx(i, 8)
                    Dim y8 As Double = Gy(i, 8)
                    Dim z8 As Double = Gz(i, 8)
                    Select Case flg
                        Case 0
                            ' flg 0 moves each corner forward one place: new k is old k+1, with 4
                            ' wrapping to 1 on the bottom face and 8 to 5 on the top. For example,
                            ' new corner 1 is old corner 2.
                            Gx(i, 1) = x2
                            Gy(i, 1) = y2
                            Gz(i, 1) = z2
                            Gx(i, 2) = x3
                            Gy(i, 2) = y3
                            Gz(i, 2) = z3
                            Gx(i, 3) = x4
                            Gy(i, 3) = y4
                            Gz(i, 3) = z4
                            Gx(i, 4) = x1
                            Gy(i, 4) = y1
                            Gz(i, 4) = z1
                            Gx(i, 5) = x6
                            Gy(i, 5) = y6
                            Gz(i, 5) = z6
                            Gx(i, 6) = x7
                            Gy(i, 6) = y7
                            Gz(i, 6) = z7
                            Gx(i, 7) = x8
                            Gy(i, 7) = y8
                            Gz(i, 7) = z8
                            Gx(i, 8) = x5
                            Gy(i, 8) = y5
                            Gz(i, 8) = z5
                        Case 1
                            ' flg 1 cycles the other way: new k is old k-1, so new corner 1 is old
                            ' corner 4 and new corner 5 is old corner 8.
                            Gx(i, 1) = x4
                            Gy(i, 1) = y4
                            Gz(i, 1) = z4
                            Gx(i, 2) = x1
                            Gy(i, 2) = y1
                            Gz(i, 2) = z1
                            Gx(i, 3) = x2
                            Gy(i, 3) = y2
                            Gz(i, 3) = z2
                            Gx(i, 4) = x3
                            Gy(i, 4) = y3
                            Gz(i, 4) = z3
                            Gx(i, 5) = x8
                            Gy(i, 5) = y8
                            Gz(i, 5) = z8
                            Gx(i, 6) = x5
                            Gy(i, 6) = y5
                            Gz(i, 6) = z5
                            Gx(i, 7) = x6
                            Gy(i, 7) = y6
                            Gz(i, 7) = z6
                            Gx(i, 8) = x7
                            Gy(i, 8) = y7
                            Gz(i, 8) = z7
                    End Select
                Next i
            ' For this range, both flg values give the same result.
            Case (135 < rot And rot <= 225) Or (-225 < rot And rot <= -135)
                For i = 1 To UBound(Gx)
                    Dim x1 As Double = Gx(i, 1)
                    Dim y1 As Double = Gy(i, 1)
                    Dim z1 As Double = Gz(i, 1)
                    Dim x2 As Double = Gx(i, 2)
                    Dim y2 As Double = Gy(i, 2)
                    Dim z2 As Double = Gz(i, 2)
                    Dim x3 As Double = Gx(i, 3)
                    Dim y3 As Double = Gy(i, 3)
                    Dim z3 As Double = Gz(i, 3)
                    Dim x4 As Double = Gx(i, 4)
                    Dim y4 As Double = Gy(i, 4)
                    Dim z4 As Double = Gz(i, 4)
                    Dim x5 As Double = Gx(i, 5)
                    Dim y5 As Double = Gy(i, 5)
                    Dim z5 As Double = Gz(i, 5)
                    Dim x6 As Double = Gx(i, 6)
                    Dim y6 As Double = Gy(i, 6)
                    Dim z6 As Double = Gz(i, 6)
                    Dim x7 As Double = Gx(i, 7)
                    Dim y7 As Double = Gy(i, 7)
                    Dim z7 As Double = Gz(i, 7)
                    Dim x8 As Double = Gx(i, 8)
                    Dim y8 As Double = Gy(i, 8)
                    Dim z8 As Double = Gz(i, 8)
                    Select Case flg
                        Case 0
                            ' Each corner swaps with the one two places away: 1 with 3, 2 with 4,
                            ' 5 with 7 and 6 with 8.
                            Gx(i, 1) = x3
                            Gy(i, 1) = y3
                            Gz(i, 1) = z3
                            Gx(i, 2) = x4
                            Gy(i, 2) = y4
                            Gz(i, 2) = z4
                            Gx(i, 3) = x1
                            Gy(i, 3) = y1
                            Gz(i, 3) = z1
                            Gx(i, 4) = x2
                            Gy(i, 4) = y2
                            Gz(i, 4) = z2
                            Gx(i, 5) = x7
                            Gy(i, 5) = y7
                            Gz(i, 5) = z7
                            Gx(i, 6) = x8
                            Gy(i, 6) = y8
                            Gz(i, 6) = z8
                            Gx(i, 7) = x5
                            Gy(i, 7) = y5
                            Gz(i, 7) = z5
                            Gx(i, 8) = x6
                            Gy(i, 8) = y6
                            Gz(i, 8) = z6
                        Case 1
                            Gx(i, 1) = x3
                            Gy(i, 1) = y3
                            Gz(i, 1) = z3
                            Gx(i, 2) = x4
                            Gy(i, 2) = y4
                            Gz(i, 2) = z4
                            Gx(i, 3) = x1
                            Gy(i, 3) = y1
                            Gz(i, 3) = z1
                            Gx(i, 4) = x2
                            Gy(i, 4) = y2
                            Gz(i, 4) = z2
                            Gx(i, 5) = x7
                            Gy(i, 5) = y7
                            Gz(i, 5) = z7
                            Gx(i, 6) = x8
                            Gy(i, 6) = y8
                            Gz(i, 6) = z8
                            Gx(i, 7) = x5
                            Gy(i, 7) = y5
                            Gz(i, 7) = z5
                            Gx(i, 8) = x6
                            Gy(i, 8) = y6
                            Gz(i, 8) = z6
                    End Select
                Next i
            ' This range is the mirror of the first case: flg 0 cycles backward and flg 1 cycles
            ' forward.
            Case (225 < rot And rot <= 315) Or (-135 < rot And rot <= -45)
                For i = 1 To UBound(Gx)
                    Dim x1 As Double = Gx(i, 1)
                    Dim y1 As Double = Gy(i, 1)
                    Dim z1 As Double = Gz(i, 1)
                    Dim x2 As Double = Gx(i, 2)
                    Dim y2 As Double = Gy(i, 2)
                    Dim z2 As Double = Gz(i, 2)
                    Dim x3 As Double = Gx(i, 3)
                    Dim y3 As Double = Gy(i, 3)
                    Dim z3 As Double = Gz(i, 3)
                    Dim x4 As Double = Gx(i, 4)
                    Dim y4 As Double = Gy(i, 4)
                    Dim z4 As Double = Gz(i, 4)
                    Dim x5 As Double = Gx(i, 5)
                    Dim y5 As Double = Gy(i, 5)
                    Dim z5 As Double = Gz(i, 5)
                    Dim x6 As Double = Gx(i, 6)
                    Dim y6 As Double = Gy(i, 6)
                    Dim z6 As Double = Gz(i, 6)
                    Dim x7 As Double = Gx(i, 7)
                    Dim y7 As Double = Gy(i, 7)
                    Dim z7 As Double = Gz(i, 7)
                    Dim x8 As Double = Gx(i, 8)
                    Dim y8 As Double = Gy(i, 8)
                    Dim z8 As Double = Gz(i, 8)
                    Select Case flg
                        Case 0
                            ' New corner 1 is old corner 4, and the top face shifts the same way.
                            Gx(i, 1) = x4
                            Gy(i, 1) = y4
                            Gz(i, 1) = z4
                            Gx(i, 2) = x1
                            Gy(i, 2) = y1
                            Gz(i, 2) = z1
                            Gx(i, 3) = x2
                            Gy(i, 3) = y2
                            Gz(i, 3) = z2
                            Gx(i, 4) = x3
                            Gy(i, 4) = y3
                            Gz(i, 4) = z3
                            Gx(i, 5) = x8
                            Gy(i, 5) = y8
                            Gz(i, 5) = z8
                            Gx(i, 6) = x5
                            Gy(i, 6) = y5
                            Gz(i, 6) = z5
                            Gx(i, 7) = x6
                            Gy(i, 7) = y6
                            Gz(i, 7) = z6
                            Gx(i, 8) = x7
                            Gy(i, 8) = y7
                            Gz(i, 8) = z7
                        Case 1
                            ' New corner 1 is old corner 2, matching the forward cycle used for
                            ' flg 0 in the first range.
                            Gx(i, 1) = x2
                            Gy(i, 1) = y2
                            Gz(i, 1) = z2
                            Gx(i, 2) = x3
                            Gy(i, 2) = y3
                            Gz(i, 2) = z3
                            Gx(i, 3) = x4
                            Gy(i, 3) = y4
                            Gz(i, 3) = z4
                            Gx(i, 4) = x1
                            Gy(i, 4) = y1
                            Gz(i, 4) = z1
                            Gx(i, 5) = x6
                            Gy(i, 5) = y6
                            Gz(i, 5) = z6
                            Gx(i, 6) = x7
                            Gy(i, 6) = y7
                            Gz(i, 6) = z7
                            Gx(i, 7) = x8
                            Gy(i, 7) = y8
                            Gz(i, 7) = z8
                            Gx(i, 8) = x5
                            Gy(i, 8) = y5
                            Gz(i, 8) = z5
                    End Select
                Next i
        End Select


    End Sub


End Class
End Namespace
