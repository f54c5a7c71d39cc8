' Builds the 3D solids for a column base plate and its anchors from a grid of column node
' coordinates indexed (row, column). The normalised pattern string picks the vertex and anchor
' counts. It also picks how the bottom-face vertices are found: by inline corner offsets for H, B,
' T and C, or by helper routines for P and the L variants. Vertices come from the first node rows,
' or, when the diaphragm development flag is on and a matching level row exists, from rows
' starting at the node row whose height equals the last active level. The bottom half is then
' lowered by the plate thickness and mirrored into the top half, copied into plateSolids, and
' BuildPoints fills the arrays that become anchorSolids.
Imports GarroLor

Namespace App.Geometry
    Partial Friend Class PolygonBuilder2
        ''' <summary>
        ''' nodeX, nodeY and nodeZ share one (row, column) layout, and row 0 is written to by the H
        ''' and B branches, so the caller's arrays change. levelFlags and levelLines are read in
        ''' parallel by index. plateSolids is always replaced; anchorSolids is replaced only when
        ''' the pattern yields anchors.
        ''' </summary>
        Private Shared Sub BuildPolygonSolids(nodeX As Double(,), nodeY As Double(,), nodeZ As Double(,), ByRef plateSolids As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(), ByRef anchorSolids As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(), levelFlags As Boolean(), levelLines As CoordTool.Line3D())
            Dim dirA As Integer
            Dim dirB As Integer
            Dim tempX As Double
            Dim tempY As Double
            Dim row As Integer
            Dim col As Integer
            Dim dir1 As Integer
            Dim dir2 As Integer
            Dim px As Double(,)
            Dim py As Double(,)
            Dim pz As Double(,)
            Dim ax As Double(,)
            Dim ay As Double(,)
            Dim az As Double(,)
            Dim plateCount As Integer = 0
            Dim pointCount As Integer
            Dim anchorCount As Integer = 0
            ' Start as 1x1 arrays so none is Nothing; px, py and pz are resized once pointCount is
            ' known, and the anchor arrays are handed to BuildPoints.
            ReDim px(0, 0)
            ReDim py(0, 0)
            ReDim pz(0, 0)
            ReDim ax(0, 0)
            ReDim ay(0, 0)
            ReDim az(0, 0)
            ' Per-side anchor counts and edge distances from the shared plate settings; edge1
            ' drives the H, T and C insets, edge2 the B insets and the second H inset for type 3.
            Dim anchorNumX As Integer = FileFormat.BasePlateSettings.ANKN1
            Dim anchorNumY As Integer = FileFormat.BasePlateSettings.ANKN2
            Dim edge1 As Double = FileFormat.BasePlateSettings.ANKE1
            Dim edge2 As Double = FileFormat.BasePlateSettings.ANKE2
            Dim shapeX As String = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BXShape.KEI)
            Dim shapeY As String = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BYShape.KEI)
            Dim pattern As String = SCLib4.RemoveSpaces(FileFormat.ColumnCoreSettings.BPat)
            ' Writes the space-free pattern back into the shared setting, which both Select Case
            ' blocks below read.
            FileFormat.BasePlateSettings.Pat = pattern
            pointCount = 0
            Dim baseX As Double
            Dim baseY As Double
            Dim offset As Double
            Dim offsetB As Double
            Dim flip As Integer
            Dim levelZ As Double
            Dim levelRow As Integer
            ' pointCount covers both faces, half bottom and half top; an unmatched pattern leaves
            ' pointCount and anchorCount at 0, giving an empty plate and no anchors.
            Select Case SCLib4.RemoveSpaces(FileFormat.BasePlateSettings.Pat)
                Case "H"
                    pointCount = 8
                    ' Type is compared through Val, so an H plate whose type is not 1, 2 or 3 gets
                    ' no anchors.
                    If Val(FileFormat.BasePlateSettings.Type) = 1 Then anchorCount = 2
                    If Val(FileFormat.BasePlateSettings.Type) = 2 Then anchorCount = anchorNumX * 2
                    If Val(FileFormat.BasePlateSettings.Type) = 3 Then anchorCount = anchorNumY * 2
                Case "B"
                    pointCount = 8
                    If Val(FileFormat.BasePlateSettings.Type) = 1 Then
                        anchorCount = 4
                    Else
                        ' Anchors along both pairs of sides, e.g. ANKN1 = 3 and ANKN2 = 2 give 3*2
                        ' + 2*2 = 10.
                        anchorCount = anchorNumX * 2 + anchorNumY * 2
                    End If
                Case "P"
                    pointCount = 16 : anchorCount = 4
                Case "T"
                    pointCount = 12 : anchorCount = 6
                Case "L", "LX", "LY"
                    pointCount = 10 : anchorCount = 6
                Case "C"
                    pointCount = 16 : anchorCount = 8
            End Select
            ' Only row 1 holds a plate; column 0 of px stores the vertex count and vertices use
            ' columns 1 to pointCount.
            ReDim px(1, pointCount), py(1, pointCount), pz(1, pointCount)
            plateCount += 1 : px(plateCount, 0) = pointCount
            levelZ = 0 : levelRow = 0
            ' Scans consecutive True flags from index 0 and keeps the height of the last one, e.g.
            ' flags True, True, False give levelLines(1).sz; if the first flag is False, levelZ
            ' stays 0.
            For levelIndex As Integer = 0 To UBound(levelFlags)
                If levelFlags(levelIndex) = False Then Exit For
                levelZ = levelLines(levelIndex).sz
            Next levelIndex
            ' Finds the first node row (row 0 skipped) whose column-1 height is within 0.00001 of
            ' levelZ; levelRow stays 0 when none matches, which later disables the diaphragm path.
            For nodeRow As Integer = 1 To UBound(nodeZ)
                If Math.Abs(nodeZ(nodeRow, 1) - levelZ) < 0.00001 Then
                    levelRow = nodeRow : Exit For
                End If
            Next nodeRow
            Select Case SCLib4.RemoveSpaces(FileFormat.BasePlateSettings.Pat)
                Case "H"
                    Dim useDiaphragm As Boolean = BasicTool.DevelopmentFlag.DiaphragmFlag
                    ' The diaphragm path reads row levelRow + 1, so it is dropped when no level
                    ' row was found or that row does not exist.
                    If levelRow = 0 OrElse UBound(nodeZ) < 1 + levelRow Then useDiaphragm = False
                    If useDiaphragm = False Then
                        px(plateCount, 1) = nodeX(1, 1) : py(plateCount, 1) = nodeY(1, 1) : pz(plateCount, 1) = nodeZ(1, 1)
                        px(plateCount, 2) = nodeX(1, 2) : py(plateCount, 2) = nodeY(1, 2) : pz(plateCount, 2) = nodeZ(1, 2)
                        px(plateCount, 3) = nodeX(2, 3) : py(plateCount, 3) = nodeY(2, 3) : pz(plateCount, 3) = nodeZ(2, 3)
                        px(plateCount, 4) = nodeX(2, 4) : py(plateCount, 4) = nodeY(2, 4) : pz(plateCount, 4) = nodeZ(2, 4)
                    Else
                        px(plateCount, 1) = nodeX(levelRow, 1) : py(plateCount, 1) = nodeY(levelRow, 1) : pz(plateCount, 1) = nodeZ(levelRow, 1)
                        px(plateCount, 2) = nodeX(levelRow, 2) : py(plateCount, 2) = nodeY(levelRow, 2) : pz(plateCount, 2) = nodeZ(levelRow, 2)
                        px(plateCount, 3) = nodeX(levelRow + 1, 3) : py(plateCount, 3) = nodeY(levelRow + 1, 3) : pz(plateCount, 3) = nodeZ(levelRow + 1, 3)
                        px(plateCount, 4) = nodeX(levelRow + 1, 4) : py(plateCount, 4) = nodeY(levelRow + 1, 4) : pz(plateCount, 4) = nodeZ(levelRow + 1, 4)
                    End If
                    ' Snapshots the four raw corners into row 0 because the loop below overwrites
                    ' px and py in place, and each corner's neighbours must still be read at their
                    ' unmoved positions.
                    For idx As Integer = 1 To 4
                        nodeX(0, idx) = px(plateCount, idx) : nodeY(0, idx) = py(plateCount, idx) : nodeZ(0, idx) = pz(plateCount, idx)
                    Next idx
                    ' Corners form the ring 1-2-3-4, so each corner is paired with its two
                    ' neighbours: it moves first along the line to neighbour dirA, then along the
                    ' line to neighbour dirB.
                    For corner As Integer = 1 To 4
                        Select Case corner
                            Case 1 : dirA = 2 : dirB = 4
                            Case 2 : dirA = 1 : dirB = 3
                            Case 3 : dirA = 4 : dirB = 2
                            Case 4 : dirA = 3 : dirB = 1
                        End Select
                        baseX = px(plateCount, corner) : baseY = py(plateCount, corner)
                        ' The raw corner is both start and reference point, the direction comes
                        ' from neighbour dirA in the snapshot, and the distance is edge1; the
                        ' result overwrites the corner.
                        CoordTool.CalcMove(baseX, baseY, nodeX(0, dirA), nodeY(0, dirA), baseX, baseY, edge1, px(plateCount, corner), py(plateCount, corner))
                        ' Copies the first result out because the second call writes into the same
                        ' px and py slots, while baseX and baseY keep the original corner as the
                        ' reference.
                        tempX = px(plateCount, corner) : tempY = py(plateCount, corner)
                        ' Type 3 moves the second side by twice edge2 rather than edge1, e.g.
                        ' edge2 = 30 gives 60.
                        If Val(FileFormat.BasePlateSettings.Type) = 3 Then
                            offset = edge2 * 2
                        Else
                            offset = edge1
                        End If
                        CoordTool.CalcMove(tempX, tempY, nodeX(0, dirB), nodeY(0, dirB), baseX, baseY, offset, px(plateCount, corner), py(plateCount, corner))
                    Next corner
                Case "B"
                    Dim useDiaphragm As Boolean = BasicTool.DevelopmentFlag.DiaphragmFlag
                    ' Same rule as H: the diaphragm path needs a found level row and row levelRow
                    ' + 1.
                    If levelRow = 0 OrElse UBound(nodeZ) < 1 + levelRow Then useDiaphragm = False
                    If useDiaphragm = False Then
                        px(plateCount, 1) = nodeX(1, 1) : py(plateCount, 1) = nodeY(1, 1) : pz(plateCount, 1) = nodeZ(1, 1)
                        px(plateCount, 2) = nodeX(1, 2) : py(plateCount, 2) = nodeY(1, 2) : pz(plateCount, 2) = nodeZ(1, 2)
                        px(plateCount, 3) = nodeX(2, 3) : py(plateCount, 3) = nodeY(2, 3) : pz(plateCount, 3) = nodeZ(2, 3)
                        px(plateCount, 4) = nodeX(2, 4) : py(plateCount, 4) = nodeY(2, 4) : pz(plateCount, 4) = nodeZ(2, 4)
                    Else
                        px(plateCount, 1) = nodeX(levelRow, 1) : py(plateCount, 1) = nodeY(levelRow, 1) : pz(plateCount, 1) = nodeZ(levelRow, 1)
                        px(plateCount, 2) = nodeX(levelRow, 2) : py(plateCount, 2) = nodeY(levelRow, 2) : pz(plateCount, 2) = nodeZ(levelRow, 2)
                        px(plateCount, 3) = nodeX(levelRow + 1, 3) : py(plateCount, 3) = nodeY(levelRow + 1, 3) : pz(plateCount, 3) = nodeZ(levelRow + 1, 3)
                        px(plateCount, 4) = nodeX(levelRow + 1, 4) : py(plateCount, 4) = nodeY(levelRow + 1, 4) : pz(plateCount, 4) = nodeZ(levelRow + 1, 4)
                    End If
                    For idx As Integer = 1 To 4
                        nodeX(0, idx) = px(plateCount, idx) : nodeY(0, idx) = py(plateCount, idx) : nodeZ(0, idx) = pz(plateCount, idx)
                    Next idx
                    ' Both moves use the same inset; type 1 uses edge2 and other types double it,
                    ' e.g. edge2 = 40 gives 80.
                    If Val(FileFormat.BasePlateSettings.Type) = 1 Then
                        offsetB = edge2
                    Else
                        offsetB = edge2 + edge2
                    End If
                    For corner As Integer = 1 To 4
                        Select Case corner
                            Case 1 : dirA = 2 : dirB = 4
                            Case 2 : dirA = 1 : dirB = 3
                            Case 3 : dirA = 4 : dirB = 2
                            Case 4 : dirA = 3 : dirB = 1
                        End Select
                        baseX = px(plateCount, corner) : baseY = py(plateCount, corner)
                        ' Moves along neighbour dirA from the raw corner, with the unmoved corner
                        ' as reference.
                        CoordTool.CalcMove(baseX, baseY, nodeX(0, dirA), nodeY(0, dirA), baseX, baseY, offsetB, px(plateCount, corner), py(plateCount, corner))
                        tempX = px(plateCount, corner) : tempY = py(plateCount, corner)
                        ' Second move starts from the first result and heads along neighbour dirB,
                        ' again with the raw corner as reference.
                        CoordTool.CalcMove(tempX, tempY, nodeX(0, dirB), nodeY(0, dirB), baseX, baseY, offsetB, px(plateCount, corner), py(plateCount, corner))
                    Next corner
                Case "P"
                    ' The round pattern is computed by a helper from the first node of row 1, with
                    ' column 0 of nodeY as an extra input.
                    ComputeCircularIntersections(nodeX(1, 1), nodeY(1, 1), nodeZ(1, 1), nodeY(1, 0), plateCount, px, py, pz)
                Case "T"
                    ' flip becomes 1 when either axis shape is of the H family and the matching
                    ' bracket sign is negative; it only changes which node pairs fill vertices 3
                    ' to 6.
                    flip = 0
                    If shapeX = "H" OrElse shapeX = "BH" OrElse shapeX = "HY" OrElse shapeX = "SH" Then
                        If FileFormat.ColumnCoreSettings.BKbr.FY < 0 Then flip = 1
                    End If
                    If shapeY = "H" OrElse shapeY = "BH" OrElse shapeY = "HY" OrElse shapeY = "SH" Then
                        If FileFormat.ColumnCoreSettings.BKbr.FX < 0 Then flip = 1
                    End If
                    Dim useDiaphragm As Boolean = BasicTool.DevelopmentFlag.DiaphragmFlag
                    ' The diaphragm path reads up to row levelRow + 3, so it is dropped when that
                    ' row does not exist or no level row was found.
                    If levelRow = 0 OrElse UBound(nodeZ) < 3 + levelRow Then useDiaphragm = False
                    ' Each of the six vertices takes a node (row, col) and is moved twice by
                    ' edge1, along the lines to columns dir1 and dir2 of the same row; flip swaps
                    ' pair 3-4 with pair 5-6, changing the vertex order.
                    For pointNo As Integer = 1 To 6
                        If useDiaphragm = False Then
                            If flip = 0 Then
                                Select Case pointNo
                                    Case 1 : row = 4 : col = 3 : dir1 = 4 : dir2 = 2
                                    Case 2 : row = 4 : col = 4 : dir1 = 3 : dir2 = 1
                                    Case 3 : row = 2 : col = 3 : dir1 = 2 : dir2 = 4
                                    Case 4 : row = 2 : col = 4 : dir1 = 1 : dir2 = 3
                                    Case 5 : row = 1 : col = 1 : dir1 = 4 : dir2 = 2
                                    Case 6 : row = 1 : col = 2 : dir1 = 3 : dir2 = 1
                                End Select
                            Else
                                Select Case pointNo
                                    Case 1 : row = 4 : col = 3 : dir1 = 4 : dir2 = 2
                                    Case 2 : row = 4 : col = 4 : dir1 = 3 : dir2 = 1
                                    Case 3 : row = 1 : col = 1 : dir1 = 4 : dir2 = 2
                                    Case 4 : row = 1 : col = 2 : dir1 = 3 : dir2 = 1
                                    Case 5 : row = 2 : col = 3 : dir1 = 2 : dir2 = 4
                                    Case 6 : row = 2 : col = 4 : dir1 = 1 : dir2 = 3
                                End Select
                            End If
                        Else
                            If flip = 0 Then
                                Select Case pointNo
                                    Case 1 : row = levelRow + 3 : col = 3 : dir1 = 4 : dir2 = 2
                                    Case 2 : row = levelRow + 3 : col = 4 : dir1 = 3 : dir2 = 1
                                    Case 3 : row = levelRow + 1 : col = 3 : dir1 = 2 : dir2 = 4
                                    Case 4 : row = levelRow + 1 : col = 4 : dir1 = 1 : dir2 = 3
                                    Case 5 : row = levelRow : col = 1 : dir1 = 4 : dir2 = 2
                                    Case 6 : row = levelRow : col = 2 : dir1 = 3 : dir2 = 1
                                End Select
                            Else
                                Select Case pointNo
                                    Case 1 : row = levelRow + 3 : col = 3 : dir1 = 4 : dir2 = 2
                                    Case 2 : row = levelRow + 3 : col = 4 : dir1 = 3 : dir2 = 1
                                    Case 3 : row = levelRow : col = 1 : dir1 = 4 : dir2 = 2
                                    Case 4 : row = levelRow : col = 2 : dir1 = 3 : dir2 = 1
                                    Case 5 : row = levelRow + 1 : col = 3 : dir1 = 2 : dir2 = 4
                                    Case 6 : row = levelRow + 1 : col = 4 : dir1 = 1 : dir2 = 3
                                End Select
                            End If
                        End If
                        ' The raw node is kept as the reference point for both moves; the first
                        ' move lands in tempX and tempY, and the second writes the final vertex.
                        px(plateCount, pointNo) = nodeX(row, col) : py(plateCount, pointNo) = nodeY(row, col) : pz(plateCount, pointNo) = nodeZ(row, col)
                        CoordTool.CalcMove(px(plateCount, pointNo), py(plateCount, pointNo), nodeX(row, dir1), nodeY(row, dir1), nodeX(row, col), nodeY(row, col), edge1, tempX, tempY)
                        CoordTool.CalcMove(tempX, tempY, nodeX(row, dir2), nodeY(row, dir2), nodeX(row, col), nodeY(row, col), edge1, px(plateCount, pointNo), py(plateCount, pointNo))
                    Next pointNo
                Case "L"
                    ' The three L variants are filled by separate helpers that write into the same
                    ' plate row.
                    ComputeFlangeNodesA(nodeX, nodeY, nodeZ, plateCount, px, py, pz)
                Case "LX"
                    ComputeFlangeNodesB(nodeX, nodeY, nodeZ, plateCount, px, py, pz)
                Case "LY"
                    ComputeFlangeNodesC(nodeX, nodeY, nodeZ, plateCount, px, py, pz)
                Case "C"
                    Dim useDiaphragm As Boolean = BasicTool.DevelopmentFlag.DiaphragmFlag
                    ' The diaphragm path reads up to row levelRow + 4, so it is dropped when that
                    ' row does not exist or no level row was found.
                    If levelRow = 0 OrElse UBound(nodeZ) < 4 + levelRow Then useDiaphragm = False
                    ' Eight vertices from four rows, two corners each, each moved twice by edge1
                    ' exactly as in the T case.
                    For pointNo As Integer = 1 To 8
                        If useDiaphragm = False Then
                            Select Case pointNo
                                Case 1 : row = 4 : col = 1 : dir1 = 2 : dir2 = 4
                                Case 2 : row = 4 : col = 2 : dir1 = 1 : dir2 = 3
                                Case 3 : row = 1 : col = 1 : dir1 = 4 : dir2 = 2
                                Case 4 : row = 1 : col = 2 : dir1 = 3 : dir2 = 1
                                Case 5 : row = 5 : col = 3 : dir1 = 4 : dir2 = 2
                                Case 6 : row = 5 : col = 4 : dir1 = 3 : dir2 = 1
                                Case 7 : row = 2 : col = 3 : dir1 = 2 : dir2 = 4
                                Case 8 : row = 2 : col = 4 : dir1 = 1 : dir2 = 3
                            End Select
                        Else
                            Select Case pointNo
                                Case 1 : row = levelRow + 3 : col = 1 : dir1 = 2 : dir2 = 4
                                Case 2 : row = levelRow + 3 : col = 2 : dir1 = 1 : dir2 = 3
                                Case 3 : row = levelRow : col = 1 : dir1 = 4 : dir2 = 2
                                Case 4 : row = levelRow : col = 2 : dir1 = 3 : dir2 = 1
                                Case 5 : row = levelRow + 4 : col = 3 : dir1 = 4 : dir2 = 2
                                Case 6 : row = levelRow + 4 : col = 4 : dir1 = 3 : dir2 = 1
                                Case 7 : row = levelRow + 1 : col = 3 : dir1 = 2 : dir2 = 4
                                Case 8 : row = levelRow + 1 : col = 4 : dir1 = 1 : dir2 = 3
                            End Select
                        End If
                        px(plateCount, pointNo) = nodeX(row, col) : py(plateCount, pointNo) = nodeY(row, col) : pz(plateCount, pointNo) = nodeZ(row, col)
                        CoordTool.CalcMove(px(plateCount, pointNo), py(plateCount, pointNo), nodeX(row, dir1), nodeY(row, dir1), nodeX(row, col), nodeY(row, col), edge1, tempX, tempY)
                        CoordTool.CalcMove(tempX, tempY, nodeX(row, dir2), nodeY(row, dir2), nodeX(row, col), nodeY(row, col), edge1, px(plateCount, pointNo), py(plateCount, pointNo))
                    Next pointNo
            End Select
            ' Extrudes the plate: for pointCount = 8, upper runs 5 to 8 and mirrors vertices 1 to
            ' 4. Each bottom vertex drops by TT, and its top copy adds TT back. With node z = 100
            ' and TT = 25, the bottom face is at 75 and the top at 100. With pointCount = 0 the
            ' loop does not run.
            For upper As Integer = CInt(pointCount / 2 + 1) To pointCount
                pz(plateCount, CInt(upper - pointCount / 2)) = pz(plateCount, CInt(upper - pointCount / 2)) - FileFormat.BasePlateSettings.TT
                px(plateCount, upper) = px(plateCount, CInt(upper - pointCount / 2)) : py(plateCount, upper) = py(plateCount, CInt(upper - pointCount / 2)) : pz(plateCount, upper) = pz(plateCount, CInt(upper - pointCount / 2)) + FileFormat.BasePlateSettings.TT
            Next upper
            ' plateCount is 1 at this point, so a single 1-based solid is built, and slot 0 of
            ' plateSolids is left unset.
            If plateCount > 0 Then
                ReDim plateSolids(plateCount)
                For solidNo As Integer = 1 To plateCount
                    plateSolids(solidNo) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(pointCount) With {.PointNum = pointCount}
                    For pointNo As Integer = 1 To pointCount
                        plateSolids(solidNo).Points(pointNo).x = px(solidNo, pointNo)
                        plateSolids(solidNo).Points(pointNo).y = py(solidNo, pointNo)
                        plateSolids(solidNo).Points(pointNo).z = pz(solidNo, pointNo)
                    Next pointNo
                Next solidNo
            End If
            ' The z passed is the last top-face vertex, which is the original node height of the
            ' plate's top.
            BuildPoints(anchorCount, ax, ay, az, px, py, pz, pz(plateCount, pointCount), nodeX, nodeY)
            ' When anchorCount is 0, anchorSolids keeps whatever the caller passed in.
            If anchorCount > 0 Then
                ReDim anchorSolids(anchorCount)
                For anchorNo As Integer = 1 To anchorCount
                    ' Each anchor is a four-point solid whose PointNum is set to -1 instead of a
                    ' count, and whose PointFlag copies column 0 of that anchor's ay row.
                    anchorSolids(anchorNo) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid(4) With {.PointNum = -1, .PointFlag = ay(anchorNo, 0)}
                    For pointNo As Integer = 1 To 4
                        anchorSolids(anchorNo).Points(pointNo).x = ax(anchorNo, pointNo)
                        anchorSolids(anchorNo).Points(pointNo).y = ay(anchorNo, pointNo)
                        anchorSolids(anchorNo).Points(pointNo).z = az(anchorNo, pointNo)
                    Next pointNo
                Next anchorNo
            End If
        End Sub
    End Class
End Namespace
