' Fills two output polygon sets for one member that runs between two nodes, after each node is
' shifted by the member's end offsets. Each end is first trimmed where the member line meets a
' side face of a solid recorded in that node's grid cell; for each end the code keeps the hit
' nearest the opposite end, together with its face plane. For type "O" sections, inside/outside
' flags then swap or mirror the left and right section values. These flags come from the member
' itself or from members that meet it in plan. The ends are next shortened by DeLengRC, given
' default end lengths and cut again against the kept planes. BuildPolygonSolids and/or
' BuildPolygonSolids2, chosen by whether the run lies mostly along x or y, fill the local arrays,
' which are then deep-copied out. The code reads the shared Poly3D grid and polygon data and
' writes FileFormat.GirderGroupSettings.
Imports GarroLor

Namespace App.Geometry
Partial Friend Class SolidBuilder2

    ''' <summary>
    ''' This fills girderPoly from KCPARy and sleevePoly from HCPARy. Fields of section may be swapped, copied or capped
    ''' along the way.
    ''' </summary>
    Private Shared Sub BuildOffsetSolids(ByVal member As FileFormat.GGGHAIxStructure, ByVal section As FileFormat.GGGSTAxStructure, ByVal startNode As FileFormat.KEINODExStructure, ByVal endNode As FileFormat.KEINODExStructure, ByRef girderPoly As FileFormat.Polygon3DArrayxStructure, ByRef sleevePoly As FileFormat.Polygon3DArrayxStructure)

        Dim nodeStart As New CoordTool.Point3D, nodeEnd As New CoordTool.Point3D
        Dim memberStart As New CoordTool.Point3D, memberEnd As New CoordTool.Point3D
        Dim cutStart As New CoordTool.Point3D, cutEnd As New CoordTool.Point3D
        Dim crossPoint As New CoordTool.Point3D
        Dim z As Integer
        ' Tolerance added on each side of a face's X and Y bounds when a crossing point is tested
        ' against that face.
        Dim boxMargin As Double = 0.1

        ' Local solid lists that both builders receive; their index 0 is never copied out, so only
        ' entries 1 and up reach the outputs.
        Dim KCPARy(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        KCPARy(0) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        Dim HCPARy(0) As FileFormat.Polygon3DArrayxStructure.Polygon3DSolid
        HCPARy(0) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid

        ' Raw node coordinates, before any member offset.
        nodeStart.x = startNode.PosiX
        nodeEnd.x = endNode.PosiX
        nodeStart.y = startNode.PosiY
        nodeEnd.y = endNode.PosiY
        nodeStart.z = startNode.PosiZ
        nodeEnd.z = endNode.PosiZ

        ' Each end gets its own offset; for example, a node at x 10 with SX 0.2 gives
        ' memberStart.x 10.2.
        memberStart.x = nodeStart.x + member.OffsetRC.SX
        memberEnd.x = nodeEnd.x + member.OffsetRC.EX
        memberStart.y = nodeStart.y + member.OffsetRC.SY
        memberEnd.y = nodeEnd.y + member.OffsetRC.EY
        memberStart.z = nodeStart.z + member.OffsetRC.SZ
        memberEnd.z = nodeEnd.z + member.OffsetRC.EZ

        ' When no face is hit, cutStart and cutEnd stay at the offset ends, untrimmed.
        cutStart = New CoordTool.Point3D(memberStart)
        cutEnd = New CoordTool.Point3D(memberEnd)

        ' Offset ends closer than 1e-6 write nothing, and girderPoly and sleevePoly are left as they were. The same
        ' holds at the second distance check below.
        If CoordTool.PointPointDist3D(memberStart, memberEnd) >= 0.000001 Then
            Dim HCPPOA, HCPPOB As CoordTool.Point3D
            Dim KCPPOA, KCPPOB As CoordTool.Point3D
            Dim HCNode, KCNode As FileFormat.KEINODExStructure
            HCPPOA = New CoordTool.Point3D(memberStart)
            HCPPOB = New CoordTool.Point3D(memberStart)
            Dim HCPPOS As New CoordTool.Plane3D
            KCPPOA = New CoordTool.Point3D(memberEnd)
            KCPPOB = New CoordTool.Point3D(memberEnd)
            Dim KCPPOS As New CoordTool.Plane3D
            Dim SLI, SLJ, [SET] As Integer

            Dim A As Integer, HAIMENtudo As Integer, X As Integer, LastX As Integer, dh As Integer
            ' A is 1 for the start end and 2 for the end end. Both passes test the full
            ' memberStart to memberEnd line, not a line already trimmed by the other pass.
            For A = 1 To 2
                HAIMENtudo = 0
                If A = 1 Then
                    HAIMENtudo = 0
                    HCNode = New FileFormat.KEINODExStructure(startNode)
                    HCPPOB = New CoordTool.Point3D(memberStart)
                Else
                    HAIMENtudo = 1
                    KCNode = New FileFormat.KEINODExStructure(endNode)
                    KCPPOB = New CoordTool.Point3D(memberEnd)
                End If

                Dim HCPBIMid(0) As String
                Dim KCSBIMid(0) As Integer
                Dim KCSBUFtemp(0) As Integer

                If HAIMENtudo = 0 Then
                    ' The three values read here serve only as the indices of a NodeGrid cell for
                    ' this end's node.
                    X = Poly3D.PolyNodes(member.SNodeID).X
                    dh = Poly3D.PolyNodes(member.SNodeID).Y
                    LastX = Poly3D.PolyNodes(member.SNodeID).Z
                End If
                If HAIMENtudo = 1 Then
                    X = Poly3D.PolyNodes(member.ENodeID).X
                    dh = Poly3D.PolyNodes(member.ENodeID).Y
                    LastX = Poly3D.PolyNodes(member.ENodeID).Z
                End If

                ' A cell that exists with HaiRec above 0 produces a one-entry list holding HaiRec
                ' as the id to look up. Otherwise KCSBIMid keeps only its unused slot 0, and this
                ' end skips the face search.
                If Poly3D.NodeGrid(X, dh, LastX) Is Nothing = False Then
                    Dim lCount As Integer = Poly3D.NodeGrid(X, dh, LastX).HaiRec
                    If lCount > 0 Then
                        ReDim KCSBIMid(1)
                        KCSBIMid(1) = lCount
                    End If
                End If

                Dim xi As Integer
                Dim k3o As Integer
                Dim f3, d3 As CoordTool.Point3D

                If UBound(KCSBIMid) > 0 Then
                    Dim PolySolid() As CoordTool.Point3D
                    Dim ot1, ot2 As Double
                    Dim BinZan1, BinZan2 As Integer

                    Dim degree1, mlen As Double
                    Dim ou As Integer
                    ' mlen is reset on each pass, so the start and the end each keep their own
                    ' nearest hit.
                    mlen = Double.MaxValue
                    ' Plan angle from start to end. It is used only to turn the axis-style boxes
                    ' so their sides follow the girder.
                    degree1 = CoordTool.PointPointDegree360(memberStart.x, memberStart.y, memberEnd.x, memberEnd.y)
                    For xi = 1 To UBound(KCSBIMid)
                        ' An index of 0 is taken as no matching polygon, and that id is then
                        ' skipped.
                        k3o = SetDataClass.SearchPolyData(New Integer() {0, 2102, 2202, 2302}, KCSBIMid(xi), Poly3D.AllData.PolygonArray)

                        If k3o <> 0 Then
                            ' f3 and d3 are the found polygon's own start and end. They are used
                            ' only to measure how far a kept crossing lies from that polygon's
                            ' line.
                            f3 = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(k3o).SinSx, Poly3D.AllData.PolygonArray(k3o).SinSy, Poly3D.AllData.PolygonArray(k3o).SinSz)
                            d3 = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(k3o).SinEx, Poly3D.AllData.PolygonArray(k3o).SinEy, Poly3D.AllData.PolygonArray(k3o).SinEz)
                            For z = 1 To Poly3D.AllData.PolygonArray(k3o).SolidNum
                                ' Slot 0 is left unused. Corners 1 to 4 form one end of the box
                                ' and 5 to 8 the other, matching the order the face loop below
                                ' expects.
                                ReDim PolySolid(8)
                                ' PointNum -1 marks a solid stored as an axis from Points(1) to
                                ' Points(2) with half-width PointFlag. It is expanded into an
                                ' eight-corner box of section 2 halfWidth by 2 halfWidth, then turned about that
                                ' axis by the girder's plan angle. For example, axisStart at (0,0,0) with
                                ' halfWidth 0.5 gives the first face from (-0.5,-0.5,0) to (0.5,0.5,0).
                                If Poly3D.AllData.PolygonArray(k3o).Solids(z).PointNum = -1 Then
                                    Dim axisStart, axisEnd As CoordTool.Point3D
                                    Dim halfWidth As Double
                                    halfWidth = Poly3D.AllData.PolygonArray(k3o).Solids(z).PointFlag
                                    axisStart = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(1).x, Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(1).y, Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(1).z)
                                    axisEnd = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(2).x, Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(2).y, Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(2).z)
                                    PolySolid(1) = New CoordTool.Point3D(axisStart.x - halfWidth, axisStart.y - halfWidth, axisStart.z)
                                    PolySolid(2) = New CoordTool.Point3D(axisStart.x + halfWidth, axisStart.y - halfWidth, axisStart.z)
                                    PolySolid(3) = New CoordTool.Point3D(axisStart.x + halfWidth, axisStart.y + halfWidth, axisStart.z)
                                    PolySolid(4) = New CoordTool.Point3D(axisStart.x - halfWidth, axisStart.y + halfWidth, axisStart.z)
                                    PolySolid(5) = New CoordTool.Point3D(axisEnd.x - halfWidth, axisEnd.y - halfWidth, axisEnd.z)
                                    PolySolid(6) = New CoordTool.Point3D(axisEnd.x + halfWidth, axisEnd.y - halfWidth, axisEnd.z)
                                    PolySolid(7) = New CoordTool.Point3D(axisEnd.x + halfWidth, axisEnd.y + halfWidth, axisEnd.z)
                                    PolySolid(8) = New CoordTool.Point3D(axisEnd.x - halfWidth, axisEnd.y + halfWidth, axisEnd.z)
                                    For SLJ = 1 To 8
                                        Dim TempSLO As New CoordTool.Point3D(PolySolid(SLJ))
                                        CoordTool.AxisRotate(PolySolid(SLJ), axisStart, axisEnd, degree1, TempSLO)
                                        PolySolid(SLJ) = TempSLO
                                    Next
                                Else
                                    For SLJ = 1 To 8
                                        PolySolid(SLJ) = New CoordTool.Point3D(Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(SLJ).x, Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(SLJ).y, Poly3D.AllData.PolygonArray(k3o).Solids(z).Points(SLJ).z)
                                    Next
                                End If
                                ' The four side faces are 1-2-6-5, 2-3-7-6, 3-4-8-7 and 4-1-5-8.
                                ' The end faces 1-2-3-4 and 5-6-7-8 are never tested.
                                For [SET] = 1 To 4
                                    Select Case [SET]
                                        Case 1
                                            SLI = 1 : SLJ = 2 : ou = 6 : BinZan2 = 5
                                        Case 2
                                            SLI = 2 : SLJ = 3 : ou = 7 : BinZan2 = 6
                                        Case 3
                                            SLI = 3 : SLJ = 4 : ou = 8 : BinZan2 = 7
                                        Case 4
                                            SLI = 4 : SLJ = 1 : ou = 5 : BinZan2 = 8
                                    End Select
                                    Dim PoMaCoA1 As New CoordTool.BoundingBox3D
                                    Dim SenLanZu1 As CoordTool.Plane3D

                                    ' All four corners widen the bounding box, but only three of
                                    ' them define the plane.
                                    CoordTool.MinMax3D(PolySolid(SLI), 0, PoMaCoA1)
                                    CoordTool.MinMax3D(PolySolid(SLJ), 0, PoMaCoA1)
                                    CoordTool.MinMax3D(PolySolid(ou), 0, PoMaCoA1)
                                    CoordTool.MinMax3D(PolySolid(BinZan2), 0, PoMaCoA1)

                                    SenLanZu1 = New CoordTool.Plane3D(PolySolid(SLI), PolySolid(SLJ), PolySolid(ou))

                                    ' A return of -1 is treated as no crossing; any other return
                                    ' uses the point written to crossPoint.
                                    If CoordTool.CalcCrossLinePlane(memberStart, memberEnd, SenLanZu1, crossPoint) <> -1 Then
                                        ' Only X and Y are tested against the face bounds, widened
                                        ' by boxMargin on each side. Z is not checked.
                                        If PoMaCoA1.Xmin - boxMargin <= crossPoint.x And crossPoint.x <= PoMaCoA1.Xmax + boxMargin And
                                           PoMaCoA1.Ymin - boxMargin <= crossPoint.y And crossPoint.y <= PoMaCoA1.Ymax + boxMargin Then
                                            ' The start is searched only when DeLengRC is 0 or
                                            ' more, and the end only when it is 0 or less. A
                                            ' DeLengRC of 0 therefore allows faces to trim both
                                            ' ends.
                                            Dim SK1 As Double = 0
                                            If A = 1 Then
                                                If member.DeLengRC >= 0 Then
                                                    SK1 = CoordTool.PointPointDist3D(memberEnd, crossPoint)
                                                    ' At the start the distance is taken from memberEnd, so the
                                                    ' kept hit is the face nearest the opposite end. The
                                                    ' end mirrors this from memberStart.
                                                    If mlen > SK1 Then
                                                        mlen = SK1
                                                        BinZan1 = KCSBIMid(xi)
                                                        ot1 = CoordTool.LinePointDist3D(f3, d3, crossPoint)
                                                        ' The plane is cloned, so later reuse of SenLanZu1
                                                        ' does not change the kept start plane.
                                                        HCPPOS = SenLanZu1.Clone
                                                        cutStart = New CoordTool.Point3D(crossPoint)
                                                    End If
                                                End If
                                            Else
                                                If member.DeLengRC <= 0 Then
                                                    SK1 = CoordTool.PointPointDist3D(memberStart, crossPoint)
                                                    If mlen > SK1 Then
                                                        mlen = SK1
                                                        BinZan1 = KCSBIMid(xi)
                                                        ot2 = CoordTool.LinePointDist3D(f3, d3, crossPoint)
                                                        KCPPOS = SenLanZu1.Clone
                                                        ' cutEnd holds the nearest end hit found so far. A
                                                        ' later face replaces it only with a strictly
                                                        ' smaller distance, so on a tie the first face found
                                                        ' is kept.
                                                        cutEnd = New CoordTool.Point3D(crossPoint)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next

                        End If
                    Next
                End If
            Next

            ' nptype is passed to both polygon builders and tells them which of the four
            ' left/right treatments below was applied.
            Dim nptype As Integer
            nptype = 0

            If section.TypeRC = "O" Then
                Dim bk1, by1 As Integer
                Dim PtClass As Integer
                Dim HCPPOO As String
                Dim KCPPOO As String
                Dim sort As Integer
                bk1 = 0
                by1 = 0
                PtClass = 0
                ' OutIn.S and OutIn.E give the member's own flags: "O" gives 0 and "I" gives 1.
                ' PtClass and sort record whether the start and the end were set at all.
                HCPPOO = member.OutIn.S
                KCPPOO = member.OutIn.E
                sort = 0
                If HCPPOO = "O" Then
                    bk1 = 0
                    PtClass = 1
                End If
                If HCPPOO = "I" Then
                    bk1 = 1
                    PtClass = 1
                End If
                If KCPPOO = "O" Then
                    by1 = 0
                    sort = 1
                End If
                If KCPPOO = "I" Then
                    by1 = 1
                    sort = 1
                End If
                ' If either end's flag is unset, both ends are scanned. A scan can only raise a
                ' flag to 1, so an explicit "I" always survives, while an explicit "O" can be
                ' raised to 1 by what is found.
                If PtClass = 0 Or sort = 0 Then
                    Dim HCPBIMid(0) As String
                    Dim KCSBIMid(0) As Integer
                    Dim KCSBUFtemp(0) As Integer
                    Dim max As Integer
                    Dim POSiS(0) As CoordTool.Point3D
                    Dim POSiE(0) As CoordTool.Point3D

                    ' The start side uses mode 0 with startNode and memberStart; the end side
                    ' below uses mode 1 with endNode and memberEnd. POSiS and POSiE give each
                    ' collected member's plan line, starting at index 1.
                    CalcSub.CollectIntersectingMembers(section, member.GroupId, 0, startNode, memberStart, HCPBIMid, KCSBIMid, KCSBUFtemp, 8, POSiS, POSiE)
                    ' This is reassigned after each collection, so it holds section as it was before the
                    ' width and length changes below.
                    FileFormat.GirderGroupSettings = section.Clone

                    For max = 1 To UBound(KCSBIMid)
                        Dim se3 As Double = CoordTool.LineLineDegree(memberStart.x, memberStart.y, memberEnd.x, memberEnd.y, POSiS(max).x, POSiS(max).y, POSiE(max).x, POSiE(max).y)

                        ' A collected member whose angle to this girder lies within 45 degrees of
                        ' 0 or of ±180 sets the start flag. For example, 30 or -160 sets it, while
                        ' 90 or -100 leaves it unchanged.
                        If -180 <= se3 And se3 <= -135 Then
                            bk1 = 1 : Exit For
                        ElseIf -45 <= se3 And se3 <= 0 Then
                            bk1 = 1 : Exit For
                        ElseIf 0 <= se3 And se3 <= 45 Then
                            bk1 = 1 : Exit For
                        ElseIf 135 <= se3 And se3 <= 180 Then
                            bk1 = 1 : Exit For
                        End If
                    Next

                    ' The lists are cleared so that the end collection does not see the start
                    ' collection's entries.
                    ReDim HCPBIMid(0)
                    ReDim KCSBIMid(0)
                    ReDim KCSBUFtemp(0)
                    ReDim POSiS(0)
                    ReDim POSiE(0)
                    CalcSub.CollectIntersectingMembers(section, member.GroupId, 1, endNode, memberEnd, HCPBIMid, KCSBIMid, KCSBUFtemp, 8, POSiS, POSiE)
                    FileFormat.GirderGroupSettings = section.Clone
                    ' This uses the same angle bands as the start scan, but applies them to by1.
                    For max = 1 To UBound(KCSBIMid)
                        Dim se3 As Double = CoordTool.LineLineDegree(memberStart.x, memberStart.y, memberEnd.x, memberEnd.y, POSiS(max).x, POSiS(max).y, POSiE(max).x, POSiE(max).y)

                        If -180 <= se3 And se3 <= -135 Then
                            by1 = 1 : Exit For
                        ElseIf -45 <= se3 And se3 <= 0 Then
                            by1 = 1 : Exit For
                        ElseIf 0 <= se3 And se3 <= 45 Then
                            by1 = 1 : Exit For
                        ElseIf 135 <= se3 And se3 <= 180 Then
                            by1 = 1 : Exit For
                        End If
                    Next
                End If
                ' 0 keeps section as given. 1 swaps left and right. 2 copies right onto left. 3 copies
                ' left onto right. nptype stays 0 whenever TypeRC is not "O".
                If bk1 = 0 And by1 = 1 Then
                    ' bk1 belongs to the start and by1 to the end. For example, start "I" with end
                    ' "O" gives nptype 1 and swaps the sides.
                    nptype = 0
                ElseIf bk1 = 1 And by1 = 0 Then
                    nptype = 1
                    CoordTool.SwapValue(section.LeftBottomWidth, section.RightBottomWidth)
                    CoordTool.SwapValue(section.LeftDeckDepth, section.RightDeckDepth)
                    CoordTool.SwapValue(section.LeftLengthRc, section.RightLengthRc)
                ElseIf bk1 = 1 And by1 = 1 Then
                    nptype = 2
                    section.LeftBottomWidth = section.RightBottomWidth
                    section.LeftDeckDepth = section.RightDeckDepth
                    section.LeftLengthRc = section.RightLengthRc
                ElseIf bk1 = 0 And by1 = 0 Then
                    nptype = 3
                    section.RightBottomWidth = section.LeftBottomWidth
                    section.RightDeckDepth = section.LeftDeckDepth
                    section.RightLengthRc = section.LeftLengthRc
                End If
            End If

            ' Ties, including a vertical girder, go to z 1. z is taken before the length and plane
            ' adjustments move cutStart and cutEnd.
            If Math.Abs(cutStart.x - cutEnd.x) > Math.Abs(cutStart.y - cutEnd.y) Then
                ' For example, a run of 5 in x and 3 in y gives z 0, while 3 in x and 5 in y gives
                ' z 1.
                z = 0
            Else
                z = 1
            End If
            If CoordTool.PointPointDist3D(cutStart, cutEnd) >= 0.000001 Then
                Dim span As Double
                ' With a negative DeLengRC the length counts from the end. SP is that length less
                ' the part already trimmed off the end; for example, -3 with 0.2 trimmed gives
                ' 2.8. The start is then rebuilt from cutEnd using SP, and the right length is capped
                ' at SP.
                If member.DeLengRC < 0 Then
                    Dim SP As Double
                    SP = Math.Abs(member.DeLengRC) - CoordTool.PointPointDist3D(memberEnd, cutEnd)
                    section.LeftLengthRc = 0
                    CoordTool.CalcMove3D(cutEnd, cutEnd, cutStart, SP, crossPoint)
                    cutStart = New CoordTool.Point3D(crossPoint)
                    If SP < section.RightLengthRc Then section.RightLengthRc = SP
                End If
                ' This mirrors the negative case from the start. For example, DeLengRC 3 with 0.5
                ' trimmed at the start gives SP 2.5, so cutEnd is rebuilt from cutStart, and a
                ' LeftLengthRc of 4 is capped to 2.5.
                If member.DeLengRC > 0 Then
                    Dim SP As Double
                    SP = Math.Abs(member.DeLengRC) - CoordTool.PointPointDist3D(memberStart, cutStart)
                    section.RightLengthRc = 0
                    ' crossPoint is reused here only as the output point of the move.
                    CoordTool.CalcMove3D(cutStart, cutStart, cutEnd, SP, crossPoint)
                    cutEnd = New CoordTool.Point3D(crossPoint)
                    If SP < section.LeftLengthRc Then section.LeftLengthRc = SP
                End If
                ' The span is measured after the DeLengRC changes, so the quarter-span defaults
                ' below come from the shortened length.
                span = CoordTool.PointPointDist3D(cutStart, cutEnd)
                ' Except for type "A", a zero end length defaults to a quarter of the span. It is
                ' applied only at the ends that DeLengRC allows; for example, span 8 gives 2.
                If section.TypeRC <> "A" Then
                    If member.DeLengRC > 0 And section.LeftLengthRc = 0 Then section.LeftLengthRc = span / 4
                    If member.DeLengRC < 0 And section.RightLengthRc = 0 Then section.RightLengthRc = span / 4
                    If member.DeLengRC = 0 Then
                        If section.LeftLengthRc = 0 Then section.LeftLengthRc = span / 4
                        If section.RightLengthRc = 0 Then section.RightLengthRc = span / 4
                    End If
                End If
                ' If both end lengths together reach the span, they are split in proportion and
                ' each is shortened by 0.01 so they do not meet. For example, span 8 with 5 and 5
                ' gives a split at 4, then 3.99 and 3.99.
                If section.LeftLengthRc > 0 And section.RightLengthRc > 0 Then
                    ' A sum that falls short of the span by less than 0.00001 also counts as
                    ' reaching it. This catches lengths that equal the span apart from rounding.
                    If section.LeftLengthRc + section.RightLengthRc - span > -0.00001 Then
                        Dim SplitLen As Double
                        SplitLen = span * section.LeftLengthRc / (section.LeftLengthRc + section.RightLengthRc)
                        section.LeftLengthRc = SplitLen - 0.01
                        section.RightLengthRc = span - SplitLen - 0.01
                    End If
                End If
                Dim BFOO As Integer
                ' The ends are cut again against the face planes kept above. memberStart and memberEnd take the
                ' cut points too, so the stored start and end match the solids. The second cut
                ' uses the already updated cutStart.
                BFOO = CoordTool.CalcCrossLinePlane(cutStart, cutEnd, HCPPOS, crossPoint)
                If BFOO <> -1 Then
                    memberStart = New CoordTool.Point3D(crossPoint)
                    cutStart = New CoordTool.Point3D(crossPoint)
                End If
                BFOO = CoordTool.CalcCrossLinePlane(cutStart, cutEnd, KCPPOS, crossPoint)
                If BFOO <> -1 Then
                    memberEnd = New CoordTool.Point3D(crossPoint)
                    cutEnd = New CoordTool.Point3D(crossPoint)
                End If

                ' When the cut points end up with equal x (or y, in the other branch), the second
                ' builder also runs with the same arrays. Because z was fixed before the points
                ' moved, only those later moves can cause this equality.
                If z = 0 Then
                    BuildPolygonSolids(member, section, nptype, cutStart, cutEnd, KCPARy, HCPARy)
                    If cutStart.x = cutEnd.x Then
                        BuildPolygonSolids2(member, section, nptype, cutStart, cutEnd, KCPARy, HCPARy)
                    End If
                Else
                    BuildPolygonSolids2(member, section, nptype, cutStart, cutEnd, KCPARy, HCPARy)
                    If cutStart.y = cutEnd.y Then
                        BuildPolygonSolids(member, section, nptype, cutStart, cutEnd, KCPARy, HCPARy)
                    End If
                End If

                ' These ends come from memberStart and memberEnd. A DeLengRC trim therefore shifts
                ' the solids but not these ends unless a plane cut also set them.
                girderPoly.SinSx = memberStart.x
                girderPoly.SinSy = memberStart.y
                girderPoly.SinSz = memberStart.z
                girderPoly.SinEx = memberEnd.x
                girderPoly.SinEy = memberEnd.y
                girderPoly.SinEz = memberEnd.z

                ' Index 0 of the local arrays is unused, so SolidNum is the upper bound and solids
                ' are copied from 1. Points are copied from 0. New solid and point objects are
                ' built, so girderPoly does not share them with KCPARy.
                girderPoly.SolidNum = UBound(KCPARy)
                ReDim girderPoly.Solids(UBound(KCPARy))
                For [SET] = 1 To UBound(KCPARy)
                    girderPoly.Solids([SET]) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = KCPARy([SET]).PointNum,
                        .PointFlag = KCPARy([SET]).PointFlag,
                        .PointNot = KCPARy([SET]).PointNot
                    }

                    ' Each copied solid gets a point array of the same upper bound as its source,
                    ' so solids with different point counts keep their own sizes.
                    ReDim girderPoly.Solids([SET]).Points(UBound(KCPARy([SET]).Points))
                    For SLI = 0 To UBound(KCPARy([SET]).Points)
                        girderPoly.Solids([SET]).Points(SLI) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = KCPARy([SET]).Points(SLI).x,
                            .y = KCPARy([SET]).Points(SLI).y,
                            .z = KCPARy([SET]).Points(SLI).z
                        }
                    Next

                Next

                ' sleevePoly gets the same start and end as girderPoly, but its solids come from HCPARy.
                sleevePoly.SinSx = memberStart.x
                sleevePoly.SinSy = memberStart.y
                sleevePoly.SinSz = memberStart.z
                sleevePoly.SinEx = memberEnd.x
                sleevePoly.SinEy = memberEnd.y
                sleevePoly.SinEz = memberEnd.z
                ' The same indexing holds as for girderPoly: SolidNum is the upper bound of
                ' HCPARy, and its slot 0 is not copied.
                sleevePoly.SolidNum = UBound(HCPARy)
                ReDim sleevePoly.Solids(UBound(HCPARy))
                For [SET] = 1 To UBound(HCPARy)
                    sleevePoly.Solids([SET]) = New FileFormat.Polygon3DArrayxStructure.Polygon3DSolid With {
                        .PointNum = HCPARy([SET]).PointNum,
                        .PointFlag = HCPARy([SET]).PointFlag,
                        .PointNot = HCPARy([SET]).PointNot
                    }

                    ' Points are rebuilt one by one, as for girderPoly, so sleevePoly shares no
                    ' point objects with HCPARy.
                    ReDim sleevePoly.Solids([SET]).Points(UBound(HCPARy([SET]).Points))
                    For SLI = 0 To UBound(HCPARy([SET]).Points)
                        sleevePoly.Solids([SET]).Points(SLI) = New FileFormat.Polygon3DArrayxStructure.Polygon3DPoint With {
                            .x = HCPARy([SET]).Points(SLI).x,
                            .y = HCPARy([SET]).Points(SLI).y,
                            .z = HCPARy([SET]).Points(SLI).z
                        }
                    Next
                Next
            End If
        End If

    End Sub

End Class
End Namespace
