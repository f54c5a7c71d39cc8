Imports GarroLor
Imports GarroLor.FileFormat

Public Class BasePlateTests
    ' SmallJob with a base plate under C0 on 1FL (BPLSTA: 25 thick, anchors cut 300 above the
    ' column bottom, joint flag off): every column gets its 25 thick plate (LineID 3401) under
    ' its bottom at 0.
    <Fact>
    Public Sub BasePlateColumnsGetPlates()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "SmallJobBPL.sirDB")
        SmallJob.Write(path)
        Dim bpl As New BPLSTAxStructure With {.Kai = 1, .Fugo = "C0", .Pat = "H", .Type = "1", .TT = 25, .ANKSB = 300, .ANKE1 = 50, .ANKE2 = 50, .ANKLL = 400, .ANKDD = 24}
        Assert.Equal(0, New Database(path, "").WriteBPLSTA({Nothing, bpl}))
        Assert.True(JobData.ReadAllJobData(path, "", 0, -1))
        ColorTool.Init(True)
        JobData.DeletePolyAll(path)
        Dim plates = Poly3D.MakePolygon(Nothing, path, True, Nothing, Nothing).Skip(1).Where(Function(p) p.LineID = 3401).ToList()

        Assert.Equal({1, 2, 3, 4}, plates.Select(Function(p) p.HaiRec).OrderBy(Function(r) r))
        For Each plate In plates
            Dim z = plate.Solids(1).Points.Skip(1).Select(Function(q) q.z).ToList()
            Assert.Equal({-25.0, 0.0}, {z.Min(), z.Max()})
        Next
    End Sub
End Class
