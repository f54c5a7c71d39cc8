Imports System.Reflection
Imports GarroLor
Imports GarroLor.FileFormat
Imports App.Geometry

Public Class PolygonSplitterTests
    ' SmallJob's polygons are built, then a splitter pass is called directly on one of them.
    Private Shared Function CallPass(name As String, ParamArray args() As Object) As Polygon3DArrayxStructure()
        Return CType(GetType(PolygonSplitter).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args), Polygon3DArrayxStructure())
    End Function

    Private Shared Sub MakeSmallJobPolygons(file As String)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), file)
        SmallJob.Write(path)
        ColorTool.Init(True)
        Poly3D.MakePolygon(Nothing, path, True, Nothing, Nothing)
    End Sub

    ' A column polygon whose hatch record is not in the job is not clipped, even though an earlier
    ' column's record is still the current column hatch: the pass returns Nothing.
    <Fact>
    Public Sub ColumnWithoutHatchRecordIsNotClipped()
        MakeSmallJobPolygons("SmallJobSplitColumn.sirDB")
        Poly3D.MemberFlags.ConnectFlags(2) = True
        Dim n As Integer = Array.FindIndex(Poly3D.AllData.PolygonArray, Function(p) p IsNot Nothing AndAlso p.LineID = CadLineID.RhasID AndAlso p.HaiRec = 1)
        ColumnCoreHatch = SetDataClass.SetCCChai(Poly3D.AllData.CChai(1))
        Dim column As Polygon3DArrayxStructure = SetDataClass.SetPolygonData(Poly3D.AllData.PolygonArray(n))
        column.HaiRec = 99
        Assert.Null(CallPass("ClipPolygonToSolids", n, column, New Integer() {0, n}))
    End Sub
End Class
