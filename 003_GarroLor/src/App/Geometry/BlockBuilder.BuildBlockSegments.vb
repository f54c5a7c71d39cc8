' Adds the solids of one shukin entry of one detail to the block chain held by
' `elements(elementIndex)`, placing each so that it shares an endpoint with a neighbouring block.
' First the edge direction of the record's polygon is sorted into a class held in `torioValue`,
' and every block added by this call carries that class. The TeiSolid2 solids are then joined only
' where an endpoint meets an existing block: they go in before that block or are appended at the
' end. The TeiSolid1 solids are matched scanning from the last block backwards, and are appended
' when nothing matches. Solid and block endpoints both come from RotatePointAboutAxis and are
' compared with PointPointDist3D at a 0.00001 tolerance, and a final pass rewrites End1/End2 for
' the whole chain.
Imports GarroLor
Imports GarroLor.CoordTool
Namespace App.Geometry
Partial Module BlockBuilder
    ''' <summary>
    ''' Works only on `elements(elementIndex)`, whose eleven per-block arrays are used from index 1
    ''' to Nblock and grow by one slot for each solid placed. `barType` only affects the direction
    ''' class, and `record` only supplies the polygon index. Every Points index a solid refers to
    ''' must exist: 1 to 3 for a solid whose PointNum is -1, and 1 and PointNum otherwise.
    ''' </summary>
    Private Sub BuildBlockSegments(ByVal barType As Integer, ByVal record As BarRecord, ByVal detailIndex As Integer, ByVal shukinIndex As Integer, ByRef elementIndex As Integer, ByRef elements As BarElement(), ByRef groups As BarGroup())
        ' Rotation value of the solid in hand. It is exactly 0 for a straight solid; otherwise it
        ' is PointFlag, or the ±90 default, so its magnitude is at least 0.00001. It is stored
        ' into Angles when the block is written, so it must not change between the rotation call
        ' and the store.
        Dim angle As Double = 0.0#
        ' Endpoints of the current solid, written by RotatePointAboutAxis and compared against
        ' each existing block.
        Dim startX As Double = 0, startY As Double = 0, startZ As Double = 0
        Dim endX As Double = 0, endY As Double = 0, endZ As Double = 0
        ' Endpoints of the existing block under test, recomputed from its stored angle and points
        ' on every iteration.
        Dim blockStartX As Double = 0, blockStartY As Double = 0, blockStartZ As Double = 0
        Dim blockEndX As Double = 0, blockEndY As Double = 0, blockEndZ As Double = 0
        ' For a straight solid these pick which of Points(1) and Points(2) becomes the stored
        ' start and which the end, so that the shared point sits next to the block it touches.
        Dim firstIndex As Integer = 0
        Dim secondIndex As Integer = 0
        Dim torioValue As Integer = 0
        ' The polygon at this index supplies the edge (SinSx,SinSy)-(SinEx,SinEy) whose direction
        ' decides the class.
        Dim polyIndex As Integer = record.PolyRec
        ' Class 2 is kept for an edge that lies along neither the x nor the y axis.
        torioValue = 2

        Dim dirX, dirY, length As Double

        ' Direction vector of the polygon edge, normalised to unit length in the next lines.
        dirX = JobData.PolygonArray(polyIndex).SinEx - JobData.PolygonArray(polyIndex).SinSx
        dirY = JobData.PolygonArray(polyIndex).SinEy - JobData.PolygonArray(polyIndex).SinSy
        ' A zero-length edge gives 0/0, which is NaN for Doubles. Every comparison below is then
        ' false, so the class stays 2 unless barType forces 0.
        length = Math.Sqrt(dirX ^ 2 + dirY ^ 2)
        dirX = dirX / length
        dirY = dirY / length
        ' Abs accepts both senses of each axis. Edge (0,0)-(5,0) gives (1,0), class 0; edge
        ' (0,0)-(0,-3) gives (0,-1), class 1; edge (0,0)-(3,4) gives (0.6,0.8), class 2.
        If Math.Abs(Math.Abs(dirX) - 1) < 0.00001 And Math.Abs(dirY) < 0.00001 Then
            torioValue = 0
        ElseIf Math.Abs(Math.Abs(dirY) - 1) < 0.00001 And Math.Abs(dirX) < 0.00001 Then
            torioValue = 1
        End If

        ' Bar types 1 and 4 always get class 0, whatever the polygon direction.
        If barType = 1 Or barType = 4 Then
            torioValue = 0
        End If

        ' First pass, over TeiSolid2 entries 1 to TeiBlock2N. A solid here is added only when it
        ' touches an existing block, so with Nblock = 0 this loop adds nothing.
        For solid As Integer = 1 To JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiBlock2N
            Dim p1, p2, p3 As Point3D
            ' PointNum = -1 marks a three-point solid whose rotation comes from PointFlag.
            If JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).PointNum = -1 Then
                angle = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).PointFlag
                ' A near-zero PointFlag becomes 90 here (the TeiSolid1 pass uses -90), so this
                ' branch never leaves angle at 0. The value 0 then stays reserved for straight
                ' solids.
                If Math.Abs(angle) < 0.00001 Then
                    angle = 90
                End If
                ' p1, p2 and p3 are Points(1), (2) and (3) in that order, which is the same start,
                ' end and mid order used when such a solid is stored as a block.
                p1 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).z
                }
                p2 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).z
                }
                p3 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).z
                }
            Else
                ' Any other PointNum gives a straight solid from Points(1) to Points(PointNum),
                ' with angle 0.
                angle = 0.0#
                p1 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).z
                }
                ' PointNum is used directly as an index into Points, so it must be a valid slot of
                ' that array.
                Dim pointNum As Integer = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).PointNum
                p2 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(pointNum).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(pointNum).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(pointNum).z
                }
                ' An empty mid point, the same as the one stored for straight blocks, so a stored
                ' block is evaluated the same way the solid was.
                p3 = New Point3D
            End If
            ' Turns the solid's angle and points into the two endpoints that are matched against
            ' every block.
            RotatePointAboutAxis(angle, p1, p2, p3, startX, startY, startZ, endX, endY, endZ)

            ' Forward scan, so the first touching block wins. Each branch ends with Exit For, so
            ' only one block is added per solid, and the bound being read once at loop start does
            ' no harm.
            For blockIndex As Integer = 1 To elements(elementIndex).Nblock
                ' Arguments go as angle, start, end, mid, matching how blocks are stored, so this
                ' reproduces the endpoints the block had when it was added.
                RotatePointAboutAxis(elements(elementIndex).Angles(blockIndex), elements(elementIndex).StartPoints(blockIndex), elements(elementIndex).EndPoints(blockIndex), elements(elementIndex).MidPoints(blockIndex), blockStartX, blockStartY, blockStartZ, blockEndX, blockEndY, blockEndZ)
                ' Only in this pass, and only for arc blocks of detail BzType 1 or 4, the
                ' recomputed block start and end are exchanged before matching. This changes which
                ' branch below fires for such blocks.
                If elements(elementIndex).Angles(blockIndex) <> 0 And (JobData.DetailArray(detailIndex).BzType = 1 Or JobData.DetailArray(detailIndex).BzType = 4) Then
                    SwapValue(blockStartX, blockEndX)
                    SwapValue(blockStartY, blockEndY)
                    SwapValue(blockStartZ, blockEndZ)
                End If
                ' The block's start meets either end of the solid, so the new block is inserted at
                ' blockIndex, directly before the matched block.
                If PointPointDist3D(blockStartX, blockStartY, blockStartZ, startX, startY, startZ) < 0.00001 Or PointPointDist3D(blockStartX, blockStartY, blockStartZ, endX, endY, endZ) < 0.00001 Then
                    ' Adds one slot to each of the eleven parallel arrays, which keep index
                    ' 0..Nblock. They must always have equal length. A new per-block array would
                    ' need adding at each of the four growth sites and each of the two shift
                    ' loops.
                    elements(elementIndex).Nblock = elements(elementIndex).Nblock + 1
                    ReDim Preserve elements(elementIndex).StartPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).EndPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).MidPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Fugo(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Angles(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).TORIX(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).TORIY(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).ToriZ(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Torio(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).End1(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).End2(elements(elementIndex).Nblock)

                    Dim pos As Integer = 0
                    ' Moves blocks blockIndex..Nblock-1 up by one, working from the top so nothing
                    ' is overwritten before it is copied. For example, with Nblock now 4 and
                    ' blockIndex 2, slot 3 is copied to 4, then slot 2 to 3, which frees slot 2.
                    For shift As Integer = elements(elementIndex).Nblock To blockIndex + 1 Step -1
                        pos = shift - 1
                        ' Each point is rebuilt from the x, y and z of the slot below, not
                        ' assigned as a whole.
                        elements(elementIndex).StartPoints(shift) = New Point3D With {
                            .x = elements(elementIndex).StartPoints(pos).x,
                            .y = elements(elementIndex).StartPoints(pos).y,
                            .z = elements(elementIndex).StartPoints(pos).z
                        }
                        elements(elementIndex).EndPoints(shift) = New Point3D With {
                            .x = elements(elementIndex).EndPoints(pos).x,
                            .y = elements(elementIndex).EndPoints(pos).y,
                            .z = elements(elementIndex).EndPoints(pos).z
                        }
                        elements(elementIndex).MidPoints(shift) = New Point3D With {
                            .x = elements(elementIndex).MidPoints(pos).x,
                            .y = elements(elementIndex).MidPoints(pos).y,
                            .z = elements(elementIndex).MidPoints(pos).z
                        }
                        ' Every scalar per-block array is moved in step with the points, so a
                        ' block's attributes stay with its geometry.
                        elements(elementIndex).Fugo(shift) = elements(elementIndex).Fugo(pos)
                        elements(elementIndex).Angles(shift) = elements(elementIndex).Angles(pos)
                        elements(elementIndex).TORIX(shift) = elements(elementIndex).TORIX(pos)
                        elements(elementIndex).TORIY(shift) = elements(elementIndex).TORIY(pos)
                        elements(elementIndex).ToriZ(shift) = elements(elementIndex).ToriZ(pos)
                        elements(elementIndex).Torio(shift) = elements(elementIndex).Torio(pos)
                        elements(elementIndex).End1(shift) = elements(elementIndex).End1(pos)
                        elements(elementIndex).End2(shift) = elements(elementIndex).End2(pos)
                    Next shift

                    ' The freed slot receives the new solid.
                    pos = blockIndex
                    If angle <> 0 Then
                        elements(elementIndex).StartPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).z
                        }
                        elements(elementIndex).MidPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).z
                        }
                        elements(elementIndex).EndPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).z
                        }
                    Else
                        ' The new block sits before the matched one, so its end must be the shared
                        ' point. If the shared point is the solid's start, the solid is stored
                        ' reversed, from Points(2) to Points(1); otherwise it is stored from
                        ' Points(1) to Points(2).
                        If PointPointDist3D(blockStartX, blockStartY, blockStartZ, startX, startY, startZ) < 0.00001 Then
                            firstIndex = 2
                            secondIndex = 1
                        Else
                            firstIndex = 1
                            secondIndex = 2
                        End If
                        elements(elementIndex).StartPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(firstIndex).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(firstIndex).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(firstIndex).z
                        }
                        elements(elementIndex).EndPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(secondIndex).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(secondIndex).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(secondIndex).z
                        }
                        ' Straight blocks carry an empty mid point.
                        elements(elementIndex).MidPoints(pos) = New Point3D
                    End If
                    ' The remaining attributes come from the detail record and the direction
                    ' class, and are the same for every block added in this call.
                    elements(elementIndex).Angles(pos) = angle
                    elements(elementIndex).Fugo(pos) = JobData.DetailArray(detailIndex).Fugo
                    elements(elementIndex).TORIX(pos) = JobData.DetailArray(detailIndex).StartX
                    elements(elementIndex).TORIY(pos) = JobData.DetailArray(detailIndex).StartY
                    elements(elementIndex).ToriZ(pos) = JobData.DetailArray(detailIndex).STZ
                    elements(elementIndex).Torio(pos) = torioValue
                    ' End1 and End2 are set to 0 only as placeholders; the final loop rewrites
                    ' them for every block.
                    elements(elementIndex).End1(pos) = 0
                    elements(elementIndex).End2(pos) = 0
                    ' Stops the scan, since the solid is now placed.
                    Exit For
                ElseIf PointPointDist3D(blockEndX, blockEndY, blockEndZ, startX, startY, startZ) < 0.00001 Or PointPointDist3D(blockEndX, blockEndY, blockEndZ, endX, endY, endZ) < 0.00001 Then
                    ' Same growth of all eleven arrays, but with no shift because the new slot is
                    ' the last one.
                    elements(elementIndex).Nblock = elements(elementIndex).Nblock + 1
                    ReDim Preserve elements(elementIndex).StartPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).EndPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).MidPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Fugo(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Angles(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).TORIX(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).TORIY(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).ToriZ(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Torio(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).End1(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).End2(elements(elementIndex).Nblock)
                    ' Arc solids keep the Points(1), (3), (2) start, mid and end order.
                    If angle <> 0 Then
                        elements(elementIndex).StartPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(1).z
                        }
                        elements(elementIndex).MidPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(3).z
                        }
                        elements(elementIndex).EndPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(2).z
                        }
                    Else
                        ' The appended block starts from the shared point. If that point is the
                        ' solid's start, Points(1) to Points(2) is kept; otherwise the solid is
                        ' stored reversed.
                        If PointPointDist3D(blockEndX, blockEndY, blockEndZ, startX, startY, startZ) < 0.00001 Then
                            firstIndex = 1
                            secondIndex = 2
                        Else
                            firstIndex = 2
                            secondIndex = 1
                        End If
                        elements(elementIndex).StartPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(firstIndex).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(firstIndex).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(firstIndex).z
                        }
                        elements(elementIndex).EndPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(secondIndex).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(secondIndex).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid2(solid).Points(secondIndex).z
                        }
                        ' Empty mid point, as for every straight block.
                        elements(elementIndex).MidPoints(elements(elementIndex).Nblock) = New Point3D
                    End If
                    ' Same detail attributes and direction class as in the insertion branch, with
                    ' End flags left for the final pass.
                    elements(elementIndex).Angles(elements(elementIndex).Nblock) = angle
                    elements(elementIndex).Fugo(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).Fugo
                    elements(elementIndex).TORIX(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).StartX
                    elements(elementIndex).TORIY(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).StartY
                    elements(elementIndex).ToriZ(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).STZ
                    elements(elementIndex).Torio(elements(elementIndex).Nblock) = torioValue
                    elements(elementIndex).End1(elements(elementIndex).Nblock) = 0
                    elements(elementIndex).End2(elements(elementIndex).Nblock) = 0
                    ' One placement per solid, as in the insertion branch.
                    Exit For
                End If
            Next blockIndex
        Next solid
        ' Second pass, over TeiSolid1 entries 1 to TeiBlock1N. Unlike the first pass, every solid
        ' here ends up in the chain, either matched or appended.
        For solid As Integer = 1 To JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiBlock1N
            Dim p1, p2, p3 As Point3D
            If JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).PointNum = -1 Then
                angle = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).PointFlag
                If Math.Abs(angle) < 0.00001 Then
                    ' A near-zero PointFlag defaults to -90 here, so angle is still never 0 on the
                    ' three-point branch.
                    angle = -90
                End If
                p1 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).z
                }
                p2 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).z
                }
                p3 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).z
                }
            Else
                ' Straight solid from Points(1) to Points(PointNum), as in the first pass.
                angle = 0.0#
                p1 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).z
                }
                Dim pointNum As Integer = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).PointNum
                p2 = New Point3D With {
                    .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(pointNum).x,
                    .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(pointNum).y,
                    .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(pointNum).z
                }
                p3 = New Point3D
            End If
            ' Endpoints of this solid, compared against blocks that now include those added by the
            ' first pass.
            RotatePointAboutAxis(angle, p1, p2, p3, startX, startY, startZ, endX, endY, endZ)

            Dim placed As Boolean = False

            ' Backward scan, so later blocks take precedence over earlier ones. With Nblock = 0
            ' the loop does not run and the solid is appended.
            For blockIndex As Integer = elements(elementIndex).Nblock To 1 Step -1
                ' No start/end exchange is applied in this pass, whatever the detail's BzType.
                RotatePointAboutAxis(elements(elementIndex).Angles(blockIndex), elements(elementIndex).StartPoints(blockIndex), elements(elementIndex).EndPoints(blockIndex), elements(elementIndex).MidPoints(blockIndex), blockStartX, blockStartY, blockStartZ, blockEndX, blockEndY, blockEndZ)
                ' matchKind is 0 for no contact, 1 to insert at blockIndex, and 2 to append.
                ' matchEnd records which end of the solid made contact (1 start, 2 end), with the
                ' meaning reversed for contact at the end of an inner block.
                Dim matchKind, matchEnd As Integer
                matchKind = 0
                matchEnd = 0
                ' Contact at the block's start gives an insertion before this block.
                If PointPointDist3D(blockStartX, blockStartY, blockStartZ, startX, startY, startZ) < 0.00001 Or PointPointDist3D(blockStartX, blockStartY, blockStartZ, endX, endY, endZ) < 0.00001 Then
                    matchKind = 1
                    ' The solid's start is tested first, so if both solid ends lie on the block
                    ' start, matchEnd is 1.
                    If PointPointDist3D(blockStartX, blockStartY, blockStartZ, startX, startY, startZ) < 0.00001 Then
                        matchEnd = 1
                    ElseIf PointPointDist3D(blockStartX, blockStartY, blockStartZ, endX, endY, endZ) < 0.00001 Then
                        matchEnd = 2
                    End If
                End If
                ' This test runs after the start test and overrides its result when both hold.
                If PointPointDist3D(blockEndX, blockEndY, blockEndZ, startX, startY, startZ) < 0.00001 Or PointPointDist3D(blockEndX, blockEndY, blockEndZ, endX, endY, endZ) < 0.00001 Then
                    ' Contact at the end of the last block gives an append. For example, with
                    ' Nblock = 3 and block 3's end meeting the solid, the solid becomes block 4.
                    If blockIndex = elements(elementIndex).Nblock Then
                        matchKind = 2
                        If PointPointDist3D(blockEndX, blockEndY, blockEndZ, startX, startY, startZ) < 0.00001 Then
                            matchEnd = 1
                        ElseIf PointPointDist3D(blockEndX, blockEndY, blockEndZ, endX, endY, endZ) < 0.00001 Then
                            matchEnd = 2
                        End If
                    Else
                        matchKind = 1
                        If PointPointDist3D(blockEndX, blockEndY, blockEndZ, startX, startY, startZ) < 0.00001 Then
                            matchEnd = 2
                        ElseIf PointPointDist3D(blockEndX, blockEndY, blockEndZ, endX, endY, endZ) < 0.00001 Then
                            matchEnd = 1
                        End If
                    End If
                End If
                ' Insertion at blockIndex with the same grow-and-shift steps as the first pass.
                If matchKind = 1 Then
                    elements(elementIndex).Nblock = elements(elementIndex).Nblock + 1
                    ReDim Preserve elements(elementIndex).StartPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).EndPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).MidPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Fugo(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Angles(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).TORIX(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).TORIY(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).ToriZ(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Torio(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).End1(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).End2(elements(elementIndex).Nblock)

                    Dim pos As Integer = 0
                    For shift As Integer = elements(elementIndex).Nblock To blockIndex + 1 Step -1
                        pos = shift - 1
                        elements(elementIndex).StartPoints(shift) = New Point3D With {
                            .x = elements(elementIndex).StartPoints(pos).x,
                            .y = elements(elementIndex).StartPoints(pos).y,
                            .z = elements(elementIndex).StartPoints(pos).z
                        }
                        elements(elementIndex).EndPoints(shift) = New Point3D With {
                            .x = elements(elementIndex).EndPoints(pos).x,
                            .y = elements(elementIndex).EndPoints(pos).y,
                            .z = elements(elementIndex).EndPoints(pos).z
                        }
                        elements(elementIndex).MidPoints(shift) = New Point3D With {
                            .x = elements(elementIndex).MidPoints(pos).x,
                            .y = elements(elementIndex).MidPoints(pos).y,
                            .z = elements(elementIndex).MidPoints(pos).z
                        }
                        elements(elementIndex).Fugo(shift) = elements(elementIndex).Fugo(pos)
                        elements(elementIndex).Angles(shift) = elements(elementIndex).Angles(pos)
                        elements(elementIndex).TORIX(shift) = elements(elementIndex).TORIX(pos)
                        elements(elementIndex).TORIY(shift) = elements(elementIndex).TORIY(pos)
                        elements(elementIndex).ToriZ(shift) = elements(elementIndex).ToriZ(pos)
                        elements(elementIndex).Torio(shift) = elements(elementIndex).Torio(pos)
                        elements(elementIndex).End1(shift) = elements(elementIndex).End1(pos)
                        elements(elementIndex).End2(shift) = elements(elementIndex).End2(pos)
                    Next shift

                    pos = blockIndex
                    ' Arc solids keep the Points(1), (3), (2) order.
                    If Math.Abs(angle) > 0.00001 Then
                        elements(elementIndex).StartPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).z
                        }
                        elements(elementIndex).MidPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).z
                        }
                        elements(elementIndex).EndPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).z
                        }
                    Else
                        ' matchKind being set guarantees matchEnd is 1 or 2, so both indices are
                        ' always assigned here. A value of 1 stores Points(2) to Points(1); a
                        ' value of 2 stores Points(1) to Points(2).
                        If matchEnd = 1 Then
                            firstIndex = 2
                            secondIndex = 1
                        ElseIf matchEnd = 2 Then
                            firstIndex = 1
                            secondIndex = 2
                        End If
                        elements(elementIndex).StartPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).z
                        }
                        elements(elementIndex).EndPoints(pos) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).z
                        }
                        elements(elementIndex).MidPoints(pos) = New Point3D
                    End If
                    ' Detail attributes and direction class, with End flags left for the final
                    ' pass.
                    elements(elementIndex).Angles(pos) = angle
                    elements(elementIndex).Fugo(pos) = JobData.DetailArray(detailIndex).Fugo
                    elements(elementIndex).TORIX(pos) = JobData.DetailArray(detailIndex).StartX
                    elements(elementIndex).TORIY(pos) = JobData.DetailArray(detailIndex).StartY
                    elements(elementIndex).ToriZ(pos) = JobData.DetailArray(detailIndex).STZ
                    elements(elementIndex).Torio(pos) = torioValue
                    elements(elementIndex).End1(pos) = 0
                    elements(elementIndex).End2(pos) = 0

                    placed = True
                    Exit For
                ElseIf matchKind = 2 Then
                    elements(elementIndex).Nblock = elements(elementIndex).Nblock + 1
                    ReDim Preserve elements(elementIndex).StartPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).EndPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).MidPoints(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Fugo(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Angles(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).TORIX(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).TORIY(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).ToriZ(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).Torio(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).End1(elements(elementIndex).Nblock)
                    ReDim Preserve elements(elementIndex).End2(elements(elementIndex).Nblock)

                    If Math.Abs(angle) > 0.00001 Then
                        elements(elementIndex).StartPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).z
                        }
                        elements(elementIndex).MidPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).z
                        }
                        elements(elementIndex).EndPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).z
                        }
                    Else
                        ' Here the appended block must begin at the shared point. A value of 1
                        ' stores Points(1) to Points(2); a value of 2 stores the reverse.
                        If matchEnd = 1 Then
                            firstIndex = 1
                            secondIndex = 2
                        ElseIf matchEnd = 2 Then
                            firstIndex = 2
                            secondIndex = 1
                        End If
                        elements(elementIndex).StartPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).z
                        }
                        elements(elementIndex).EndPoints(elements(elementIndex).Nblock) = New Point3D With {
                            .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).x,
                            .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).y,
                            .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).z
                        }
                        elements(elementIndex).MidPoints(elements(elementIndex).Nblock) = New Point3D
                    End If
                    elements(elementIndex).Angles(elements(elementIndex).Nblock) = angle
                    elements(elementIndex).Fugo(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).Fugo
                    elements(elementIndex).TORIX(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).StartX
                    elements(elementIndex).TORIY(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).StartY
                    elements(elementIndex).ToriZ(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).STZ
                    elements(elementIndex).Torio(elements(elementIndex).Nblock) = torioValue
                    elements(elementIndex).End1(elements(elementIndex).Nblock) = 0
                    elements(elementIndex).End2(elements(elementIndex).Nblock) = 0
                    ' Marks the solid as placed.
                    placed = True
                    Exit For
                End If
            Next blockIndex
            ' No contact with any block: the solid is appended in its own order, Points(1) to
            ' Points(2), or as the arc triple.
            If placed = False Then
                elements(elementIndex).Nblock = elements(elementIndex).Nblock + 1
                ReDim Preserve elements(elementIndex).StartPoints(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).EndPoints(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).MidPoints(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).Fugo(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).Angles(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).TORIX(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).TORIY(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).ToriZ(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).Torio(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).End1(elements(elementIndex).Nblock)
                ReDim Preserve elements(elementIndex).End2(elements(elementIndex).Nblock)

                If Math.Abs(angle) > 0.00001 Then
                    elements(elementIndex).StartPoints(elements(elementIndex).Nblock) = New Point3D With {
                        .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).x,
                        .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).y,
                        .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(1).z
                    }
                    elements(elementIndex).MidPoints(elements(elementIndex).Nblock) = New Point3D With {
                        .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).x,
                        .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).y,
                        .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(3).z
                    }
                    elements(elementIndex).EndPoints(elements(elementIndex).Nblock) = New Point3D With {
                        .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).x,
                        .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).y,
                        .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(2).z
                    }
                Else
                    ' Fixed orientation, since there is no shared point to line up with.
                    firstIndex = 1
                    secondIndex = 2
                    elements(elementIndex).StartPoints(elements(elementIndex).Nblock) = New Point3D With {
                        .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).x,
                        .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).y,
                        .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(firstIndex).z
                    }
                    elements(elementIndex).EndPoints(elements(elementIndex).Nblock) = New Point3D With {
                        .x = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).x,
                        .y = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).y,
                        .z = JobData.DetailArray(detailIndex).Shukins(shukinIndex).TeiSolid1(solid).Points(secondIndex).z
                    }
                    elements(elementIndex).MidPoints(elements(elementIndex).Nblock) = New Point3D
                End If
                ' Same attributes as the matched branches, so appended and matched blocks differ
                ' only in position and orientation.
                elements(elementIndex).Angles(elements(elementIndex).Nblock) = angle
                elements(elementIndex).Fugo(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).Fugo
                elements(elementIndex).TORIX(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).StartX
                elements(elementIndex).TORIY(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).StartY
                elements(elementIndex).ToriZ(elements(elementIndex).Nblock) = JobData.DetailArray(detailIndex).STZ
                elements(elementIndex).Torio(elements(elementIndex).Nblock) = torioValue
                elements(elementIndex).End1(elements(elementIndex).Nblock) = 0
                elements(elementIndex).End2(elements(elementIndex).Nblock) = 0
            End If
        Next solid

        ' Rewrites End1/End2 for every block from its position alone. With Nblock = 3 the pairs
        ' are (0,1), (1,1), (1,0). With Nblock = 1, the first test wins and the single block gets
        ' (0,1). With Nblock = 0 the loop does not run.
        For blockIndex As Integer = 1 To elements(elementIndex).Nblock
            If blockIndex = 1 Then
                elements(elementIndex).End1(blockIndex) = 0
                elements(elementIndex).End2(blockIndex) = 1
            ElseIf blockIndex = elements(elementIndex).Nblock Then
                elements(elementIndex).End1(blockIndex) = 1
                elements(elementIndex).End2(blockIndex) = 0
            Else
                elements(elementIndex).End1(blockIndex) = 1
                elements(elementIndex).End2(blockIndex) = 1
            End If
        Next blockIndex
    End Sub

End Module
End Namespace
