' Holds the private record types and shared geometry helpers for the girder detail, covering
' orientation, clipping of solids against planes, and left/right station balancing.
' BuildOrientation and the axis setup in TrimSolidsToGirder both build an orthonormal frame from a
' line and a fixed upward vector. ComputeBoxPlanes and ComputeCylinderPlanes turn one solid into
' six normalized face planes stored in a GirderBracket, which IsPointInsideBox then tests points
' against. NormalizeEndConnections decides, from in/out codes and the angles of connected lines,
' whether a station record's left and right values are swapped or copied one way.
' TrimSolidsToGirder loads station and hatch settings into the shared FileFormat fields, then
' moves the end faces of flagged eight-point solids onto a plane found at a crossing member.
Option Strict Off
Option Explicit On

Namespace GarroLor
Partial Public Class DetailGirder

    ''' <summary>
    ''' Per-item segment record laid out in a 2-D table by ApplyShukinFlags. Element (0,0) keeps the
    ''' row count in Kei, and column 0 of each row keeps that row's item count in STX. The items
    ''' from column 1 onward carry ShukinNo and Flg. BuildOrientation fills the VecX, VecY and VecZ
    ''' direction vectors.
    ''' </summary>
    Private Structure GTeityakuStructure
        Dim Kei As Integer
        Dim Flg As Integer
        Dim Typ As Integer
        Dim STX As Double
        Dim STY As Double
        Dim STZ As Double
        Dim ENX As Double
        Dim ENY As Double
        Dim ENZ As Double
        Dim Qmat(,) As Double
        Dim ShukinNo As Integer
        Dim Pos As Integer
        Dim VecX As Detail3D.Polygon3DStructure_Dbl
        Dim VecY As Detail3D.Polygon3DStructure_Dbl
        Dim VecZ As Detail3D.Polygon3DStructure_Dbl
        Dim Det3DRec As Integer
    End Structure

    Private Structure RGGKABRxHAITI
        Dim L As Double
        Dim D As Double
        Dim R As Double
        Dim U As Double
        Dim LteiF As Integer
        Dim RteiF As Integer
    End Structure

    ''' <summary>
    ''' Drawing item record. The constructor zeroes the counters and record links and gives Points a
    ''' single slot at index 0. Angle and PlateType start at 0 by default, and PlateFlag stays
    ''' Nothing, while TekMark starts as a zero-length string.
    ''' </summary>
    Private Class DetailDrawing
        Public Kind As Integer
        Public Tkei As Double
        Public TekMark As String
        Public TekFlag As Integer
        Public Angle As Double
        Public PlateFlag As String
        Public PlateType As Integer
        Public PointNum As Integer
        Public Points() As CoordTool.Point3D
        Public ShukinRec As Integer
        Public ShukinPos As Integer
        Public Det3DRec As Integer
        Sub New()
            Kind = 0
            Tkei = 0
            TekMark = ""
            TekFlag = 0
            PointNum = 0
            ReDim Points(0)
            ShukinRec = 0
            ShukinPos = 0
            Det3DRec = 0
        End Sub
    End Class

    ''' <summary>
    ''' Holds six planes, one per face of a hexahedral solid, as coefficients of KeiA*x + KeiB*y +
    ''' KeiC*z + KeiD = 0. Each array spans index 0 to 5, matching the face indices used by
    ''' ComputeBoxPlanes, ComputeCylinderPlanes and IsPointInsideBox.
    ''' </summary>
    Private Class GirderBracket
        Public KeiA() As Double
        Public KeiB() As Double
        Public KeiC() As Double
        Public KeiD() As Double
        Sub New()
            ReDim KeiA(5)
            ReDim KeiB(5)
            ReDim KeiC(5)
            ReDim KeiD(5)
        End Sub
    End Class

    Private Structure TposStructure
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Dim KEI As String
        Dim ShukinNo As Integer
    End Structure

    ''' <summary>
    ''' Builds an orthonormal frame for a segment. Row 3 is the direction from end to start, row 1
    ''' is the fixed upward vector crossed with row 3, so it is horizontal, and row 2 is row 3
    ''' crossed with row 1. Example: start (10,0,0) and end (0,0,0) give row 3 (10,0,0), row 1
    ''' (0,10000,0) and row 2 (0,0,100000). After normalization these become (0,1,0) and (0,0,1),
    ''' which are stored in VecX and VecZ.
    ''' </summary>
    Private Shared Sub BuildOrientation(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByRef segment As GTeityakuStructure)
        Dim mat(4, 4) As Double
        Dim upX As Double
        Dim upY As Double
        Dim upZ As Double
        Dim workR As Double
        Dim workS As Double
        Dim workT As Double
        Dim workU As Double
        Dim row As Integer
        mat(3, 1) = startX - endX
        mat(3, 2) = startY - endY
        mat(3, 3) = startZ - endZ
        upX = 0
        upY = 0
        ' Only the direction of this vector matters, because every row is normalized afterwards;
        ' the 1000 just scales the intermediate cross products.
        upZ = 1000
        workS = upY * mat(3, 3) - upZ * mat(3, 2)
        workT = upZ * mat(3, 1) - upX * mat(3, 3)
        workU = upX * mat(3, 2) - upY * mat(3, 1)
        mat(1, 1) = workS
        mat(1, 2) = workT
        mat(1, 3) = workU
        workR = mat(3, 2) * mat(1, 3) - mat(3, 3) * mat(1, 2)
        workS = mat(3, 3) * mat(1, 1) - mat(3, 1) * mat(1, 3)
        workT = mat(3, 1) * mat(1, 2) - mat(3, 2) * mat(1, 1)
        mat(2, 1) = workR
        mat(2, 2) = workS
        mat(2, 3) = workT
        row = 1
        ' Normalizes rows 1 to 3 in place. A row of zero length would divide by zero here.
        Do
            workR = Math.Sqrt(mat(row, 1) * mat(row, 1) + mat(row, 2) * mat(row, 2) + mat(row, 3) * mat(row, 3))
            mat(row, 1) = mat(row, 1) / workR
            mat(row, 2) = mat(row, 2) / workR
            mat(row, 3) = mat(row, 3) / workR
            row += 1
        Loop Until row > 3
        ' Column 4 holds the translation that maps the start point to the origin in this frame,
        ' computed as the negative dot product of each axis with the start point.
        mat(1, 4) = -(startX * mat(1, 1) + startY * mat(1, 2) + startZ * mat(1, 3))
        mat(2, 4) = -(startX * mat(2, 1) + startY * mat(2, 2) + startZ * mat(2, 3))
        mat(3, 4) = -(startX * mat(3, 1) + startY * mat(3, 2) + startZ * mat(3, 3))
        segment.VecX.X = mat(1, 1)
        segment.VecX.Y = mat(1, 2)
        segment.VecX.Z = mat(1, 3)
        segment.VecZ.X = mat(2, 1)
        segment.VecZ.Y = mat(2, 2)
        segment.VecZ.Z = mat(2, 3)
        segment.VecY.X = mat(1, 1)
        segment.VecY.Y = mat(1, 2)
        segment.VecY.Z = mat(1, 3)
    End Sub

    ''' <summary>
    ''' Copies each segment item's Flg into the Y of main point 3 of the shukin that the item
    ''' references in JobData.DetailArray(detailIndex). The row count is read from segments(0,0).Kei
    ''' and each row's item count from segments(row,0).STX, so the table must keep that header
    ''' layout. An STX of 0 skips the row. Shukins with fewer than three main points are left
    ''' unchanged.
    ''' </summary>
    Private Shared Sub ApplyShukinFlags(ByVal detailIndex As Integer, ByVal segments(,) As GTeityakuStructure)
        Dim segmentCount As Integer
        Dim rowIndex As Integer
        Dim itemCount As Integer
        Dim colIndex As Integer
        segmentCount = segments(0, 0).Kei
        For rowIndex = 1 To segmentCount
            ' CInt rounds the stored Double to the nearest integer count. Because the Double field
            ' holds a whole number here, the conversion only changes its type.
            itemCount = CInt(segments(rowIndex, 0).STX)
            For colIndex = 1 To itemCount
                Dim Shukin_no As Integer = segments(rowIndex, colIndex).ShukinNo
                If JobData.DetailArray(detailIndex).Shukins(Shukin_no).MainPointNum >= 3 Then
                    JobData.DetailArray(detailIndex).Shukins(Shukin_no).MainPoints(3).y = segments(rowIndex, colIndex).Flg
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns True only when every solid of the polygon runs in the same plan direction as the
    ''' given line, with a positive cosine in XY. Returns False as soon as one solid is
    ''' perpendicular, opposite or of zero plan length. A polygon with no solids returns True,
    ''' because the loop never runs.
    ''' </summary>
    Private Shared Function IsSectionAligned(ByVal polygon As FileFormat.Polygon3DArrayxStructure, ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double) As Boolean
        Dim result As Boolean
        Dim cosine As Double
        Dim solidIndex As Integer
        Dim solidStartX As Double
        Dim solidStartY As Double
        Dim solidStartZ As Double
        Dim solidEndX As Double
        Dim solidEndY As Double
        Dim solidEndZ As Double
        Dim solidDirX As Double
        Dim solidDirY As Double
        Dim solidDirZ As Double
        Dim lineDirX As Double
        Dim lineDirY As Double
        Dim lineDirZ As Double

        result = False
        ' A line whose XY projection is shorter than 0.00001 has no plan direction to compare, so
        ' it is rejected before any solid is examined.
        If Math.Sqrt((startX - endX) ^ 2 + (startY - endY) ^ 2) < 0.00001 Then
            Return False
        End If

        For solidIndex = 1 To polygon.SolidNum
            ' A PointNum of -1 marks a two-point solid whose axis runs from point 1 to point 2.
            ' Any other solid takes its axis from the midpoint of points 3 and 4 to the midpoint
            ' of points 7 and 8, so it must have at least eight points.
            If polygon.Solids(solidIndex).PointNum = -1 Then
                solidStartX = polygon.Solids(solidIndex).Points(1).x
                solidStartY = polygon.Solids(solidIndex).Points(1).y
                solidStartZ = 0
                solidEndX = polygon.Solids(solidIndex).Points(2).x
                solidEndY = polygon.Solids(solidIndex).Points(2).y
                solidEndZ = 0
            Else
                solidStartX = (polygon.Solids(solidIndex).Points(3).x + polygon.Solids(solidIndex).Points(4).x) / 2
                solidStartY = (polygon.Solids(solidIndex).Points(3).y + polygon.Solids(solidIndex).Points(4).y) / 2
                solidStartZ = 0
                solidEndX = (polygon.Solids(solidIndex).Points(7).x + polygon.Solids(solidIndex).Points(8).x) / 2
                solidEndY = (polygon.Solids(solidIndex).Points(7).y + polygon.Solids(solidIndex).Points(8).y) / 2
                solidEndZ = 0
            End If

            ComputeUnitVector(solidStartX, solidStartY, solidStartZ, solidEndX, solidEndY, solidEndZ, solidDirX, solidDirY, solidDirZ)
            ' The line's own Z is replaced by the zeroed solid Z values, so both unit vectors are
            ' computed in plan and the cosine below ignores height.
            ComputeUnitVector(startX, startY, solidStartZ, endX, endY, solidEndZ, lineDirX, lineDirY, lineDirZ)
            If Math.Sqrt(solidDirX ^ 2 + solidDirY ^ 2) <= 0.00001 Then
                cosine = 0
            Else
                cosine = (solidDirX * lineDirX + solidDirY * lineDirY) / (Math.Sqrt(solidDirX ^ 2 + solidDirY ^ 2) * Math.Sqrt(lineDirX ^ 2 + lineDirY ^ 2))
            End If

            ' Example: a line (0,0) to (10,0) against a solid axis (0,5) to (10,5) gives a cosine
            ' of 1 and the check continues. The same solid drawn from (10,5) to (0,5) gives -1,
            ' and the function returns False.
            If cosine <= 0 Then
                Return False
            End If
        Next solidIndex
        result = True

        Return result
    End Function

    ''' <summary>
    ''' Writes the unit vector from start to end into the ByRef outputs. Coincident points give
    ''' length 0 and a zero vector rather than a division by zero, which IsSectionAligned treats as
    ''' a cosine of 0.
    ''' </summary>
    Private Shared Sub ComputeUnitVector(ByVal startX As Double, ByVal startY As Double, ByVal startZ As Double, ByVal endX As Double, ByVal endY As Double, ByVal endZ As Double, ByRef unitX As Double, ByRef unitY As Double, ByRef unitZ As Double)
        Dim length As Double

        length = Math.Sqrt((endX - startX) ^ 2 + (endY - startY) ^ 2 + (endZ - startZ) ^ 2)
        If length = 0 Then
            unitX = 0
            unitY = 0
            unitZ = 0
        Else
            unitX = (endX - startX) / length
            unitY = (endY - startY) / length
            unitZ = (endZ - startZ) / length
        End If
    End Sub

    ''' <summary>
    ''' Linear search for the first JobData.PolygonArray entry whose LineID and HaiRec both match.
    ''' The search starts at index 1, so slot 0 is never matched, and the result 0 means not found.
    ''' When there are duplicate entries, the lowest index wins.
    ''' </summary>
    Private Shared Function FindPolygonIndex(ByVal lineId As Integer, ByVal haiRec As Integer) As Integer
        Dim result As Integer
        Dim index As Integer

        result = 0
        For index = 1 To UBound(JobData.PolygonArray)
            If lineId = JobData.PolygonArray(index).LineID And haiRec = JobData.PolygonArray(index).HaiRec Then
                result = index
                Exit For
            End If
        Next index
        Return result
    End Function

    ''' <summary>
    ''' While Detail3D.IsAborted is True, maps listed diameters to a table value. Any value up to 16
    ''' gives 25. A value outside the listed cases, such as 20, falls through and returns 0. When
    ''' IsAborted is False, the diameter is returned unchanged as a Double.
    ''' </summary>
    Private Shared Function MapDimension(ByVal diameter As Integer) As Double
        Dim result As Double

        result = 0
        If Detail3D.IsAborted = True Then
            Select Case diameter
                Case Is <= 16
                    result = 25
                Case 19
                    result = 29
                Case 22
                    result = 33
                Case 25
                    result = 38
                Case 29
                    result = 44
                Case 32
                    result = 48
                Case 35
                    result = 53
                Case 38
                    result = 57
                Case 41
                    result = 62
            End Select
        Else
            result = diameter
        End If

        Return result
    End Function

    ''' <summary>
    ''' Fills the bracket with the six face planes of the polygon's first solid, but only when that
    ''' solid has eight corners. If the polygon has no solids or a different corner count, it
    ''' returns False and leaves the bracket untouched. Each face uses a base corner and two
    ''' neighbours: (1,2,4), (1,5,2), (2,6,3), (3,7,4), (4,8,1) and (5,8,6). These fix the normal
    ''' direction by their winding order.
    ''' </summary>
    Private Shared Function ComputeBoxPlanes(ByVal polygonIndex As Integer, ByRef bracket As GirderBracket) As Boolean
        Dim result As Boolean
        Dim faceIndex As Integer
        Dim baseIdx As Integer
        Dim idxA As Integer
        Dim idxB As Integer
        Dim e1X As Double
        Dim e1Y As Double
        Dim e1Z As Double
        Dim e2X As Double
        Dim e2Y As Double
        Dim e2Z As Double
        Dim normX As Double
        Dim normY As Double
        Dim normZ As Double
        Dim normD As Double
        Dim normLen As Double

        result = False
        If JobData.PolygonArray(polygonIndex).SolidNum > 0 Then
            If JobData.PolygonArray(polygonIndex).Solids(1).PointNum = 8 Then
                result = True
                For faceIndex = 0 To 5
                    Select Case faceIndex
                        Case 0
                            baseIdx = 1
                            idxA = 2
                            idxB = 4
                        Case 1
                            baseIdx = 1
                            idxA = 5
                            idxB = 2
                        Case 2
                            baseIdx = 2
                            idxA = 6
                            idxB = 3
                        Case 3
                            baseIdx = 3
                            idxA = 7
                            idxB = 4
                        Case 4
                            baseIdx = 4
                            idxA = 8
                            idxB = 1
                        Case 5
                            baseIdx = 5
                            idxA = 8
                            idxB = 6
                    End Select
                    e1X = JobData.PolygonArray(polygonIndex).Solids(1).Points(idxA).x - JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).x
                    e1Y = JobData.PolygonArray(polygonIndex).Solids(1).Points(idxA).y - JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).y
                    e1Z = JobData.PolygonArray(polygonIndex).Solids(1).Points(idxA).z - JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).z
                    e2X = JobData.PolygonArray(polygonIndex).Solids(1).Points(idxB).x - JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).x
                    e2Y = JobData.PolygonArray(polygonIndex).Solids(1).Points(idxB).y - JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).y
                    e2Z = JobData.PolygonArray(polygonIndex).Solids(1).Points(idxB).z - JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).z
                    ' The normal is the cross product of edge base→A with edge base→B. Plane D
                    ' then follows by making the base corner satisfy the plane equation.
                    normX = e1Y * e2Z - e1Z * e2Y
                    normY = e1Z * e2X - e1X * e2Z
                    normZ = e1X * e2Y - e1Y * e2X
                    normD = -(normX * JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).x + normY * JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).y + normZ * JobData.PolygonArray(polygonIndex).Solids(1).Points(baseIdx).z)
                    normLen = Math.Sqrt(normX * normX + normY * normY + normZ * normZ)
                    ' A degenerate face, with collinear corners, makes the whole result False. The
                    ' loop still runs to the end, storing that face's coefficients unnormalized so
                    ' that the division does not fail.
                    If Math.Abs(normLen) < 0.00001 Then
                        result = False
                        normLen = 1
                    End If
                    bracket.KeiA(faceIndex) = normX / normLen
                    bracket.KeiB(faceIndex) = normY / normLen
                    bracket.KeiC(faceIndex) = normZ / normLen
                    bracket.KeiD(faceIndex) = normD / normLen
                Next faceIndex
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Works like ComputeBoxPlanes, but for a two-point solid (PointNum -1). CalcSub.SetCylinderBox
    ''' first expands the solid's end points and PointFlag into eight corners, using the plan angle
    ''' of (dirX, dirY) measured from the origin. The same six corner triples then give the face
    ''' planes. Any other first solid, or an empty polygon, returns False with the bracket
    ''' untouched.
    ''' </summary>
    Private Shared Function ComputeCylinderPlanes(ByVal polygonIndex As Integer, ByVal dirX As Double, ByVal dirY As Double, ByVal dirZ As Double, ByRef bracket As GirderBracket) As Boolean
        Dim result As Boolean
        Dim corners() As CoordTool.Point3D
        Dim faceIndex As Integer
        Dim baseIdx As Integer
        Dim idxA As Integer
        Dim idxB As Integer
        Dim e1X As Double
        Dim e1Y As Double
        Dim e1Z As Double
        Dim e2X As Double
        Dim e2Y As Double
        Dim e2Z As Double
        Dim normX As Double
        Dim normY As Double
        Dim normZ As Double
        Dim normD As Double
        Dim normLen As Double

        result = False
        If JobData.PolygonArray(polygonIndex).SolidNum > 0 Then
            If JobData.PolygonArray(polygonIndex).Solids(1).PointNum = -1 Then
                ' corners is sized 0 to 8 so that corners 1 to 8 can be addressed directly,
                ' matching the face table below.
                ReDim corners(8)
                Dim startPoint As New CoordTool.Point3D(JobData.PolygonArray(polygonIndex).Solids(1).Points(1).x, JobData.PolygonArray(polygonIndex).Solids(1).Points(1).y, JobData.PolygonArray(polygonIndex).Solids(1).Points(1).z)
                Dim endPoint As New CoordTool.Point3D(JobData.PolygonArray(polygonIndex).Solids(1).Points(2).x, JobData.PolygonArray(polygonIndex).Solids(1).Points(2).y, JobData.PolygonArray(polygonIndex).Solids(1).Points(2).z)
                CalcSub.SetCylinderBox(startPoint, endPoint, JobData.PolygonArray(polygonIndex).Solids(1).PointFlag, CoordTool.PointPointDegree360(0, 0, dirX, dirY), corners)
                result = True
                For faceIndex = 0 To 5
                    Select Case faceIndex
                        Case 0
                            baseIdx = 1
                            idxA = 2
                            idxB = 4
                        Case 1
                            baseIdx = 1
                            idxA = 5
                            idxB = 2
                        Case 2
                            baseIdx = 2
                            idxA = 6
                            idxB = 3
                        Case 3
                            baseIdx = 3
                            idxA = 7
                            idxB = 4
                        Case 4
                            baseIdx = 4
                            idxA = 8
                            idxB = 1
                        Case 5
                            baseIdx = 5
                            idxA = 8
                            idxB = 6
                    End Select
                    e1X = corners(idxA).x - corners(baseIdx).x
                    e1Y = corners(idxA).y - corners(baseIdx).y
                    e1Z = corners(idxA).z - corners(baseIdx).z
                    e2X = corners(idxB).x - corners(baseIdx).x
                    e2Y = corners(idxB).y - corners(baseIdx).y
                    e2Z = corners(idxB).z - corners(baseIdx).z
                    normX = e1Y * e2Z - e1Z * e2Y
                    normY = e1Z * e2X - e1X * e2Z
                    normZ = e1X * e2Y - e1Y * e2X
                    normD = -(normX * corners(baseIdx).x + normY * corners(baseIdx).y + normZ * corners(baseIdx).z)
                    normLen = Math.Sqrt(normX * normX + normY * normY + normZ * normZ)
                    If Math.Abs(normLen) < 0.00001 Then
                        result = False
                        normLen = 1
                    End If
                    bracket.KeiA(faceIndex) = normX / normLen
                    bracket.KeiB(faceIndex) = normY / normLen
                    bracket.KeiC(faceIndex) = normZ / normLen
                    bracket.KeiD(faceIndex) = normD / normLen
                Next faceIndex
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Tests the point against the bracket planes selected by faceMask, where bit n selects face n,
    ''' and 0 means all six (63). A face passes when the point's signed distance is at least
    ''' -0.00001, so points on a plane count as inside. The test stops at the first failing face.
    ''' Example: mask 5 checks faces 0 and 2 and returns True only if both pass. A mask with bits
    ''' above bit 5 can never be matched by passed, so it always returns False.
    ''' </summary>
    Private Shared Function IsPointInsideBox(ByVal px As Double, ByVal py As Double, ByVal pz As Double, ByVal bracket As GirderBracket, Optional ByVal faceMask As Integer = 0) As Boolean
        Dim inside As Boolean
        Dim mask As Integer
        Dim passed As Integer
        Dim bit As Integer
        Dim face As Integer

        inside = False
        If faceMask = 0 Then
            mask = 63
        Else
            mask = faceMask
        End If
        passed = 0
        For face = 0 To 5
            bit = CInt(2 ^ face)
            If (mask And bit) > 0 Then
                If CoordTool.PlanePointDist(bracket.KeiA(face), bracket.KeiB(face), bracket.KeiC(face), bracket.KeiD(face), px, py, pz) < -0.00001 Then
                    Exit For
                Else
                    passed = passed Or bit
                End If
            End If
        Next face
        If passed = mask Then
            inside = True
        End If

        Return inside
    End Function

    Private Shared Sub NormalizeEndConnections(ByVal polygon As FileFormat.Polygon3DArrayxStructure, ByVal haiRecord As FileFormat.GGGHAIxStructure, ByRef station As FileFormat.GGGSTAxStructure)
        Dim startSide As Integer
        Dim endSide As Integer
        Dim hasStart As Boolean
        Dim hasEnd As Boolean
        Dim lineStart As FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
        Dim lineEnd As FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
        Dim connectIndex As Integer
        Dim connectRec As Integer
        Dim otherStart As FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
        Dim otherEnd As FileFormat.Polygon3DArrayxStructure.Polygon3DPoint
        Dim angle As Double

        ' Only stations of TypeRC "O" are adjusted; any other type leaves the station record
        ' unchanged.
        If station.TypeRC <> "O" Then Exit Sub
        startSide = 0
        endSide = 0
        hasStart = False
        hasEnd = False

        ' OutIn codes give each end's side directly: "O" means 0 and "I" means 1. Any other code
        ' leaves that end undetermined and its side at 0.
        If haiRecord.OutIn.S = "O" Then
            startSide = 0
            hasStart = True
        End If
        If haiRecord.OutIn.S = "I" Then
            startSide = 1
            hasStart = True
        End If
        If haiRecord.OutIn.E = "O" Then
            endSide = 0
            hasEnd = True
        End If
        If haiRecord.OutIn.E = "I" Then
            endSide = 1
            hasEnd = True
        End If
        ' When either end is undetermined, connected lines from the same HaiFile are scanned. If
        ' one lies within 45 degrees of this line's plan direction, whether in the same or the
        ' opposite direction, that end's side is set to 1. BUI 1 marks the start end and BUI 2 the
        ' end end. The scan can also set to 1 a side already read from OutIn.
        If hasStart = True And hasEnd = True Then
        Else
            lineStart = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(polygon.SinSx, polygon.SinSy, polygon.SinSz)
            lineEnd = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(polygon.SinEx, polygon.SinEy, polygon.SinEz)
            For connectIndex = 1 To UBound(polygon.Connect)
                connectRec = polygon.Connect(connectIndex).ConnectHaiRec
                ' connectRec is used directly as an index into JobData.PolygonArray, so it must be
                ' a valid index there.
                If polygon.HaiFile = JobData.PolygonArray(connectRec).HaiFile Then
                    otherStart = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(JobData.PolygonArray(connectRec).SinSx, JobData.PolygonArray(connectRec).SinSy, JobData.PolygonArray(connectRec).SinSz)
                    otherEnd = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint(JobData.PolygonArray(connectRec).SinEx, JobData.PolygonArray(connectRec).SinEy, JobData.PolygonArray(connectRec).SinEz)
                    angle = CoordTool.LineLineDegree(lineStart.x, lineStart.y, lineEnd.x, lineEnd.y, otherStart.x, otherStart.y, otherEnd.x, otherEnd.y)
                    If polygon.Connect(connectIndex).BUI = 1 Then
                        If -180 <= angle And angle <= -135 Then startSide = 1
                        If -45 <= angle And angle <= 0 Then startSide = 1
                        If 0 <= angle And angle <= 45 Then startSide = 1
                        If 135 <= angle And angle <= 180 Then startSide = 1
                    ElseIf polygon.Connect(connectIndex).BUI = 2 Then
                        If -180 <= angle And angle <= -135 Then endSide = 1
                        If -45 <= angle And angle <= 0 Then endSide = 1
                        If 0 <= angle And angle <= 45 Then endSide = 1
                        If 135 <= angle And angle <= 180 Then endSide = 1
                    End If
                End If
            Next connectIndex
        End If

        ' Side pair (0,1) is already in the expected order and stays as is. (1,0) swaps every left
        ' value with its right counterpart. (1,1) and (0,0) make both sides equal, copying from
        ' the right or from the left respectively.
        If startSide = 0 And endSide = 1 Then
            Exit Sub
        ElseIf startSide = 1 And endSide = 0 Then
            CoordTool.SwapValue(station.LeftBottomWidth, station.RightBottomWidth)
            CoordTool.SwapValue(station.LeftDeckDepth, station.RightDeckDepth)
            CoordTool.SwapValue(station.LeftLengthRc, station.RightLengthRc)
            CoordTool.SwapValue(station.LTEK.FKEI, station.RTEK.FKEI)
            CoordTool.SwapValue(station.LTEK.HKEI, station.RTEK.HKEI)
            CoordTool.SwapValue(station.LTEK.u1futo, station.RTEK.u1futo)
            CoordTool.SwapValue(station.LTEK.u1hoso, station.RTEK.u1hoso)
            CoordTool.SwapValue(station.LTEK.u2futo, station.RTEK.u2futo)
            CoordTool.SwapValue(station.LTEK.u2hoso, station.RTEK.u2hoso)
            CoordTool.SwapValue(station.LTEK.u3futo, station.RTEK.u3futo)
            CoordTool.SwapValue(station.LTEK.u3hoso, station.RTEK.u3hoso)
            CoordTool.SwapValue(station.LTEK.d1futo, station.RTEK.d1futo)
            CoordTool.SwapValue(station.LTEK.d1hoso, station.RTEK.d1hoso)
            CoordTool.SwapValue(station.LTEK.d2futo, station.RTEK.d2futo)
            CoordTool.SwapValue(station.LTEK.d2hoso, station.RTEK.d2hoso)
            CoordTool.SwapValue(station.LTEK.d3futo, station.RTEK.d3futo)
            CoordTool.SwapValue(station.LTEK.d3hoso, station.RTEK.d3hoso)
            CoordTool.SwapValue(station.LeftStiffener.KEI, station.RightStiffener.KEI)
            CoordTool.SwapValue(station.LeftStiffener.NUM, station.RightStiffener.NUM)
            CoordTool.SwapValue(station.LeftStiffener.TYPS, station.RightStiffener.TYPS)
            CoordTool.SwapValue(station.LeftStiffener.PIT, station.RightStiffener.PIT)
        ElseIf startSide = 1 And endSide = 1 Then
            ' 板ザクがある場合、板厚データをコピー
            station.LeftBottomWidth = station.RightBottomWidth
            station.LeftDeckDepth = station.RightDeckDepth
            station.LeftLengthRc = station.RightLengthRc
            station.LTEK.FKEI = station.RTEK.FKEI
            station.LTEK.HKEI = station.RTEK.HKEI
            station.LTEK.u1futo = station.RTEK.u1futo
            station.LTEK.u1hoso = station.RTEK.u1hoso
            station.LTEK.u2futo = station.RTEK.u2futo
            station.LTEK.u2hoso = station.RTEK.u2hoso
            station.LTEK.u3futo = station.RTEK.u3futo
            station.LTEK.u3hoso = station.RTEK.u3hoso
            station.LTEK.d1futo = station.RTEK.d1futo
            station.LTEK.d1hoso = station.RTEK.d1hoso
            station.LTEK.d2futo = station.RTEK.d2futo
            station.LTEK.d2hoso = station.RTEK.d2hoso
            station.LTEK.d3futo = station.RTEK.d3futo
            station.LTEK.d3hoso = station.RTEK.d3hoso
            station.LeftStiffener.KEI = station.RightStiffener.KEI
            station.LeftStiffener.NUM = station.RightStiffener.NUM
            station.LeftStiffener.TYPS = station.RightStiffener.TYPS
            station.LeftStiffener.PIT = station.RightStiffener.PIT
        ElseIf startSide = 0 And endSide = 0 Then
            ' 板ザク無し場合、左端部の板厚データをコピー
            station.RightBottomWidth = station.LeftBottomWidth
            station.RightDeckDepth = station.LeftDeckDepth
            station.RightLengthRc = station.LeftLengthRc
            station.RTEK.FKEI = station.LTEK.FKEI
            station.RTEK.HKEI = station.LTEK.HKEI
            station.RTEK.u1futo = station.LTEK.u1futo
            station.RTEK.u1hoso = station.LTEK.u1hoso
            station.RTEK.u2futo = station.LTEK.u2futo
            station.RTEK.u2hoso = station.LTEK.u2hoso
            station.RTEK.u3futo = station.LTEK.u3futo
            station.RTEK.u3hoso = station.LTEK.u3hoso
            station.RTEK.d1futo = station.LTEK.d1futo
            station.RTEK.d1hoso = station.LTEK.d1hoso
            station.RTEK.d2futo = station.LTEK.d2futo
            station.RTEK.d2hoso = station.LTEK.d2hoso
            station.RTEK.d3futo = station.LTEK.d3futo
            station.RTEK.d3hoso = station.LTEK.d3hoso
            station.RightStiffener.KEI = station.LeftStiffener.KEI
            station.RightStiffener.NUM = station.LeftStiffener.NUM
            station.RightStiffener.TYPS = station.LeftStiffener.TYPS
            station.RightStiffener.PIT = station.LeftStiffener.PIT
        End If
    End Sub

    ''' <summary>
    ''' Works out the member's end geometry and, for eight-point solids whose PointFlag marks an
    ''' end, moves that end face onto a plane found at a crossing member whose LineID is RharID. The
    ''' shared FileFormat.GirderGroupSettings and GirderGroupHatch are overwritten along the way. If
    ''' either end node has no coordinates, it returns after loading them and leaves polygon
    ''' unchanged. polygon is ByRef, so the moved corners persist for the caller.
    ''' </summary>
    Friend Shared Sub TrimSolidsToGirder(ByVal detailIndex As Integer, ByRef polygon As FileFormat.Polygon3DArrayxStructure)
        Dim solidCount As Integer
        Dim haiRec As Integer
        Dim staFile As String
        Dim staRec As Integer
        Dim startX As Double
        Dim startY As Double
        Dim startZ As Double
        Dim endX As Double
        Dim endY As Double
        Dim endZ As Double
        Dim nodeStartX As Integer
        Dim nodeStartY As Integer
        Dim nodeStartZ As Integer
        Dim nodeEndX As Integer
        Dim nodeEndY As Integer
        Dim nodeEndZ As Integer
        Dim nodeText1 As String
        Dim nodeText2 As String
        Dim nodeText3 As String
        Dim isValid As Boolean
        Dim topZ As Integer
        Dim correction As Integer
        Dim axis(,) As Double
        Dim inverse(,) As Double
        Dim upX As Double
        Dim upY As Double
        Dim upZ As Double
        Dim row As Integer
        Dim length As Double
        Dim solidIndex As Integer
        Dim pointNum As Integer
        Dim solidFlag As Integer
        Dim tens As Integer
        Dim hundreds As Integer
        Dim thousands As Integer
        Dim startBracket As GirderBracket
        Dim endBracket As GirderBracket
        Dim crossIndex As Integer
        Dim hitA As Integer
        Dim hitB As Integer
        Dim planeA As Double
        Dim planeB As Double
        Dim planeC As Double
        Dim planeD As Double
        Dim otherA As Double
        Dim otherB As Double
        Dim otherC As Double
        Dim otherD As Double
        Dim pointIndex As Integer
        Dim lineStartX As Double
        Dim lineStartY As Double
        Dim lineStartZ As Double
        Dim lineEndX As Double
        Dim lineEndY As Double
        Dim lineEndZ As Double
        Dim crossX As Double
        Dim crossY As Double
        Dim crossZ As Double

        solidCount = polygon.SolidNum
        haiRec = polygon.HaiRec
        staFile = polygon.StaFile
        staRec = polygon.StaRec
        startX = polygon.SinSx
        startY = polygon.SinSy
        startZ = polygon.SinSz
        endX = polygon.SinEx
        endY = polygon.SinEy
        endZ = polygon.SinEz
        ' The station table is chosen by the StaFile name and used only when StaRec is in range 1
        ' to UBound. An unknown name or an out-of-range record leaves the previous
        ' GirderGroupSettings in place.
        Select Case staFile
            Case "FGGSTA"
                If (0 < staRec And staRec <= UBound(JobData.FGGSTA)) = True Then
                    FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.FGGSTA(staRec))
                End If
            Case "CFGSTA"
                If (0 < staRec And staRec <= UBound(JobData.CFGSTA)) = True Then
                    FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CFGSTA(staRec))
                End If
            Case "GGGSTA"
                If (0 < staRec And staRec <= UBound(JobData.GGGSTA)) = True Then
                    FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.GGGSTA(staRec))
                End If
            Case "CGGSTA"
                If (0 < staRec And staRec <= UBound(JobData.CGGSTA)) = True Then
                    FileFormat.GirderGroupSettings = SetDataClass.SetGGGsta(JobData.CGGSTA(staRec))
                End If
            Case Else
        End Select
        FileFormat.GirderGroupHatch = SetDataClass.SearchJobDataGGhai(haiRec)

        Dim startNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.SNodeID)
        Dim endNode As FileFormat.KEINODExStructure = CalcSub.GetPolyNode(FileFormat.GirderGroupHatch.ENodeID)

        isValid = True
        '始端端部
        nodeText1 = ""
        nodeText2 = ""
        nodeText3 = ""
        If CalcSub.GetNodeCoordinates(startNode, nodeStartX, nodeStartY, nodeStartZ, nodeText1, nodeText2, nodeText3) = False Then
            isValid = False
        End If
        ' The end node reuses the three text buffers, so they are cleared again before that call.
        nodeText3 = ""
        nodeText2 = ""
        nodeText1 = ""
        '終端端部
        If CalcSub.GetNodeCoordinates(endNode, nodeEndX, nodeEndY, nodeEndZ, nodeText3, nodeText2, nodeText1) = False Then
            isValid = False
        End If
        ' 上位置Z設定
        If isValid Then
            correction = FileFormat.GirderGroupHatch.Correction
            ' The hatch Z is taken from the lower of the two node Z values, and this value is also
            ' passed to the crossing search as topZ.
            topZ = Math.Min(nodeStartZ, nodeEndZ)
            FileFormat.GirderGroupHatch.StartX = nodeStartX
            FileFormat.GirderGroupHatch.StartY = nodeStartY
            FileFormat.GirderGroupHatch.Z = topZ
            FileFormat.GirderGroupHatch.EndX = nodeEndX
            FileFormat.GirderGroupHatch.EndY = nodeEndY
        Else
            Return
        End If
        ' If the member's start and end coincide, they are pulled 0.01 apart along X (correction
        ' 0) or Y (correction 1), so that the axis built below has a direction. Any other
        ' correction value leaves them coincident.
        If Math.Abs(endX - startX) < 0.00001 And Math.Abs(endY - startY) < 0.00001 And Math.Abs(endZ - startZ) < 0.00001 Then
            Select Case correction
                Case 0
                    startX -= 0.01
                    endX += 0.01
                Case 1
                    startY -= 0.01
                    endY += 0.01
                Case Else
            End Select
        End If
        ReDim axis(4, 4)
        ' Unlike BuildOrientation, row 3 here points from start to end. Example: start (0,0,0) and
        ' end (10,0,0) give rows (0,1,0), (0,0,1) and (1,0,0) after normalization, with a zero
        ' translation.
        axis(3, 1) = endX - startX
        axis(3, 2) = endY - startY
        axis(3, 3) = endZ - startZ
        upX = 0.0#
        upY = 0.0#
        upZ = 1000.0#
        axis(1, 1) = upY * axis(3, 3) - upZ * axis(3, 2)
        axis(1, 2) = upZ * axis(3, 1) - upX * axis(3, 3)
        axis(1, 3) = upX * axis(3, 2) - upY * axis(3, 1)
        axis(2, 1) = axis(3, 2) * axis(1, 3) - axis(3, 3) * axis(1, 2)
        axis(2, 2) = axis(3, 3) * axis(1, 1) - axis(3, 1) * axis(1, 3)
        axis(2, 3) = axis(3, 1) * axis(1, 2) - axis(3, 2) * axis(1, 1)
        row = 1
        Do
            length = Math.Sqrt(axis(row, 1) * axis(row, 1) + axis(row, 2) * axis(row, 2) + axis(row, 3) * axis(row, 3))
            axis(row, 1) = axis(row, 1) / length
            axis(row, 2) = axis(row, 2) / length
            axis(row, 3) = axis(row, 3) / length

            row += 1
        Loop Until row > 3
        axis(1, 4) = -(startX * axis(1, 1) + startY * axis(1, 2) + startZ * axis(1, 3))
        axis(2, 4) = -(startX * axis(2, 1) + startY * axis(2, 2) + startZ * axis(2, 3))
        axis(3, 4) = -(startX * axis(3, 1) + startY * axis(3, 2) + startZ * axis(3, 3))
        ReDim inverse(4, 4)
        ' The frame is inverted right after being built, so that inverse maps local coordinates
        ' back to global ones.
        CoordTool.InverseMatrix(axis, inverse)

        For solidIndex = 1 To solidCount
            pointNum = polygon.Solids(solidIndex).PointNum
            If pointNum = 8 Then
                ' PointFlag digits select which ends are trimmed. Example: flag 1100 gives
                ' hundreds 1 and thousands 1, so only the start is trimmed. Flag 2010 gives tens 1
                ' and thousands 2, so only the end is trimmed.
                solidFlag = CInt(polygon.Solids(solidIndex).PointFlag)
                tens = (solidFlag Mod 100) \ 10
                hundreds = (solidFlag Mod 1000) \ 100
                thousands = solidFlag \ 1000
                '１．２．３．６．７．８の端面にかかっているか調査
                If hundreds = 1 And thousands <> 2 Then
                    ' Each end gets a fresh bracket and zeroed hit counters, so results from a
                    ' previous solid or from the other end cannot carry over.
                    startBracket = New GirderBracket
                    hitA = 0
                    hitB = 0
                    crossIndex = FindPolygonIndex(1, detailIndex, polygon, topZ, correction, startBracket, hitA, hitB)
                    If crossIndex > 0 AndAlso JobData.PolygonArray(crossIndex).LineID = CadLineID.RharID Then
                        isValid = FindPolygonSurfaceHits(detailIndex, polygon, 0, startX, startY, startZ, endX, endY, endZ, crossIndex, planeA, planeB, planeC, planeD, otherA, otherB, otherC, otherD)
                        If isValid Then
                            ' Each of the four long edges, from corner k to corner k+4, is
                            ' intersected with the found plane, and corner k moves to the crossing
                            ' point. This brings the start face, corners 1 to 4, onto the plane.
                            For pointIndex = 1 To 4
                                lineStartX = polygon.Solids(solidCount).Points(pointIndex).x
                                lineStartY = polygon.Solids(solidCount).Points(pointIndex).y
                                lineStartZ = polygon.Solids(solidCount).Points(pointIndex).z
                                lineEndX = polygon.Solids(solidCount).Points(pointIndex + 4).x
                                lineEndY = polygon.Solids(solidCount).Points(pointIndex + 4).y
                                lineEndZ = polygon.Solids(solidCount).Points(pointIndex + 4).z
                                CoordTool.CalcCrossLinePlane(lineStartX, lineStartY, lineStartZ, lineEndX, lineEndY, lineEndZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ)
                                polygon.Solids(solidCount).Points(pointIndex).x = crossX
                                polygon.Solids(solidCount).Points(pointIndex).y = crossY
                                polygon.Solids(solidCount).Points(pointIndex).z = crossZ
                            Next
                        End If
                    End If
                End If
                If (hundreds = 3 Or tens = 1) And thousands <> 1 Then
                    endBracket = New GirderBracket
                    hitB = 0
                    hitA = 0
                    crossIndex = FindPolygonIndex(2, detailIndex, polygon, topZ, correction, endBracket, hitB, hitA)
                    If crossIndex > 0 AndAlso JobData.PolygonArray(crossIndex).LineID = CadLineID.RharID Then
                        ' The line is passed reversed, end before start, with side 1, so the plane
                        ' search runs from the end of the member.
                        isValid = FindPolygonSurfaceHits(detailIndex, polygon, 1, endX, endY, endZ, startX, startY, startZ, crossIndex, planeA, planeB, planeC, planeD, otherA, otherB, otherC, otherD)
                        If isValid Then
                            ' Mirrors the start case: corners 5 to 8 move along their edges toward
                            ' corners 1 to 4 until they meet the found plane.
                            For pointIndex = 5 To 8
                                lineStartX = polygon.Solids(solidCount).Points(pointIndex).x
                                lineStartY = polygon.Solids(solidCount).Points(pointIndex).y
                                lineStartZ = polygon.Solids(solidCount).Points(pointIndex).z
                                lineEndX = polygon.Solids(solidCount).Points(pointIndex - 4).x
                                lineEndY = polygon.Solids(solidCount).Points(pointIndex - 4).y
                                lineEndZ = polygon.Solids(solidCount).Points(pointIndex - 4).z
                                CoordTool.CalcCrossLinePlane(lineStartX, lineStartY, lineStartZ, lineEndX, lineEndY, lineEndZ, planeA, planeB, planeC, planeD, crossX, crossY, crossZ)
                                polygon.Solids(solidCount).Points(pointIndex).x = crossX
                                polygon.Solids(solidCount).Points(pointIndex).y = crossY
                                polygon.Solids(solidCount).Points(pointIndex).z = crossZ
                            Next
                        End If
                    End If
                End If
            End If
        Next
    End Sub

End Class
End Namespace
