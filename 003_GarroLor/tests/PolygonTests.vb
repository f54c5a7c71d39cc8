Imports GarroLor
Imports GarroLor.FileFormat

Public Class PolygonTests
    ' The job's 3-D polygons are built and stored as the S2 dialog and BeamExport do it, then read
    ' back from the job. Expected boxes follow from SmallJob's inputs: a C0 column (1000 x 1000) is
    ' centred on its node from 1FL (0) to 2FL (3500); an FG0 girder (350 x 700) hangs from 2FL
    ' between the faces of the columns at its ends.
    <Fact>
    Public Sub SmallJobPolygons()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJob.sirDB")
        SmallJob.Write(path)
        Assert.True(JobData.ReadAllJobData(path, "", 0, -1))
        ColorTool.Init(True)
        JobData.DeletePolyAll(path)
        Poly3D.MakePolygon(Nothing, path, True, Nothing, Nothing)
        Assert.Equal(0, New Database(path, "").WritePolygon3DArray(JobData.PolygonArray))

        Dim polys(0) As Polygon3DArrayxStructure
        Assert.Equal(0, New Database(path, "").ReadPolygon3DArray(polys))
        Dim polygon = Function(lineID As Integer, gid As Integer) polys.Skip(1).Single(Function(p) p.LineID = lineID AndAlso p.HaiRec = gid)

        ' Columns 1 at (0, 0) and 3 at (6000, 5000).
        AssertBox({-500, 500, -500, 500, 0, 3500}, polygon(2302, 1))
        AssertBox({5500, 6500, 4500, 5500, 0, 3500}, polygon(2302, 3))
        ' The steel of the C0 section, H-500x200 both ways, stands within 250 of the node.
        AssertBox({5750, 6250, -250, 250, 0, 3500}, polygon(3002, 2))
        ' Girders 5 along Y1 (x 0 to 6000) and 6 along X2 (y 0 to 5000).
        AssertBox({500, 5500, -175, 175, 2800, 3500}, polygon(2402, 5))
        AssertBox({5825, 6175, 500, 4500, 2800, 3500}, polygon(2402, 6))
        Assert.Equal(12, UBound(polys))
    End Sub

    ' SmallJob with the girders' section G9 left undefined, so its columns have no girder, and
    ' the top nuts chosen (BLDSTD PlateNutUse 1): the details are built, and each C0 column's top
    ' hoop, with no girder at its head, ends 50 below the column top (3500).
    <Fact>
    Public Sub ColumnsWithoutGirdersGetTopHoops()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobNoGirder.sirDB")
        SmallJob.Write(path, "G9")
        Dim settings As New BLDSTDxStructure With {.PlateNutUse = 1}
        Assert.Equal(0, New Database(path, "").WriteBLDSTD(settings))
        ColorTool.Init(True)
        Detail3D.MakeDetail3D(path, False, 0)

        Dim columns = JobData.DetailArray.Skip(1).Where(Function(d) d.Fugo = "C0").ToList()
        Assert.Equal(4, columns.Count)
        For Each column In columns
            Assert.Equal(3450.0, column.Panels(column.PanelN).Points.Skip(1).Max(Function(q) q.z), 3)
        Next

        ' Opened again after a new start, with no count in memory, the job keeps its details.
        Detail3D.DetailCount = 0
        Detail3D.MakeDetail3D(path, False, 0)
        Assert.Equal(4, JobData.DetailArray.Skip(1).Count(Function(d) d.Fugo = "C0"))
        Assert.True(JobData.ReadAllJobData(path, "", 0, -1))
        Assert.Equal(4, JobData.DetailArray.Skip(1).Count(Function(d) d.Fugo = "C0"))
    End Sub

    ''' <summary>Checks the box (x from, x to, y from, y to, z from, z to) round all the solids' points.</summary>
    Private Shared Sub AssertBox(expected() As Double, poly As Polygon3DArrayxStructure)
        Dim pts = Enumerable.Range(1, poly.SolidNum).SelectMany(Function(s) poly.Solids(s).Points.Skip(1).Take(poly.Solids(s).PointNum)).ToList()
        Dim actual() As Double = {pts.Min(Function(p) p.x), pts.Max(Function(p) p.x), pts.Min(Function(p) p.y), pts.Max(Function(p) p.y), pts.Min(Function(p) p.z), pts.Max(Function(p) p.z)}
        For i As Integer = 0 To 5
            Assert.Equal(expected(i), actual(i), 3)
        Next
    End Sub
End Class
