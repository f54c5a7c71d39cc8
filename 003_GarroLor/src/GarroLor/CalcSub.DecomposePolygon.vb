' Splits a closed outline, given as points 1..n of a Point3D array, into triangles and
' quadrilaterals by cutting pieces off the remaining vertices one at a time, and returns each
' piece as a row of indices into that array. DecomposePolygon drives the cutting and tries four
' kinds of candidate at a moving start vertex. It asks IsValidPolygonFace to test each candidate
' against the full original outline, so both work on the same point indices. AppendSolid and
' LoadPolygonStructure copy point lists into Polygon3DArrayxStructure solids, either from a point
' array or from three parallel coordinate tables. SetCylinderBox computes eight corner points
' around the segment between two end points, picking one of three frame and transform routines by
' the segment's direction. Point lists start at index 1 throughout; index 0 is unused or holds a
' count.
Imports CoordTool
Imports GarroLor.FileFormat

Namespace GarroLor
Partial Public Class CalcSub

    '   Amoeba
    Friend Shared Sub DecomposePolygon(ByVal Pt() As Point3D,
                         ByRef Reg(,) As Integer)
        Dim Rn As Integer  'ŗŻ’†
        Dim i As Integer

        ' Rn is the highest index of Pt, so the outline is Pt(1..Rn) and Pt(0) is never read. Reg
        ' starts as a single row 1 holding the whole outline, with the count in column 0 and
        ' indices 1..Rn after it; that row is the result whenever no piece gets cut.
        Rn = UBound(Pt, 1)
        '   “_‚Ŗ1ŒĀ‚č
        ReDim Reg(1, Rn)
        Reg(1, 0) = Rn
        '   “_”i‚ÉĢ●
        For i = 1 To Rn
            Reg(1, i) = i
        Next i
        ' Three or fewer points return at once as that single row. Four points still go through
        ' the loop, so an accepted outline comes back as one quadrilateral in the row-per-piece
        ' layout built at the end.
        If Rn < 4 Then Exit Sub
        '   ¶¼ÄŚŅŻ–Ą
        Dim RgN As Integer
        Dim k, WPt, NPt As Integer
        Dim RgFlg() As Boolean
        Dim RgF(,) As Integer
        Dim Check As Integer
        Dim Loopflag As Boolean
        Dim ZPt As Integer
        Dim ZFlgN, ZFlgP As Integer
        Dim SPt As Integer
        Dim ZRg(4) As Integer
        Dim ReturnFlg As Boolean
        Dim ZFlgP1 As Integer

        ' RgF(column, piece) collects the pieces: column 0 holds 3 or 4, and columns 1..4 hold the
        ' corner indices. Pieces are the last dimension because ReDim Preserve can only grow the
        ' last one. RgFlg(i) becomes True once vertex i has been cut away from the remaining
        ' outline.
        RgN = 0
        k = 0
        ReDim RgFlg(Rn)
        ReDim RgF(Rn, RgN)

        ' ZPt is the vertex where candidate searches start, and it moves forward when a pass cuts
        ' nothing. Check keeps the first start vertex, 1, so a full lap can be recognised.
        ZPt = 1
        Check = ZPt      'ĖĘļ×ÄŲ

        Loopflag = False

        ' Each pass makes at most one cut. It tries a forward quadrilateral, a backward
        ' quadrilateral, a forward triangle and a backward triangle at ZPt, each only while RgN
        ' still equals k, and moves ZPt on if none is accepted.
        Do

            '   ŗł½ėĢß—Ź”
            ZFlgP = 0

            ' ZFlgP and ZFlgN become the two lowest-numbered vertices still remaining; they define
            ' the line for the stop test below.
            For SPt = 1 To Rn

                If RgFlg(SPt) = False Then
                    ZFlgP = SPt
                    Exit For
                End If

            Next SPt

            '   ŗł½ėĢß—Ź”
            ZFlgN = 0

            For SPt = 1 To Rn

                If RgFlg(SPt) = False And SPt <> ZFlgP Then
                    ZFlgN = SPt
                    Exit For
                End If

            Next SPt

            ReturnFlg = False

            ' The loop exits early at the first remaining third vertex whose LinePointDist from
            ' the line ZFlgP-ZFlgN exceeds 0.000001 in size. If there is none, because fewer than
            ' three vertices remain or all lie on that line, SPt ends at Rn + 1 and the
            ' decomposition stops. Example: once 2 and 3 are cut from outline 1..4, only 1 and 4
            ' remain, so the loop runs out.
            For SPt = 1 To Rn

                If RgFlg(SPt) = False Then

                    If SPt <> ZFlgP And SPt <> ZFlgN Then

                        ReturnFlg = True

                        If Math.Abs(LinePointDist(Pt(ZFlgP).X, Pt(ZFlgP).Y, Pt(ZFlgN).X, Pt(ZFlgN).Y, Pt(SPt).X, Pt(SPt).Y)) > 0.000001 Then _
                        Exit For

                    End If

                End If

            Next SPt

            If SPt > Rn Then Loopflag = True

            If Loopflag = False Then

                ' k holds the piece count before this pass; each later "RgN = k" test means
                ' nothing has been cut yet in this pass.
                k = RgN

                ' 1 + ((SPt - 1) Mod Rn) wraps any index from 1 to 2*Rn back into 1..Rn; with Rn =
                ' 6, SPt = 7 gives 1 and SPt = 8 gives 2. ZRg(0) is the first remaining vertex at
                ' or after ZPt.
                For SPt = ZPt To ZPt + Rn - 1

                    '   XŽÅ“_
                    ZRg(0) = 1 + ((SPt - 1) Mod Rn)
                    If RgFlg(ZRg(0)) = False Then Exit For

                Next SPt
                If SPt > ZPt + Rn - 1 Then Exit Do

                '   XŽÅ“_
                For NPt = ZRg(0) + 1 To ZRg(0) + Rn
                    ' Each further corner is the next remaining vertex after the previous one. The
                    ' search spans a full lap, so with one vertex left it comes back to ZRg(0);
                    ' the equality checks that follow end the loop when too few vertices remain to
                    ' form a piece.
                    ZRg(1) = 1 + ((NPt - 1) Mod Rn)
                    If RgFlg(ZRg(1)) = False Then Exit For
                Next NPt
                If NPt > ZRg(0) + Rn Then Exit Do
                If ZRg(0) = ZRg(1) Then Exit Do

                '   XŽÅ“_
                For NPt = ZRg(1) + 1 To ZRg(1) + Rn
                    ZRg(2) = 1 + ((NPt - 1) Mod Rn)
                    If RgFlg(ZRg(2)) = False Then Exit For
                Next NPt
                If NPt > ZRg(1) + Rn Then Exit Do
                If ZRg(0) = ZRg(2) Then Exit Do

                '   XŽÅ“_
                For NPt = ZRg(2) + 1 To ZRg(2) + Rn
                    ZRg(3) = 1 + ((NPt - 1) Mod Rn)
                    If RgFlg(ZRg(3)) = False Then Exit For
                Next NPt
                If NPt > ZRg(2) + Rn Then Continue Do

                ' ZRg(3) coming back to ZRg(0) means exactly three vertices remain, so the
                ' candidate is the last triangle. Once it is accepted nothing is left to cut and
                ' the loop ends.
                If ZRg(0) = ZRg(3) Then

                    If IsValidPolygonFace(3, ZRg, Pt) Then
                        RgN = RgN + 1
                        ReDim Preserve RgF(Rn, RgN)
                        For NPt = 0 To 2
                            RgF(NPt + 1, RgN) = ZRg(NPt)
                        Next NPt
                        RgF(0, RgN) = 3

                        Loopflag = True

                    End If

                    If Loopflag = True Then Exit Do
                End If

                '   °³Ž®³ż×
                For i = 0 To 3

                    '   ZŽÅ“_

                    ZFlgN = i + 1
                    ' For each corner i, the next two corners are taken cyclically (the -4 wrap
                    ' makes i = 2 use corners 3 and 0). The code reads the sign of LinePointDist
                    ' for the third point against the line through the first two. Any -1 rejects
                    ' the forward quadrilateral; 0 does not.
                    If (ZFlgN > 3) Then ZFlgN = ZFlgN - 4

                    ZFlgP1 = ZFlgN + 1
                    If (ZFlgP1 > 3) Then ZFlgP1 = ZFlgP1 - 4

                    If Math.Sign(LinePointDist(Pt(ZRg(i)).X, Pt(ZRg(i)).Y,
                    Pt(ZRg(ZFlgN)).X, Pt(ZRg(ZFlgN)).Y,
                    Pt(ZRg(ZFlgP1)).X, Pt(ZRg(ZFlgP1)).Y)) = -1 Then
                        Exit For
                    End If

                Next i

                ' i passes 3 only if no corner gave -1.
                If i > 3 Then

                    ' Every index that is not a corner is checked, including vertices already cut
                    ' away. A point counts as inside only when all four edges give sign 1; a point
                    ' giving 0 on any edge is not counted, so it does not block the piece.
                    For SPt = 1 To Rn

                        For NPt = 0 To 3
                            If SPt = ZRg(NPt) Then Exit For
                        Next NPt

                        If NPt > 3 Then

                            '   ±āēż
                            ZFlgP1 = 0
                            For NPt = 0 To 3
                                ZFlgN = NPt + 1
                                If (ZFlgN > 3) Then ZFlgN = ZFlgN - 4

                                If Math.Sign(LinePointDist(Pt(ZRg(NPt)).X, Pt(ZRg(NPt)).Y,
                                Pt(ZRg(ZFlgN)).X, Pt(ZRg(ZFlgN)).Y, Pt(SPt).X, Pt(SPt).Y)) = 1 Then ZFlgP1 += 1

                            Next NPt

                            If ZFlgP1 = 4 Then Exit For

                        End If

                    Next SPt

                    If SPt > Rn Then
                        ' Only the two middle corners are flagged, so ZRg(0) and ZRg(3) stay as
                        ' the ends of the new cut edge. Example with Rn = 6 and ZPt = 1: piece (1,
                        ' 2, 3, 4) flags 2 and 3, which leaves 1, 4, 5, 6.
                        If IsValidPolygonFace(4, ZRg, Pt) Then
                            RgN += 1
                            ReDim Preserve RgF(Rn, RgN)
                            For NPt = 0 To 3
                                RgF(NPt + 1, RgN) = ZRg(NPt)
                            Next NPt
                            RgF(0, RgN) = 4

                            RgFlg(ZRg(1)) = True
                            RgFlg(ZRg(2)) = True
                        End If
                    End If

                End If

                ' The backward quadrilateral walks the outline downward. SPt = ZPt + Rn maps to
                ' ZPt itself, so the search again starts at ZPt; with Rn = 6 and ZPt = 1 the
                ' corners are 1, 6, 5, 4.
                If RgN = k Then

                    For SPt = ZPt + Rn To ZPt + 1 Step -1

                        '   ZPt’·Å“_
                        ZRg(0) = 1 + ((SPt - 1) Mod Rn)
                        If RgFlg(ZRg(0)) = False Then Exit For

                    Next SPt
                    If SPt <= ZPt Then
                        Loopflag = True
                        Exit Do
                    End If

                    '   XŽÅ“_
                    For NPt = ZRg(0) + Rn - 1 To ZRg(0) Step -1
                        ' NPt = ZRg(0) + Rn - 1 maps to the vertex just below ZRg(0). The loop
                        ' descends a full lap and ends on ZRg(0) itself when nothing else remains.
                        ZRg(1) = 1 + ((NPt - 1) Mod Rn)
                        If RgFlg(ZRg(1)) = False Then Exit For
                    Next NPt
                    If NPt < ZRg(0) Then
                        Loopflag = True
                        Exit Do
                    End If
                    If ZRg(0) = ZRg(1) Then
                        Loopflag = True
                        Exit Do
                    End If

                    '   XŽÅ“_
                    For NPt = ZRg(1) + Rn - 1 To ZRg(1) Step -1
                        ZRg(2) = 1 + ((NPt - 1) Mod Rn)
                        If RgFlg(ZRg(2)) = False Then Exit For
                    Next NPt
                    If NPt < ZRg(1) Then
                        Loopflag = True
                        Exit Do
                    End If
                    If ZRg(0) = ZRg(2) Then
                        Loopflag = True
                        Exit Do
                    End If

                    '   XŽÅ“_
                    For NPt = ZRg(2) + Rn - 1 To ZRg(2) Step -1
                        ZRg(3) = 1 + ((NPt - 1) Mod Rn)
                        If RgFlg(ZRg(3)) = False Then Exit For
                    Next NPt
                    If NPt < ZRg(2) Then Continue Do

                    '   ZŽÅ“_
                    For i = 0 To 3

                        ' Corners run the other way here, so the signs swap: a turn of sign 1
                        ' rejects the candidate, and the containment count below counts -1.
                        ZFlgN = i + 1
                        If (ZFlgN > 3) Then ZFlgN = ZFlgN - 4

                        ZFlgP1 = ZFlgN + 1
                        If (ZFlgP1 > 3) Then ZFlgP1 = ZFlgP1 - 4

                        If Math.Sign(LinePointDist(Pt(ZRg(i)).X, Pt(ZRg(i)).Y, Pt(ZRg(ZFlgN)).X, Pt(ZRg(ZFlgN)).Y, Pt(ZRg(ZFlgP1)).X, Pt(ZRg(ZFlgP1)).Y)) = 1 Then
                            Exit For
                        End If

                    Next i

                    If i > 3 Then

                        For SPt = 1 To Rn

                            For NPt = 0 To 3
                                If SPt = ZRg(NPt) Then Exit For
                            Next NPt

                            If NPt > 3 Then

                                '   ±āēż
                                ZFlgP1 = 0
                                For NPt = 0 To 3
                                    ZFlgN = NPt + 1
                                    If (ZFlgN > 3) Then ZFlgN = ZFlgN - 4

                                    If Math.Sign(LinePointDist(Pt(ZRg(NPt)).X,
                                    Pt(ZRg(NPt)).Y,
                                    Pt(ZRg(ZFlgN)).X,
                                    Pt(ZRg(ZFlgN)).Y, Pt(SPt).X, Pt(SPt).Y)) = -1 Then ZFlgP1 += 1
                                Next NPt

                                If ZFlgP1 = 4 Then Exit For

                            End If

                        Next SPt

                        If SPt > Rn Then

                            If IsValidPolygonFace(4, ZRg, Pt) Then
                                RgN += 1
                                ReDim Preserve RgF(Rn, RgN)
                                For NPt = 0 To 3
                                    ' Corners are stored in reverse so the piece keeps the same
                                    ' winding as forward pieces. For example, 1, 6, 5, 4 is stored
                                    ' as 4, 5, 6, 1, and the final rotation turns it into 1, 4, 5,
                                    ' 6.
                                    RgF(NPt + 1, RgN) = ZRg(3 - NPt)
                                Next NPt
                                RgF(0, RgN) = 4

                                RgFlg(ZRg(1)) = True
                                RgFlg(ZRg(2)) = True
                            End If

                        End If

                    End If

                End If

                ' The forward triangle uses three consecutive remaining vertices starting at ZPt.
                ' It goes through the same checks as the quadrilateral, with offsets wrapping by 3
                ' and three edges to pass.
                If RgN = k Then

                    For SPt = ZPt To ZPt + Rn - 1

                        '   XŽÅ“_
                        ZRg(0) = 1 + ((SPt - 1) Mod Rn)
                        If RgFlg(ZRg(0)) = False Then Exit For

                    Next SPt
                    If SPt > ZPt + Rn - 1 Then
                        Loopflag = True
                        Exit Do
                    End If

                    '   XŽÅ“_
                    For NPt = ZRg(0) + 1 To ZRg(0) + Rn
                        ZRg(1) = 1 + ((NPt - 1) Mod Rn)
                        If RgFlg(ZRg(1)) = False Then Exit For
                    Next NPt
                    If NPt > ZRg(0) + Rn Then
                        Loopflag = True
                        Exit Do
                    End If
                    If ZRg(0) = ZRg(1) Then
                        Loopflag = True
                        Exit Do
                    End If

                    '   XŽÅ“_
                    For NPt = ZRg(1) + 1 To ZRg(1) + Rn
                        ZRg(2) = 1 + ((NPt - 1) Mod Rn)
                        If RgFlg(ZRg(2)) = False Then Exit For
                    Next NPt
                    If NPt > ZRg(1) + Rn Then
                        Loopflag = True
                        Exit Do
                    End If
                    If ZRg(0) = ZRg(2) Then
                        Loopflag = True
                        Exit Do
                    End If

                    ' ZFlgP is reused here as a corner offset. Its earlier value is not read again
                    ' in this pass, because the top of the loop recomputes it.
                    For i = 0 To 2

                        ZFlgN = i + 1
                        If (ZFlgN > 2) Then ZFlgN = ZFlgN - 3

                        ZFlgP = ZFlgN + 1
                        If (ZFlgP > 2) Then ZFlgP = ZFlgP - 3

                        If Math.Sign(LinePointDist(Pt(ZRg(i)).X, Pt(ZRg(i)).Y, Pt(ZRg(ZFlgN)).X, Pt(ZRg(ZFlgN)).Y, Pt(ZRg(ZFlgP)).X, Pt(ZRg(ZFlgP)).Y)) = -1 Then
                            Exit For
                        End If

                    Next i

                    If i > 2 Then

                        For SPt = 1 To Rn

                            For NPt = 0 To 2
                                If SPt = ZRg(NPt) Then Exit For
                            Next NPt

                            If NPt > 2 Then

                                '   ±āēż
                                ZFlgN = 0

                                For NPt = 0 To 2
                                    ZFlgP = NPt + 1
                                    If (ZFlgP > 2) Then ZFlgP = ZFlgP - 3

                                    If Math.Sign(LinePointDist(Pt(ZRg(NPt)).X,
                                    Pt(ZRg(NPt)).Y,
                                    Pt(ZRg(ZFlgP)).X,
                                    Pt(ZRg(ZFlgP)).Y, Pt(SPt).X, Pt(SPt).Y)) = 1 Then ZFlgN += 1
                                Next NPt

                                If ZFlgN = 3 Then Exit For

                            End If

                        Next SPt

                        If SPt > Rn Then

                            If IsValidPolygonFace(3, ZRg, Pt) Then
                                RgN += 1
                                ReDim Preserve RgF(Rn, RgN)
                                For NPt = 0 To 2
                                    RgF(NPt + 1, RgN) = ZRg(NPt)
                                Next NPt
                                RgF(0, RgN) = 3

                                ' A triangle cut removes only its middle corner: with corners 1,
                                ' 2, 3, vertex 2 is flagged and 1 and 3 become neighbours.
                                RgFlg(ZRg(1)) = True

                            End If

                        End If
                    End If

                End If

                ' The backward triangle is found by walking downward from ZPt. With Rn = 6 and ZPt
                ' = 1 the corners are 1, 6, 5, stored reversed as 5, 6, 1.
                If RgN = k Then

                    For SPt = ZPt + Rn To ZPt + 1 Step -1

                        '   ZPt’·Å“_
                        ZRg(0) = 1 + ((SPt - 1) Mod Rn)
                        If RgFlg(ZRg(0)) = False Then Exit For

                    Next SPt
                    If SPt <= ZPt Then
                        Loopflag = True
                        Exit Do
                    End If

                    '   XŽÅ“_
                    For NPt = ZRg(0) + Rn - 1 To ZRg(0) Step -1
                        ZRg(1) = 1 + ((NPt - 1) Mod Rn)
                        If RgFlg(ZRg(1)) = False Then Exit For
                    Next NPt
                    If NPt < ZRg(0) Then
                        Loopflag = True
                        Exit Do
                    End If
                    If ZRg(0) = ZRg(1) Then
                        Loopflag = True
                        Exit Do
                    End If

                    '   XŽÅ“_
                    For NPt = ZRg(1) + Rn - 1 To ZRg(1) Step -1
                        ZRg(2) = 1 + ((NPt - 1) Mod Rn)
                        If RgFlg(ZRg(2)) = False Then Exit For
                    Next NPt
                    If NPt < ZRg(1) Then
                        Loopflag = True
                        Exit Do
                    End If
                    If ZRg(0) = ZRg(2) Then
                        Loopflag = True
                        Exit Do
                    End If

                    '   ZŽÅ“_
                    For i = 0 To 2

                        ZFlgN = i + 1
                        If (ZFlgN > 2) Then ZFlgN = ZFlgN - 3

                        ZFlgP = ZFlgN + 1
                        If (ZFlgP > 2) Then ZFlgP = ZFlgP - 3

                        If Math.Sign(LinePointDist(Pt(ZRg(i)).X, Pt(ZRg(i)).Y, Pt(ZRg(ZFlgN)).X, Pt(ZRg(ZFlgN)).Y, Pt(ZRg(ZFlgP)).X, Pt(ZRg(ZFlgP)).Y)) = 1 Then
                            Exit For
                        End If

                    Next i

                    If i > 2 Then

                        For SPt = 1 To Rn

                            For NPt = 0 To 2
                                If SPt = ZRg(NPt) Then Exit For
                            Next NPt

                            If NPt > 2 Then

                                '   ±āēż
                                ZFlgN = 0
                                For NPt = 0 To 2
                                    ZFlgP = NPt + 1
                                    If (ZFlgP > 2) Then ZFlgP = ZFlgP - 3
                                    If Math.Sign(LinePointDist(Pt(ZRg(NPt)).X,
                                    Pt(ZRg(NPt)).Y,
                                    Pt(ZRg(ZFlgP)).X,
                                    Pt(ZRg(ZFlgP)).Y, Pt(SPt).X, Pt(SPt).Y)) = -1 Then ZFlgN += 1
                                Next NPt

                                If ZFlgN = 3 Then Exit For

                            End If

                        Next SPt

                        If SPt > Rn Then
                            If IsValidPolygonFace(3, ZRg, Pt) Then
                                RgN += 1
                                ReDim Preserve RgF(Rn, RgN)
                                For NPt = 0 To 2
                                    RgF(NPt + 1, RgN) = ZRg(2 - NPt)
                                Next NPt
                                RgF(0, RgN) = 3

                                RgFlg(ZRg(1)) = True
                            End If
                        End If
                    End If

                End If

                ' Nothing was cut at ZPt, so ZPt moves to the next remaining vertex above it,
                ' searching the other Rn - 1 positions cyclically. If none remains, the loop ends.
                If RgN = k Then

                    For SPt = ZPt + 1 To ZPt + Rn - 1

                        '   ZPtøÅ“_
                        WPt = 1 + ((SPt - 1) Mod Rn)
                        If RgFlg(WPt) = False Then Exit For
                    Next SPt
                    If SPt > ZPt + Rn - 1 Then
                        Loopflag = True
                        Exit Do
                    End If
                    ZPt = WPt

                    ' Reaching Check again while no vertex is flagged means a whole lap found no
                    ' piece. The loop then stops with RgN = 0, and Reg still holds the whole
                    ' outline.
                    If ZPt = Check Then

                        '   FlgCtrlły·¶
                        For i = 1 To Rn
                            If RgFlg(i) = True Then Exit For
                        Next i
                        If i > Rn Then
                            Loopflag = True
                            Exit Do
                        End If
                    End If
                End If

                ' Processes pending Windows Forms messages between passes, so the interface keeps
                ' responding while a large outline is split.
                System.Windows.Forms.Application.DoEvents()

            End If

            If Loopflag = True Then Exit Do

        Loop

        ' Reg is replaced only when at least one piece was cut. RgF is transposed into Reg(piece,
        ' column), with rows 1..RgN and column 0 holding the corner count; a triangle leaves
        ' column 4 at 0.
        If RgN > 0 Then

            '   Ó°ĖŽŚ°Ž-ÄŒźÕ
            ReDim Reg(RgN, 4)

            '   ¶¼ÄŚ¶¼ÄŚ
            For i = 1 To RgN
                For k = 0 To 4
                    Reg(i, k) = RgF(k, i)
                Next k
            Next i

            '   ĶŻ¼Ą“ŚĶŻ¼ĘŲ˝¼ˆÉĢ§Ō
            Dim RegMin As Integer
            Dim RegPt(), RgIn As Integer
            Dim RgnPt As Integer
            For i = 1 To RgN

                RegMin = Integer.MaxValue
                ' Each piece is rotated to start at its lowest vertex index while keeping its
                ' order. RegPt holds the corner list twice in a row, so a run of count entries can
                ' start anywhere in the first copy. Example: 4, 5, 6, 1 gives RegPt 4, 5, 6, 1, 4,
                ' 5, 6, 1; RegMin = 1 is found at position 4, and the copy yields 1, 4, 5, 6.
                ReDim RegPt(Reg(i, 0) * 2)
                RgIn = 0

                For RgnPt = 1 To 2

                    For NPt = 1 To Reg(i, 0)

                        RgIn += 1
                        RegPt(RgIn) = Reg(i, NPt)

                        If RegMin > Reg(i, NPt) Then
                            RegMin = Reg(i, NPt)
                        End If

                    Next NPt

                Next RgnPt

                '   ½¼®Ż“_öŹ½
                For SPt = 1 To UBound(RegPt, 1)

                    ' The first match always lies within the first copy, so SPt + count - 1 never
                    ' passes the end of RegPt.
                    If RegPt(SPt) = RegMin Then

                        '   š²ž“_
                        For NPt = 1 To Reg(i, 0)
                            Reg(i, NPt) = RegPt(SPt + NPt - 1)
                        Next NPt

                        Exit For

                    End If

                Next SPt

            Next i

        End If
    End Sub


    '   ¶°Ē×ÄÕ°ÄŻ
    Private Shared Function IsValidPolygonFace(ByVal cornerCount As Integer, ByVal corners() As Integer, ByVal outline() As Point3D) As Boolean
        ' Checks whether candidate piece corners(0..cornerCount-1), with indices into outline(1..), may be cut
        ' off. It returns False if corners(2) or corners(3) lies on the line corners(0)-corners(1), or if another outline
        ' vertex lies inside the piece. It also returns False if CalcCross gives 0 for one of its
        ' edges against an outline edge, or if an edge midpoint falls outside the outline.
        Dim b1, b2 As Double
        Dim b3, b4 As Double
        Dim p, q As Double
        Dim Num As Integer
        Dim i, n, nx, j, m As Integer
        '   ĄĀŻ
        IsValidPolygonFace = False

        For Num = 3 To cornerCount
            ' For a triangle only corners(2) is tested. For a quadrilateral both corners(2) and corners(3) are
            ' tested.
            If Math.Abs(LinePointDist(outline(corners(0)).X, outline(corners(0)).Y, outline(corners(1)).X, outline(corners(1)).Y, outline(corners(Num - 1)).X, outline(corners(Num - 1)).Y)) <= 0.000001 Then Exit Function
        Next Num

        Dim Sx(), Sy() As Double

        ' Sx and Sy hold the piece corners in order from index 1, with index 0 unused, and serve
        ' as the region for the containment test.
        ReDim Sx(cornerCount), Sy(cornerCount)
        For Num = 1 To cornerCount
            Sx(Num) = outline(corners(Num - 1)).X
            Sy(Num) = outline(corners(Num - 1)).Y
        Next Num

        '   ¶°Ē×ÄÕ°ÄŻę×¼
        For i = 1 To UBound(outline)
            ' All outline indices are tested except the piece corners. DecomposePolygon passes its
            ' full point array, so vertices already cut away count too, and the tests run against
            ' the original outline rather than only what remains.
            For n = 0 To cornerCount - 1
                If (i = corners(n)) Then
                    Exit For
                End If
            Next n
            If n > cornerCount - 1 Then
                If (CalcPointIntoRegion(Sx, Sy, outline(i).X, outline(i).Y, False) = True) Then Exit Function
            End If
        Next i

        '   ±āēżń×¼
        For n = 0 To cornerCount - 1

            ' Edge n runs from corners(n) to corners(nx), and nx wraps to 0, so the closing edge
            ' is tested too; for a triangle, n = 2 gives corners(2) to corners(0).
            nx = n + 1
            If nx > cornerCount - 1 Then nx = 0

            For j = 1 To UBound(outline)

                ' Outline edges go from j to j + 1, with the last index wrapping to 1, so every
                ' edge of the original outline is compared.
                m = j + 1
                If m > UBound(outline) Then m = 1

                ' A piece edge that is itself an outline edge, in either direction, is skipped.
                If Not (j = corners(n) And m = corners(nx)) Then
                    If Not (j = corners(nx) And m = corners(n)) Then

                        b1 = Math.Abs(PointPointDist(outline(j).X, outline(j).Y, outline(corners(n)).X, outline(corners(n)).Y))
                        b2 = Math.Abs(PointPointDist(outline(j).X, outline(j).Y, outline(corners(nx)).X, outline(corners(nx)).Y))
                        b3 = Math.Abs(PointPointDist(outline(m).X, outline(m).Y, outline(corners(n)).X, outline(corners(n)).Y))
                        b4 = Math.Abs(PointPointDist(outline(m).X, outline(m).Y, outline(corners(nx)).X, outline(corners(nx)).Y))

                        ' Outline edges with an end within 0.000001 of either end of the piece
                        ' edge are skipped, so a shared vertex is not taken as a crossing.
                        If (b1 > 0.000001 And b2 > 0.000001 And b3 > 0.000001 And b4 > 0.000001) Then

                            b1 = Math.Abs(LinePointDistArea(outline(j).X, outline(j).Y, outline(m).X, outline(m).Y, outline(corners(n)).X, outline(corners(n)).Y))
                            b2 = Math.Abs(LinePointDistArea(outline(j).X, outline(j).Y, outline(m).X, outline(m).Y, outline(corners(nx)).X, outline(corners(nx)).Y))
                            b3 = Math.Abs(LinePointDistArea(outline(corners(n)).X, outline(corners(n)).Y, outline(corners(nx)).X, outline(corners(nx)).Y, outline(j).X, outline(j).Y))
                            b4 = Math.Abs(LinePointDistArea(outline(corners(n)).X, outline(corners(n)).Y, outline(corners(nx)).X, outline(corners(nx)).Y, outline(m).X, outline(m).Y))

                            ' Each of the four LinePointDistArea calls pairs one segment's end
                            ' with the other segment's line. A value of 0.000001 or less, or
                            ' exactly Double.MaxValue, skips the pair; only pairs that pass every
                            ' filter reach CalcCross.
                            If (b1 <> Double.MaxValue And b1 > 0.000001 And b2 <> Double.MaxValue And b2 > 0.000001 And b3 <> Double.MaxValue And b3 > 0.000001 And b4 <> Double.MaxValue And b4 > 0.000001) Then

                                If (CalcCross(outline(j).X, outline(j).Y, outline(m).X, outline(m).Y, outline(corners(n)).X, outline(corners(n)).Y, outline(corners(nx)).X, outline(corners(nx)).Y, p, q) = 0) Then Exit Function

                            End If
                        End If
                    End If
                End If
            Next j
        Next n

        Dim Px(), Py() As Double
        Dim Bx, By As Double

        ' Px and Py copy the full outline from index 1 for the midpoint test.
        ReDim Px(UBound(outline)), Py(UBound(outline))
        For Num = 1 To UBound(outline)
            Px(Num) = outline(Num).X
            Py(Num) = outline(Num).Y
        Next Num

        For n = 0 To cornerCount - 1

            nx = n + 1
            If nx > cornerCount - 1 Then nx = 0

            ' Example: corners at (0, 0) and (2, 0) give the midpoint (1, 0).
            Bx = (Px(corners(n)) + Px(corners(nx))) / 2
            By = (Py(corners(n)) + Py(corners(nx))) / 2

            ' A piece edge that is also an outline edge puts its midpoint on the outline itself.
            ' Such a piece can pass only if CalcPointIntoRegion, called with True, accepts that
            ' point.
            If (Not CalcPointIntoRegion(Px, Py, Bx, By, True)) Then Exit Function

        Next n

        ' Reached only after every test above has passed.
        IsValidPolygonFace = True
    End Function

    ''' <summary>
    ''' Appends one solid to Plg by growing it with ReDim Preserve; Plg must already be an array,
    ''' because UBound is taken on it. Points 1..UBound(Pt) are copied with X, Y and Z, Pt(0) is
    ''' skipped, and flag goes to PointFlag. Example: Pt(0..4) gives a solid with PointNum 4.
    ''' </summary>
    Friend Shared Sub AppendSolid(ByVal Pt() As Point3D,
                            ByRef Plg() As Polygon3DArrayxStructure.Polygon3DSolid,
                            Optional ByVal flag As Double = 0)
        Dim Num As Integer

        Num = UBound(Plg) + 1

        ReDim Preserve Plg(Num)

        Plg(Num) = New Polygon3DArrayxStructure.Polygon3DSolid(UBound(Pt))
        With Plg(Num)
            .PointNum = UBound(Pt)
            .PointFlag = flag

            For i As Integer = 1 To UBound(Pt)
                .Points(i) = New Polygon3DArrayxStructure.Polygon3DPoint(Pt(i).X, Pt(i).Y, Pt(i).Z)
            Next
        End With

    End Sub

    ''' <summary>
    ''' Rebuilds polygon from three tables with one row per solid, starting at row 1; row 0 is
    ''' ignored. Column 0 holds the metadata: the point count in tableX, PointFlag in tableY, and
    ''' PointNot set from a nonzero tableZ. Columns 1..count hold each point's coordinates.
    ''' </summary>
    Friend Shared Sub LoadPolygonStructure(ByRef polygon As Polygon3DArrayxStructure, ByVal tableX(,) As Double, ByVal tableY(,) As Double, ByVal tableZ(,) As Double)
        polygon.SolidNum = UBound(tableX, 1)
        ReDim polygon.Solids(UBound(tableX, 1))

        For i As Integer = 1 To UBound(tableX, 1)

            polygon.Solids(i) = New Polygon3DArrayxStructure.Polygon3DSolid()
            With polygon.Solids(i)
                .PointNum = CInt(tableX(i, 0))
                .PointFlag = tableY(i, 0)
                .PointNot = (tableZ(i, 0) <> 0)
                Dim pitsu As Integer = CInt(tableX(i, 0))
                ' A count of -1 keeps PointNum at -1 but still reads four points, so such rows
                ' need at least five columns in all three tables.
                If tableX(i, 0) = -1 Then
                    pitsu = 4
                End If
                ReDim .Points(pitsu)

                For j As Integer = 1 To pitsu
                    .Points(j) = New Polygon3DArrayxStructure.Polygon3DPoint(tableX(i, j), tableY(i, j), tableZ(i, j))
                Next j
            End With
        Next i

    End Sub

    '   円筒の8点包絡直方体（六面体）の8点座標
    Public Shared Sub SetCylinderBox(ByVal Sp As Point3D,
                                    ByVal Ep As Point3D,
                                    ByVal Radius As Double,
                                    ByRef Pt() As Point3D)
        ' Pt(1..4) are placed around Sp and Pt(5..8) around Ep; Pt(0) is created but left as a
        ' default point.
        ReDim Pt(8)

        Dim i As Integer

        '   点配列の初期化
        For i = 0 To 8
            Pt(i) = New Point3D()
        Next i

        Dim Rvu As New Vector3D
        Dim Rvv As New Vector3D
        Dim Rvw As New Vector3D

        '   筒の法線ベクトル[Rvw]が真上（ z軸に平行）の場合
        If Math.Abs(Sp.x - Ep.x) < 0.000001 And Math.Abs(Sp.y - Ep.y) < 0.000001 Then

            ' This branch runs when Sp and Ep share x and y within 0.000001, which leaves the
            ' segment nearly parallel to the z axis.
            ComputeOrthoFrame(Sp, Ep, Rvu, Rvv, Rvw)

            ' i = 0 fills Pt(1..4) and i = 1 fills Pt(5..8) through the index 1 + i * 4. Both ends
            ' use the same offset sequence (-R,-R), (R,-R), (R,R), (-R,R), so Pt(k) and Pt(k + 4)
            ' are matching corners. The last three arguments of each call are the Pt coordinates
            ' for that corner.
            For i = 0 To 1

                Select Case i
                    Case 0      '   Sp
                        Dim sx1 As Double = Sp.x
                        Dim sy1 As Double = Sp.y
                        Dim sz1 As Double = Sp.z

                        Call TransformPointByRotations(sx1, sy1, sz1, -Radius, -Radius, Rvu.x, Rvu.y, Rvu.z, Rvv.x, Rvv.y, Rvv.z, Pt(1 + i * 4).x, Pt(1 + i * 4).y, Pt(1 + i * 4).z)
                        Call TransformPointByRotations(sx1, sy1, sz1, Radius, -Radius, Rvu.x, Rvu.y, Rvu.z, Rvv.x, Rvv.y, Rvv.z, Pt(2 + i * 4).x, Pt(2 + i * 4).y, Pt(2 + i * 4).z)
                        Call TransformPointByRotations(sx1, sy1, sz1, Radius, Radius, Rvu.x, Rvu.y, Rvu.z, Rvv.x, Rvv.y, Rvv.z, Pt(3 + i * 4).x, Pt(3 + i * 4).y, Pt(3 + i * 4).z)
                        Call TransformPointByRotations(sx1, sy1, sz1, -Radius, Radius, Rvu.x, Rvu.y, Rvu.z, Rvv.x, Rvv.y, Rvv.z, Pt(4 + i * 4).x, Pt(4 + i * 4).y, Pt(4 + i * 4).z)

                    Case 1      '   Ep
                        Dim sx1 As Double = Ep.x
                        Dim sy1 As Double = Ep.y
                        Dim sz1 As Double = Ep.z

                        Call TransformPointByRotations(sx1, sy1, sz1, -Radius, -Radius, Rvu.x, Rvu.y, Rvu.z, Rvv.x, Rvv.y, Rvv.z, Pt(1 + i * 4).x, Pt(1 + i * 4).y, Pt(1 + i * 4).z)
                        Call TransformPointByRotations(sx1, sy1, sz1, Radius, -Radius, Rvu.x, Rvu.y, Rvu.z, Rvv.x, Rvv.y, Rvv.z, Pt(2 + i * 4).x, Pt(2 + i * 4).y, Pt(2 + i * 4).z)
                        Call TransformPointByRotations(sx1, sy1, sz1, Radius, Radius, Rvu.x, Rvu.y, Rvu.z, Rvv.x, Rvv.y, Rvv.z, Pt(3 + i * 4).x, Pt(3 + i * 4).y, Pt(3 + i * 4).z)
                        Call TransformPointByRotations(sx1, sy1, sz1, -Radius, Radius, Rvu.x, Rvu.y, Rvu.z, Rvv.x, Rvv.y, Rvv.z, Pt(4 + i * 4).x, Pt(4 + i * 4).y, Pt(4 + i * 4).z)

                End Select

            Next i

            '   筒の法線ベクトル[Rvv]がY軸に平行な場合
        ElseIf Math.Abs(Sp.x - Ep.x) > 0.000001 Then

            ' This branch runs when x differs by more than 0.000001; it takes its frame from
            ' ComputeAxisFrame and offsets along Rvv and Rvw.
            ComputeAxisFrame(Sp, Ep, Rvu, Rvv, Rvw)

            For i = 0 To 1

                Select Case i
                    Case 0      '   Sp
                        Dim sx1 As Double = Sp.x
                        Dim sy1 As Double = Sp.y
                        Dim sz1 As Double = Sp.z

                        Call TransformPointOffset(sx1, sy1, sz1, -Radius, -Radius, Rvv.x, Rvv.y, Rvv.z, Rvw.x, Rvw.y, Rvw.z, Pt(1 + i * 4).x, Pt(1 + i * 4).y, Pt(1 + i * 4).z)
                        Call TransformPointOffset(sx1, sy1, sz1, Radius, -Radius, Rvv.x, Rvv.y, Rvv.z, Rvw.x, Rvw.y, Rvw.z, Pt(2 + i * 4).x, Pt(2 + i * 4).y, Pt(2 + i * 4).z)
                        Call TransformPointOffset(sx1, sy1, sz1, Radius, Radius, Rvv.x, Rvv.y, Rvv.z, Rvw.x, Rvw.y, Rvw.z, Pt(3 + i * 4).x, Pt(3 + i * 4).y, Pt(3 + i * 4).z)
                        Call TransformPointOffset(sx1, sy1, sz1, -Radius, Radius, Rvv.x, Rvv.y, Rvv.z, Rvw.x, Rvw.y, Rvw.z, Pt(4 + i * 4).x, Pt(4 + i * 4).y, Pt(4 + i * 4).z)

                    Case 1      '   Ep
                        Dim sx1 As Double = Ep.x
                        Dim sy1 As Double = Ep.y
                        Dim sz1 As Double = Ep.z

                        Call TransformPointOffset(sx1, sy1, sz1, -Radius, -Radius, Rvv.x, Rvv.y, Rvv.z, Rvw.x, Rvw.y, Rvw.z, Pt(1 + i * 4).x, Pt(1 + i * 4).y, Pt(1 + i * 4).z)
                        Call TransformPointOffset(sx1, sy1, sz1, Radius, -Radius, Rvv.x, Rvv.y, Rvv.z, Rvw.x, Rvw.y, Rvw.z, Pt(2 + i * 4).x, Pt(2 + i * 4).y, Pt(2 + i * 4).z)
                        Call TransformPointOffset(sx1, sy1, sz1, Radius, Radius, Rvv.x, Rvv.y, Rvv.z, Rvw.x, Rvw.y, Rvw.z, Pt(3 + i * 4).x, Pt(3 + i * 4).y, Pt(3 + i * 4).z)
                        Call TransformPointOffset(sx1, sy1, sz1, -Radius, Radius, Rvv.x, Rvv.y, Rvv.z, Rvw.x, Rvw.y, Rvw.z, Pt(4 + i * 4).x, Pt(4 + i * 4).y, Pt(4 + i * 4).z)

                End Select

            Next i

            '   筒の法線ベクトル[Rvu]がX軸に平行な場合
        Else

            ' This remaining case covers an x difference of at most 0.000001 when the first branch
            ' did not apply; the offsets use Rvu and Rvw.
            ComputeAlignedFrame(Sp, Ep, Rvu, Rvv, Rvw)

            For i = 0 To 1

                Select Case i
                    Case 0      '   Sp
                        Dim sx1 As Double = Sp.x
                        Dim sy1 As Double = Sp.y
                        Dim sz1 As Double = Sp.z

                        Call TransformPointReversed(sx1, sy1, sz1, -Radius, -Radius, Rvu.x, Rvu.y, Rvu.z, Rvw.x, Rvw.y, Rvw.z, Pt(1 + i * 4).x, Pt(1 + i * 4).y, Pt(1 + i * 4).z)
                        Call TransformPointReversed(sx1, sy1, sz1, Radius, -Radius, Rvu.x, Rvu.y, Rvu.z, Rvw.x, Rvw.y, Rvw.z, Pt(2 + i * 4).x, Pt(2 + i * 4).y, Pt(2 + i * 4).z)
                        Call TransformPointReversed(sx1, sy1, sz1, Radius, Radius, Rvu.x, Rvu.y, Rvu.z, Rvw.x, Rvw.y, Rvw.z, Pt(3 + i * 4).x, Pt(3 + i * 4).y, Pt(3 + i * 4).z)
                        Call TransformPointReversed(sx1, sy1, sz1, -Radius, Radius, Rvu.x, Rvu.y, Rvu.z, Rvw.x, Rvw.y, Rvw.z, Pt(4 + i * 4).x, Pt(4 + i * 4).y, Pt(4 + i * 4).z)

                    Case 1      '   Ep
                        Dim sx1 As Double = Ep.x
                        Dim sy1 As Double = Ep.y
                        Dim sz1 As Double = Ep.z

                        Call TransformPointReversed(sx1, sy1, sz1, -Radius, -Radius, Rvu.x, Rvu.y, Rvu.z, Rvw.x, Rvw.y, Rvw.z, Pt(1 + i * 4).x, Pt(1 + i * 4).y, Pt(1 + i * 4).z)
                        Call TransformPointReversed(sx1, sy1, sz1, Radius, -Radius, Rvu.x, Rvu.y, Rvu.z, Rvw.x, Rvw.y, Rvw.z, Pt(2 + i * 4).x, Pt(2 + i * 4).y, Pt(2 + i * 4).z)
                        Call TransformPointReversed(sx1, sy1, sz1, Radius, Radius, Rvu.x, Rvu.y, Rvu.z, Rvw.x, Rvw.y, Rvw.z, Pt(3 + i * 4).x, Pt(3 + i * 4).y, Pt(3 + i * 4).z)
                        Call TransformPointReversed(sx1, sy1, sz1, -Radius, Radius, Rvu.x, Rvu.y, Rvu.z, Rvw.x, Rvw.y, Rvw.z, Pt(4 + i * 4).x, Pt(4 + i * 4).y, Pt(4 + i * 4).z)

                End Select

            Next i

        End If

    End Sub

End Class
End Namespace
