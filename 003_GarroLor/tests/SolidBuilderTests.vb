Imports GarroLor
Imports GarroLor.FileFormat

Public Class SolidBuilderTests
    ' An L member of two segments, each stored as two box solids: the first runs x 0 to 1000,
    ' the second x 2000 to 3000. Each simple box is drawn from its own segment's solids, so no
    ' line of the simple plan view is longer along x than a segment (1000).
    <Fact>
    Public Sub LShapeSimpleBoxesStayOnTheirSegments()
        GirderGroupSettings = New GGGSTAxStructure()
        GirderGroupSettings.CShape.KEI = "L"
        GirderGroupSettings.CShape.BB = 100
        Dim poly As New Polygon3DArrayxStructure With {.SolidNum = 4}
        ReDim poly.Solids(4)
        For s As Integer = 1 To 4
            poly.Solids(s) = Box(If(s <= 2, 0, 2000))
        Next

        Dim drawing = App.Geometry.SolidBuilder2.CreateLineDrawing(poly, "Z", Nothing)
        Assert.NotEmpty(drawing.Simple.Lines)
        For Each line In drawing.Simple.Lines
            Assert.InRange(Math.Abs(line.LineE.x - line.LineS.x), 0.0, 1000.0)
        Next
    End Sub

    ' Four two-point axis solids (PointNum -1, half width 50) make two pipe elements: the
    ' first on y = 0, the second on y = 2000, both from x 0 to 1000. Each row of corners is
    ' built from its own element's axis.
    <Fact>
    Public Sub AxisSolidsGiveOneRowPerElement()
        Dim solids(4) As Polygon3DArrayxStructure.Polygon3DSolid
        For s As Integer = 1 To 4
            Dim y As Double = If(s <= 2, 0, 2000)
            solids(s) = New Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = 50}
            solids(s).Points(2).x = 1000
            solids(s).Points(1).y = y
            solids(s).Points(2).y = y
        Next
        Dim xs(0, 0), ys(0, 0), zs(0, 0) As Double

        App.Geometry.SolidBuilder2.BuildElementCoordinates(1, 4, solids, xs, ys, zs, "P")
        For k As Integer = 1 To 8
            Assert.InRange(ys(1, k), -50.001, 50.001)
            Assert.InRange(ys(2, k), 1949.999, 2050.001)
        Next
    End Sub

    ''' <summary>A 1000 x 100 x 100 box from x0 along x: points 1 to 4 at x0, 5 to 8 at x0 + 1000.</summary>
    Private Shared Function Box(x0 As Double) As Polygon3DArrayxStructure.Polygon3DSolid
        Dim solid As New Polygon3DArrayxStructure.Polygon3DSolid(8)
        Dim ys() As Double = {0, 0, 100, 100, 0}
        Dim zs() As Double = {0, 0, 0, 100, 100}
        For k As Integer = 1 To 8
            solid.Points(k).x = If(k <= 4, x0, x0 + 1000)
            solid.Points(k).y = ys((k - 1) Mod 4 + 1)
            solid.Points(k).z = zs((k - 1) Mod 4 + 1)
        Next
        Return solid
    End Function
End Class
