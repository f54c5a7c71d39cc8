Imports GarroLor
Imports GarroLor.FileFormat

Public Class JointPlateTests
    ' SmallJob with steel girders G1 (GGGSTA, H-600x200x11x17 hanging from 2FL) in place of FG0:
    ' each column top gets the joint plates of Poly3D's diaphragm step (PolygonBuilder, LineID
    ' 3601), one at each girder flange. They lie inside the C0 steel (H-500x200, flanges 16:
    ' within 250 - 16 of the node), 22 thick (the plate for a 17 flange), at 3500 - 22 to 3500 and
    ' 2900 to 2900 + 22.
    <Fact>
    Public Sub SteelGirdersGetJointPlates()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobG1.sirDB")
        SmallJob.Write(path, "G1")
        Dim h As New GGGSTAxStructure.SGGSTAxSHAPE With {.KEI = "H", .HH = 600, .BB = 200, .TW = 11, .TF = 17, .RR = 13, .MM = 1}
        Dim g1 As New GGGSTAxStructure With {.BlockNumber = 1, .SegmentNumber = 2, .Fugo = "G1", .KIND = "GGG", .StageNumber = 3, .TypeRC = "A",
            .LeftBottomWidth = 350, .LeftDeckDepth = 700, .CenterBottomWidth = 350, .CenterDeckDepth = 700, .RightBottomWidth = 350, .RightDeckDepth = 700,
            .TypeS = "A", .LShape = h, .CShape = h, .RShape = h}
        Assert.Equal(0, New Database(path, "").WriteGGGSTA(1, {Nothing, g1}))
        Assert.True(JobData.ReadAllJobData(path, "", 0, -1))
        ColorTool.Init(True)
        JobData.DeletePolyAll(path)
        Dim polys = Poly3D.MakePolygon(Nothing, path, True, Nothing, Nothing).Skip(1).ToList()

        Assert.Equal({1, 2, 3, 4}, polys.Where(Function(p) p.LineID = 3601).Select(Function(p) p.HaiRec).OrderBy(Function(r) r))
        Dim plates = polys.Single(Function(p) p.LineID = 3601 AndAlso p.HaiRec = 3)
        Assert.Equal(2, plates.Connect.Length - 1)
        For s As Integer = 1 To plates.SolidNum
            Dim pts = plates.Solids(s).Points.Skip(1).ToList()
            Assert.All(pts, Sub(q) Assert.InRange(q.x, 5766 - 0.001, 6234 + 0.001))
            Assert.All(pts, Sub(q) Assert.InRange(q.y, 4766 - 0.001, 5234 + 0.001))
            Dim z() As Double = {pts.Min(Function(q) q.z), pts.Max(Function(q) q.z)}
            Assert.True(z.SequenceEqual({3478.0, 3500.0}) OrElse z.SequenceEqual({2900.0, 2922.0}), String.Join(" ", z))
        Next
    End Sub

    ' The upper-column joint record is looked up by the column's top shapes: a record that differs
    ' from the top Y shape in web thickness alone is passed over for the one that matches.
    <Fact>
    Public Sub ColumnJointMatchesTopShape()
        ColumnCoreSettings = New CCCSTAxStructure
        ColumnCoreSettings.TYShape.TW = 9
        Dim match As New CJJSTAxStructure
        match.YShape.TW = 9
        JobData.CJJSTA = {Nothing, New CJJSTAxStructure, match}
        Assert.Equal(2, SetDataClass.SetCJJstaData(0))
    End Sub
End Class
