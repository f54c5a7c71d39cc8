' Builds a coordinate table from three parallel source arrays of X, Y and Z values. In the source,
' each included part is a block of rows whose height depends on its pattern code: part 0 uses TPat
' and parts 1 and 2 use BPat. A first pass decides which parts are included, sizes their blocks
' and finds the widest point count, so the output arrays can be allocated. A second pass walks the
' same blocks in the same order and fills one output row per included part. Depending on the
' pattern, a row is either copied straight from the block or has points moved onto planes built
' with CalcMartinNewell and cut with CalcCrossLinePlane. Both passes must move the source offset
' and step it back in the same way, and LastPartSize gives the step-back size to both.
Namespace App.Geometry
Partial Friend Class PolygonBuilder2

    ''' <summary>
    ''' The outputs are ByRef and are only reallocated when the first dimension of the source has an
    ''' upper bound other than 0; otherwise the caller's arrays are left as passed. In each output
    ''' row, column 0 holds the block's leading X value and the part number (in Y). Columns 1–4 hold
    ''' four points for side 0 and columns 5–8 hold four points for side 1, addressed as col + 4 *
    ''' side throughout.
    ''' </summary>
    Friend Shared Sub BuildCoordinateTable(ByVal srcX As Double(,), ByVal srcY As Double(,), ByVal srcZ As Double(,), _
                  ByRef outX As Double(,), ByRef outY As Double(,), ByRef outZ As Double(,))
        ' The t*, l*, lx*, ly* and c* groups hold plane coefficients (A, B, C, D) from
        ' CalcMartinNewell and hit points from CalcCrossLinePlane, for the T, L, LX, LY and C
        ' patterns respectively.
        Dim cnt%, markVal1#, markVal2#, markVal3#, markVal4#, _
            tPlaneA#, tPlaneB#, tPlaneC#, tPlaneD#, tHitX#, tHitY#, tHitZ#, _
            lPlaneA#, lPlaneB#, lPlaneC#, lPlaneD#, lEndA#, lEndB#, lEndC#, lEndD#, _
            lSideA#, lSideB#, lSideC#, lSideD#, lHitX#, lHitY#, lHitZ#, _
            lxPlaneA#, lxPlaneB#, lxPlaneC#, lxPlaneD#, lxHitX#, lxHitY#, lxHitZ#, _
            lyPlaneA#, lyPlaneB#, lyPlaneC#, lyPlaneD#, lyHitX#, lyHitY#, lyHitZ#, _
            cPlaneA#, cPlaneB#, cPlaneC#, cPlaneD#, cHitX#, cHitY#, cHitZ#, _
            colA%, colB%, colC%
        ' partSize holds the row count of each part's source block and stays 0 for an excluded
        ' part. partKind selects which pattern and shapes the fill pass reads: 0 for TPat and
        ' TX/TY, 1 for BPat and BX/BY.
        Dim partSize%(), partKind%(), rowNo%, maxCol%, ofs%, total%, colCount%, part%
        Dim pat$, xKei$, yKei$, mark1$, mark2$
        Dim side%, col%, edge%, idxA%, idxB%, srcIdx%, baseIdx%, trimIdx%, cutIdx%, dstIdx%, ret%, _
            ofs4%, idxP%, idxQ%, idxR%, idxS%, face%
        Dim swap As Boolean, fullLen#, cutLen#

        pat = ""
        xKei = ""
        yKei = ""
        ' A source that has only row 0 produces no table.
        If UBound(srcX, 1) <> 0 Then
            ' ReDim zero-fills both arrays, so a part skipped with Continue For keeps size 0 and
            ' the fill pass ignores it.
            ReDim partSize(2)
            ReDim partKind(2)
            rowNo = 0
            maxCol = 0
            ofs = 0
            total = 0

            ' The sizing pass reads only the configuration and the first column of each block's
            ' first row; it touches no coordinates.
            For part = 0 To 2
                Select Case part
                    Case 0
                        pat = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TPat)
                        partKind(part) = 0
                    Case 1
                        pat = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BPat)
                        partKind(part) = 1
                        ' Part 1 is included only when the joint flag is nonzero and, if base
                        ' plate settings exist, the joint position is above ANKSB.
                        If GarroLor.FileFormat.ColumnCoreHatch.Joint.Flag = 0 Then
                            Continue For
                        End If
                        If GarroLor.FileFormat.BasePlateSettings IsNot Nothing AndAlso GarroLor.FileFormat.ColumnCoreHatch.Joint.Pos <= GarroLor.FileFormat.BasePlateSettings.ANKSB Then
                            Continue For
                        End If
                    Case 2
                        pat = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BPat)
                        partKind(part) = 1
                        ' Part 2 needs base plate settings with a nonzero ANKSB. It reuses BPat,
                        ' so when parts 1 and 2 are both included their blocks have the same
                        ' height.
                        If GarroLor.FileFormat.BasePlateSettings Is Nothing OrElse GarroLor.FileFormat.BasePlateSettings.ANKSB = 0 Then
                            Continue For
                        End If
                End Select
                ' Rows per block by pattern. A pattern outside these cases leaves cnt at its
                ' previous value, which is 0 if no earlier part set it.
                Select Case pat
                    Case "H"
                        cnt = 3
                    Case "LX", "LY"
                        cnt = 4
                    Case "B"
                        cnt = 4
                    Case "P"
                        cnt = 2
                    Case "T", "L"
                        cnt = 5
                    Case "C"
                        cnt = 7
                End Select
                If (part = 1) And (total + cnt > UBound(srcX, 1)) Then
                    pat = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BPat)
                    partKind(part) = 1
                    Select Case pat
                        Case "H"
                            cnt = 3
                        Case "LX", "LY"
                            cnt = 4
                        Case "B"
                            cnt = 4
                        Case "P"
                            cnt = 2
                        Case "T", "L"
                            cnt = 5
                        Case "C"
                            cnt = 7
                    End Select
                End If
                ' Each included part adds one output row (rowNo) and adds its block height to
                ' total.
                partSize(part) = cnt
                total = total + cnt
                rowNo = rowNo + 1
                ' If ofs has reached the last source row, step back by the previous included part's
                ' size so this part reads the previous block again. Keep this identical to the
                ' step-back in the fill loop.
                If ofs >= srcX.GetUpperBound(0) Then
                    ofs = ofs - LastPartSize(partSize, part)
                End If
                ' The first column of the block's first row gives this part's point count, and -1
                ' is read as 4. The largest count over all parts sets the output width; for
                ' example, counts 8 and -1 give maxCol 8.
                colCount = CInt(srcX(ofs + 1, 0))
                If colCount = -1 Then
                    colCount = 4
                End If
                If maxCol < colCount Then
                    maxCol = colCount
                End If
                ' Worked example: TPat is "T" (5 rows), part 1 is excluded, part 2 uses BPat "H"
                ' (3 rows), and the source's upper bound is 5. Part 0 reads row 1 and moves ofs to
                ' 5. At part 2, ofs >= 5, so LastPartSize returns 5 and ofs drops to 0. Row 1 is
                ' then read again and ofs ends at 3.
                ofs = ofs + partSize(part)
            Next
            ' The arrays are fresh and zero-filled. Row 0 is left unused because cnt starts
            ' writing at row 1, so rowNo rows give one row per included part.
            ReDim outX(rowNo, maxCol)
            ReDim outY(rowNo, maxCol)
            ReDim outZ(rowNo, maxCol)
            ' Second pass: cnt becomes the output row number, and ofs is rebuilt from 0 so that
            ' each part reads the same block the sizing pass used.
            cnt = 0
            ofs = 0
            part = 0
            Do
                ' An excluded part (size 0) takes no output row and does not move ofs.
                If partSize(part) <> 0 Then
                    Select Case partKind(part)
                        Case 0
                            pat = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TPat)
                            xKei = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TXShape.KEI)
                            yKei = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.TYShape.KEI)
                        Case 1
                            pat = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BPat)
                            xKei = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BXShape.KEI)
                            yKei = SCLib4.RemoveSpaces(GarroLor.FileFormat.ColumnCoreSettings.BYShape.KEI)
                    End Select
                    ' Rows are numbered from 1 in part order, matching the count the sizing pass
                    ' made in rowNo.
                    cnt = cnt + 1
                    ' Same step-back as in the sizing loop, so this pass reads the same source
                    ' block for each part as the pass that sized the table. Changing either copy
                    ' alone misaligns parts and rows. At part 0 ofs is 0 and the upper bound is
                    ' above 0, so the step-back is only reached from part 1 on.
                    If ofs >= srcX.GetUpperBound(0) Then
                        ofs = ofs - LastPartSize(partSize, part)
                    End If
                    ' Column 0 carries the block's leading X value, which the sizing pass read as
                    ' the point count. Y column 0 records which of parts 0–2 produced the row, so
                    ' the row's origin stays known when parts are excluded.
                    outX(cnt, 0) = srcX(ofs + 1, 0)
                    outY(cnt, 0) = part
                    ' mark1 and mark2 are set to "C" before GetSignMarks is called; the pattern
                    ' branches below only ever test them for "-".
                    mark1 = "C"
                    mark2 = "C"
                    GetSignMarks(part, markVal1, mark1, markVal2, markVal3, mark2, markVal4)
                    Select Case pat

                        ' H and B copy the block unchanged: for each side, points 1 and 2 come
                        ' from the block's first row and points 3 and 4 from its second. For
                        ' example, side 1 point 3 is srcX(ofs + 2, 7).
                        Case "H", "B"
                            side = 0
                            Do
                                col = 1
                                Do
                                    If col < 3 Then
                                        rowNo = 1 + ofs
                                    Else
                                        rowNo = 2 + ofs
                                    End If
                                    outX(cnt, col + 4 * side) = srcX(rowNo, col + 4 * side)
                                    outY(cnt, col + 4 * side) = srcY(rowNo, col + 4 * side)
                                    outZ(cnt, col + 4 * side) = srcZ(rowNo, col + 4 * side)
                                    col += 1
                                Loop Until col >= 5
                                side += 1
                            Loop Until side >= 2
                        ' P copies only columns 0–4 of the block's first row, so the side 1
                        ' columns stay zero.
                        Case "P"
                            col = 0
                            Do
                                outX(cnt, col) = srcX(1 + ofs, col)
                                outY(cnt, col) = srcY(1 + ofs, col)
                                outZ(cnt, col) = srcZ(1 + ofs, col)
                                col += 1
                            Loop Until col >= 5
                        ' T starts from the same copy as H, then trims two points of each side
                        ' onto a plane. swap is set when an X shape code in the set H, BH, HY, SH
                        ' meets mark2 "-", or when a Y shape code in that set meets mark1 "-".
                        Case "T"
                            swap = False
                            If (xKei = "H") OrElse (xKei = "BH") OrElse (xKei = "HY") OrElse (xKei = "SH") Then
                                If mark2 = "-" Then
                                    swap = True
                                End If
                            End If
                            If (yKei = "H") OrElse (yKei = "BH") OrElse (yKei = "HY") OrElse (yKei = "SH") Then
                                If mark1 = "-" Then
                                    swap = True
                                End If
                            End If
                            ' The plane comes from row ofs + 4, through the points at columns 3, 4
                            ' and 8. It is computed once and used for both sides.
                            Call GarroLor.CoordTool.CalcMartinNewell(srcX(4 + ofs, 3), srcY(4 + ofs, 3), srcZ(4 + ofs, 3), srcX(4 + ofs, 4), srcY(4 + ofs, 4), srcZ(4 + ofs, 4), _
                             srcX(4 + ofs, 8), srcY(4 + ofs, 8), srcZ(4 + ofs, 8), tPlaneA, tPlaneB, tPlaneC, tPlaneD)
                            side = 0
                            Do
                                col = 1
                                Do
                                    If col < 3 Then
                                        rowNo = 1 + ofs
                                    Else
                                        rowNo = 2 + ofs
                                    End If
                                    outX(cnt, col + 4 * side) = srcX(rowNo, col + 4 * side)
                                    outY(cnt, col + 4 * side) = srcY(rowNo, col + 4 * side)
                                    outZ(cnt, col + 4 * side) = srcZ(rowNo, col + 4 * side)
                                    col += 1
                                Loop Until col >= 5
                                ' Edges 1 and 3 pair points (1, 2) and (3, 4) of the side. On a
                                ' hit, edge 1 writes into idxB and edge 3 writes into idxA, so
                                ' unswapped, points 2 and 3 move onto the plane. With swap, the
                                ' indexes go through SwapValue first, which decides which end is
                                ' replaced. For side 1 unswapped, edge 1 spans columns 5 and 6 and
                                ' replaces column 6.
                                edge = 1
                                Do
                                    idxA = edge + 4 * side
                                    idxB = edge + 1 + 4 * side
                                    If swap = True Then
                                        Call GarroLor.CoordTool.SwapValue(idxA, idxB)
                                    End If
                                    ' A return of -1 means no intersection, and the copied point
                                    ' is then kept.
                                    If GarroLor.CoordTool.CalcCrossLinePlane(outX(cnt, idxA), outY(cnt, idxA), outZ(cnt, idxA), outX(cnt, idxB), outY(cnt, idxB), outZ(cnt, idxB), tPlaneA, tPlaneB, tPlaneC, tPlaneD, _
                                     tHitX, tHitY, tHitZ) <> -1 Then
                                        Select Case edge
                                            Case 1
                                                outX(cnt, idxB) = tHitX
                                                outY(cnt, idxB) = tHitY
                                                outZ(cnt, idxB) = tHitZ
                                            Case 3
                                                outX(cnt, idxA) = tHitX
                                                outY(cnt, idxA) = tHitY
                                                outZ(cnt, idxA) = tHitZ
                                        End Select
                                    End If
                                    edge += 2
                                Loop Until edge > 3
                                side += 1
                            Loop Until side >= 2
                        ' L builds three planes from the block's fourth row: lPlane from columns
                        ' 3, 4, 8 (as in T), lEnd from columns 4, 1, 5, and lSide from columns 3,
                        ' 2, 6. All three are built from side 0 columns but are applied to both
                        ' sides.
                        Case "L"
                            Call GarroLor.CoordTool.CalcMartinNewell(srcX(4 + ofs, 3), srcY(4 + ofs, 3), srcZ(4 + ofs, 3), srcX(4 + ofs, 4), srcY(4 + ofs, 4), srcZ(4 + ofs, 4), _
                             srcX(4 + ofs, 8), srcY(4 + ofs, 8), srcZ(4 + ofs, 8), lPlaneA, lPlaneB, lPlaneC, lPlaneD)
                            Call GarroLor.CoordTool.CalcMartinNewell(srcX(4 + ofs, 4), srcY(4 + ofs, 4), srcZ(4 + ofs, 4), srcX(4 + ofs, 1), srcY(4 + ofs, 1), srcZ(4 + ofs, 1), _
                             srcX(4 + ofs, 5), srcY(4 + ofs, 5), srcZ(4 + ofs, 5), lEndA, lEndB, lEndC, lEndD)
                            Call GarroLor.CoordTool.CalcMartinNewell(srcX(4 + ofs, 3), srcY(4 + ofs, 3), srcZ(4 + ofs, 3), srcX(4 + ofs, 2), srcY(4 + ofs, 2), srcZ(4 + ofs, 2), _
                             srcX(4 + ofs, 6), srcY(4 + ofs, 6), srcZ(4 + ofs, 6), lSideA, lSideB, lSideC, lSideD)
                            side = 0
                            Do
                                srcIdx = 0
                                col = 1
                                Do
                                    If col < 3 Then
                                        srcIdx = 1 + ofs
                                    Else
                                        srcIdx = 2 + ofs
                                    End If
                                    outX(cnt, col + 4 * side) = srcX(srcIdx, col + 4 * side)
                                    outY(cnt, col + 4 * side) = srcY(srcIdx, col + 4 * side)
                                    outZ(cnt, col + 4 * side) = srcZ(srcIdx, col + 4 * side)
                                    col += 1
                                Loop Until col >= 5
                                ' The four index sets (srcIdx, baseIdx, trimIdx, cutIdx, dstIdx)
                                ' are (4,3,4,2,1), (3,4,3,1,2), (3,2,1,3,4) and (4,1,2,4,3). With
                                ' an H-type X shape code: both marks "-" picks the first, only
                                ' mark1 the second, only mark2 the third, and neither the fourth.
                                ' Otherwise: both picks the third, only mark2 the fourth, only
                                ' mark1 the first, and neither the second.
                                If (xKei = "H") OrElse (xKei = "BH") OrElse (xKei = "HY") OrElse (xKei = "SH") Then
                                    If mark1 = "-" Then
                                        If mark2 = "-" Then
                                            srcIdx = 4
                                            baseIdx = 3
                                            trimIdx = 4
                                            cutIdx = 2
                                            dstIdx = 1
                                        Else
                                            srcIdx = 3
                                            baseIdx = 4
                                            trimIdx = 3
                                            cutIdx = 1
                                            dstIdx = 2
                                        End If
                                    Else
                                        If mark2 = "-" Then
                                            srcIdx = 3
                                            baseIdx = 2
                                            trimIdx = 1
                                            cutIdx = 3
                                            dstIdx = 4
                                        Else
                                            srcIdx = 4
                                            baseIdx = 1
                                            trimIdx = 2
                                            cutIdx = 4
                                            dstIdx = 3
                                        End If
                                    End If
                                Else
                                    If mark2 = "-" Then
                                        If mark1 = "-" Then
                                            srcIdx = 3
                                            baseIdx = 2
                                            trimIdx = 1
                                            cutIdx = 3
                                            dstIdx = 4
                                        Else
                                            srcIdx = 4
                                            baseIdx = 1
                                            trimIdx = 2
                                            cutIdx = 4
                                            dstIdx = 3
                                        End If
                                    Else
                                        If mark1 = "-" Then
                                            srcIdx = 4
                                            baseIdx = 3
                                            trimIdx = 4
                                            cutIdx = 2
                                            dstIdx = 1
                                        Else
                                            srcIdx = 3
                                            baseIdx = 4
                                            trimIdx = 3
                                            cutIdx = 1
                                            dstIdx = 2
                                        End If
                                    End If
                                End If
                                ' Step 1: extend the line from the base point through the trim
                                ' point until it meets lPlane, and move the trim point there on a
                                ' hit.
                                If GarroLor.CoordTool.CalcCrossLinePlane(outX(cnt, baseIdx + 4 * side), outY(cnt, baseIdx + 4 * side), outZ(cnt, baseIdx + 4 * side), outX(cnt, trimIdx + 4 * side), outY(cnt, trimIdx + 4 * side), outZ(cnt, trimIdx + 4 * side), lPlaneA, lPlaneB, lPlaneC, lPlaneD, _
                                 lHitX, lHitY, lHitZ) <> -1 Then
                                    outX(cnt, trimIdx + 4 * side) = lHitX
                                    outY(cnt, trimIdx + 4 * side) = lHitY
                                    outZ(cnt, trimIdx + 4 * side) = lHitZ
                                End If
                                ' Step 2: the destination point is replaced by the fourth-row
                                ' point at srcIdx on the same side. For example, set (4,3,4,2,1)
                                ' on side 1 copies srcX(ofs + 4, 8) into column 5.
                                outX(cnt, dstIdx + 4 * side) = srcX(4 + ofs, srcIdx + 4 * side)
                                outY(cnt, dstIdx + 4 * side) = srcY(4 + ofs, srcIdx + 4 * side)
                                outZ(cnt, dstIdx + 4 * side) = srcZ(4 + ofs, srcIdx + 4 * side)
                                ' Step 3: ret starts at -1, so the cut point only moves when a
                                ' plane was tried and hit; srcIdx 3 uses lSide and srcIdx 4 uses
                                ' lEnd. Steps 1 and 2 leave the base point unchanged, because in
                                ' every set dstIdx and trimIdx differ from baseIdx.
                                ret = -1
                                If srcIdx = 3 Then
                                    ret = GarroLor.CoordTool.CalcCrossLinePlane(outX(cnt, baseIdx + 4 * side), outY(cnt, baseIdx + 4 * side), outZ(cnt, baseIdx + 4 * side), outX(cnt, cutIdx + 4 * side), outY(cnt, cutIdx + 4 * side), outZ(cnt, cutIdx + 4 * side), lSideA, lSideB, lSideC, lSideD, _
                                    lHitX, lHitY, lHitZ)
                                End If
                                If srcIdx = 4 Then
                                    ret = GarroLor.CoordTool.CalcCrossLinePlane(outX(cnt, baseIdx + 4 * side), outY(cnt, baseIdx + 4 * side), outZ(cnt, baseIdx + 4 * side), outX(cnt, cutIdx + 4 * side), outY(cnt, cutIdx + 4 * side), outZ(cnt, cutIdx + 4 * side), lEndA, lEndB, lEndC, lEndD, _
                                    lHitX, lHitY, lHitZ)
                                End If
                                If ret <> -1 Then
                                    outX(cnt, cutIdx + 4 * side) = lHitX
                                    outY(cnt, cutIdx + 4 * side) = lHitY
                                    outZ(cnt, cutIdx + 4 * side) = lHitZ
                                End If
                                side += 1

                            Loop Until side >= 2
                        ' LX: for each side, points 1 and 3 are plane hits and points 2 and 4 are
                        ' copied source points. The index choice depends only on whether exactly
                        ' one of mark1 and mark2 is "-". If so, P, Q, R are 3, 4, 2 plus the side
                        ' offset and swap is set; otherwise they are 4, 3, 1 and swap is not set.
                        Case "LX"
                            side = 0
                            Do
                                ofs4 = 4 * side
                                swap = False
                                If (mark1 = "-") Then
                                    If (mark2 = "-") Then
                                        idxP = 4 + ofs4
                                        idxQ = 3 + ofs4
                                        idxR = 1 + ofs4
                                        swap = False
                                    Else
                                        idxP = 3 + ofs4
                                        idxQ = 4 + ofs4
                                        idxR = 2 + ofs4
                                        swap = True
                                    End If
                                Else
                                    If (mark2 = "-") Then
                                        idxP = 3 + ofs4
                                        idxQ = 4 + ofs4
                                        idxR = 2 + ofs4
                                        swap = True
                                    Else
                                        idxP = 4 + ofs4
                                        idxQ = 3 + ofs4
                                        idxR = 1 + ofs4
                                        swap = False
                                    End If
                                End If
                                ' The plane comes from the block's first row, columns 3, 4 and 8,
                                ' and cutting the row-3 line from P to Q with it gives point 1. A
                                ' miss leaves point 1 at the zero from ReDim, as with every
                                ' hit-only write in LX, LY and C.
                                Call GarroLor.CoordTool.CalcMartinNewell(srcX(1 + ofs, 3), srcY(1 + ofs, 3), srcZ(1 + ofs, 3), srcX(1 + ofs, 4), srcY(1 + ofs, 4), srcZ(1 + ofs, 4), _
                                 srcX(1 + ofs, 8), srcY(1 + ofs, 8), srcZ(1 + ofs, 8), lxPlaneA, lxPlaneB, lxPlaneC, lxPlaneD)
                                If GarroLor.CoordTool.CalcCrossLinePlane(srcX(3 + ofs, idxP), srcY(3 + ofs, idxP), srcZ(3 + ofs, idxP), _
                                                srcX(3 + ofs, idxQ), srcY(3 + ofs, idxQ), srcZ(3 + ofs, idxQ), _
                                                lxPlaneA, lxPlaneB, lxPlaneC, lxPlaneD, lxHitX, lxHitY, lxHitZ) <> -1 Then
                                    outX(cnt, 1 + ofs4) = lxHitX
                                    outY(cnt, 1 + ofs4) = lxHitY
                                    outZ(cnt, 1 + ofs4) = lxHitZ
                                End If
                                ' fullLen is the length of the second-row segment between points 1
                                ' and 4 of this side; the test below compares it with cutLen.
                                fullLen = Math.Sqrt((srcX(2 + ofs, 4 + ofs4) - srcX(2 + ofs, 1 + ofs4)) ^ 2 + (srcY(2 + ofs, 4 + ofs4) - srcY(2 + ofs, 1 + ofs4)) ^ 2 + (srcZ(2 + ofs, 4 + ofs4) - srcZ(2 + ofs, 1 + ofs4)) ^ 2)
                                ' idxS is the matching index on the other side. For example, side
                                ' 0 with R = 2 gives S = 6, and side 1 with R = 5 gives S = 1.
                                If side = 0 Then
                                    idxS = idxR + 4
                                Else
                                    idxS = idxR - 4
                                End If
                                ' The lx plane is rebuilt through row-3 points P, R and S. This
                                ' reuses the same coefficient variables, so the first-row plane is
                                ' overwritten.
                                Call GarroLor.CoordTool.CalcMartinNewell(srcX(3 + ofs, idxP), srcY(3 + ofs, idxP), srcZ(3 + ofs, idxP), srcX(3 + ofs, idxR), srcY(3 + ofs, idxR), srcZ(3 + ofs, idxR), _
                                 srcX(3 + ofs, idxS), srcY(3 + ofs, idxS), srcZ(3 + ofs, idxS), lxPlaneA, lxPlaneB, lxPlaneC, lxPlaneD)
                                If GarroLor.CoordTool.CalcCrossLinePlane(srcX(2 + ofs, 4 + ofs4), srcY(2 + ofs, 4 + ofs4), srcZ(2 + ofs, 4 + ofs4), _
                                               srcX(2 + ofs, 1 + ofs4), srcY(2 + ofs, 1 + ofs4), srcZ(2 + ofs, 1 + ofs4), _
                                               lxPlaneA, lxPlaneB, lxPlaneC, lxPlaneD, _
                                               lxHitX, lxHitY, lxHitZ) <> -1 Then


                                    cutLen = Math.Sqrt((srcX(2 + ofs, 4 + ofs4) - lxHitX) ^ 2 + (srcY(2 + ofs, 4 + ofs4) - lxHitY) ^ 2 + (srcZ(2 + ofs, 4 + ofs4) - lxHitZ) ^ 2)
                                    ' If the hit is closer to point 4 than the full segment
                                    ' length, the plane is replaced by one through second-row
                                    ' columns 1, 2 and 6 (side 0 columns for both sides).
                                    ' Otherwise, or on a miss, the P-R-S plane stays. For example,
                                    ' fullLen 10 with cutLen 4 switches planes, but cutLen 12 does
                                    ' not.
                                    If fullLen > cutLen Then
                                        Call GarroLor.CoordTool.CalcMartinNewell(srcX(2 + ofs, 1), srcY(2 + ofs, 1), srcZ(2 + ofs, 1), srcX(2 + ofs, 2), srcY(2 + ofs, 2), srcZ(2 + ofs, 2), _
                                        srcX(2 + ofs, 6), srcY(2 + ofs, 6), srcZ(2 + ofs, 6), lxPlaneA, lxPlaneB, lxPlaneC, lxPlaneD)
                                    End If
                                End If
                                ' R is recomputed as Q's neighbour on the same side: Q = 3 + ofs4
                                ' gives 2 + ofs4, and Q = 4 + ofs4 gives 1 + ofs4. For example, Q
                                ' = 8 gives 5.
                                If idxQ = 3 + ofs4 Then
                                    idxR = idxQ - 1
                                Else
                                    idxR = idxQ - 4 + 1
                                End If
                                ' The first-row line from Q to R is cut with whichever plane
                                ' survived, giving point 3.
                                If GarroLor.CoordTool.CalcCrossLinePlane(srcX(1 + ofs, idxQ), srcY(1 + ofs, idxQ), srcZ(1 + ofs, idxQ), _
                                                srcX(1 + ofs, idxR), srcY(1 + ofs, idxR), srcZ(1 + ofs, idxR), _
                                                lxPlaneA, lxPlaneB, lxPlaneC, lxPlaneD, _
                                                lxHitX, lxHitY, lxHitZ) <> -1 Then
                                    outX(cnt, 3 + ofs4) = lxHitX
                                    outY(cnt, 3 + ofs4) = lxHitY
                                    outZ(cnt, 3 + ofs4) = lxHitZ
                                End If
                                ' SwapValue runs only after every intersection, so the swap
                                ' affects only which source points are copied into points 2 and 4
                                ' below.
                                If swap = True Then
                                    Call GarroLor.CoordTool.SwapValue(idxP, idxQ)
                                End If
                                outX(cnt, 2 + ofs4) = srcX(3 + ofs, idxP)
                                outY(cnt, 2 + ofs4) = srcY(3 + ofs, idxP)
                                outZ(cnt, 2 + ofs4) = srcZ(3 + ofs, idxP)
                                outX(cnt, 4 + ofs4) = srcX(1 + ofs, idxQ)
                                outY(cnt, 4 + ofs4) = srcY(1 + ofs, idxQ)
                                outZ(cnt, 4 + ofs4) = srcZ(1 + ofs, idxQ)
                                side += 1

                            Loop Until side >= 2
                        ' LY mirrors LX, with the block's first and third rows exchanged and the
                        ' fourth row used in place of the second. Its index choice is the reverse
                        ' of LX: exactly one mark "-" gives 4, 3, 1, otherwise 3, 4, 2. It uses no
                        ' swap, and point 2 is a plane hit instead of a copy.
                        Case "LY"
                            side = 0
                            Do
                                ofs4 = 4 * side
                                If mark1 = "-" Then
                                    If mark2 = "-" Then
                                        idxP = 3 + ofs4
                                        idxQ = 4 + ofs4
                                        idxR = 2 + ofs4
                                    Else
                                        idxP = 4 + ofs4
                                        idxQ = 3 + ofs4
                                        idxR = 1 + ofs4
                                    End If
                                Else
                                    If mark2 = "-" Then
                                        idxP = 4 + ofs4
                                        idxQ = 3 + ofs4
                                        idxR = 1 + ofs4
                                    Else
                                        idxP = 3 + ofs4
                                        idxQ = 4 + ofs4
                                        idxR = 2 + ofs4
                                    End If
                                End If
                                ' The plane comes from row ofs + 3, columns 3, 4 and 8, and cuts
                                ' the first-row line from P to Q to give point 1.
                                Call GarroLor.CoordTool.CalcMartinNewell(srcX(3 + ofs, 3), srcY(3 + ofs, 3), srcZ(3 + ofs, 3), srcX(3 + ofs, 4), srcY(3 + ofs, 4), srcZ(3 + ofs, 4), _
                                 srcX(3 + ofs, 8), srcY(3 + ofs, 8), srcZ(3 + ofs, 8), lyPlaneA, lyPlaneB, lyPlaneC, lyPlaneD)
                                If GarroLor.CoordTool.CalcCrossLinePlane(srcX(1 + ofs, idxP), srcY(1 + ofs, idxP), srcZ(1 + ofs, idxP), _
                                                srcX(1 + ofs, idxQ), srcY(1 + ofs, idxQ), srcZ(1 + ofs, idxQ), _
                                                lyPlaneA, lyPlaneB, lyPlaneC, lyPlaneD, _
                                                lyHitX, lyHitY, lyHitZ) <> -1 Then
                                    outX(cnt, 1 + ofs4) = lyHitX
                                    outY(cnt, 1 + ofs4) = lyHitY
                                    outZ(cnt, 1 + ofs4) = lyHitZ
                                End If
                                ' Point 4 is copied from the third row at Q before the plane is
                                ' replaced.
                                outX(cnt, 4 + ofs4) = srcX(3 + ofs, idxQ)
                                outY(cnt, 4 + ofs4) = srcY(3 + ofs, idxQ)
                                outZ(cnt, 4 + ofs4) = srcZ(3 + ofs, idxQ)
                                ' This is the same length test as LX, applied to the block's
                                ' fourth row, with a fallback plane through fourth-row columns 1,
                                ' 2 and 6.
                                fullLen = Math.Sqrt((srcX(4 + ofs, 4 + ofs4) - srcX(4 + ofs, 1 + ofs4)) ^ 2 + (srcY(4 + ofs, 4 + ofs4) - srcY(4 + ofs, 1 + ofs4)) ^ 2 + (srcZ(4 + ofs, 4 + ofs4) - srcZ(4 + ofs, 1 + ofs4)) ^ 2)
                                If side = 0 Then
                                    idxS = idxR + 4
                                Else
                                    idxS = idxR - 4
                                End If
                                Call GarroLor.CoordTool.CalcMartinNewell(srcX(1 + ofs, idxP), srcY(1 + ofs, idxP), srcZ(1 + ofs, idxP), srcX(1 + ofs, idxR), srcY(1 + ofs, idxR), srcZ(1 + ofs, idxR), _
                                 srcX(1 + ofs, idxS), srcY(1 + ofs, idxS), srcZ(1 + ofs, idxS), lyPlaneA, lyPlaneB, lyPlaneC, lyPlaneD)
                                If GarroLor.CoordTool.CalcCrossLinePlane(srcX(4 + ofs, 4 + ofs4), srcY(4 + ofs, 4 + ofs4), srcZ(4 + ofs, 4 + ofs4), _
                                                srcX(4 + ofs, 1 + ofs4), srcY(4 + ofs, 1 + ofs4), srcZ(4 + ofs, 1 + ofs4), _
                                                lyPlaneA, lyPlaneB, lyPlaneC, lyPlaneD, _
                                                lyHitX, lyHitY, lyHitZ) <> -1 Then


                                    cutLen = Math.Sqrt((srcX(4 + ofs, 4 + ofs4) - lyHitX) ^ 2 + (srcY(4 + ofs, 4 + ofs4) - lyHitY) ^ 2 + (srcZ(4 + ofs, 4 + ofs4) - lyHitZ) ^ 2)
                                    If fullLen > cutLen Then
                                        Call GarroLor.CoordTool.CalcMartinNewell(srcX(4 + ofs, 1), srcY(4 + ofs, 1), srcZ(4 + ofs, 1), srcX(4 + ofs, 2), srcY(4 + ofs, 2), srcZ(4 + ofs, 2), _
                                        srcX(4 + ofs, 6), srcY(4 + ofs, 6), srcZ(4 + ofs, 6), lyPlaneA, lyPlaneB, lyPlaneC, lyPlaneD)
                                    End If
                                End If
                                ' R follows the same neighbour rule as in LX.
                                If idxQ = 3 + ofs4 Then
                                    idxR = idxQ - 1
                                Else
                                    idxR = idxQ - 4 + 1
                                End If
                                If GarroLor.CoordTool.CalcCrossLinePlane(srcX(3 + ofs, idxQ), srcY(3 + ofs, idxQ), srcZ(3 + ofs, idxQ), _
                                                srcX(3 + ofs, idxR), srcY(3 + ofs, idxR), srcZ(3 + ofs, idxR), _
                                                lyPlaneA, lyPlaneB, lyPlaneC, lyPlaneD, _
                                                lyHitX, lyHitY, lyHitZ) <> -1 Then
                                    outX(cnt, 3 + ofs4) = lyHitX
                                    outY(cnt, 3 + ofs4) = lyHitY
                                    outZ(cnt, 3 + ofs4) = lyHitZ
                                End If
                                ' Point 2 is where the first-row line from Q back through P meets
                                ' the final plane.
                                If GarroLor.CoordTool.CalcCrossLinePlane(srcX(1 + ofs, idxQ), srcY(1 + ofs, idxQ), srcZ(1 + ofs, idxQ), _
                                                srcX(1 + ofs, idxP), srcY(1 + ofs, idxP), srcZ(1 + ofs, idxP), _
                                                lyPlaneA, lyPlaneB, lyPlaneC, lyPlaneD, _
                                                lyHitX, lyHitY, lyHitZ) <> -1 Then
                                    outX(cnt, 2 + ofs4) = lyHitX
                                    outY(cnt, 2 + ofs4) = lyHitY
                                    outZ(cnt, 2 + ofs4) = lyHitZ
                                End If
                                side += 1
                            Loop Until side >= 2
                        ' C cuts four faces in turn, and face n writes points n and n + 4 of the
                        ' row; for example, face 3 fills columns 3 and 7. It reads block rows ofs
                        ' + 1 to ofs + 5, although the block height is 7.
                        Case "C"

                            face = 1
                            Do
                                ' Each face picks a plane, plus the row and columns (A, B, C) of
                                ' the segment to cut. Face 1 cuts row 4 with the row-2 plane, face
                                ' 2 cuts row 1 with the row-4 plane, face 3 cuts row 5 with the
                                ' row-1 plane, and face 4 cuts row 2 with the row-5 plane.
                                Select Case face

                                    Case 1

                                        Call GarroLor.CoordTool.CalcMartinNewell(srcX(2 + ofs, 3), srcY(2 + ofs, 3), srcZ(2 + ofs, 3), srcX(2 + ofs, 4), srcY(2 + ofs, 4), srcZ(2 + ofs, 4), _
                                            srcX(2 + ofs, 8), srcY(2 + ofs, 8), srcZ(2 + ofs, 8), cPlaneA, cPlaneB, cPlaneC, cPlaneD)
                                        rowNo = 4 + ofs
                                        colA = 2
                                        colB = 1
                                        colC = 4

                                    Case 2

                                        Call GarroLor.CoordTool.CalcMartinNewell(srcX(4 + ofs, 1), srcY(4 + ofs, 1), srcZ(4 + ofs, 1), srcX(4 + ofs, 2), srcY(4 + ofs, 2), srcZ(4 + ofs, 2), _
                                            srcX(4 + ofs, 6), srcY(4 + ofs, 6), srcZ(4 + ofs, 6), cPlaneA, cPlaneB, cPlaneC, cPlaneD)
                                        rowNo = 1 + ofs
                                        colA = 2
                                        colB = 1
                                        colC = 4

                                    Case 3
                                        Call GarroLor.CoordTool.CalcMartinNewell(srcX(1 + ofs, 1), srcY(1 + ofs, 1), srcZ(1 + ofs, 1), srcX(1 + ofs, 2), srcY(1 + ofs, 2), srcZ(1 + ofs, 2), _
                                            srcX(1 + ofs, 6), srcY(1 + ofs, 6), srcZ(1 + ofs, 6), cPlaneA, cPlaneB, cPlaneC, cPlaneD)
                                        rowNo = 5 + ofs
                                        colA = 4
                                        colB = 3
                                        colC = 2

                                    Case 4
                                        Call GarroLor.CoordTool.CalcMartinNewell(srcX(5 + ofs, 3), srcY(5 + ofs, 3), srcZ(5 + ofs, 3), srcX(5 + ofs, 4), srcY(5 + ofs, 4), srcZ(5 + ofs, 4), _
                                            srcX(5 + ofs, 8), srcY(5 + ofs, 8), srcZ(5 + ofs, 8), cPlaneA, cPlaneB, cPlaneC, cPlaneD)
                                        rowNo = 2 + ofs
                                        colA = 4
                                        colB = 3
                                        colC = 2

                                End Select
                                ' This is the same length test as in LX and LY: if the hit on A–B
                                ' is within fullLen of point A, the plane is replaced by one
                                ' through row points B, C and C + 4. For face 1 (A = 2, B = 1, C =
                                ' 4), that is columns 1, 4 and 8.
                                fullLen = Math.Sqrt((srcX(rowNo, colA) - srcX(rowNo, colB)) ^ 2 + (srcY(rowNo, colA) - srcY(rowNo, colB)) ^ 2 + (srcZ(rowNo, colA) - srcZ(rowNo, colB)) ^ 2)
                                If GarroLor.CoordTool.CalcCrossLinePlane(srcX(rowNo, colA), srcY(rowNo, colA), srcZ(rowNo, colA), srcX(rowNo, colB), srcY(rowNo, colB), srcZ(rowNo, colB), cPlaneA, cPlaneB, cPlaneC, cPlaneD, cHitX, cHitY, cHitZ) <> -1 Then
                                    cutLen = Math.Sqrt((srcX(rowNo, colA) - cHitX) ^ 2 + (srcY(rowNo, colA) - cHitY) ^ 2 + (srcZ(rowNo, colA) - cHitZ) ^ 2)
                                    If fullLen > cutLen Then
                                        Call GarroLor.CoordTool.CalcMartinNewell(srcX(rowNo, colB), srcY(rowNo, colB), srcZ(rowNo, colB), srcX(rowNo, colC), srcY(rowNo, colC), srcZ(rowNo, colC), _
                                            srcX(rowNo, colC + 4), srcY(rowNo, colC + 4), srcZ(rowNo, colC + 4), cPlaneA, cPlaneB, cPlaneC, cPlaneD)
                                    End If
                                End If
                                ' Both sides are cut with the single plane chosen for this face,
                                ' using the A and B columns shifted by the side offset.
                                side = 0
                                Do
                                    If GarroLor.CoordTool.CalcCrossLinePlane(srcX(rowNo, colA + 4 * side), srcY(rowNo, colA + 4 * side), srcZ(rowNo, colA + 4 * side), _
                                                                            srcX(rowNo, colB + 4 * side), srcY(rowNo, colB + 4 * side), srcZ(rowNo, colB + 4 * side), cPlaneA, cPlaneB, cPlaneC, cPlaneD, cHitX, cHitY, cHitZ) <> -1 Then
                                        outX(cnt, face + 4 * side) = cHitX
                                        outY(cnt, face + 4 * side) = cHitY
                                        outZ(cnt, face + 4 * side) = cHitZ
                                    End If
                                    side += 1
                                Loop Until side >= 2
                                face += 1
                            Loop Until face > 4
                    End Select
                    ' Advancing by the part's block height here, after any step-back above, keeps
                    ' this pass in step with the sizing pass.
                    ofs = ofs + partSize(part)
                End If
                part += 1
            Loop Until part >= 3
        End If
    End Sub

    ''' <summary>
    ''' Returns the block height of the nearest earlier included part, skipping excluded ones; for
    ''' example, sizes {5, 0, 3} at part 2 give 5. Both passes use it for the step-back, so they
    ''' stay in agreement.
    ''' </summary>
    Private Shared Function LastPartSize(ByVal partSize As Integer(), ByVal part As Integer) As Integer
        Dim i%
        For i = part - 1 To 0 Step -1
            If partSize(i) <> 0 Then
                Return partSize(i)
            End If
        Next
        ' When there is no earlier included part, the step-back is 0 and ofs is left unchanged.
        Return 0
    End Function

End Class
End Namespace
