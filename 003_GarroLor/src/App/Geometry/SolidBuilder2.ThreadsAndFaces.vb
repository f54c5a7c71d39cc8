' Turns girder placement records into 3D solid records, splitting the work over numbered slices
' that each collect their own output. A PolygonWorker runs ProcessRange on one slice of MultiData.
' For each record it resolves both end nodes and a section record, then appends up to five solid
' records to that slice's PolyData. A ProgressState counter drives a shared gauge, and reports go
' out under SyncRoot. The shared helpers lay out evenly spaced points along a member, build face
' codes, and map a section shape letter to a shape code.
Namespace App.Geometry
Partial Friend Class SolidBuilder2
    ''' <summary>
    ''' Per-slice work unit: the inclusive GGhai index range one worker reads, and the growable
    ''' PolyData buffer it fills. PolyNo is the last used slot and PolyMax is the highest allocated
    ''' index.
    ''' </summary>
    Private Structure MultiThreadData
        Dim IndexStart As Integer
        Dim IndexEnd As Integer
        Dim GGhai() As GarroLor.FileFormat.GGGHAIxStructure
        Dim AllData As GarroLor.Poly3D.CalcHaitiData

        ''' <summary>
        ''' PolyNo starts counting at 1, because it is incremented before each store, so slot 0 of
        ''' PolyData is never written here.
        ''' </summary>
        Dim PolyNo As Integer
        Dim PolyMax As Integer
        Dim PolyData() As GarroLor.FileFormat.Polygon3DArrayxStructure
    End Structure

    ''' <summary>
    ''' Holds the gauge counters: completed items, the percent last shown, and the total that the
    ''' percent is computed against.
    ''' </summary>
    Friend NotInheritable Class ProgressState
        Public CompletedCount As Integer
        Public LastPercent As Integer
        Public TotalCount As Integer

        ''' <summary>
        ''' Copies all three counters from other; if other is Nothing, every field keeps its default
        ''' of zero.
        ''' </summary>
        Public Sub New(ByVal other As ProgressState)
            If other IsNot Nothing Then
                CompletedCount = other.CompletedCount
                LastPercent = other.LastPercent
                TotalCount = other.TotalCount
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a lock object with a progress counter for one ProcessRange run; the lock serialises
    ''' calls into the gauge.
    ''' </summary>
    Friend NotInheritable Class PolygonWorker
        Public SyncRoot As Object
        Public Progress As ProgressState

        ''' <summary>
        ''' Only SyncRoot is taken from other, so copies share the same lock object. Progress stays
        ''' Nothing until it is assigned, and it must be set before ProcessRange runs with the gauge
        ''' enabled.
        ''' </summary>
        Public Sub New(ByVal other As PolygonWorker)
            If other IsNot Nothing Then
                SyncRoot = other.SyncRoot
            End If
        End Sub

        ''' <summary>
        ''' Walks one slice's inclusive index range. For each girder whose two nodes and section
        ''' record resolve, it builds solids and appends them to that slice's PolyData. Records that
        ''' fail any lookup, or have a blank symbol, are skipped without output.
        ''' </summary>
        Friend Sub ProcessRange(ByVal index As Integer)
            Dim bi As GarroLor.FileFormat.GGGHAIxStructure
            Dim st As GarroLor.FileFormat.GGGSTAxStructure
            Dim node1 As GarroLor.FileFormat.KEINODExStructure, node2 As GarroLor.FileFormat.KEINODExStructure
            Dim x1 As Integer, y1 As Integer, kai1 As Integer
            Dim x2 As Integer, y2 As Integer, kai2 As Integer
            Dim Fugo1 As String
            Dim staRec As Integer
            Dim kaiRec1 As Integer, kaiRec2 As Integer
            For ii As Integer = MultiData(index).IndexStart To MultiData(index).IndexEnd
                ' Index 0 is skipped because the record arrays are used 1-based.
                If ii = 0 Then Continue For
                If GarroLor.Poly3D.GaugeEnabled Then
                    Progress.CompletedCount += 1
                    ' The gauge is only called when the rounded percent changes. With TotalCount
                    ' 400, item 2 gives 0.5, which CInt rounds to 0. Item 3 gives 0.75, which
                    ' rounds to 1, so the gauge is reported at 1 percent.
                    If Progress.LastPercent <> CInt(Progress.CompletedCount / Progress.TotalCount * 100) Then
                        SyncLock SyncRoot
                            GarroLor.BasicTool.GaugeProgress.GaugePercent(CInt(Progress.CompletedCount / Progress.TotalCount * 100), GarroLor.Poly3D.MemberFlags.ItemNames(GarroLor.Poly3D.MemberFlags.GirderIndex))
                        End SyncLock
                    End If
                    Progress.LastPercent = CInt(Progress.CompletedCount / Progress.TotalCount * 100)
                End If
                bi = Nothing
                st = Nothing
                bi = MultiData(index).GGhai(ii).Clone
                node1 = GarroLor.CalcSub.GetPolyNode(bi.SNodeID)
                node2 = GarroLor.CalcSub.GetPolyNode(bi.ENodeID)
                ' A node ID of 0 means the lookup found no node; both ends must exist and yield
                ' coordinates before any solid is built.
                If node1.ID <> 0 AndAlso node2.ID <> 0 Then
                    If GarroLor.CalcSub.GetNodeCoordinates(node1, x1, y1, kai1, "", "", "") Then
                        If GarroLor.CalcSub.GetNodeCoordinates(node2, x2, y2, kai2, "", "", "") Then
                            ' The floor values from the two coordinate lookups are kept as
                            ' FloorFrom and FloorTo on every solid made from this record.
                            kaiRec1 = kai1
                            kaiRec2 = kai2
                            ' The symbol is compared after removing spaces, so a symbol made only
                            ' of spaces counts as empty and the record is skipped.
                            Fugo1 = SCLib4.RemoveSpaces(bi.Fugo)
                            If Fugo1 = "" Then Continue For
                            Dim Sta As String = ""
                            Dim id As Integer = GarroLor.CalcSub.MinNodeZ(bi.SNodeID, bi.ENodeID)
                            ' SetGGGstaData returns the section record number and writes into Sta
                            ' the name of the table that holds it. A return of 0 means no section
                            ' was found.
                            staRec = GarroLor.SetDataClass.SetGGGstaData(bi, id, Fugo1, Sta)
                            If staRec <> 0 Then
                                ' The table name picks which job-data array to clone the section
                                ' from. If the name matches none of the four cases, st keeps its
                                ' default value.
                                Select Case Sta
                                    Case "FGGSTA"
                                        st = GarroLor.JobData.FGGSTA(staRec).Clone
                                    Case "CFGSTA"
                                        st = GarroLor.JobData.CFGSTA(staRec).Clone
                                    Case "GGGSTA"
                                        st = GarroLor.JobData.GGGSTA(staRec).Clone
                                    Case "CGGSTA"
                                        st = GarroLor.JobData.CGGSTA(staRec).Clone
                                End Select
                                ' StageNumber decides which solid sets are built. With 1, only
                                ' this first set is built; with 2, only the second set; with any
                                ' other value, both sets are built.
                                If st.StageNumber <> 2 Then
                                    Dim ggSolid As New GarroLor.FileFormat.Polygon3DArrayxStructure With {.LineID = GarroLor.CadLineID.RharID, .HaiFile = "GGGHAI", .HaiRec = bi.GroupId, .StaFile = Sta, .StaRec = staRec, .JointId = 2401, .FgoName = Fugo1, .Buzai1 = st.CenterBottomWidth, .Buzai2 = st.CenterDeckDepth,
                                    .GUID = bi.GUID, .ShapeType = 0, .FloorFrom = kaiRec1, .FloorTo = kaiRec2}
                                    ' The outer solid widens the section by the thickness on each
                                    ' side. For example, a bottom width of 300 with LW 25 and RW
                                    ' 25 gives a Buzai1 of 350.
                                    Dim ggSolid2 As New GarroLor.FileFormat.Polygon3DArrayxStructure With {.LineID = GarroLor.CadLineID.RharFs, .HaiFile = "GGGHAI", .HaiRec = bi.GroupId, .StaFile = Sta, .StaRec = staRec, .JointId = 2401, .FgoName = Fugo1, .Buzai1 = st.CenterBottomWidth + bi.Thickness.LW + bi.Thickness.RW, .Buzai2 = st.CenterDeckDepth + bi.Thickness.DW + bi.Thickness.UW,
                                    .GUID = bi.GUID, .ShapeType = 0, .FloorFrom = kaiRec1, .FloorTo = kaiRec2}
                                    BuildOffsetSolids(bi, st, node1, node2, ggSolid, ggSolid2)
                                    ' The secondary solid is stored only when the primary solid
                                    ' came back with at least one solid.
                                    If ggSolid.SolidNum > 0 AndAlso ggSolid.SolidNum > 0 Then
                                        MultiData(index).PolyNo += 1
                                        ' The buffer grows 1000 slots at a time. When PolyNo
                                        ' reaches 1001 with PolyMax at 1000, the array is
                                        ' re-dimensioned to 0..2000 and its contents are kept.
                                        If MultiData(index).PolyNo > MultiData(index).PolyMax Then MultiData(index).PolyMax += 1000 : ReDim Preserve MultiData(index).PolyData(0 To MultiData(index).PolyMax)
                                        MultiData(index).PolyData(MultiData(index).PolyNo) = ggSolid.Clone
                                        If ggSolid2.SolidNum > 0 Then
                                            MultiData(index).PolyNo += 1
                                            If MultiData(index).PolyNo > MultiData(index).PolyMax Then MultiData(index).PolyMax += 1000 : ReDim Preserve MultiData(index).PolyData(0 To MultiData(index).PolyMax)
                                            MultiData(index).PolyData(MultiData(index).PolyNo) = ggSolid2.Clone
                                        End If
                                    End If
                                End If
                                If st.StageNumber <> 1 Then
                                    Dim lsSolid As New GarroLor.FileFormat.Polygon3DArrayxStructure With {.LineID = GarroLor.CadLineID.SharID, .HaiFile = "GGGHAI", .HaiRec = bi.GroupId, .StaFile = Sta, .StaRec = staRec, .JointId = 3101, .FgoName = Fugo1,
                                    .GUID = bi.GUID, .ShapeType = GetShapeCode(st), .FloorFrom = kaiRec1, .FloorTo = kaiRec2}
                                    ' The two companion records point at the GJJSTA table and
                                    ' carry no StaRec or ShapeType. Only the main solid gets a
                                    ' shape code, from GetShapeCode.
                                    Dim lsKojyo As New GarroLor.FileFormat.Polygon3DArrayxStructure With {.LineID = GarroLor.CadLineID.TugPID, .HaiFile = "GGGHAI", .HaiRec = bi.GroupId, .StaFile = "GJJSTA", .JointId = 3101, .FgoName = Fugo1,
                                    .GUID = bi.GUID, .FloorFrom = kaiRec1, .FloorTo = kaiRec2}
                                    Dim lsKihyo As New GarroLor.FileFormat.Polygon3DArrayxStructure With {.LineID = GarroLor.CadLineID.TugBID, .HaiFile = "GGGHAI", .HaiRec = bi.GroupId, .StaFile = "GJJSTA", .JointId = 3101, .FgoName = Fugo1,
                                    .GUID = bi.GUID, .FloorFrom = kaiRec1, .FloorTo = kaiRec2}
                                    BuildSolids(bi, st, node1, node2, lsSolid, lsKojyo, lsKihyo)
                                    ' The companion solids are appended in a fixed order, main
                                    ' then lsKojyo then lsKihyo, and only when the main solid has
                                    ' at least one solid.
                                    If lsSolid.SolidNum > 0 AndAlso lsSolid.SolidNum > 0 Then
                                        MultiData(index).PolyNo += 1
                                        If MultiData(index).PolyNo > MultiData(index).PolyMax Then MultiData(index).PolyMax += 1000 : ReDim Preserve MultiData(index).PolyData(0 To MultiData(index).PolyMax)
                                        MultiData(index).PolyData(MultiData(index).PolyNo) = lsSolid.Clone
                                        If lsKojyo.SolidNum > 0 Then
                                            MultiData(index).PolyNo += 1
                                            If MultiData(index).PolyNo > MultiData(index).PolyMax Then MultiData(index).PolyMax += 1000 : ReDim Preserve MultiData(index).PolyData(0 To MultiData(index).PolyMax)
                                            MultiData(index).PolyData(MultiData(index).PolyNo) = lsKojyo.Clone
                                        End If
                                        If lsKihyo.SolidNum > 0 Then
                                            MultiData(index).PolyNo += 1
                                            If MultiData(index).PolyNo > MultiData(index).PolyMax Then MultiData(index).PolyMax += 1000 : ReDim Preserve MultiData(index).PolyData(0 To MultiData(index).PolyMax)
                                            MultiData(index).PolyData(MultiData(index).PolyNo) = lsKihyo.Clone
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next ii
        End Sub
    End Class

    ''' <summary>
    ''' Appends points along the segment from point 1 to point 2, then fills five columns for each
    ''' new row. Callers must size px, py and pz for the extra rows and for columns 0 to 4. skip
    ''' needs entries 0 to divCount, because a true entry drops the point at that step.
    ''' </summary>
    Private Shared Sub BuildSolidFaces(ByVal shapeType As Integer, ByRef pointCount As Integer, ByRef px(,) As Double, ByRef py(,) As Double, ByRef pz(,) As Double, ByVal divCount As Integer,
                                       ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double,
                                       ByVal startOffset As Double, ByVal pitch As Double, ByVal shift As Double, ByVal offsetA As Double, ByVal offsetB As Double, ByVal width As Double,
                                       ByVal skip() As Boolean, ByVal row As Integer, ByVal baseX(,) As Double, ByVal baseY(,) As Double, ByVal baseZ(,) As Double, ByVal fromCol As Integer, ByVal toCol As Integer)
        ' Remembers where this call's rows begin, so the second pass only rewrites the rows added
        ' here.
        Dim firstIndex As Integer = pointCount + 1
        Dim moveX(divCount) As Double
        Dim moveY(divCount) As Double
        Dim moveZ(divCount) As Double
        ' The first point is startOffset from point 1 toward point 2. Each later point steps pitch
        ' further from the previous one, giving divCount+1 candidates from this end. For a
        ' 1000-long segment with startOffset 100, pitch 200 and divCount 2, the points fall at
        ' 100, 300 and 500.
        GarroLor.CoordTool.CalcMove3D(x1, y1, z1, x1, y1, z1, x2, y2, z2, startOffset, moveX(0), moveY(0), moveZ(0))
        If Not skip(0) Then
            pointCount += 1
            px(pointCount, 1) = moveX(0)
            py(pointCount, 1) = moveY(0)
            pz(pointCount, 1) = moveZ(0)
        End If
        For n As Integer = 1 To divCount
            GarroLor.CoordTool.CalcMove3D(moveX(n - 1), moveY(n - 1), moveZ(n - 1), x1, y1, z1, x2, y2, z2, pitch, moveX(n), moveY(n), moveZ(n))
            If Not skip(n) Then
                pointCount += 1
                px(pointCount, 1) = moveX(n)
                py(pointCount, 1) = moveY(n)
                pz(pointCount, 1) = moveZ(n)
            End If
        Next
        ReDim moveX(divCount)
        ReDim moveY(divCount)
        ReDim moveZ(divCount)
        ' The same stepping is repeated from point 2 back toward point 1, using the same skip
        ' flags. In the example above this gives 900, 700 and 500, so the two runs meet in the
        ' middle.
        GarroLor.CoordTool.CalcMove3D(x2, y2, z2, x2, y2, z2, x1, y1, z1, startOffset, moveX(0), moveY(0), moveZ(0))
        If Not skip(0) Then
            pointCount += 1
            px(pointCount, 1) = moveX(0)
            py(pointCount, 1) = moveY(0)
            pz(pointCount, 1) = moveZ(0)
        End If
        For n As Integer = 1 To divCount
            GarroLor.CoordTool.CalcMove3D(moveX(n - 1), moveY(n - 1), moveZ(n - 1), x2, y2, z2, x1, y1, z1, pitch, moveX(n), moveY(n), moveZ(n))
            If Not skip(n) Then
                pointCount += 1
                px(pointCount, 1) = moveX(n)
                py(pointCount, 1) = moveY(n)
                pz(pointCount, 1) = moveZ(n)
            End If
        Next
        moveX = Nothing
        moveY = Nothing
        moveZ = Nothing
        ' Column 1 holds the placed point; column 2 is first used as scratch. Both are read to
        ' build vec(0) and vec(1) before they are overwritten, so this order of steps must be
        ' kept.
        For idx As Integer = firstIndex To pointCount
            Dim vec(6) As GarroLor.CoordTool.Vector3D
            Dim vecNo As Integer = 0
            For k As Integer = 0 To 6
                vec(k) = New GarroLor.CoordTool.Vector3D
            Next
            ' Shifts each point by shift along the base row's direction from fromCol to toCol.
            ' offsetA and offsetB then place the two ends on either side of that shifted point.
            GarroLor.CoordTool.CalcMove3D(px(idx, 1), py(idx, 1), pz(idx, 1), baseX(row, fromCol), baseY(row, fromCol), baseZ(row, fromCol), baseX(row, toCol), baseY(row, toCol), baseZ(row, toCol), shift, px(idx, 2), py(idx, 2), pz(idx, 2))
            GarroLor.CoordTool.CalcMove3D(px(idx, 2), py(idx, 2), pz(idx, 2), px(idx, 2), py(idx, 2), pz(idx, 2), px(idx, 1), py(idx, 1), pz(idx, 1), offsetA, vec(0).x, vec(0).y, vec(0).z)
            GarroLor.CoordTool.CalcMove3D(px(idx, 2), py(idx, 2), pz(idx, 2), px(idx, 1), py(idx, 1), pz(idx, 1), px(idx, 2), py(idx, 2), pz(idx, 2), offsetB, vec(1).x, vec(1).y, vec(1).z)
            ' For shape type 2 a frame is derived from the two ends. A frame built from differing
            ' x values is read from vec(4), and one built from differing y values from vec(5). If
            ' x and y both match, vecNo stays 0 and vec(0) itself is written into columns 3 and 4.
            If shapeType = 2 Then
                If vec(0).x <> vec(1).x Then
                    GarroLor.CalcSub.ComputeAxisFrame(New GarroLor.CoordTool.Point3D(vec(0).x, vec(0).y, vec(0).z), New GarroLor.CoordTool.Point3D(vec(1).x, vec(1).y, vec(1).z), vec(4), vec(5), vec(6))
                    vecNo = 4
                ElseIf vec(0).y <> vec(1).y Then
                    GarroLor.CalcSub.ComputeAlignedFrame(New GarroLor.CoordTool.Point3D(vec(0).x, vec(0).y, vec(0).z), New GarroLor.CoordTool.Point3D(vec(1).x, vec(1).y, vec(1).z), vec(4), vec(5), vec(6))
                    vecNo = 5
                End If
            End If
            ' Column 0 gets a -1 marker and half the width; columns 1 and 2 get the two ends.
            px(idx, 0) = -1
            py(idx, 0) = width / 2
            px(idx, 1) = vec(0).x
            py(idx, 1) = vec(0).y
            pz(idx, 1) = vec(0).z
            px(idx, 2) = vec(1).x
            py(idx, 2) = vec(1).y
            pz(idx, 2) = vec(1).z
            If shapeType = 2 Then
                px(idx, 3) = vec(vecNo).x
                py(idx, 3) = vec(vecNo).y
                pz(idx, 3) = vec(vecNo).z
                px(idx, 4) = vec(vecNo).x
                py(idx, 4) = vec(vecNo).y
                pz(idx, 4) = vec(vecNo).z
            Else
                px(idx, 3) = 0
                py(idx, 3) = 0
                pz(idx, 3) = 1
                px(idx, 4) = 0
                py(idx, 4) = 0
                pz(idx, 4) = 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Packs a face code as thousands for the angle sign (0 for zero, 1 for positive, 2 for
    ''' negative), hundreds for a side code and tens for faceCount. sideTypes is read at indices 1
    ''' to faceCount.
    ''' </summary>
    Private Shared Function GetFaceCode(ByVal faceCount As Integer, ByVal faceIndex As Integer, ByVal sideTypes() As Integer, ByVal angle As Double) As Integer
        Dim signCode As Integer = 0
        Dim sideCode As Integer = 0
        If angle = 0 Then
            signCode = 0
        ElseIf angle > 0 Then
            signCode = 1
        ElseIf angle < 0 Then
            signCode = 2
        End If
        ' A single face always gets side code 1. Side types other than 1, 2 or 3 leave the side
        ' code at 0.
        If faceCount = 1 Then
            sideCode = 1
        Else
            Select Case sideTypes(faceIndex)
                Case 1
                    If faceCount = 2 Then
                        If angle = 0 Then
                            ' With two faces and a zero angle, the side code comes from the first
                            ' entry that differs from this face's type: type 2 gives 2 and type 3
                            ' gives 1. If no entry differs, or it has another value, the side code
                            ' stays 0.
                            Dim otherType As Integer = 0
                            For n As Integer = 1 To faceCount
                                If sideTypes(faceIndex) <> sideTypes(n) Then
                                    otherType = sideTypes(n)
                                    Exit For
                                End If
                            Next
                            If otherType = 2 Then sideCode = 2
                            If otherType = 3 Then sideCode = 1
                        ElseIf angle > 0 Then
                            sideCode = 2
                        ElseIf angle < 0 Then
                            sideCode = 1
                        End If
                    Else
                        sideCode = 2
                    End If
                Case 2
                    If angle < 0 Then
                        sideCode = 2
                    Else
                        sideCode = 1
                    End If
                Case 3
                    If faceCount = 2 Then
                        sideCode = 2
                    Else
                        sideCode = 3
                    End If
            End Select
        End If
        ' For example, two faces, a type-1 face and an angle of -5 give sign 2 and side 1, so the
        ' code is 2000 + 100 + 20 = 2120.
        Return signCode * 1000 + sideCode * 100 + faceCount * 10
    End Function

    ''' <summary>
    ''' Maps the section's shape letter, with spaces removed, to a code: B gives 102, P gives 103,
    ''' and any other value, blank included, gives 101.
    ''' </summary>
    Private Shared Function GetShapeCode(ByVal stData As GarroLor.FileFormat.GGGSTAxStructure) As Integer
        Dim shapeCode As Integer = 0
        Select Case SCLib4.RemoveSpaces(stData.CShape.KEI)
            Case "B"
                shapeCode = 102
            Case "P"
                shapeCode = 103
            Case Else
                shapeCode = 101
        End Select
        Return shapeCode
    End Function
End Class
End Namespace
