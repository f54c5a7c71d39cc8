' Builds per-side joint rows from girder-group section arrays and derives heights from 3D polygon
' data, using the shared FileFormat girder-group settings and the Poly3D.AllData model.
' ComputeJointSolids picks which source rows describe a joint end and packs them into a two-row
' result, which CopySolutionRow writes into one side's row of the caller's arrays. BuildIndexPairs
' and SetLeftRightCounts choose row ranges from the same length and joint fields, but
' BuildIndexPairs works on local copies while ComputeJointSolids writes zeros back into the shared
' settings, so calls made after it see the changed values. The remaining routines fit corner
' points to planes, take the lowest polygon height around a node, and raise a height to the
' highest crossing with a box's bottom face.
Imports SCLib4
Imports GarroLor

Namespace App.Geometry
Partial Friend Class PolygonSplitter

    ''' <summary>
    ''' Fills row "side" of the out arrays from the second row of the two-row result that
    ''' ComputeJointSolids builds, or from its first row when that result is in compact form; the
    ''' out arrays keep their other rows and must already have enough columns.
    ''' </summary>
    Private Shared Sub CopySolutionRow(ByVal side As Integer, ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double, ByRef srcX(,) As Double, ByRef srcY(,) As Double, ByRef srcZ(,) As Double, ByVal direction As Integer, ByVal polygonIndex As Integer)
        Dim solX(0, 0) As Double
        Dim solY(0, 0) As Double
        Dim solZ(0, 0) As Double
        Dim startIndex As Integer = 0
        Dim endIndex As Integer = 0
        ' startIndex and endIndex are passed ByVal, so only the sol arrays carry results back from
        ' this call.
        Call ComputeJointSolids(side, startIndex, endIndex, srcX, srcY, srcZ, solX, solY, solZ, direction, polygonIndex)
        ' ComputeJointSolids resizes its outputs to (0, 0) before any early exit and keeps that
        ' size when the source count is zero, so an upper bound of 0 means there is nothing to
        ' copy and the out arrays stay as they were.
        If UBound(solX, 1) = 0 Then Exit Sub
        Dim rowIndex As Integer = 2
        ' A -1 count in row 1 marks the compact form, and row 1 is then copied in full, columns 0
        ' to 4. Otherwise row 2 column 0 holds the point count, so columns 0 to count are copied
        ' and the out arrays need that many columns.
        If solX(1, 0) = -1 Then
            rowIndex = 1
            For col As Integer = 0 To UBound(solX, 2)
                outX(side, col) = solX(rowIndex, col)
                outY(side, col) = solY(rowIndex, col)
                outZ(side, col) = solZ(rowIndex, col)
            Next
        Else
            For col As Integer = 0 To CInt(solX(rowIndex, 0))
                outX(side, col) = solX(rowIndex, col)
                outY(side, col) = solY(rowIndex, col)
                outZ(side, col) = solZ(rowIndex, col)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Packs a two-row result from the source arrays: row 1 comes from source rows 1 and 2, and row
    ''' 2 comes from the rows of the joint group chosen for this side and direction. Row offsets are
    ''' counted from the cross-section shape: "B" groups span 4 rows, "P" 2, and any other shape 3.
    ''' </summary>
    Private Shared Sub ComputeJointSolids(ByVal side As Integer, ByVal startIndex As Integer, ByVal endIndex As Integer, ByRef srcX(,) As Double, ByRef srcY(,) As Double, ByRef srcZ(,) As Double, ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double, ByVal direction As Integer, ByVal polygonIndex As Integer)
        Dim count As Integer
        Dim leftIndex As Integer
        Dim rightIndex As Integer
        Dim flag1Index As Integer
        Dim flag3Index As Integer
        Dim flag2Index As Integer
        Dim pointCount As Integer
        Dim rowIndex As Integer
        Dim solidIndex As Integer
        Dim shape1 As String
        Dim shape2 As String
        Dim shape3 As String
        Dim shape4 As String
        Dim shape5 As String
        Dim shape6 As String
        Dim shape7 As String
        ' This resize must come first, because every early exit below relies on the caller seeing
        ' a 0x0 result.
        ReDim outX(0, 0), outY(0, 0), outZ(0, 0)
        ' With a positive DeLengS, only one pair of sides is processed per direction. The matching
        ' length and joint fields are zeroed in the shared settings, so the change lasts beyond
        ' this call and affects later calls.
        If FileFormat.GirderGroupHatch.DeLengS > 0 Then
            If (direction < 0 And (side = 2 Or side = 4)) Or (direction > 0 And (side = 1 Or side = 3)) Then Exit Sub
            If direction < 0 Then
                FileFormat.GirderGroupSettings.LeftLengthS = 0
                FileFormat.GirderGroupHatch.Joint.SL = 0
            End If
            If direction > 0 Then
                FileFormat.GirderGroupSettings.RightLengthS = 0
                FileFormat.GirderGroupHatch.Joint.EL = 0
            End If
        ElseIf FileFormat.GirderGroupHatch.DeLengS < 0 Then
            If side = 2 Or side = 4 Then Exit Sub
            FileFormat.GirderGroupSettings.LeftLengthS = 0
            FileFormat.GirderGroupHatch.Joint.SL = 0
        End If
        ' When a length is zero but its joint flag is set, the joint length stands in for it.
        ' After the zeroing above this can copy a zero, and the length stays 0.
        If FileFormat.GirderGroupSettings.LeftLengthS = 0 And FileFormat.GirderGroupHatch.Joint.SF = 1 Then
            FileFormat.GirderGroupSettings.LeftLengthS = FileFormat.GirderGroupHatch.Joint.SL
        End If
        If FileFormat.GirderGroupSettings.RightLengthS = 0 And FileFormat.GirderGroupHatch.Joint.EF = 1 Then
            FileFormat.GirderGroupSettings.RightLengthS = FileFormat.GirderGroupHatch.Joint.EL
        End If
        ' Row 1 is the first group, so count starts at 1. Each group that is counted advances
        ' count by its shape's row span, and leftIndex or rightIndex records the row just past
        ' that group.
        count = 1
        leftIndex = count
        rightIndex = count
        ' When the shift is shorter than the length on the side being handled, the start joint is
        ' cleared and nothing is counted, so leftIndex and rightIndex both stay 1.
        If FileFormat.GirderGroupHatch.DeLengS > 0 And direction > 0 And Math.Abs(FileFormat.GirderGroupHatch.DeLengS) < FileFormat.GirderGroupSettings.LeftLengthS Then
            FileFormat.GirderGroupHatch.Joint.SF = 0
            FileFormat.GirderGroupHatch.Joint.SF = 0
            FileFormat.GirderGroupHatch.Joint.SL = 0
        ElseIf ((FileFormat.GirderGroupHatch.DeLengS > 0 And direction < 0) Or FileFormat.GirderGroupHatch.DeLengS < 0) And Math.Abs(FileFormat.GirderGroupHatch.DeLengS) < FileFormat.GirderGroupSettings.RightLengthS Then
            FileFormat.GirderGroupHatch.Joint.SF = 0
            FileFormat.GirderGroupHatch.Joint.SF = 0
            FileFormat.GirderGroupHatch.Joint.SL = 0
        Else
            ' Joint groups are counted before length groups. Example: DeLengS=500, direction=-1,
            ' RightLengthS=200, EF=1, EL=300, shape "P". The end joint gives count=3 and
            ' rightIndex=3, then the length check below gives count=5 and rightIndex=5.
            If FileFormat.GirderGroupHatch.Joint.SF = 1 And FileFormat.GirderGroupHatch.Joint.SL > 0 And FileFormat.GirderGroupHatch.Joint.SL > FileFormat.GirderGroupSettings.LeftLengthS Then
                shape1 = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
                If shape1 = "B" Then
                    count += 4
                ElseIf shape1 = "P" Then
                    count += 2
                Else
                    count += 3
                End If
                leftIndex = count
            End If
            If FileFormat.GirderGroupHatch.Joint.EF = 1 And FileFormat.GirderGroupHatch.Joint.EL > 0 And FileFormat.GirderGroupHatch.Joint.EL > FileFormat.GirderGroupSettings.RightLengthS Then
                shape2 = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
                If shape2 = "B" Then
                    count += 4
                ElseIf shape2 = "P" Then
                    count += 2
                Else
                    count += 3
                End If
                rightIndex = count
            End If
            ' With no shift, both length groups are counted here, but these counted indices are
            ' replaced by the PointFlag search further down.
            If FileFormat.GirderGroupHatch.DeLengS = 0 Then
                If FileFormat.GirderGroupSettings.LeftLengthS > 0 Then
                    shape3 = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
                    If shape3 = "B" Then
                        count += 4
                    ElseIf shape3 = "P" Then
                        count += 2
                    Else
                        count += 3
                    End If
                    leftIndex = count
                End If
                If FileFormat.GirderGroupSettings.RightLengthS > 0 Then
                    shape4 = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
                    If shape4 = "B" Then
                        count += 4
                    ElseIf shape4 = "P" Then
                        count += 2
                    Else
                        count += 3
                    End If
                    rightIndex = count
                End If
            Else
                ' With a shift, a length group is counted only when the shift is longer than that
                ' length, and only on the end that the sign of the shift and the direction select.
                If FileFormat.GirderGroupHatch.DeLengS > 0 And direction > 0 And FileFormat.GirderGroupSettings.LeftLengthS > 0 And Math.Abs(FileFormat.GirderGroupHatch.DeLengS) > FileFormat.GirderGroupSettings.LeftLengthS Then
                    shape5 = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
                    If shape5 = "B" Then
                        count += 4
                    ElseIf shape5 = "P" Then
                        count += 2
                    Else
                        count += 3
                    End If
                    leftIndex = count
                End If
                If ((FileFormat.GirderGroupHatch.DeLengS > 0 And direction < 0) Or FileFormat.GirderGroupHatch.DeLengS < 0) And FileFormat.GirderGroupSettings.RightLengthS > 0 And Math.Abs(FileFormat.GirderGroupHatch.DeLengS) > FileFormat.GirderGroupSettings.RightLengthS Then
                    shape6 = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
                    If shape6 = "B" Then
                        count += 4
                    ElseIf shape6 = "P" Then
                        count += 2
                    Else
                        count += 3
                    End If
                    rightIndex = count
                End If
            End If
        End If
        ' Finds the first solid in this polygon whose PointFlag is 1, 3 or 2. An index stays 0
        ' when no solid carries that flag.
        flag1Index = 0
        flag3Index = 0
        flag2Index = 0
        For solidIndex = 1 To Poly3D.AllData.PolygonArray(polygonIndex).SolidNum
            Select Case Poly3D.AllData.PolygonArray(polygonIndex).Solids(solidIndex).PointFlag
                Case 1
                    If flag1Index = 0 Then flag1Index = solidIndex
                Case 3
                    If flag3Index = 0 Then flag3Index = solidIndex
                Case 2
                    If flag2Index = 0 Then flag2Index = solidIndex
            End Select
        Next
        ' Flags 1 and 3 fall back to the flag-2 solid, so with none of them present both indices
        ' stay 0.
        If flag1Index = 0 Then flag1Index = flag2Index
        If flag3Index = 0 Then flag3Index = flag2Index
        ' Only a zero shift uses the solid positions; a nonzero shift keeps the row offsets
        ' counted above.
        If FileFormat.GirderGroupHatch.DeLengS = 0 Then
            leftIndex = flag1Index
            rightIndex = flag3Index
        End If
        ' Sides 1 and 3 take the right-hand group, and all other sides take the left-hand group.
        If side = 1 Or side = 3 Then
            startIndex = rightIndex
        Else
            startIndex = leftIndex
        End If
        ' The shape's span minus one gives the last row of the group, for example startIndex 5
        ' with shape "B" gives 8.
        shape7 = RemoveSpaces(FileFormat.GirderGroupSettings.CShape.KEI)
        If shape7 = "B" Then
            endIndex = startIndex + 3
        ElseIf shape7 = "P" Then
            endIndex = startIndex + 1
        Else
            endIndex = startIndex + 2
        End If
        pointCount = 0
        rowIndex = 0
        ' Column 0 of source row 1 holds the point count, where -1 marks the compact form and 0
        ' leaves the result at 0x0.
        pointCount = CInt(srcX(1, 0))
        If pointCount <> 0 Then
            If pointCount = -1 Then
                ' In compact form, the first two source rows are copied unchanged into a 2x4
                ' result, including the column-0 values of X and Y.
                ReDim outX(2, 4), outY(2, 4), outZ(2, 4)
                outX(1, 0) = srcX(1, 0)
                outY(1, 0) = srcY(1, 0)
                outX(2, 0) = srcX(2, 0)
                outY(2, 0) = srcY(2, 0)
                For row As Integer = 1 To 2
                    For col As Integer = 1 To 4
                        outX(row, col) = srcX(row, col)
                        outY(row, col) = srcY(row, col)
                        outZ(row, col) = srcZ(row, col)
                    Next
                Next
            Else
                ' The full form writes columns 1 to 8, so it relies on pointCount being at least
                ' 8. Both result rows store the count in column 0 of X.
                ReDim outX(2, pointCount), outY(2, pointCount), outZ(2, pointCount)
                outX(1, 0) = pointCount
                outX(2, 0) = pointCount
                For half As Integer = 0 To 1
                    For col As Integer = 1 To 4
                        ' In each half of four columns, the first two columns come from the
                        ' earlier row and the last two from the later one. Row 1 pairs source rows
                        ' 1 and 2, and row 2 pairs startIndex and startIndex+1. Example:
                        ' startIndex 5 fills columns 1, 2, 5 and 6 from row 5, and columns 3, 4, 7
                        ' and 8 from row 6.
                        If col < 3 Then rowIndex = 1 Else rowIndex = 2
                        outX(1, col + 4 * half) = srcX(rowIndex, col + 4 * half)
                        outY(1, col + 4 * half) = srcY(rowIndex, col + 4 * half)
                        outZ(1, col + 4 * half) = srcZ(rowIndex, col + 4 * half)
                        If col < 3 Then rowIndex = startIndex Else rowIndex = startIndex + 1
                        ' Exit For leaves only the column loop, so the second half is still tried.
                        ' Row 1 of the result is always filled, while row 2 can end up partly
                        ' empty.
                        If UBound(srcX, 1) < rowIndex Then Exit For
                        outX(2, col + 4 * half) = srcX(rowIndex, col + 4 * half)
                        outY(2, col + 4 * half) = srcY(rowIndex, col + 4 * half)
                        outZ(2, col + 4 * half) = srcZ(rowIndex, col + 4 * half)
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the source matrices into new arrays with the same rows and nine columns (0 to 8),
    ''' taking columns 0 to each row's point count. When useAlt is nonzero, the arrays are resized
    ''' again and refilled from the alt matrices, so the source copy is discarded entirely.
    ''' </summary>
    Private Shared Sub ResizeAndCopyMatrices(ByRef outX(,) As Double, ByRef outY(,) As Double, ByRef outZ(,) As Double, ByVal srcX(,) As Double, ByVal srcY(,) As Double, ByVal srcZ(,) As Double, ByVal altX(,) As Double, ByVal altY(,) As Double, ByVal altZ(,) As Double, ByVal useAlt As Integer)
        Dim row As Integer
        Dim lastRow As Integer
        Dim pointCount As Integer
        Dim col As Integer
        lastRow = UBound(srcX, 1)
        pointCount = 0
        ReDim outX(lastRow, 8), outY(lastRow, 8), outZ(lastRow, 8)
        For row = 1 To lastRow
            ' Only row 1 is checked for the compact marker; when it holds -1, every row copies
            ' columns 0 to 4, and otherwise each row uses its own count in column 0.
            If srcX(1, 0) = -1 Then
                pointCount = 4
            Else
                pointCount = CInt(srcX(row, 0))
            End If
            For col = 0 To pointCount
                outX(row, col) = srcX(row, col)
                outY(row, col) = srcY(row, col)
                outZ(row, col) = srcZ(row, col)
            Next
        Next
        ' A zero useAlt keeps the source copy. Any other value replaces it, and the row count then
        ' follows the alt arrays.
        If useAlt = 0 Then Exit Sub
        lastRow = UBound(altX, 1)
        ReDim outX(lastRow, 8), outY(lastRow, 8), outZ(lastRow, 8)
        For row = 1 To lastRow
            If altX(1, 0) = -1 Then
                pointCount = 4
            Else
                pointCount = CInt(altX(row, 0))
            End If
            For col = 0 To pointCount
                outX(row, col) = altX(row, col)
                outY(row, col) = altY(row, col)
                outZ(row, col) = altZ(row, col)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Moves points 5 to 8 of the given side so that they enclose the footprint described by the
    ''' last row of ref, measured against two planes built from points 5, 6 and 8.
    ''' </summary>
    Private Shared Sub ComputeCornerPositions(ByVal side As Integer, ByRef ptX(,) As Double, ByRef ptY(,) As Double, ByRef ptZ(,) As Double, ByVal refX(,) As Double, ByVal refY(,) As Double, ByVal refZ(,) As Double)
        Dim lastRow As Integer = UBound(refX, 1)
        Dim cornerX(4) As Double
        Dim cornerY(4) As Double
        Dim cornerZ(4) As Double
        Dim row As Integer
        Dim index As Integer
        Dim normal1X As Double
        Dim normal1Y As Double
        Dim normal1Z As Double
        Dim offset1 As Double
        Dim normal2X As Double
        Dim normal2Y As Double
        Dim normal2Z As Double
        Dim offset2 As Double
        Dim min1 As Double
        Dim max1 As Double
        Dim min2 As Double
        Dim max2 As Double
        Dim dist As Double
        Dim moveX As Double
        Dim moveY As Double
        Dim moveZ As Double
        Dim angle As Double
        Dim halfWidth As Double
        Dim centerX As Double
        Dim centerY As Double
        Dim centerZ As Double
        Dim rotX As Double
        Dim rotY As Double
        Dim rotZ As Double

        ' Works only for side 2, with an 8-point row in pt and a last ref row of 8 points or of
        ' the 4-point compact form; any other input leaves pt unchanged.
        If side <> 2 Or ptX(side, 0) <> 8 Or (refX(lastRow, 0) <> 8 And refX(lastRow, 0) <> 4) Then Exit Sub
        If refX(lastRow, 0) = 8 Then
            cornerX(1) = refX(lastRow, 1)
            cornerY(1) = refY(lastRow, 1)
            cornerZ(1) = refZ(lastRow, 1)
            cornerX(2) = refX(lastRow, 2)
            cornerY(2) = refY(lastRow, 2)
            cornerZ(2) = refZ(lastRow, 2)
            cornerX(3) = refX(lastRow, 3)
            cornerY(3) = refY(lastRow, 3)
            cornerZ(3) = refZ(lastRow, 3)
            cornerX(4) = refX(lastRow, 4)
            cornerY(4) = refY(lastRow, 4)
            cornerZ(4) = refZ(lastRow, 4)
        ElseIf refX(lastRow, 0) = 4 Then
            ' In the compact form, column 0 of Y holds the half width. An axis-aligned square
            ' around point 1 is turned by the angle in the XY plane from pt point 1 to point 2.
            angle = CoordTool.PointPointDegree360(ptX(side, 1), ptY(side, 1), ptX(side, 2), ptY(side, 2))
            halfWidth = refY(lastRow, 0)
            centerX = refX(lastRow, 1)
            centerY = refY(lastRow, 1)
            centerZ = refZ(lastRow, 1)
            cornerX(1) = centerX - halfWidth
            cornerY(1) = centerY - halfWidth
            cornerZ(1) = centerZ
            cornerX(2) = centerX + halfWidth
            cornerY(2) = centerY - halfWidth
            cornerZ(2) = centerZ
            cornerX(3) = centerX + halfWidth
            cornerY(3) = centerY + halfWidth
            cornerZ(3) = centerZ
            cornerX(4) = centerX - halfWidth
            cornerY(4) = centerY + halfWidth
            cornerZ(4) = centerZ
            For index = 1 To 4
                ' The rotation axis runs from (centerX, centerY, 0) to (centerX, centerY, 1000),
                ' so it is vertical and each corner keeps its height.
                CoordTool.AxisRotate(cornerX(index), cornerY(index), cornerZ(index), centerX, centerY, 0, centerX, centerY, 1000, angle, rotX, rotY, rotZ)
                cornerX(index) = rotX
                cornerY(index) = rotY
                cornerZ(index) = rotZ
            Next
        End If
        ' Row 2 of pt is the reference unless pt has only one row.
        row = 2
        If UBound(ptX, 1) = 1 Then row = 1
        ' Plane 1 passes through point 5 with normal point6 - point5, and offset1 is its d term,
        ' so points on the plane give a*x + b*y + c*z + d = 0.
        normal1X = ptX(row, 6) - ptX(row, 5) '面法線x
        normal1Y = ptY(row, 6) - ptY(row, 5) '面法線y
        normal1Z = ptZ(row, 6) - ptZ(row, 5)
        offset1 = -(ptX(row, 5) * normal1X + ptY(row, 5) * normal1Y + ptZ(row, 5) * normal1Z)    'd
        min1 = Double.MaxValue
        max1 = Double.MinValue
        ' The min and max distance of the four corners from each plane give the footprint's extent
        ' along that normal.
        For index = 1 To 4
            dist = CoordTool.PlanePointDist(normal1X, normal1Y, normal1Z, offset1, cornerX(index), cornerY(index), cornerZ(index))
            If min1 > dist Then min1 = dist
            If max1 < dist Then max1 = dist
        Next
        normal2X = ptX(row, 8) - ptX(row, 5) '面法線x
        normal2Y = ptY(row, 8) - ptY(row, 5) '面法線y
        normal2Z = ptZ(row, 8) - ptZ(row, 5)
        offset2 = -(ptX(row, 5) * normal2X + ptY(row, 5) * normal2Y + ptZ(row, 5) * normal2Z)    'd
        min2 = Double.MaxValue
        max2 = Double.MinValue
        For index = 1 To 4
            dist = CoordTool.PlanePointDist(normal2X, normal2Y, normal2Z, offset2, cornerX(index), cornerY(index), cornerZ(index))
            If min2 > dist Then min2 = dist
            If max2 < dist Then max2 = dist
        Next
        'MAX線上の座標を求める
        CoordTool.CalcMove3D(ptX(row, 5), ptY(row, 5), cornerZ(1), 0, 0, 0, normal1X, normal1Y, 0, max1, moveX, moveY, moveZ)
        'MIN線上の座標を求める
        CoordTool.CalcMove3D(moveX, moveY, moveZ, 0, 0, 0, normal2X, normal2Y, 0, min2, ptX(side, 6), ptY(side, 6), ptZ(side, 6))
        ' Each new point starts from point 5 at the height of corner 1 and is moved along normal 1
        ' and then along normal 2, with Z components of 0 in both directions. The resulting
        ' extents are: 6 = (max1, min2), 7 = (max1, max2), 8 = (min1, max2), 5 = (min1, min2).
        CoordTool.CalcMove3D(ptX(row, 5), ptY(row, 5), cornerZ(1), 0, 0, 0, normal1X, normal1Y, 0, max1, moveX, moveY, moveZ)
        CoordTool.CalcMove3D(moveX, moveY, moveZ, 0, 0, 0, normal2X, normal2Y, 0, max2, ptX(side, 7), ptY(side, 7), ptZ(side, 7))
        CoordTool.CalcMove3D(ptX(row, 5), ptY(row, 5), cornerZ(1), 0, 0, 0, normal1X, normal1Y, 0, min1, moveX, moveY, moveZ)
        CoordTool.CalcMove3D(moveX, moveY, moveZ, 0, 0, 0, normal2X, normal2Y, 0, max2, ptX(side, 8), ptY(side, 8), ptZ(side, 8))
        CoordTool.CalcMove3D(ptX(row, 5), ptY(row, 5), cornerZ(1), 0, 0, 0, normal1X, normal1Y, 0, min1, moveX, moveY, moveZ)
        ' Point 5 is written last because every earlier move starts from it; when row equals side,
        ' overwriting it sooner would shift points 6 to 8.
        CoordTool.CalcMove3D(moveX, moveY, moveZ, 0, 0, 0, normal2X, normal2Y, 0, min2, ptX(side, 5), ptY(side, 5), ptZ(side, 5))
    End Sub

    ''' <summary>
    ''' Finds girders that touch the column's node, either by a shared end node or by a girder line
    ''' through the node at the same height. Among polygons from the "GGGHAI" file in those girders'
    ''' groups, it returns the lowest average top height, or 0 and False when none match.
    ''' </summary>
    Private Shared Function FindNearestPolygonHeight(ByVal column As FileFormat.FCCHAIxStructure, ByRef minHeight As Double) As Boolean
        Dim startNode As FileFormat.KEINODExStructure
        Dim endNode As FileFormat.KEINODExStructure
        Dim baseX As Integer
        Dim baseY As Integer
        Dim baseZ As Integer
        Dim foundCount As Integer
        Dim height As Double
        Dim startX As Integer
        Dim startY As Integer
        Dim startZ As Integer
        Dim endX As Integer
        Dim endY As Integer
        Dim endZ As Integer
        Dim baseNode As FileFormat.KEINODExStructure
        baseNode = CalcSub.GetPolyNode(column.NodeID)
        Dim connected As Boolean = False
        Dim found As Boolean = False
        ' The minimum starts at Double.MaxValue so that the first match always replaces it.
        minHeight = Double.MaxValue
        Dim text1 As String = ""
        Dim text2 As String = ""
        Dim text3 As String = ""
        CalcSub.GetNodeCoordinates(baseNode, baseX, baseY, baseZ, text1, text2, text3)
        foundCount = 0
        For girder As Integer = 1 To UBound(Poly3D.AllData.GGhai)
            connected = False
            startNode = CalcSub.GetPolyNode(Poly3D.AllData.GGhai(girder).SNodeID)
            endNode = CalcSub.GetPolyNode(Poly3D.AllData.GGhai(girder).ENodeID)
            ' A girder counts when either end node has the base node's ID, or when one end lies at
            ' the base node's Z and the base node falls on the girder's line between its ends.
            If startNode.ID = baseNode.ID Or endNode.ID = baseNode.ID Then
                connected = True
            Else
                text3 = ""
                text2 = ""
                text1 = ""
                Dim startFound As Boolean = CalcSub.GetNodeCoordinates(startNode, startX, startY, startZ, text3, text2, text1)
                text1 = ""
                text2 = ""
                text3 = ""
                ' Plain And evaluates both coordinate lookups; AndAlso then skips the Z test when
                ' either lookup fails.
                If startFound And CalcSub.GetNodeCoordinates(endNode, endX, endY, endZ, text1, text2, text3) AndAlso (startZ = baseZ Or endZ = baseZ) Then
                    ' A Correction of 0 treats the girder as running along X, with the same Y as
                    ' its start and the base X between its ends. Any other value treats it as
                    ' running along Y.
                    If Poly3D.AllData.GGhai(girder).Correction = 0 Then
                        If startY = baseY And baseX >= Math.Min(startX, endX) And baseX <= Math.Max(startX, endX) Then connected = True
                    ElseIf startX = baseX And baseY >= Math.Min(startY, endY) And baseY <= Math.Max(startY, endY) Then
                        connected = True
                    End If
                End If
            End If
            If connected Then
                For polygon As Integer = 1 To UBound(Poly3D.AllData.PolygonArray)
                    If Poly3D.AllData.PolygonArray(polygon).HaiFile = "GGGHAI" And Poly3D.AllData.PolygonArray(polygon).HaiRec = Poly3D.AllData.GGhai(girder).GroupId Then
                        ' The height is the mean Z of points 3, 4, 7 and 8 of the polygon's first
                        ' solid. Example: 10, 10, 12 and 12 give 11.
                        height = (Poly3D.AllData.PolygonArray(polygon).Solids(1).Points(3).z + Poly3D.AllData.PolygonArray(polygon).Solids(1).Points(4).z + Poly3D.AllData.PolygonArray(polygon).Solids(1).Points(7).z + Poly3D.AllData.PolygonArray(polygon).Solids(1).Points(8).z) / 4
                        If height < minHeight Then minHeight = height
                        found = True
                        foundCount += 1
                    End If
                Next
            End If
            ' The search stops after the girder that brings the match total to at least 4, so
            ' later girders are not checked.
            If foundCount >= 4 Then Exit For
        Next
        ' Without any match, the result is 0 instead of Double.MaxValue.
        If Not found Then
            minHeight = 0
        End If

        Return found

    End Function

    ''' <summary>
    ''' Raises maxHeight to the highest point where a section solid's edge lines cross the bottom
    ''' face of the box polygon inside that face's outline. maxHeight keeps its incoming value when
    ''' nothing crosses higher.
    ''' </summary>
    Private Shared Sub ComputeMaxSectionHeight(ByVal section As FileFormat.Polygon3DArrayxStructure, ByVal boxPolygon As FileFormat.Polygon3DArrayxStructure, ByRef maxHeight As Double)
        Dim startRotZ As Double = boxPolygon.SinSz
        Dim currentMax As Double
        Dim regionX() As Double
        Dim regionY() As Double
        Dim regionZ() As Double
        Dim boxX(,) As Double
        Dim boxY(,) As Double
        Dim boxZ(,) As Double
        Dim row As Integer
        Dim index1 As Integer
        Dim index2 As Integer
        Dim index3 As Integer
        Dim bottomPlane As GarroLor.CoordTool.Plane3D
        Dim solid As Integer
        Dim startX As Double
        Dim startY As Double
        Dim startZ As Double
        Dim endX As Double
        Dim endY As Double
        Dim endZ As Double
        Dim halfWidth As Double
        Dim lineX1 As Double
        Dim lineY1 As Double
        Dim lineZ1 As Double
        Dim lineX2 As Double
        Dim lineY2 As Double
        Dim lineZ2 As Double
        Dim corner As Integer
        Dim crossX As Double, crossY As Double, crossZ As Double
        Dim edge As Integer
        Dim edgeX1 As Double
        Dim edgeY1 As Double
        Dim edgeZ1 As Double
        Dim edgeX2 As Double
        Dim edgeY2 As Double
        Dim edgeZ2 As Double
        Dim edgeCrossX As Double, edgeCrossY As Double, edgeCrossZ As Double


        ' When SinEz and SinSz differ by less than 5, nothing is computed and maxHeight is left
        ' unchanged.
        If Math.Abs(boxPolygon.SinEz - startRotZ) < 5 Then Exit Sub

        '----- 格納値を代入 -----
        currentMax = maxHeight

        '----- BOX用頂点を割り当て -----
        ReDim regionX(4), regionY(4), regionZ(4)

        '----- 杭の元データをBOX座標に変換
        ReDim boxX(0, 0), boxY(0, 0), boxZ(0, 0)
        ' Each row returned here is one box, with its vertex numbering matching the rows that
        ' ComputeJointSolids reads.
        CalcSub.GetShariBoxCoordinate(Poly3D.AllData.GGhai, boxPolygon, boxX, boxY, boxZ)

        '----- ｚMIN面の法線方向ベクトル（ＢＯＸの最下面、頂点の並びはISO）-----
        For row = 1 To UBound(boxX, 1)
            ' The bottom plane passes through vertices 3, 4 and 8 of the box row.
            index1 = 3 : index2 = 4 : index3 = 8
            bottomPlane = New GarroLor.CoordTool.Plane3D(boxX(row, index1), boxY(row, index1), boxZ(row, index1), boxX(row, index2), boxY(row, index2), boxZ(row, index2), boxX(row, index3), boxY(row, index3), boxZ(row, index3))

            '----- BOX表面の格子点座標をセット -----
            regionX(1) = boxX(row, 3) : regionY(1) = boxY(row, 3) : regionZ(1) = boxZ(row, 3)
            ' The outline runs 3, 4, 8, 7, so consecutive entries are neighbouring corners of the
            ' same bottom face.
            regionX(2) = boxX(row, 4) : regionY(2) = boxY(row, 4) : regionZ(2) = boxZ(row, 4)
            regionX(3) = boxX(row, 8) : regionY(3) = boxY(row, 8) : regionZ(3) = boxZ(row, 8)
            regionX(4) = boxX(row, 7) : regionY(4) = boxY(row, 7) : regionZ(4) = boxZ(row, 7)

            '----- 対象断面の格子点を検討（ｚMAX） -----
            For solid = 1 To section.SolidNum
                ' A PointNum of -1 marks a compact solid: an axis from point 1 to point 2, with
                ' PointFlag holding the half width.
                If section.Solids(solid).PointNum = -1 Then
                    startX = section.Solids(solid).Points(1).x
                    startY = section.Solids(solid).Points(1).y
                    startZ = section.Solids(solid).Points(1).z
                    endX = section.Solids(solid).Points(2).x
                    endY = section.Solids(solid).Points(2).y
                    endZ = section.Solids(solid).Points(2).z
                    halfWidth = section.Solids(solid).PointFlag

                    ' The four corner lines are shifted by plus or minus halfWidth in X and Y
                    ' without rotation, so they form an axis-aligned square around the axis.
                    ' Example: halfWidth 0.5 with start (10, 20) gives corner 1 starting at (9.5,
                    ' 19.5).
                    For corner = 1 To 4
                        If corner = 1 Then
                            lineX1 = startX - halfWidth
                            lineY1 = startY - halfWidth
                            lineZ1 = startZ
                            lineX2 = endX - halfWidth
                            lineY2 = endY - halfWidth
                            lineZ2 = endZ
                        ElseIf corner = 2 Then
                            lineX1 = startX + halfWidth
                            lineY1 = startY - halfWidth
                            lineZ1 = startZ
                            lineX2 = endX + halfWidth
                            lineY2 = endY - halfWidth
                            lineZ2 = endZ
                        ElseIf corner = 3 Then
                            lineX1 = startX + halfWidth
                            lineY1 = startY + halfWidth
                            lineZ1 = startZ
                            lineX2 = endX + halfWidth
                            lineY2 = endY + halfWidth
                            lineZ2 = endZ
                        ElseIf corner = 4 Then
                            lineX1 = startX - halfWidth
                            lineY1 = startY + halfWidth
                            lineZ1 = startZ
                            lineX2 = endX - halfWidth
                            lineY2 = endY + halfWidth
                            lineZ2 = endZ
                        End If


                        ' A return of -1 means the line has no crossing. Otherwise the crossing
                        ' must fall inside the face outline in XY before its Z is compared.
                        If CoordTool.CalcCrossLinePlane(lineX1, lineY1, lineZ1, lineX2, lineY2, lineZ2,
                                              bottomPlane.NormalX, bottomPlane.NormalY, bottomPlane.NormalZ, bottomPlane.Offset, crossX, crossY, crossZ) <> -1 Then
                            If CoordTool.CalcPointIntoRegion(regionX, regionY, crossX, crossY, True) Then
                                If crossZ > currentMax Then
                                    currentMax = crossZ
                                End If
                            End If
                        End If
                    Next
                Else
                    ' Full solids are tested along the four edges that join point k to point k+4.
                    For edge = 1 To 4
                        edgeX1 = section.Solids(solid).Points(edge).x
                        edgeY1 = section.Solids(solid).Points(edge).y
                        edgeZ1 = section.Solids(solid).Points(edge).z
                        edgeX2 = section.Solids(solid).Points(edge + 4).x
                        edgeY2 = section.Solids(solid).Points(edge + 4).y
                        edgeZ2 = section.Solids(solid).Points(edge + 4).z

                        If CoordTool.CalcCrossLinePlane(edgeX1, edgeY1, edgeZ1, edgeX2, edgeY2, edgeZ2,
                                              bottomPlane.NormalX, bottomPlane.NormalY, bottomPlane.NormalZ, bottomPlane.Offset, edgeCrossX, edgeCrossY, edgeCrossZ) <> -1 Then
                            If CoordTool.CalcPointIntoRegion(regionX, regionY, edgeCrossX, edgeCrossY, True) Then
                                If edgeCrossZ > currentMax Then
                                    currentMax = edgeCrossZ
                                End If
                            End If

                        End If
                    Next
                End If
            Next
        Next

        ' The result only ever grows from the value passed in, because currentMax starts there.
        maxHeight = currentMax

    End Sub

    ''' <summary>
    ''' Sets the left and right counts from the section row count: 3 rows give 2 and 3, 2 rows give
    ''' 2 on each side whose Rc length is positive, and any other count gives 1 and 1. With no rows,
    ''' both counts are left untouched.
    ''' </summary>
    Private Shared Sub SetLeftRightCounts(ByVal sections(,) As Double, ByRef leftCount As Integer, ByRef rightCount As Integer)
        If UBound(sections, 1) <= 0 Then Exit Sub
        leftCount = 1
        rightCount = 1

        ' Example: an upper bound of 2, LeftLengthRc 500 and RightLengthRc 0 give leftCount 2 and
        ' rightCount 1.
        If UBound(sections, 1) = 3 Then
            leftCount = 2
            rightCount = 3
            Exit Sub
        End If

        If UBound(sections, 1) = 2 Then
            If FileFormat.GirderGroupSettings.LeftLengthRc > 0 Then leftCount = 2
            If FileFormat.GirderGroupSettings.RightLengthRc > 0 Then rightCount = 2
        End If
    End Sub

    ''' <summary>
    ''' Chooses a block of groupSize consecutive section rows for each end and stores their row
    ''' numbers in elements 1 to groupSize; element 0 is unused. The blocks are stacked in the same
    ''' order as in ComputeJointSolids: start joint, end joint, then the length groups.
    ''' </summary>
    Private Shared Sub BuildIndexPairs(ByVal sections(,) As Double, ByRef leftIndices() As Integer, ByRef rightIndices() As Integer)
        Dim groupSize As Integer = 3
        Dim deltaLength As Double
        Dim leftLength As Double
        Dim rightLength As Double
        Dim jointStartLength As Double
        Dim jointEndLength As Double

        deltaLength = FileFormat.GirderGroupHatch.DeLengS
        leftLength = FileFormat.GirderGroupSettings.LeftLengthS
        rightLength = FileFormat.GirderGroupSettings.RightLengthS
        jointStartLength = FileFormat.GirderGroupHatch.Joint.SL
        jointEndLength = FileFormat.GirderGroupHatch.Joint.EL

        ' The compact form uses 2. Otherwise the first of 10, 6, 5, 4, 3 and 2 that divides the
        ' row count is used; for example, 12 rows give 6 and 7 rows keep the default 3.
        If sections(1, 0) = -1 Then
            groupSize = 2
        ElseIf UBound(sections, 1) Mod 10 = 0 Then
            groupSize = 10
        ElseIf UBound(sections, 1) Mod 6 = 0 Then
            groupSize = 6
        ElseIf UBound(sections, 1) Mod 5 = 0 Then
            groupSize = 5
        ElseIf UBound(sections, 1) Mod 4 = 0 Then
            groupSize = 4
        ElseIf UBound(sections, 1) Mod 3 = 0 Then
            groupSize = 3
        ElseIf UBound(sections, 1) Mod 2 = 0 Then
            groupSize = 2
        End If

        ' Unlike ComputeJointSolids, the sign of the shift clears only local copies, so the shared
        ' settings are not changed here.
        If deltaLength < 0 Then
            leftLength = 0
            jointStartLength = 0
        End If
        If deltaLength > 0 Then
            rightLength = 0
            jointEndLength = 0
        End If

        ' With no rows, the index arrays are not resized and keep whatever the caller passed in.
        If UBound(sections, 1) > 0 Then
            ReDim leftIndices(groupSize), rightIndices(groupSize)
            For index As Integer = 1 To groupSize
                leftIndices(index) = index
                rightIndices(index) = index
            Next
            ' When the rows fit in a single group, both ends use rows 1 to groupSize.
            If UBound(sections, 1) > groupSize Then
                Dim leftStart As Integer = 1
                Dim rightStart As Integer = 1
                Dim nextStart As Integer = 1
                ' Joint groups are stacked without a room check, whereas the length groups below
                ' need more than one further group of rows after nextStart. Example: 16 rows give
                ' group size 4; a start joint of 300 over a left length of 200 moves leftStart to
                ' 5, and since 16 > 9, the left length then moves it to 9.
                If jointStartLength > 0 And jointStartLength > leftLength Then
                    nextStart += groupSize
                    leftStart = nextStart
                End If
                If jointEndLength > 0 And jointEndLength > rightLength Then
                    nextStart += groupSize
                    rightStart = nextStart
                End If
                ' With no shift, both ends may take a length group. With a shift, only the end
                ' that the shift's sign selects may, and only when the shift is longer than that
                ' end's length.
                If deltaLength = 0 Then
                    If leftLength > 0 AndAlso UBound(sections, 1) > nextStart + groupSize Then
                        nextStart += groupSize
                        leftStart = nextStart
                    End If
                    If rightLength > 0 AndAlso UBound(sections, 1) > nextStart + groupSize Then
                        nextStart += groupSize
                        rightStart = nextStart
                    End If
                Else
                    If deltaLength > 0 And leftLength > 0 And Math.Abs(deltaLength) > leftLength AndAlso UBound(sections, 1) > nextStart + groupSize Then
                        nextStart += groupSize
                        leftStart = nextStart
                    End If
                    If deltaLength < 0 And rightLength > 0 And Math.Abs(deltaLength) > rightLength AndAlso UBound(sections, 1) > nextStart + groupSize Then
                        nextStart += groupSize
                        rightStart = nextStart
                    End If
                End If
                ' Each end receives consecutive rows from its start. In the example above,
                ' leftIndices become 9 to 12 and rightIndices stay 1 to 4.
                For index As Integer = 1 To groupSize
                    leftIndices(index) = leftStart + index - 1
                    rightIndices(index) = rightStart + index - 1
                Next
            End If
        End If
    End Sub

End Class
End Namespace
